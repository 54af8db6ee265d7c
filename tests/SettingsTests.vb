' Loading and saving the settings as Main and Form1 do. The per-user config.ini goes to a
' temporary XDG_CONFIG_HOME, which is ApplicationData under Mono.
Public Class SettingsTests
    Implements IDisposable

    ''' <summary>
    ''' The constructor and Dispose run around each test, so every test gets its own directory, and
    ''' the variable is put back afterwards.
    ''' </summary>
    Private ReadOnly savedConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    Private ReadOnly configHome As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly userFile As String = Path.Combine(configHome, "Selrezo", "MalBlocker", "config.ini")
    Private ReadOnly sharedFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Selrezo", "MalBlocker", "config.ini")

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(userFile))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", configHome)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", savedConfigHome)
        Directory.Delete(configHome, True)
    End Sub

    ' The lines of a config.ini, in the order that LoadSettings reads them.
    Private Shared Function ConfigLines(first As String, lastLine As String) As String()
        ' The layout is 9 path lines, 33 Booleans, 9 path lines, one Boolean, and an optional last
        ' line, which makes 52 or 53 lines.
        Dim lines As New List(Of String) From {first}
        lines.AddRange(Enumerable.Repeat("", 8))
        lines.AddRange(Enumerable.Repeat("False", 33))
        lines.AddRange(Enumerable.Repeat("", 9))
        lines.Add("False")
        If lastLine IsNot Nothing Then lines.Add(lastLine)
        Return lines.ToArray()
    End Function

    ' Answers the question that a damaged per-user file raises.
    Private Shared Function LoadAnswering(answer As DialogResult) As Boolean
        ' LoadSettings shows its question modally, so the message loop keeps running. Each tick
        ' then answers every open form titled Module1.title by setting DialogResult, which closes
        ' it.
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Text = Module1.title).ToList()
                                           dialog.DialogResult = answer
                                       Next
                                   End Sub
            timer.Start()
            Return Module1.LoadSettings()
        End Using
    End Function

    <Fact>
    Public Sub DefaultsShowInForm1_AndWhatItSavesIsLoadedNextTime()
        ' With no shared file, LoadSettings falls back to built-in defaults and creates the
        ' per-user file.
        Assert.False(File.Exists(sharedFile))
        Assert.True(Module1.LoadSettings())
        Assert.True(File.Exists(userFile))
        Using form As New Form1()
            form.Show()
            Assert.Equal("Selrezo MalBlocker v1.1.4 設定", form.Text)
            Assert.Equal({"C:\", "D:\"}, form.TextBox1.Lines.Take(2))
            Assert.True(form.CheckBox1.Checked)
            Assert.False(form.CheckBox2.Checked)
            ' By default every one of the 30 list items is checked.
            Assert.Equal(30, form.CheckedListBox1.CheckedItems.Count)
            form.TextBox2.Text = "E:\work"
            form.CheckBox2.Checked = True
            form.CheckedListBox1.SetItemChecked(29, False)
            form.Button1.PerformClick()
        End Using
        ' These in-memory values are changed on purpose, so the checks below prove the values came
        ' back from the saved file.
        Module1.Option4(0) = ""
        Module1.Option211 = False
        Module1.Option330 = True
        Assert.True(Module1.LoadSettings())
        Assert.Equal("C:\", Module1.Option1(0))
        Assert.Equal("E:\work", Module1.Option4(0))
        Assert.Equal("", Module1.Option4(8))
        Assert.True(Module1.Option211)
        Assert.False(Module1.Option330)
        ' Only row 29 was unchecked, so its neighbour Option329 is unaffected.
        Assert.True(Module1.Option329)
    End Sub

    <Fact>
    Public Sub LastLineIsOptional_AndANewUserStartsFromTheSharedFile()
        ' This 52-line file has no last line. Option211 still drops from True to False, so a
        ' missing last line reads as False.
        File.WriteAllLines(userFile, ConfigLines("F:\", Nothing))
        Module1.Option211 = True
        Assert.True(Module1.LoadSettings())
        Assert.Equal("F:\", Module1.Option1(0))
        Assert.False(Module1.Option211)
        Assert.False(Module1.Option21)

        Assert.False(File.Exists(sharedFile))
        File.Delete(userFile)
        Dim sharedRoot As String = Path.GetDirectoryName(Path.GetDirectoryName(sharedFile))
        ' The test remembers whether it created the shared root, so cleanup removes only what it
        ' made. The shared file is deleted in Finally so it cannot leak into other tests.
        Dim madeRoot As Boolean = Not Directory.Exists(sharedRoot)
        Directory.CreateDirectory(Path.GetDirectoryName(sharedFile))
        File.WriteAllLines(sharedFile, ConfigLines("G:\", "True"))
        Try
            Assert.True(Module1.LoadSettings())
        Finally
            File.Delete(sharedFile)
            If madeRoot Then Directory.Delete(sharedRoot, True)
        End Try
        Assert.Equal("G:\", Module1.Option1(0))
        Assert.True(Module1.Option211)
        ' A new user's file is the shared file copied line for line.
        Assert.Equal(ConfigLines("G:\", "True"), File.ReadAllLines(userFile))
    End Sub

    <Fact>
    Public Sub DamagedFileIsKeptWhenTheResetIsDeclined_AndResetWhenAccepted()
        ' The eleventh line, "maybe", falls in the Boolean block. Declining the reset makes
        ' LoadSettings return False and leaves the file as it was.
        Dim damaged As String() = ConfigLines("F:\", Nothing).Take(10).Concat({"maybe"}).ToArray()
        File.WriteAllLines(userFile, damaged)
        Assert.False(LoadAnswering(DialogResult.No))
        Assert.Equal(damaged, File.ReadAllLines(userFile))

        ' Accepting the reset restores the defaults and rewrites the file in full, with 53 lines.
        Assert.True(LoadAnswering(DialogResult.Yes))
        Assert.Equal("C:\", Module1.Option1(0))
        Assert.True(Module1.Option21)
        Assert.Equal(53, File.ReadAllLines(userFile).Length)
    End Sub
End Class
