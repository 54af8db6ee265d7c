''' <summary>
''' A settings window that shows the module-level options in its controls and writes them back. Load
''' copies Option1 and Option4 into the two text boxes, five Booleans into the check boxes, and
''' Option301 to Option330 into the checked list. Button1 copies every control back into the same
''' options and then calls SaveSettings. The options must already hold values when the form opens,
''' and Option1 and Option4 need at least nine elements each.
''' </summary>
Public Class Form1
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A second start looks for the settings window by this caption.
        Me.Text = title & " " & ver & " 設定"
        ' Each array element becomes one line of the box, and that includes empty elements.
        TextBox1.Lines = Option1
        TextBox2.Lines = Option4
        CheckBox1.Checked = Option21
        CheckBox2.Checked = Option211
        CheckBox3.Checked = Option22
        CheckBox4.Checked = Option23
        CheckBox5.Checked = Option51
        ' List index i goes with Option(301 + i). The designer's item order fixes which setting
        ' each row means. The list needs at least 30 items, or SetItemChecked throws.
        CheckedListBox1.SetItemChecked(0, Option301)
        CheckedListBox1.SetItemChecked(1, Option302)
        CheckedListBox1.SetItemChecked(2, Option303)
        CheckedListBox1.SetItemChecked(3, Option304)
        CheckedListBox1.SetItemChecked(4, Option305)
        CheckedListBox1.SetItemChecked(5, Option306)
        CheckedListBox1.SetItemChecked(6, Option307)
        CheckedListBox1.SetItemChecked(7, Option308)
        CheckedListBox1.SetItemChecked(8, Option309)
        CheckedListBox1.SetItemChecked(9, Option310)
        CheckedListBox1.SetItemChecked(10, Option311)
        CheckedListBox1.SetItemChecked(11, Option312)
        CheckedListBox1.SetItemChecked(12, Option313)
        CheckedListBox1.SetItemChecked(13, Option314)
        CheckedListBox1.SetItemChecked(14, Option315)
        CheckedListBox1.SetItemChecked(15, Option316)
        CheckedListBox1.SetItemChecked(16, Option317)
        CheckedListBox1.SetItemChecked(17, Option318)
        CheckedListBox1.SetItemChecked(18, Option319)
        CheckedListBox1.SetItemChecked(19, Option320)
        CheckedListBox1.SetItemChecked(20, Option321)
        CheckedListBox1.SetItemChecked(21, Option322)
        CheckedListBox1.SetItemChecked(22, Option323)
        CheckedListBox1.SetItemChecked(23, Option324)
        CheckedListBox1.SetItemChecked(24, Option325)
        CheckedListBox1.SetItemChecked(25, Option326)
        CheckedListBox1.SetItemChecked(26, Option327)
        CheckedListBox1.SetItemChecked(27, Option328)
        CheckedListBox1.SetItemChecked(28, Option329)
        CheckedListBox1.SetItemChecked(29, Option330)
    End Sub
    '保存: the controls' values go back into the settings and into the per-user config.ini.
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim lines1 As String() = TextBox1.Lines
        Dim lines4 As String() = TextBox2.Lines
        ' Each box keeps exactly nine lines. Lines after the ninth are dropped, and missing lines
        ' become "". For example, the single line "E:\work" in TextBox2 gives Option4(0) =
        ' "E:\work" and Option4(1) to Option4(8) = "".
        For i As Integer = 0 To 8
            Option1(i) = If(i < lines1.Length, lines1(i), "")
            Option4(i) = If(i < lines4.Length, lines4(i), "")
        Next
        Option21 = CheckBox1.Checked
        Option211 = CheckBox2.Checked
        Option22 = CheckBox3.Checked
        Option23 = CheckBox4.Checked
        Option51 = CheckBox5.Checked
        ' This is the same index-to-option mapping as in Load, in the other direction. Reordering
        ' the list items would swap settings here and in Load together.
        Option301 = CheckedListBox1.GetItemChecked(0)
        Option302 = CheckedListBox1.GetItemChecked(1)
        Option303 = CheckedListBox1.GetItemChecked(2)
        Option304 = CheckedListBox1.GetItemChecked(3)
        Option305 = CheckedListBox1.GetItemChecked(4)
        Option306 = CheckedListBox1.GetItemChecked(5)
        Option307 = CheckedListBox1.GetItemChecked(6)
        Option308 = CheckedListBox1.GetItemChecked(7)
        Option309 = CheckedListBox1.GetItemChecked(8)
        Option310 = CheckedListBox1.GetItemChecked(9)
        Option311 = CheckedListBox1.GetItemChecked(10)
        Option312 = CheckedListBox1.GetItemChecked(11)
        Option313 = CheckedListBox1.GetItemChecked(12)
        Option314 = CheckedListBox1.GetItemChecked(13)
        Option315 = CheckedListBox1.GetItemChecked(14)
        Option316 = CheckedListBox1.GetItemChecked(15)
        Option317 = CheckedListBox1.GetItemChecked(16)
        Option318 = CheckedListBox1.GetItemChecked(17)
        Option319 = CheckedListBox1.GetItemChecked(18)
        Option320 = CheckedListBox1.GetItemChecked(19)
        Option321 = CheckedListBox1.GetItemChecked(20)
        Option322 = CheckedListBox1.GetItemChecked(21)
        Option323 = CheckedListBox1.GetItemChecked(22)
        Option324 = CheckedListBox1.GetItemChecked(23)
        Option325 = CheckedListBox1.GetItemChecked(24)
        Option326 = CheckedListBox1.GetItemChecked(25)
        Option327 = CheckedListBox1.GetItemChecked(26)
        Option328 = CheckedListBox1.GetItemChecked(27)
        Option329 = CheckedListBox1.GetItemChecked(28)
        Option330 = CheckedListBox1.GetItemChecked(29)
        ' This runs only after every option has been taken from the form, so the saved file
        ' matches what is on screen. The window stays open after saving.
        SaveSettings()
    End Sub
End Class
