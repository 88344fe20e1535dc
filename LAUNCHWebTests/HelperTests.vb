Imports System.IO
Imports LAUNCH_Web_Helper

''' <summary>
''' The Helper's jobs through its own code: GetCmd, the launch pad, UpdateDocument and Send on the
''' MainWindow default instance, as modHelper calls them.
''' </summary>
<Collection("UI")>
Public Class HelperTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own data folder. Paths are
    ''' built by appending names to it.
    ''' </summary>
    Private m_Folder As String = NewDataFolder()
    ''' <summary>
    ''' Answers the message boxes the Helper shows and records their text for Saw.
    ''' </summary>
    Private m_Watcher As New DialogWatcher

    ''' <summary>
    ''' Shows the default instance, so that MainForm_Load sets the data folder, reads the INI and
    ''' runs GetCmd on the test host's own arguments (no job file: a message the watcher answers).
    ''' </summary>
    Private Function StartHelper() As MainWindow
        ' Shared state: an earlier test may have left configuration-only mode on, and
        ' MainForm_Load would carry it over.
        g_bConfigOnly = False
        ' The project's default instance, the same form modHelper works on through GetCmd and
        ' UpdateDocument.
        Dim w As MainWindow = LAUNCH_Web_Helper.My.MyProject.Forms.MainWindow
        w.Show()
        Return w
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the default instance makes the next test's StartHelper build a new window
        ' instead of reusing this one.
        LAUNCH_Web_Helper.My.MyProject.Forms.MainWindow = Nothing
        m_Watcher.Dispose()
    End Sub

    <Fact>
    Public Sub FirstStart_RegistersAndNoJobFile_IsConfigurationMode()
        ' An unregistered folder makes Load prompt for registration. The watcher answers it, and
        ' RegisterSuccess is then written as "Y".
        m_Folder = NewDataFolder(registered:=False)
        Dim w As MainWindow = StartHelper()
        Assert.True(m_Watcher.Saw(LAUNCH_Web_Helper.My.Resources.IDS_REGISTER_ALL_PROMPT))
        Assert.Equal("Y", New ClassIniFile(INI_FILE).GetString("Helper Info", "RegisterSuccess", ""))

        ' An empty argument means no job file. The Helper goes into configuration mode and
        ' disables the launch pad, Add and Send.
        GetCmd("")
        Assert.True(g_bConfigOnly)
        Assert.Contains(LAUNCH_Web_Helper.My.Resources.IDS_CONFIGMODE, ReadLog(m_Folder))
        Assert.False(w.lvLaunchPad.Enabled)
        Assert.False(w.btnAdd.Enabled)
        Assert.False(w.SendToolStripMenuItem.Enabled)
    End Sub

    <Fact>
    Public Sub MissingJobFile_IsLoggedAndShown()
        StartHelper()
        GetCmd(Path.Combine(m_Folder, "missing.lch"))
        Assert.Contains(LAUNCH_Web_Helper.My.Resources.IDS_NOCMDFILE, ReadLog(m_Folder))
        Assert.True(m_Watcher.Saw(LAUNCH_Web_Helper.My.Resources.IDS_NOCMDFILE))
    End Sub

    <Fact>
    Public Sub WrongLicence_ShowsMessageClosesAndQueuesNothing()
        Dim w As MainWindow = StartHelper()
        ' The job sits outside the data folder and is quoted as a browser would pass it. Its
        ' FilePrefix names the copy GetCmd makes in the data folder.
        Dim job As String = WriteJob(Path.GetTempPath(), "wrong.lch", "Command1=SendJob", "FilePrefix=job1", _
            "LicField1=Company", "Company=ACME", "LicKey=0123456789ABCDEF0123456789ABCDEF", "File1=/etc/hostname")
        ' Another program holds the job's copy in the data folder: the job is neither checked nor listed.
        Using hold As New FileStream(m_Folder & "job1.txt", FileMode.Create, FileAccess.Write, FileShare.None)
            ' FileShare.None keeps the copy from being written, so GetCmd reports the job path and
            ' hides the window before it reaches the licence check.
            GetCmd("""" & job & """")
        End Using
        Assert.True(m_Watcher.Saw(job))
        Assert.False(m_Watcher.Saw(LAUNCH_Web_Helper.My.Resources.IDS_BADLICENSE))
        Assert.False(w.Visible)
        ' With the copy free again, the licence check runs and fails on the wrong key. Nothing
        ' reaches the launch pad or Prepare.lch.
        GetCmd("""" & job & """")
        Assert.True(m_Watcher.Saw(LAUNCH_Web_Helper.My.Resources.IDS_BADLICENSE))
        Assert.False(w.Visible)
        Assert.Equal(0, w.lvLaunchPad.Items.Count)
        Assert.False(File.Exists(m_Folder & "Prepare.lch"))
    End Sub

    <Fact>
    Public Sub TransferMode_FromIniAndUseHttpsMenu()
        ' Appended to the INI the data folder starts with; the reads below find it under [Helper
        ' Info].
        File.AppendAllText(m_Folder & "LAUNCH! Web.ini", "TransferMode=1" & vbLf)
        Dim w As MainWindow = StartHelper()
        Assert.Equal(TransferMode.modeHTTP, w.g_TransferMode)
        Assert.True(w.HTTPToolStripMenuItem.Checked)
        ' Each click flips the mode and writes it at once: 1 becomes 0, then 0 becomes 1 again.
        w.HTTPToolStripMenuItem.PerformClick()
        Assert.Equal("0", New ClassIniFile(INI_FILE).GetString("Helper Info", "TransferMode", ""))
        w.HTTPToolStripMenuItem.PerformClick()
        Assert.Equal("1", New ClassIniFile(INI_FILE).GetString("Helper Info", "TransferMode", ""))
    End Sub

    <Fact>
    Public Sub CommandWords_SetTheCommandToDo()
        Dim w As MainWindow = StartHelper()
        ' Each of these words only records the command to run; none opens the launch pad.
        For Each word As String In New String() {"SetFTP", "SetHTTP", "Resend", "TestSender", "FirewallConfig"}
            w.m_strDoCmd = ""
            GetCmd(WriteJob(m_Folder, "cmd.lch", "Command1=" & word))
            Assert.Equal(word, w.m_strDoCmd)
        Next
        Assert.True(g_bConfigOnly)
        ' CheckVersion shows the About dialog and leaves the main window hidden.
        GetCmd(WriteJob(m_Folder, "cmd.lch", "Command1=CheckVersion"))
        Assert.True(m_Watcher.Saw("AboutHelper"))
        Assert.False(w.Visible)
    End Sub

    <Fact>
    Public Sub WebAddresses_ReachTheBrowserOthersAreOnlyLogged()
        Dim w As MainWindow = StartHelper()
        ' The help address gets the OS type and version appended as query fields.
        w.LAUNCHToolStripMenuItem.PerformClick()
        Assert.Contains(LAUNCH_Web_Helper.My.Resources.IDS_HELP_URL & "?OSType=WIN&SWVersion=", ReadBrowserLog())
        File.Delete(BrowserLog)
        GetCmd(WriteJob(m_Folder, "open.lch", "Command1=OpenURL", "OpenURL=https://www.jobportal.example/job.asp?id=7"))
        Assert.Contains("https://www.jobportal.example/job.asp?id=7", ReadBrowserLog())
        File.Delete(BrowserLog)
        GetCmd("-url http://www.jobportal.example/status.asp?job=1")
        Assert.Contains("http://www.jobportal.example/status.asp?job=1", ReadBrowserLog())
        File.Delete(BrowserLog)
        ' Only http and https addresses are handed to the browser. Anything else is logged and the
        ' browser log is never created.
        GetCmd("-url file:///etc/passwd")
        Assert.Contains("Not a web address: file:///etc/passwd", ReadLog(m_Folder))
        Assert.False(File.Exists(BrowserLog))
        ' A value starting with dashes is refused the same way, and RegisterURL then shows no
        ' registration prompt.
        GetCmd(WriteJob(m_Folder, "reg.lch", "Command1=RegisterURL", "OpenURL=--new-window"))
        Assert.Contains("Not a web address: --new-window", ReadLog(m_Folder))
        Assert.False(m_Watcher.Saw(LAUNCH_Web_Helper.My.Resources.IDS_REGISTER_ALL_PROMPT))
    End Sub

    <Fact>
    Public Sub ToolsMenu_ClearsTheQueuesAndTheLog()
        Dim w As MainWindow = StartHelper()
        m_Watcher.Dispose()
        ' Yes lets the Clear question go through.
        m_Watcher = New DialogWatcher(DialogResult.Yes)
        Dim job As String = WriteJob(m_Folder, "job8.txt", "FilePrefix=job8")
        File.WriteAllText(m_Folder & "job8.zip", "z")
        ' Transfer.lch lists the job by full path; clearing removes the queue file, the job and
        ' the zip named after its FilePrefix.
        File.WriteAllText(m_Folder & "Transfer.lch", job & vbLf)
        w.ClearToolStripMenuItem.PerformClick()
        Assert.True(m_Watcher.Saw(LAUNCH_Web_Helper.My.Resources.IDS_CLEARQ))
        Assert.False(File.Exists(m_Folder & "Transfer.lch"))
        Assert.False(File.Exists(job))
        Assert.False(File.Exists(m_Folder & "job8.zip"))
        w.ClearLogToolStripMenuItem.PerformClick()
        ' After ClearLog the log holds nothing but line breaks: vbCrLf followed by
        ' Environment.NewLine.
        Assert.Equal(vbCrLf & Environment.NewLine, ReadLog(m_Folder))
    End Sub

    <Fact>
    Public Sub Send_WritesTheListBackQueuesTheJobAndStartsTheSender()
        Dim w As MainWindow = StartHelper()
        Dim a As String = WriteJob(m_Folder, "a.dat", "x")
        Dim b As String = WriteJob(m_Folder, "b.dat", "y")
        ' The job as GetCmd leaves it in the data folder once the licence check has passed.
        g_strDocumentFile = "job2.txt"
        ' File2 names no file, so UpdateDocument logs it as missing and lists only a and b.
        WriteJob(m_Folder, g_strDocumentFile, "FilePrefix=job2", "File1=" & a, "File2=/no/such/file", "File3=" & b)
        UpdateDocument("init")
        Assert.Equal(2, w.lvLaunchPad.Items.Count)
        Assert.Contains(String.Format(LAUNCH_Web_Helper.My.Resources.IDS_MISSINGFILE, "/no/such/file"), ReadLog(m_Folder))

        w.lvLaunchPad.Items(0).Selected = True
        w.DeleteToolStripMenuItem.PerformClick()
        w.SendToolStripMenuItem.PerformClick()

        ' Send renumbers the remaining files from File1 and blanks the numbers left over.
        Dim job As New ClassIniFile(m_Folder & g_strDocumentFile)
        Assert.Equal(b, job.GetString("LAUNCH", "File1", ""))
        Assert.Equal("", job.GetString("LAUNCH", "File2", ""))
        Assert.Equal("", job.GetString("LAUNCH", "File3", ""))
        ' The queue entry is the job's full path under APP_DATA_FOLDER.
        Assert.Equal(APP_DATA_FOLDER & g_strDocumentFile, File.ReadAllLines(m_Folder & "Prepare.lch")(0))
        ' The Sender is started from the program's own folder: under the test host that is the
        ' host's folder, which holds none, so the attempt is logged (ProgramStartTests runs it).
        Assert.Contains("LAUNCH! Web Sender.exe: ", ReadLog(m_Folder))
    End Sub

    <Fact>
    Public Sub LaunchPad_AddsOnceRemovesSelectedAndSumsTheSize()
        Dim w As MainWindow = StartHelper()
        Dim small As String = m_Folder & "small.txt"
        Dim big As String = m_Folder & "big.bin"
        ' Worked sizes: 300 bytes round up to 1 KB and 1600 bytes to 2 KB, so the job total reads
        ' 3 KB.
        File.WriteAllBytes(small, New Byte(299) {})
        File.WriteAllBytes(big, New Byte(1599) {})
        w.AddItemToLaunchPad(small)
        ' The same path in capitals is not added again, because the comparison ignores case.
        w.AddItemToLaunchPad(UCase(small))
        w.AddItemToLaunchPad(big)
        Assert.Equal(2, w.lvLaunchPad.Items.Count)
        ' The fourth column holds the rounded size in bytes (1024 for the 300-byte file), and the
        ' type column is built from the extension.
        Assert.Equal("1 KB", w.lvLaunchPad.Items(0).SubItems(1).Text)
        Assert.Equal("TXT File", w.lvLaunchPad.Items(0).SubItems(2).Text)
        Assert.Equal("1024", w.lvLaunchPad.Items(0).SubItems(3).Text)
        Assert.Equal("2 KB", w.lvLaunchPad.Items(1).SubItems(1).Text)
        Assert.Equal(LAUNCH_Web_Helper.My.Resources.IDS_JOBSIZE & " 3 KB", w.lblKBytes.Text)
        Assert.True(w.btnSend.Enabled)

        ' After the selected item is removed, the remaining one becomes selected, so the next call
        ' removes it without another click.
        w.lvLaunchPad.Items(1).Selected = True
        w.RemoveFilesFromLPad()
        Assert.Equal(1, w.lvLaunchPad.Items.Count)
        Assert.True(w.lvLaunchPad.Items(0).Selected)
        w.RemoveFilesFromLPad()
        Assert.Equal(0, w.lvLaunchPad.Items.Count)
        Assert.Equal(LAUNCH_Web_Helper.My.Resources.IDS_JOBEMPTY, w.lblKBytes.Text)
        Assert.False(w.btnSend.Enabled)
        Assert.False(w.btnDelete.Enabled)
    End Sub

    <Fact>
    Public Sub FirewallDialog_OkWritesWhatTheSenderReadsCancelLeavesIt()
        StartHelper()
        Dim fw As New Firewall
        fw.Show()
        fw.chkUseFirewall.Checked = True
        ' Index 8 is the last type, which OK stores as 8 + ftSite, the value of ftRaptor.
        fw.cboType.SelectedIndex = 8
        fw.txtHost.Text = "fw.example"
        fw.txtPort.Text = "2121"
        fw.txtUser.Text = "fwuser"
        fw.txtPass.Text = "Secret9"
        fw.chkPassive.Checked = False
        ' OK writes both [Firewall Info] and the data socket mode in [Helper Info], where the
        ' Sender reads them.
        fw.btnOK.PerformClick()
        Dim ini As New ClassIniFile(INI_FILE)
        Assert.Equal("1", ini.GetString("Firewall Info", "FirewallInUse", ""))
        Assert.Equal(CInt(FirewallType.ftRaptor).ToString, ini.GetString("Firewall Info", "FirewallType", ""))
        Assert.Equal("fw.example", ini.GetString("Firewall Info", "FTPHost", ""))
        Assert.Equal("2121", ini.GetString("Firewall Info", "FTPPort", ""))
        Assert.Equal("fwuser", ini.GetString("Firewall Info", "FTPUserID", ""))
        ' The password is stored through rot13, so the file differs from what was typed but
        ' DeCrypt gives it back.
        Assert.Equal("Secret9", DeCrypt(ini.GetString("Firewall Info", "FTPPassword", "")))
        Assert.NotEqual("Secret9", ini.GetString("Firewall Info", "FTPPassword", ""))
        Assert.Equal("PORT", ini.GetString("Helper Info", "DataSocketMode", ""))

        ' Saved to show that Cancel writes nothing at all, not even unchanged values.
        Dim before As String = File.ReadAllText(INI_FILE)
        fw = New Firewall
        fw.Show()
        Assert.Equal("fw.example", fw.txtHost.Text)
        Assert.Equal(8, fw.cboType.SelectedIndex)
        Assert.False(fw.chkPassive.Checked)
        fw.txtHost.Text = "other.example"
        fw.chkUseFirewall.Checked = False
        fw.btnCancel.PerformClick()
        Assert.Equal(before, File.ReadAllText(INI_FILE))
    End Sub

End Class
