' Stand-in for Microsoft.Web.WebView2 (Edge's browser control), which cannot run under Mono,
' with only what Form3 calls. It fetches and shows nothing: the ad server is not rebuilt. Like
' the real control, it raises its events later on the UI thread, never inside the call that
' starts them.
Imports System.Threading
Imports Microsoft.Web.WebView2.Core

Namespace Global.Microsoft.Web.WebView2.Core
    Public Class CoreWebView2Environment
        Public Property UserDataFolder As String

        Public Shared Async Function CreateAsync(browserExecutableFolder As String, userDataFolder As String, options As Object) As Task(Of CoreWebView2Environment)
            Await Task.Yield()
            Return New CoreWebView2Environment With {.UserDataFolder = userDataFolder}
        End Function
    End Class

    Public Class CoreWebView2
        Public Property Environment As CoreWebView2Environment
        Public ReadOnly Property Settings As New CoreWebView2Settings
        Public ReadOnly Property Profile As New CoreWebView2Profile
        Public Event NewWindowRequested As EventHandler(Of CoreWebView2NewWindowRequestedEventArgs)

        Friend Sub RequestNewWindow(uri As String)
            RaiseEvent NewWindowRequested(Me, New CoreWebView2NewWindowRequestedEventArgs(uri))
        End Sub
    End Class

    Public Class CoreWebView2Settings
        Public Property AreDefaultScriptDialogsEnabled As Boolean = True
        Public Property AreDefaultContextMenusEnabled As Boolean = True
        Public Property AreDevToolsEnabled As Boolean = True
        Public Property IsBuiltInErrorPageEnabled As Boolean = True
        Public Property IsZoomControlEnabled As Boolean = True
        Public Property IsStatusBarEnabled As Boolean = True
        Public Property AreHostObjectsAllowed As Boolean = True
        Public Property IsWebMessageEnabled As Boolean = True
    End Class

    Public Class CoreWebView2Profile
        ' Nothing is fetched, so there is nothing to clear.
        Public Function ClearBrowsingDataAsync() As Task
            Return Task.CompletedTask
        End Function
    End Class

    Public Class CoreWebView2InitializationCompletedEventArgs
        Inherits EventArgs

        ' Nothing here can fail to start.
        Public ReadOnly Property IsSuccess As Boolean = True
    End Class

    Public Class CoreWebView2NavigationCompletedEventArgs
        Inherits EventArgs
    End Class

    Public Class CoreWebView2NewWindowRequestedEventArgs
        Inherits EventArgs

        Public ReadOnly Property Uri As String
        Public Property Handled As Boolean

        Friend Sub New(uri As String)
            Me.Uri = uri
        End Sub
    End Class
End Namespace

Namespace Global.Microsoft.Web.WebView2.WinForms
    Public Class WebView2
        Inherits Control

        Private sourceUri As Uri
        Public Event CoreWebView2InitializationCompleted As EventHandler(Of CoreWebView2InitializationCompletedEventArgs)
        Public Event NavigationCompleted As EventHandler(Of CoreWebView2NavigationCompletedEventArgs)

        Public Property CoreWebView2 As CoreWebView2

        Public Property DefaultBackgroundColor As Color
            Get
                Return BackColor
            End Get
            Set(value As Color)
                BackColor = value
            End Set
        End Property

        ' Setting Source navigates, and on a control not yet started it first starts it with the
        ' default environment.
        Public Property Source As Uri
            Get
                Return sourceUri
            End Get
            Set(value As Uri)
                sourceUri = value
                If CoreWebView2 IsNot Nothing Then NavigateLater() Else EnsureCoreWebView2Async(Nothing)
            End Set
        End Property

        ' Once started, the control refuses to be started again with another environment.
        Public Function EnsureCoreWebView2Async(environment As CoreWebView2Environment) As Task
            If CoreWebView2 IsNot Nothing AndAlso environment IsNot Nothing AndAlso environment IsNot CoreWebView2.Environment Then
                Throw New ArgumentException("WebView2 was already started with another environment.")
            End If
            If CoreWebView2 Is Nothing Then
                CoreWebView2 = New CoreWebView2 With {.Environment = If(environment, New CoreWebView2Environment())}
                Later(Sub() RaiseEvent CoreWebView2InitializationCompleted(Me, New CoreWebView2InitializationCompletedEventArgs()))
                If sourceUri IsNot Nothing Then NavigateLater()
            End If
            Return Task.CompletedTask
        End Function

        ' A click stands for a link on the page that opens its target in a new window.
        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            If CoreWebView2 IsNot Nothing AndAlso sourceUri IsNot Nothing Then CoreWebView2.RequestNewWindow(sourceUri.AbsoluteUri)
        End Sub

        Private Sub NavigateLater()
            Later(Sub() RaiseEvent NavigationCompleted(Me, New CoreWebView2NavigationCompletedEventArgs()))
        End Sub

        Private Shared Sub Later(raise As Action)
            SynchronizationContext.Current.Post(Sub(state) raise(), Nothing)
        End Sub
    End Class
End Namespace
