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
