<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form3Tests
    ' Shows each pending window message until done() holds, for ten seconds at most.
    Friend Shared Sub PumpUntil(done As Func(Of Boolean))
        Dim stopAt As DateTime = DateTime.Now.AddSeconds(10)
        Do Until done() OrElse DateTime.Now > stopAt
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub ClosingIsRefusedUntilTheFirstTick_AndTheLinkShowsAfterNavigation()
        Using form As New Form3()
            form.Timer1.Interval = 500
            form.Show()
            Assert.False(form.LinkLabel1.Visible)
            PumpUntil(Function() form.LinkLabel1.Visible)
            Assert.True(form.LinkLabel1.Visible)
            ' The ad runs on the browser cache that Form3 sets up.
            Dim view = form.Controls.OfType(Of Microsoft.Web.WebView2.WinForms.WebView2)().Single()
            Assert.EndsWith("MalBlockerCache", view.CoreWebView2.Environment.UserDataFolder)
            ' A second page loaded in the ad still sends each popup request to Form3's handler once.
            Dim navigations As Integer = 0
            AddHandler view.NavigationCompleted, Sub() navigations += 1
            view.Source = New Uri(view.Source, "download.htm")
            PumpUntil(Function() navigations = 1)
            Dim handlers = CType(view.CoreWebView2.GetType().GetField("NewWindowRequestedEvent", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(view.CoreWebView2), [Delegate])
            Assert.Single(handlers.GetInvocationList())
            form.Close()
            Application.DoEvents()
            Assert.True(form.Visible)
            PumpUntil(Function() form.ControlBox)
            form.Close()
            Application.DoEvents()
            Assert.False(form.Visible)
        End Using
    End Sub
End Class
