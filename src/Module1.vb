''' <summary>
''' Starts the program as a single instance, requires a license tied to this machine before the main
''' form opens, and keeps the settings in shared fields stored one value per line in a text file.
''' Main first tries to take a named mutex. If another process already holds it, Main brings that
''' instance's settings window forward and quits. Otherwise it builds a hardware fingerprint from
''' the processor identifier and up to two MAC addresses, and it continues only if a stored or newly
''' entered key is an RSA signature over that fingerprint. LoadSettings fills the shared fields from
''' the per-user file, the machine-wide file or fixed defaults, and SaveSettings writes them back in
''' the same fixed order, so the two must change together. Every file access uses VB file number 1,
''' so each routine must close it before another one opens it.
''' </summary>
Module Module1
    ''' <summary>
    ''' ANSI FindWindow; passing Nothing as the class name matches a window of any class, so only
    ''' the exact caption decides the match.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Private Declare Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    Private Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    ''' <summary>
    ''' Nine string slots with indices 0 to 8, stored as the first nine lines of config.ini; the
    ''' defaults put drive roots in slots 0 and 1 and leave the rest empty.
    ''' </summary>
    Friend Option1(8) As String
    Friend Option21 As Boolean
    ''' <summary>
    ''' Although declared here, this flag is stored as the very last line, after Option51, and is
    ''' read as False when that line is absent or invalid, so older files without it still load.
    ''' </summary>
    Friend Option211 As Boolean
    Friend Option22 As Boolean
    Friend Option23 As Boolean
    ''' <summary>
    ''' Option301 to Option330 are thirty flags stored on consecutive lines in numeric order,
    ''' directly after Option21, Option22 and Option23.
    ''' </summary>
    Friend Option301 As Boolean
    Friend Option302 As Boolean
    Friend Option303 As Boolean
    Friend Option304 As Boolean
    Friend Option305 As Boolean
    Friend Option306 As Boolean
    Friend Option307 As Boolean
    Friend Option308 As Boolean
    Friend Option309 As Boolean
    Friend Option310 As Boolean
    Friend Option311 As Boolean
    Friend Option312 As Boolean
    Friend Option313 As Boolean
    Friend Option314 As Boolean
    Friend Option315 As Boolean
    Friend Option316 As Boolean
    Friend Option317 As Boolean
    Friend Option318 As Boolean
    Friend Option319 As Boolean
    Friend Option320 As Boolean
    Friend Option321 As Boolean
    Friend Option322 As Boolean
    Friend Option323 As Boolean
    Friend Option324 As Boolean
    Friend Option325 As Boolean
    Friend Option326 As Boolean
    Friend Option327 As Boolean
    Friend Option328 As Boolean
    Friend Option329 As Boolean
    Friend Option330 As Boolean
    ''' <summary>
    ''' Nine more string slots, stored right after Option330; all default to empty.
    ''' </summary>
    Friend Option4(8) As String
    Friend Option51 As Boolean
    ''' <summary>
    ''' Joined with title, a space and a fixed suffix, this forms the exact caption a second
    ''' instance searches for.
    ''' </summary>
    Friend ver As String = "v1.1.4"
    Friend title As String = "Selrezo MalBlocker"
    Public Sub Main()
        Application.EnableVisualStyles()
        ' initiallyOwned is False, so this process gets ownership only from the WaitOne call
        ' below.
        Dim Mutx As New System.Threading.Mutex(False, "MalBlocker")
        ' A zero timeout makes WaitOne return at once; False means another process already owns
        ' the mutex.
        If Mutx.WaitOne(0, False) = False Then
            Dim settingsWindow As IntPtr = FindWindow(vbNullString, title & " " & ver & " 設定")
            ' 8 shows the window without activating it and 9 restores it if minimized;
            ' SetForegroundWindow then brings it to the front.
            ShowWindow(settingsWindow, 8)
            ShowWindow(settingsWindow, 9)
            SetForegroundWindow(settingsWindow)
            Return
        End If
        ' Reads the identifier of the first processor from the registry; it is part of the
        ' fingerprint, so a change of processor changes the activation code.
        Dim CPUID As String = CStr(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("HARDWARE\DESCRIPTION\System\CentralProcessor\0", False).GetValue("Identifier"))
        Dim MBcQuery As New Management.ObjectQuery("Select MacAddress, IPAddress from Win32_NetworkAdapterConfiguration where IPEnabled=TRUE")
        Dim MBcSearcher As New Management.ManagementObjectSearcher(MBcQuery)
        Dim MBcResult As Management.ManagementObject
        Dim MAC(1) As String
        Dim n As Integer = 0
        ' Only adapters with IP enabled are enumerated, in the order WMI returns them.
        For Each MBcResult In MBcSearcher.Get()
            MAC(n) = MBcResult("MacAddress")
            ' Characters 10 to 17 of the colon form are the last three octets ("DD:EE:FF" in
            ' "AA:BB:CC:DD:EE:FF"); when they are "00:00:00", n does not advance, so the next
            ' adapter overwrites that slot.
            If Mid(MAC(n), 10, 8) <> "00:00:00" Then
                n += 1
            End If
            ' Stopping at two usable addresses keeps n within the two-element MAC array.
            If n > 1 Then Exit For
        Next
        ' With a single usable adapter, both fingerprints come out equal; VB treats Nothing as
        ' equal to "", so this also covers the case of no adapter at all.
        If MAC(1) = "" Then MAC(1) = MAC(0)
        Dim MBcHash As New Security.Cryptography.SHA1Managed()
        ' Each fingerprint is the SHA-1 of the UTF-8 bytes of "0", the processor identifier, one
        ' MAC and "1"; later checks accept a key that verifies against either fingerprint.
        Dim MHash1 As Byte() = MBcHash.ComputeHash(System.Text.Encoding.UTF8.GetBytes("0" & CPUID & MAC(0) & "1"))
        Dim MHash2 As Byte() = MBcHash.ComputeHash(System.Text.Encoding.UTF8.GetBytes("0" & CPUID & MAC(1) & "1"))
        Dim MHashs As Byte() = MBcHash.ComputeHash(MHash1)
        ' The activation code is the Base64 of the 20-byte MHash1 (28 characters) plus the last
        ' decimal digit of the first byte of SHA-1(MHash1); for a byte of 173, CStr gives "173"
        ' and Right takes "3", for 29 characters in all.
        Dim HashStr As String = Convert.ToBase64String(MHash1) & Microsoft.VisualBasic.Right(CStr(MHashs(0)), 1)
        Dim rkey As Byte() = Nothing, pubkeyRSA As New Security.Cryptography.RSACryptoServiceProvider()
        ' Only the public modulus and exponent are loaded, so this object can verify keys but
        ' cannot produce them.
        pubkeyRSA.FromXmlString("<RSAKeyValue><Modulus>2aVd7qEvUrsEzbD9iSV9EMaRZ00ws/xawXqOt3MDHzVdJ3ohw+Yq4fMa2y9Er1Rn1XTrx3wLjTv7DUPz3Yd4AEOeYw/xoUmx26DvQFp+OWKBcGE/n1EpFo6ZclNv71PETKM2ONzNkq6sxCimaWgCBTA/RU/eqx8yLzKERb2ZQ7E=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>")
        ' i counts the stored lines tried and stays 0 when the file cannot be opened; its value in
        ' the outer Catch decides between appending and overwriting.
        Dim i As Integer
        Try
            ' Any failure in this block, including a missing file or folder, jumps to the outer
            ' Catch, which runs interactive activation.
            FileOpen(1, Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Selrezo\MalBlocker\auth.ini", OpenMode.Input)
            i = 0
            ' Checks at most three lines; a line that verifies leaves through Exit Do, and the
            ' file is then closed normally.
            Do
                Dim er As Boolean = False
                Try
                    ' A line that is not valid Base64, or a read past the end, only marks this
                    ' line as bad instead of aborting the loop.
                    rkey = Convert.FromBase64String(LineInput(1))
                Catch
                    er = True
                End Try
                If er = False Then
                    ' VerifyHash checks a PKCS#1 v1.5 signature over the precomputed SHA-1 hash,
                    ' so the key must be the signature of MHash1 or MHash2.
                    If pubkeyRSA.VerifyHash(MHash1, Security.Cryptography.CryptoConfig.MapNameToOID("SHA1"), rkey) Or pubkeyRSA.VerifyHash(MHash2, Security.Cryptography.CryptoConfig.MapNameToOID("SHA1"), rkey) Then Exit Do
                End If
                ' Error 1 raises a runtime error to reach the outer Catch; for example, one bad
                ' line hits EOF with i = 0 and the new key is appended, while three bad lines
                ' reach i = 2 and trigger the overwrite prompt.
                If i = 2 Or EOF(1) Then
                    rkey = Nothing
                    Error 1
                End If
                i += 1
            Loop While i <= 2
            FileClose(1)
        Catch
            Dim kt As String
            Try
                FileClose(1)
            Catch
            End Try
            rkey = Nothing
            ' The code is passed as the default text so the user can copy it; the InputBox's
            ' return value is not used.
            InputBox("ご購入済みの場合は「OK」をクリックして進みます。" & vbNewLine & "ご購入頂く際は、このPC専用のライセンスキーを" & vbNewLine & "生成しますので、以下のコードをお知らせください。" & vbNewLine & vbNewLine & "※このコードはハードウェア構成により変化します。" & vbNewLine & "　 必ず普段の構成でこの画面を表示してください。", "MalBlocker アクティベーションコード のお知らせ", HashStr)
            kt = InputBox("前の画面のアクティベーションコードに対応する、" & vbNewLine & "ご購入頂いたライセンスキーを入力してください。" & vbNewLine & vbNewLine & "未入力、またはキャンセルで終了します。", "MalBlocker ライセンスキー の入力")
            ' Cancel also returns an empty string; End stops the process immediately, so the mutex
            ' is closed first.
            If kt = "" Then
                Mutx.Close()
                End
            End If
            Try
                rkey = Convert.FromBase64String(kt)
                ' A decode error and a key that fails both checks both land in the Catch below.
                If pubkeyRSA.VerifyHash(MHash1, Security.Cryptography.CryptoConfig.MapNameToOID("SHA1"), rkey) = False And pubkeyRSA.VerifyHash(MHash2, Security.Cryptography.CryptoConfig.MapNameToOID("SHA1"), rkey) = False Then Error 1
            Catch
                rkey = Nothing
                Mutx.Close()
                MsgBox("アクティベーションに失敗しました。" & vbNewLine & "ライセンスキーが正しくありません。", MsgBoxStyle.Exclamation, "MalBlocker アクティベーション失敗")
                End
            End Try
            ' i = 2 means three stored keys were tried without a match; only with the user's
            ' consent does Output mode truncate the file, leaving the new key as its only line.
            If i = 2 Then
                If MsgBox("保持できるライセンスキーが最大数に達しています。" & vbNewLine & "全て削除して最初から登録し直しますか。", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "MalBlocker ライセンスキー 保持限界") = MsgBoxResult.No Then
                    Mutx.Close()
                    MsgBox("保持しているライセンスキーが最大数に達しているため、" & vbNewLine & "新しいライセンスキーを登録できませんでした。", MsgBoxStyle.Exclamation, "MalBlocker ライセンスキー 登録失敗")
                    End
                End If
                FileOpen(1, Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Selrezo\MalBlocker\auth.ini", OpenMode.Output)
            Else
                ' Append mode creates a missing file but not a missing folder, so the folder is
                ' created first.
                If IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Selrezo\MalBlocker") = False Then
                    IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Selrezo\MalBlocker")
                End If
                FileOpen(1, Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Selrezo\MalBlocker\auth.ini", OpenMode.Append)
            End If
            ' The key is stored exactly as entered, so the read loop on the next start finds it.
            PrintLine(1, kt)
            FileClose(1)
            MsgBox("アクティベーションが完了しました。" & vbNewLine & "ライセンスキーは大切に保管してください。", MsgBoxStyle.Information, "MalBlocker アクティベーション完了")
        End Try
        ' Runs only after the license check passes; False means the user declined to reset a
        ' damaged per-user file.
        If LoadSettings() = False Then
            Mutx.ReleaseMutex()
            Exit Sub
        End If
        ' Blocks until the main form closes; the mutex stays owned the whole time, so later
        ' launches defer to this instance.
        Application.Run(New Form1)
        Mutx.ReleaseMutex()
    End Sub
    ''' <summary>
    ''' Loads the settings from the per-user config.ini, else the shared one, else the built-in
    ''' defaults. Returns False when the user declines to reset a damaged per-user file.
    ''' </summary>
    Friend Function LoadSettings() As Boolean
        ' The per-user file holds 53 lines in the order SaveSettings writes them; a missing line
        ' or a non-Boolean value throws before FileClose, which is why the Catch closes file 1.
        Try
            FileOpen(1, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Selrezo\MalBlocker\config.ini", OpenMode.Input)
            Option1(0) = LineInput(1)
            Option1(1) = LineInput(1)
            Option1(2) = LineInput(1)
            Option1(3) = LineInput(1)
            Option1(4) = LineInput(1)
            Option1(5) = LineInput(1)
            Option1(6) = LineInput(1)
            Option1(7) = LineInput(1)
            Option1(8) = LineInput(1)
            Option21 = CBool(LineInput(1))
            Option22 = CBool(LineInput(1))
            Option23 = CBool(LineInput(1))
            Option301 = CBool(LineInput(1))
            Option302 = CBool(LineInput(1))
            Option303 = CBool(LineInput(1))
            Option304 = CBool(LineInput(1))
            Option305 = CBool(LineInput(1))
            Option306 = CBool(LineInput(1))
            Option307 = CBool(LineInput(1))
            Option308 = CBool(LineInput(1))
            Option309 = CBool(LineInput(1))
            Option310 = CBool(LineInput(1))
            Option311 = CBool(LineInput(1))
            Option312 = CBool(LineInput(1))
            Option313 = CBool(LineInput(1))
            Option314 = CBool(LineInput(1))
            Option315 = CBool(LineInput(1))
            Option316 = CBool(LineInput(1))
            Option317 = CBool(LineInput(1))
            Option318 = CBool(LineInput(1))
            Option319 = CBool(LineInput(1))
            Option320 = CBool(LineInput(1))
            Option321 = CBool(LineInput(1))
            Option322 = CBool(LineInput(1))
            Option323 = CBool(LineInput(1))
            Option324 = CBool(LineInput(1))
            Option325 = CBool(LineInput(1))
            Option326 = CBool(LineInput(1))
            Option327 = CBool(LineInput(1))
            Option328 = CBool(LineInput(1))
            Option329 = CBool(LineInput(1))
            Option330 = CBool(LineInput(1))
            Option4(0) = LineInput(1)
            Option4(1) = LineInput(1)
            Option4(2) = LineInput(1)
            Option4(3) = LineInput(1)
            Option4(4) = LineInput(1)
            Option4(5) = LineInput(1)
            Option4(6) = LineInput(1)
            Option4(7) = LineInput(1)
            Option4(8) = LineInput(1)
            Option51 = CBool(LineInput(1))
            ' The last value is optional, so a file that ends after Option51 still counts as
            ' valid.
            Try
                Option211 = CBool(LineInput(1))
            Catch
                Option211 = False
            End Try
            FileClose(1)
        Catch
            Try
                FileClose(1)
            Catch
            End Try
            ' rt starts as No, so when the file is missing, the fallback is reached through the
            ' Not Exists test and no question is asked.
            Dim rt As MsgBoxResult = MsgBoxResult.No
            If IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Selrezo\MalBlocker\config.ini") Then
                rt = MsgBox("設定ファイルが正しくありません。" & vbNewLine & "全ての設定を初期化しますか。", MsgBoxStyle.Question + MsgBoxStyle.YesNo, title)
            End If
            ' A damaged existing file that the user chooses not to reset is left untouched, and
            ' Return False stops startup.
            If Not IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Selrezo\MalBlocker\config.ini") Or rt = MsgBoxResult.Yes Then
                Try
                    ' The machine-wide file uses the same layout; fields set before the per-user
                    ' read failed are overwritten here or by the defaults.
                    FileOpen(1, Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Selrezo\MalBlocker\config.ini", OpenMode.Input)
                    Option1(0) = LineInput(1)
                    Option1(1) = LineInput(1)
                    Option1(2) = LineInput(1)
                    Option1(3) = LineInput(1)
                    Option1(4) = LineInput(1)
                    Option1(5) = LineInput(1)
                    Option1(6) = LineInput(1)
                    Option1(7) = LineInput(1)
                    Option1(8) = LineInput(1)
                    Option21 = CBool(LineInput(1))
                    Option22 = CBool(LineInput(1))
                    Option23 = CBool(LineInput(1))
                    Option301 = CBool(LineInput(1))
                    Option302 = CBool(LineInput(1))
                    Option303 = CBool(LineInput(1))
                    Option304 = CBool(LineInput(1))
                    Option305 = CBool(LineInput(1))
                    Option306 = CBool(LineInput(1))
                    Option307 = CBool(LineInput(1))
                    Option308 = CBool(LineInput(1))
                    Option309 = CBool(LineInput(1))
                    Option310 = CBool(LineInput(1))
                    Option311 = CBool(LineInput(1))
                    Option312 = CBool(LineInput(1))
                    Option313 = CBool(LineInput(1))
                    Option314 = CBool(LineInput(1))
                    Option315 = CBool(LineInput(1))
                    Option316 = CBool(LineInput(1))
                    Option317 = CBool(LineInput(1))
                    Option318 = CBool(LineInput(1))
                    Option319 = CBool(LineInput(1))
                    Option320 = CBool(LineInput(1))
                    Option321 = CBool(LineInput(1))
                    Option322 = CBool(LineInput(1))
                    Option323 = CBool(LineInput(1))
                    Option324 = CBool(LineInput(1))
                    Option325 = CBool(LineInput(1))
                    Option326 = CBool(LineInput(1))
                    Option327 = CBool(LineInput(1))
                    Option328 = CBool(LineInput(1))
                    Option329 = CBool(LineInput(1))
                    Option330 = CBool(LineInput(1))
                    Option4(0) = LineInput(1)
                    Option4(1) = LineInput(1)
                    Option4(2) = LineInput(1)
                    Option4(3) = LineInput(1)
                    Option4(4) = LineInput(1)
                    Option4(5) = LineInput(1)
                    Option4(6) = LineInput(1)
                    Option4(7) = LineInput(1)
                    Option4(8) = LineInput(1)
                    Option51 = CBool(LineInput(1))
                    Try
                        Option211 = CBool(LineInput(1))
                    Catch
                        Option211 = False
                    End Try
                    FileClose(1)
                Catch
                    Try
                        FileClose(1)
                    Catch
                    End Try
                    ' The defaults assign every field, so nothing from a partial read survives;
                    ' all flags are True except Option211.
                    Option1(0) = "C:\"
                    Option1(1) = "D:\"
                    Option1(2) = ""
                    Option1(3) = ""
                    Option1(4) = ""
                    Option1(5) = ""
                    Option1(6) = ""
                    Option1(7) = ""
                    Option1(8) = ""
                    Option21 = True
                    Option22 = True
                    Option23 = True
                    Option301 = True
                    Option302 = True
                    Option303 = True
                    Option304 = True
                    Option305 = True
                    Option306 = True
                    Option307 = True
                    Option308 = True
                    Option309 = True
                    Option310 = True
                    Option311 = True
                    Option312 = True
                    Option313 = True
                    Option314 = True
                    Option315 = True
                    Option316 = True
                    Option317 = True
                    Option318 = True
                    Option319 = True
                    Option320 = True
                    Option321 = True
                    Option322 = True
                    Option323 = True
                    Option324 = True
                    Option325 = True
                    Option326 = True
                    Option327 = True
                    Option328 = True
                    Option329 = True
                    Option330 = True
                    Option4(0) = ""
                    Option4(1) = ""
                    Option4(2) = ""
                    Option4(3) = ""
                    Option4(4) = ""
                    Option4(5) = ""
                    Option4(6) = ""
                    Option4(7) = ""
                    Option4(8) = ""
                    Option51 = True
                    Option211 = False
                End Try
                ' Writes the chosen values to the per-user file, replacing any damaged copy, so
                ' the next start reads them directly.
                SaveSettings()
            Else
                Return False
            End If
        End Try
        ' Also returns True after a successful fallback to the machine-wide file or the defaults.
        Return True
    End Function
    ''' <summary>
    ''' Writes the settings to the per-user config.ini.
    ''' </summary>
    Friend Sub SaveSettings()
        ' Output mode cannot create a missing folder, so the folder under the user's application
        ' data is created first.
        If IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Selrezo\MalBlocker") = False Then
            IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Selrezo\MalBlocker")
        End If
        ' Output mode truncates the file; CStr writes Booleans as "True" or "False", which CBool
        ' in LoadSettings reads back.
        FileOpen(1, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Selrezo\MalBlocker\config.ini", OpenMode.Output)
        PrintLine(1, Option1(0))
        PrintLine(1, Option1(1))
        PrintLine(1, Option1(2))
        PrintLine(1, Option1(3))
        PrintLine(1, Option1(4))
        PrintLine(1, Option1(5))
        PrintLine(1, Option1(6))
        PrintLine(1, Option1(7))
        PrintLine(1, Option1(8))
        PrintLine(1, CStr(Option21))
        PrintLine(1, CStr(Option22))
        PrintLine(1, CStr(Option23))
        PrintLine(1, CStr(Option301))
        PrintLine(1, CStr(Option302))
        PrintLine(1, CStr(Option303))
        PrintLine(1, CStr(Option304))
        PrintLine(1, CStr(Option305))
        PrintLine(1, CStr(Option306))
        PrintLine(1, CStr(Option307))
        PrintLine(1, CStr(Option308))
        PrintLine(1, CStr(Option309))
        PrintLine(1, CStr(Option310))
        PrintLine(1, CStr(Option311))
        PrintLine(1, CStr(Option312))
        PrintLine(1, CStr(Option313))
        PrintLine(1, CStr(Option314))
        PrintLine(1, CStr(Option315))
        PrintLine(1, CStr(Option316))
        PrintLine(1, CStr(Option317))
        PrintLine(1, CStr(Option318))
        PrintLine(1, CStr(Option319))
        PrintLine(1, CStr(Option320))
        PrintLine(1, CStr(Option321))
        PrintLine(1, CStr(Option322))
        PrintLine(1, CStr(Option323))
        PrintLine(1, CStr(Option324))
        PrintLine(1, CStr(Option325))
        PrintLine(1, CStr(Option326))
        PrintLine(1, CStr(Option327))
        PrintLine(1, CStr(Option328))
        PrintLine(1, CStr(Option329))
        PrintLine(1, CStr(Option330))
        PrintLine(1, Option4(0))
        PrintLine(1, Option4(1))
        PrintLine(1, Option4(2))
        PrintLine(1, Option4(3))
        PrintLine(1, Option4(4))
        PrintLine(1, Option4(5))
        PrintLine(1, Option4(6))
        PrintLine(1, Option4(7))
        PrintLine(1, Option4(8))
        PrintLine(1, CStr(Option51))
        ' Option211 is written last to match LoadSettings, which treats this final line as
        ' optional.
        PrintLine(1, CStr(Option211))
        FileClose(1)
    End Sub
End Module
