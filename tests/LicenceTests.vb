' Main runs in a process of its own, as the program starts: End stops the process that it runs
' in. xdotool answers its dialogs on the test's display.
Public Class LicenceTests
    ''' <summary>
    ''' The output is read to the end before WaitForExit. Otherwise a child that fills the output
    ''' pipe would block, and so would the wait. The arguments are joined with spaces into a single
    ''' command line.
    ''' </summary>
    Private Shared Function Run(program As String, ParamArray args As String()) As String
        Using child As Process = Process.Start(New ProcessStartInfo(program, String.Join(" ", args)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output As String = child.StandardOutput.ReadToEnd()
            child.WaitForExit()
            Return output
        End Using
    End Function

    ' Waits for the program's window with this caption, and gives its id.
    Private Shared Function WaitForWindow(caption As String) As String
        Dim stopAt As DateTime = DateTime.Now.AddSeconds(20)
        Do
            ' xdotool lists matching window ids one per line. Any window whose title contains
            ' MalBlocker is a candidate, and only an exact title match is returned. The search
            ' repeats every 200 ms for up to 20 seconds.
            For Each id As String In Run("xdotool", "search", "--name", "MalBlocker").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If Run("xdotool", "getwindowname", id).Trim() = caption Then Return id
            Next
            Threading.Thread.Sleep(200)
        Loop Until DateTime.Now > stopAt
        Throw New TimeoutException(caption)
    End Function

    <Fact>
    Public Sub NoKeyOrAWrongKeyEndsTheProgramBeforeTheSettingsLoad()
        ' This random directory is never created by the test. If it still doesn't exist at the
        ' end, the program wrote no settings.
        Dim configHome As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim start As New ProcessStartInfo("mono", """" & GetType(Form1).Assembly.Location & """") With {.UseShellExecute = False}
        start.EnvironmentVariables("XDG_CONFIG_HOME") = configHome
        ' The first round only presses Return at the prompt. The second types a non-empty key and
        ' must then dismiss a failure notice. In both rounds the process has to exit by itself
        ' within 20 seconds.
        For Each key As String In {"", "QUJDRA=="}
            Using program As Process = Process.Start(start)
                Try
                    Run("xdotool", "windowfocus", "--sync", WaitForWindow("MalBlocker アクティベーションコード のお知らせ"), "key", "Return")
                    Dim keyPrompt As String = WaitForWindow("MalBlocker ライセンスキー の入力")
                    If key <> "" Then Run("xdotool", "windowfocus", "--sync", keyPrompt, "type", key)
                    Run("xdotool", "windowfocus", "--sync", keyPrompt, "key", "Return")
                    If key <> "" Then Run("xdotool", "windowfocus", "--sync", WaitForWindow("MalBlocker アクティベーション失敗"), "key", "Return")
                    Assert.True(program.WaitForExit(20000))
                Finally
                    ' The program is killed if it is still running, so a failed assertion doesn't
                    ' leave it open for the next round.
                    If Not program.HasExited Then program.Kill()
                End Try
            End Using
        Next
        Assert.False(Directory.Exists(configHome))
    End Sub
End Class
