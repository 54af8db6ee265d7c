Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Win32

Public Class Form3
    ''' <summary>
    ''' Created in Load rather than in the designer, so it stays Nothing until Load runs; every
    ''' handler below reaches the browser core through this field.
    ''' </summary>
    Dim webview As WebView2

    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' InitializeAsync is an Async Sub and is not awaited, so the sizing, handler wiring and
        ' Controls.Add below run while the browser environment is still being created, before the
        ' first Await resumes.
        webview = New WebView2
        ' すべて PC のキャッシュを使用する設定にする
        InitializeAsync()

        ' WebView2 コントロールを表示する
        webview.Left = -7
        ' The -7 offsets shift the control up and left by seven pixels; it stays hidden until a
        ' page finishes loading.
        webview.Top = -7
        webview.Width = 320
        webview.Height = 266
        webview.Visible = False
        AddHandler webview.NavigationCompleted, AddressOf webview_NavigationCompleted
        AddHandler webview.CoreWebView2InitializationCompleted, AddressOf webview_InitializationCompleted
        Me.Controls.Add(webview)

    ' Places the form in the bottom-right corner of the primary screen; on a 1920x1080 screen,
    ' Left = 1600 and Top = 710.
    Me.Left = Screen.PrimaryScreen.Bounds.Width - 320
    Me.Top = Screen.PrimaryScreen.Bounds.Height - 370

    ' Starts the two-step close sequence handled in Timer1_Tick.
    Timer1.Enabled = True
    End Sub
    'Form Closing
    Private Sub Form3_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' While the close box is hidden, every close except a Windows shutdown is cancelled, so
        ' the form cannot be dismissed until the first tick restores ControlBox.
        If ControlBox = False And e.CloseReason <> CloseReason.WindowsShutDown Then
            e.Cancel = True
        Else
            ' Stopping the timer keeps a pending tick from calling Close again.
            Timer1.Enabled = False
        End If
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' The first tick shows the close box and rearms the timer; the second tick closes the
        ' form, which FormClosing now allows because ControlBox is True.
        Timer1.Enabled = False
        If ControlBox = False Then
            ControlBox = True
            Timer1.Enabled = True
        Else
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Runs after every load, when CoreWebView2 already exists; removing before adding leaves one
    ''' subscription however many loads occur.
    ''' </summary>
    Private Sub webview_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        ' NewWindowRequested イベントハンドラを登録します（読み込みのたびに重ねて登録しない）。
        RemoveHandler webview.CoreWebView2.NewWindowRequested, AddressOf webview_NewWindowRequested
        AddHandler webview.CoreWebView2.NewWindowRequested, AddressOf webview_NewWindowRequested

        webview.DefaultBackgroundColor = System.Drawing.SystemColors.Control
        ' WebView2 コントロールを表示する
        webview.Visible = True
        ' The link is shown together with the page, so it stays hidden if no load completes.
        LinkLabel1.Visible = True
    End Sub

    Private Sub webview_InitializationCompleted(sender As Object, e As CoreWebView2InitializationCompletedEventArgs)
        If Not e.IsSuccess Then Return ' 初期化に失敗したときは CoreWebView2 がない
        webview.CoreWebView2.Settings.AreDefaultScriptDialogsEnabled = False  ' スクリプトダイアログを無効化
        webview.CoreWebView2.Settings.AreDefaultContextMenusEnabled = False   ' コンテキストメニューを無効化
        webview.CoreWebView2.Settings.AreDevToolsEnabled = False               ' 開発者ツールを無効化
        webview.CoreWebView2.Settings.IsBuiltInErrorPageEnabled = False        ' 組み込みエラーページを無効化
        webview.CoreWebView2.Settings.IsZoomControlEnabled = False             ' ズームコントロールを無効化
        webview.CoreWebView2.Settings.IsStatusBarEnabled = False              ' ステータスバーを非表示
        webview.CoreWebView2.Settings.AreHostObjectsAllowed = False          ' ホストオブジェクトのアクセスを無効化
        webview.CoreWebView2.Settings.IsWebMessageEnabled = False          ' WebMessage を無効化
    End Sub

    ' 新しいウィンドウのリクエストをハンドルするイベントハンドラ
    Private Sub webview_NewWindowRequested(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NewWindowRequestedEventArgs)
        ' Handled is set before any check, so the page never opens a WebView2 window, even for a
        ' URI rejected below.
        e.Handled = True
        Dim target As Uri = Nothing
        ' Only absolute http or https URIs reach Process.Start; malformed, relative or
        ' other-scheme URIs are dropped without notice.
        If Not Uri.TryCreate(e.Uri, UriKind.Absolute, target) Then
            Return
        End If
        If target.Scheme <> Uri.UriSchemeHttp AndAlso target.Scheme <> Uri.UriSchemeHttps Then
            Return
        End If
        Process.Start(target.AbsoluteUri) ' 外部ブラウザでURLを開く
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("http://ads.malblocker-site.example/malblocker/download.htm")
    End Sub
    ''' <summary>
    ''' As an Async Sub its exceptions cannot reach Load; on any failure the control and link stay
    ''' hidden.
    ''' </summary>
    Private Async Sub InitializeAsync()
        Try
            ' Cacheを固定する
            ' （既定だとユーザープロファイルにできるため）
            Dim cacheFolder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "MalBlockerCache")
            ' The null first argument uses the installed runtime; cacheFolder becomes the user
            ' data folder instead of the default profile location.
            Dim env As CoreWebView2Environment = Await CoreWebView2Environment.CreateAsync(Nothing, cacheFolder, Nothing)
            Await webview.EnsureCoreWebView2Async(env)
            ' 初期化のあとで開く（先に Source を設定すると既定の環境で初期化される）
            webview.Source = New Uri("http://ads.malblocker-site.example/malblocker/ad2.htm")

            ' キャッシュをクリアする
            Await webview.CoreWebView2.Profile.ClearBrowsingDataAsync()
        Catch ex As Exception
            ' WebView2 を使えないときは広告を表示しない
        End Try
    End Sub
End Class
