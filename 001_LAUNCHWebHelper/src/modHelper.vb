Imports System.IO

Module modHelper

    ''' <summary>
    ''' Set to True when GetCmd finds no command file or a firewall configuration command, in both
    ''' cases after the main window has been told to disable its active mode.
    ''' </summary>
    Public g_bConfigOnly As Boolean
    ''' <summary>
    ''' Holds only a file name (the command file's FilePrefix value plus ".txt"), and every use
    ''' prefixes it with APP_DATA_FOLDER, so GetCmd must set it before UpdateDocument runs.
    ''' </summary>
    Public g_strDocumentFile As String
    ''' <summary>
    ''' Number of consecutive FileN keys that UpdateDocument("init") found under [LAUNCH], including
    ''' entries whose files no longer exist; "launch" uses it to know how many old keys to blank.
    ''' </summary>
    Public g_intFileCount As Integer

    Public Sub StartLWSender(ByVal inArg As String)

        Dim hwndSender As IntPtr

        ' A null class name makes the window lookup match on the title alone, so any top-level
        ' window with this exact caption counts as the sender already running.
        hwndSender = FindWindow(vbNullString, "LAUNCH! Web Sender")

        If hwndSender.Equals(IntPtr.Zero) Then

            Try

                ' The argument string is passed through unchanged, and the executable is expected
                ' beside this program's own executable.
                Process.Start(System.IO.Path.Combine(Application.StartupPath, "LAUNCH! Web Sender.exe"), inArg)

            Catch ex As Exception

                ' A failed start is both logged with the full path and shown to the user, and
                ' nothing is retried.
                WriteLog(LOG_FILE, System.IO.Path.Combine(Application.StartupPath, "LAUNCH! Web Sender.exe") & ": " & ex.Message)
                MessageBox.Show("LAUNCH! Web Sender.exe" & vbCrLf & ex.Message, MY_HELPER_APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub

            Finally

            End Try

        Else

            WriteLog(LOG_FILE, My.Resources.IDS_SENDERRUNNING)

        End If

    End Sub

    Public Sub RegisterHelper(ByVal inRegisterURL As String)

        Dim hshBrowsers As New Hashtable
        Dim arrExes As New ArrayList
        Dim strBrowserName As String
        Dim enum1 As System.Collections.IEnumerator
        Dim idenum1 As System.Collections.IDictionaryEnumerator
        Dim ans1 As Integer
        Dim strAppPath As String
        Dim bFoundNetscape As Boolean

        On Error Resume Next

        ' An empty name only triggers a warning; the method goes on, and the InStr test below then
        ' compares each path against an empty file name.
        strBrowserName = GetBrowserName()
        If strBrowserName = "" Then
            MessageBox.Show(My.Resources.IDS_NO_DEFAULT_BROWSER, MY_HELPER_APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' A Yes here registers every installed browser found without further prompts, while a No
        ' makes each one other than the default browser ask separately.
        ans1 = MessageBox.Show(My.Resources.IDS_REGISTER_ALL_PROMPT, MY_HELPER_APP_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        'build possibles
        hshBrowsers.Add("iexplore.exe", "Internet Explorer")
        ' Several executables map to the same display name so that whichever variant is installed
        ' can be found, while bFoundNetscape keeps that family from being registered twice.
        hshBrowsers.Add("netscape.exe", "Netscape")
        hshBrowsers.Add("netscp.exe", "Netscape")
        hshBrowsers.Add("netscp6.exe", "Netscape")
        hshBrowsers.Add("firefox.exe", "Firefox")
        hshBrowsers.Add("mozilla.exe", "Mozilla")
        hshBrowsers.Add("opera.exe", "Opera")

        bFoundNetscape = False

        'loop through possibles and always add first Netscape variant
        idenum1 = hshBrowsers.GetEnumerator
        ' A Hashtable enumerates in hash order, not in the order of the Add calls, so which
        ' variant counts as first is set by that order.
        While idenum1.MoveNext()
            If idenum1.Value.ToString = "Netscape" And bFoundNetscape = True Then
                Continue While
            Else
                ' Only browsers with an App Paths entry are considered, and a variant that isn't
                ' installed doesn't set the found flag, so a later variant of the same family can
                ' still be used.
                strAppPath = GetExePath(idenum1.Key.ToString)
                If strAppPath <> "" Then
                    If idenum1.Value.ToString = "Netscape" Then bFoundNetscape = True
                    ' InStr returning 0 means this executable's path does not contain the default
                    ' browser's file name, so only browsers other than the default can be skipped
                    ' by the user.
                    If InStr(1, GetExePath(idenum1.Key.ToString), System.IO.Path.GetFileName(strBrowserName), CompareMethod.Text) = 0 Then
                        If ans1 = Windows.Forms.DialogResult.No Then
                            If MessageBox.Show(String.Format(My.Resources.IDS_BROWSERFOUND, idenum1.Value.ToString), MY_HELPER_APP_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                WriteLog(LOG_FILE, "User skipped '" & idenum1.Value.ToString & "' registration")
                                Continue While
                            End If
                        End If
                    End If
                    ' The path read from the registry is queued, not started, so all prompts
                    ' finish before any browser is launched.
                    arrExes.Add(strAppPath)
                End If
            End If
        End While

        enum1 = arrExes.GetEnumerator

        While enum1.MoveNext
            ' Under On Error Resume Next, clearing Err before each start is what lets the check
            ' below tell whether this particular launch failed.
            Err.Clear()
            ' Each browser is started with the registration address as its only argument, so the
            ' address has to be a single argument with no spaces.
            Process.Start(enum1.Current, inRegisterURL)
            If Err.Number = 0 Then WriteLog(LOG_FILE, "Registered " & enum1.Current)
            ' Letting the message loop run between starts keeps the window responsive while
            ' several browsers open.
            Application.DoEvents()
        End While

    End Sub

    ''' <summary>
    ''' The untyped parameter is concatenated into the key path, so it must be a bare executable
    ''' name such as "opera.exe".
    ''' </summary>
    Public Function GetExePath(ByVal strAppName) As String
        Dim RetVal As String
        Dim key As Microsoft.Win32.RegistryKey
        RetVal = ""

        ' The key is opened read-only under App Paths in HKLM, and a missing key gives Nothing,
        ' which leaves the result as "".
        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\" & strAppName, False)

        If Not key Is Nothing Then
            ' Reads the key's default value, with "" as the fallback when that value is absent.
            RetVal = key.GetValue("", "")
            key.Close()
        End If
        GetExePath = RetVal
    End Function

    Public Sub GetCmd(ByVal inCmdFile As String)

        Dim bLaunch, bFall As Boolean
        Dim strData As String
        Dim iniCmd As ClassIniFile
        Dim lic As ClassLicensing
        Dim strTmp As String
        Dim strPrefix As String
        Dim iniHelper As ClassIniFile
        Dim intPos As Integer

        iniHelper = New ClassIniFile(INI_FILE)

        On Error Resume Next

        lic = New ClassLicensing(MainWindow.g_TransferMode)

        If inCmdFile <> "" Then
            ' Strips one pair of enclosing double quotes, e.g. a quoted path of length 12 becomes
            ' its inner 10 characters; a value quoted on one side only is kept as it is.
            If Left(inCmdFile, 1) = Chr(34) And Right(inCmdFile, 1) = Chr(34) Then
                inCmdFile = Mid(inCmdFile, 2, Len(inCmdFile) - 2)
            End If
        End If

        If inCmdFile = "" Then
            WriteLog(LOG_FILE, My.Resources.IDS_CONFIGMODE)
            g_bConfigOnly = True
            MainWindow.DisableActiveMode()
            Exit Sub
        End If

        ' An argument that is not an existing file is treated as a switch line instead.
        If Not File.Exists(inCmdFile) Then


            ' "-rurl" has to be tested before "-url", since "-rurl" contains "-url" and would
            ' otherwise be handled as a plain open request.
            If InStr(1, inCmdFile, "-rurl", CompareMethod.Text) <> 0 Then

                ' Registration happens only while the flag is "N", "0" or empty, so it runs once
                ' per helper INI.
                strData = iniHelper.GetString("Helper Info", "RegisterSuccess", "N")

                'following line checks to see if we have already registered
                If UCase(strData) = "N" Or strData = "0" Or strData = "" Then

                    intPos = InStr(1, inCmdFile, "-rurl", CompareMethod.Text)
                    strTmp = Mid(inCmdFile, InStr(intPos, inCmdFile, " ", CompareMethod.Text) + 1)
                    If strTmp <> "" Then

                        If IsWebAddress(strTmp) Then
                            RegisterHelper(New Uri(strTmp.Trim()).AbsoluteUri)
                        Else
                            WriteLog(LOG_FILE, "Not a web address: " & strTmp)
                        End If

                    End If

                    ' The flag is written even when the address was rejected, so a bad first
                    ' attempt still blocks later ones.
                    iniHelper.WriteString("Helper Info", "RegisterSuccess", "Y")

                End If


                MainWindow.Close()

                Exit Sub

            ElseIf InStr(1, inCmdFile, "-url", CompareMethod.Text) <> 0 Then

                intPos = InStr(1, inCmdFile, "-url", CompareMethod.Text)
                ' Parses the address the same way as the -rurl branch, and the address must pass
                ' IsWebAddress before the shell opens it.
                strTmp = Mid(inCmdFile, InStr(intPos, inCmdFile, " ", CompareMethod.Text) + 1)
                If strTmp <> "" Then

                    If IsWebAddress(strTmp) Then
                        Process.Start(strTmp)
                    Else
                        WriteLog(LOG_FILE, "Not a web address: " & strTmp)
                    End If

                End If


                MainWindow.Close()

                Exit Sub

            Else

                WriteLog(LOG_FILE, My.Resources.IDS_NOCMDFILE)
                MessageBox.Show(My.Resources.IDS_NOCMDFILE, MY_HELPER_APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            End If
        End If

        iniCmd = New ClassIniFile(inCmdFile)

        ' Command1 is matched by substring and case-insensitively against the command names, so
        ' the order of the branches below decides which command wins when one name contains
        ' another.
        strData = iniCmd.GetString("LAUNCH", "Command1", "")

        If InStr(1, strData, My.Resources.CMD_CheckVersion, CompareMethod.Text) <> 0 Then

            Dim frm As New AboutHelper
            frm.ShowDialog()

            MainWindow.Close()
            Exit Sub

        ElseIf InStr(1, strData, My.Resources.CMD_RegisterURL, CompareMethod.Text) <> 0 Then

            strTmp = iniCmd.GetString("LAUNCH", "OpenURL", "")
            If strTmp <> "" Then

                ' The browsers get only a web address, escaped so that it stays one argument.
                If IsWebAddress(strTmp) Then
                    RegisterHelper(New Uri(strTmp.Trim()).AbsoluteUri)
                Else
                    WriteLog(LOG_FILE, "Not a web address: " & strTmp)
                End If

            End If

            MainWindow.Close()
            Exit Sub

        ElseIf InStr(1, strData, My.Resources.CMD_OpenURL, CompareMethod.Text) <> 0 Then

            strTmp = iniCmd.GetString("LAUNCH", "OpenURL", "")
            If strTmp <> "" Then

                If IsWebAddress(strTmp) Then
                    Process.Start(strTmp)
                Else
                    WriteLog(LOG_FILE, "Not a web address: " & strTmp)
                End If

            End If

            MainWindow.Close()
            Exit Sub

        ElseIf InStr(1, strData, My.Resources.CMD_Send, CompareMethod.Text) = 0 Then

            If InStr(1, strData, My.Resources.CMD_FirewallConf, CompareMethod.Text) <> 0 Then

                g_bConfigOnly = True

                'make sure all commands are deactivated
                MainWindow.DisableActiveMode()

                'need to set explicitly
                MainWindow.m_strDoCmd = My.Resources.CMD_FirewallConf

                Exit Sub

            ElseIf InStr(1, strData, My.Resources.CMD_ReSend, CompareMethod.Text) <> 0 Then

                MainWindow.m_strDoCmd = My.Resources.CMD_ReSend

                Exit Sub

            ElseIf InStr(1, strData, My.Resources.CMD_Test, CompareMethod.Text) <> 0 Then

                MainWindow.m_strDoCmd = My.Resources.CMD_Test

                Exit Sub

            ElseIf InStr(1, strData, My.Resources.CMD_SetFTP, CompareMethod.Text) <> 0 Then

                MainWindow.m_strDoCmd = My.Resources.CMD_SetFTP

                Exit Sub

            ElseIf InStr(1, strData, My.Resources.CMD_SetHTTP, CompareMethod.Text) <> 0 Then

                MainWindow.m_strDoCmd = My.Resources.CMD_SetHTTP

                Exit Sub

            End If
        End If

        ' Without a FilePrefix there is no document name, so nothing is copied or checked and only
        ' a log entry is left.
        strPrefix = iniCmd.GetString("LAUNCH", "FilePrefix", "")
        If strPrefix = "" Then
            WriteLog(LOG_FILE, "Using " & inCmdFile & ":" & vbCrLf & inCmdFile & " [LAUNCH] FilePrefix = ''" & vbCrLf & "Exiting")
            Exit Sub
        Else
            g_strDocumentFile = strPrefix & ".txt"
        End If

        ' The comparison is case-insensitive so that a command file that already is the document
        ' in the data folder is not copied onto itself.
        If UCase(inCmdFile) <> UCase(APP_DATA_FOLDER & g_strDocumentFile) Then
            Err.Clear()
            FileCopy(inCmdFile, APP_DATA_FOLDER & g_strDocumentFile)
            ' A job that can't be copied into the data folder is neither checked nor listed.
            If Err.Number <> 0 Then
                strTmp = inCmdFile & vbCrLf & Err.Description
                WriteLog(LOG_FILE, "GetCmd()  " & Err.Description & " (" & Err.Number.ToString & ")")
                MessageBox.Show(strTmp, MY_HELPER_APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                MainWindow.Close()
                Exit Sub
            End If
        End If

        'verify license
        If Not lic.VerifyLicense((APP_DATA_FOLDER & g_strDocumentFile), bLaunch, bFall, False) Then
            MessageBox.Show(My.Resources.IDS_BADLICENSE, MY_HELPER_APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            MainWindow.Close()
            Exit Sub
        End If

        'verify expiration
        If Not lic.VerifyExpiration((APP_DATA_FOLDER & g_strDocumentFile), False) Then
            MessageBox.Show(My.Resources.IDS_LICENSEEXPIRED, MY_HELPER_APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            MainWindow.Close()
            Exit Sub
        End If

        ' The document is loaded into the launch pad only after both checks pass.
        UpdateDocument("init")

        If InStr(1, strData, My.Resources.CMD_Send, CompareMethod.Text) <> 0 Then
            ' A send request is handed to the main window as a resend command.
            MainWindow.m_strDoCmd = My.Resources.CMD_ReSend
        End If

        On Error GoTo 0
        Exit Sub

ErrHandler:
        WriteLog(LOG_FILE, "GetCmd()  " & Err.Description & " (" & Err.Number.ToString & ")" & vbCrLf)
        Resume Next

    End Sub

    Private Function IsWebAddress(ByVal inUrl As String) As Boolean
        Dim target As Uri = Nothing
        If Not Uri.TryCreate(inUrl.Trim(), UriKind.Absolute, target) Then Return False
        Return target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps
    End Function

    Public Sub UpdateDocument(ByVal sCmd As String)

        Dim iniNP As ClassIniFile = Nothing
        Dim s As String
        Dim i As Integer

        On Error GoTo ErrHandler
        ' The path is built from g_strDocumentFile, so GetCmd must already have set the document
        ' name.
        iniNP = New ClassIniFile(APP_DATA_FOLDER & g_strDocumentFile)

        Select Case sCmd
            'count files already in document
            Case "init"
                g_intFileCount = 0
                Do
                    ' Keys are read as File1, File2 and so on, and the first empty one ends the
                    ' count, so a gap hides every entry after it.
                    s = iniNP.GetString("LAUNCH", "File" & g_intFileCount + 1, "")
                    If s = "" Then Exit Do
                    ' The count includes entries whose files are missing, which keeps "launch"
                    ' blanking every key that existed.
                    g_intFileCount = g_intFileCount + 1
                    If File.Exists(s) Then
                        MainWindow.AddItemToLaunchPad(s)
                    Else
                        WriteLog(LOG_FILE, String.Format(My.Resources.IDS_MISSINGFILE, s))
                    End If
                Loop
            ' The old FileN keys are blanked first so that a shorter list leaves no stale entries,
            ' e.g. three stored files and two list items leave File3 blank.
            Case "launch"
                'save settings at launch
                For i = 1 To g_intFileCount
                    'erase contents
                    iniNP.WriteString("LAUNCH", "File" & i, Nothing)
                    iniNP.WriteString("SPECS", "File" & i, Nothing)
                Next
                ' The list view is indexed from 0 while the keys start at 1, and both sections get
                ' the same list in display order.
                For i = 1 To MainWindow.lvLaunchPad.Items.Count
                    s = MainWindow.lvLaunchPad.Items(i - 1).Text
                    iniNP.WriteString("LAUNCH", "File" & i, s)
                    iniNP.WriteString("SPECS", "File" & i, s)
                Next

                'now add our version
                iniNP.WriteString("LAUNCH", "SenderVersion", My.Application.Info.Version.ToString)
            Case Else

        End Select

        On Error GoTo 0

        Exit Sub

ErrHandler:
        ' Logging followed by Resume Next means one failed INI read or write does not stop the
        ' rest of the update.
        WriteLog(LOG_FILE, ErrorToString(Err.Number))
        Resume Next

    End Sub

End Module
