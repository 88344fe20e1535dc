Imports System.IO

''' <summary>
''' main window handling UI and QType transitioning
''' </summary>
''' <remarks></remarks>
Public Class MainWindow

#Region "Variables and Properties"
    ''' <summary>
    ''' Both transfer objects raise the events handled at the end of this class. The form starts
    ''' them through Initialize and then onLogon or TestConnection. They report back by setting
    ''' g_AppMode through SetMode and by restarting Timer1 through EnableTimer.
    ''' </summary>
    Public WithEvents HTTPTransfer As New ClassHTTP
    Public WithEvents FTPTransfer As New ClassFTP

    ''' <summary>
    ''' This half-second System.Timers.Timer drives the state machine in Timer1_Elapsed. Each tick
    ''' stops it first. Only ProcessPrepareQ, a few timer steps and the transfer objects'
    ''' EnableTimer events start it again, so one state step runs at a time.
    ''' </summary>
    Public WithEvents Timer1 As New System.Timers.Timer(500)

    ''' <summary>
    ''' Holds the job documents still to be zipped. A prepared job moves from here to TransferQueue
    ''' in the modePrepareSuccess step. It also carries the update URL and message that FormClosed
    ''' shows.
    ''' </summary>
    Public PrepQueue As New LaunchQueues(LaunchQueues.QueueType.qPrepare, "")
    ''' <summary>
    ''' Holds the prepared jobs waiting for upload. MainWindow_Load replaces it with a test-type
    ''' queue when the command line contains "-test".
    ''' </summary>
    Public TransferQueue As New LaunchQueues(LaunchQueues.QueueType.qTransfer, "")
    ''' <summary>
    ''' The transfer protocol for the run. It is read from the helper INI at load time and
    ''' overwritten whenever a job document names its own TransferMode. ProcessTransferQ and the
    ''' login step both branch on it.
    ''' </summary>
    Public g_TransferMode As TransferMode

    ''' <summary>
    ''' Counts Cancel clicks. Any non-zero value makes IsCancelled true and tells FormClosing that
    ''' the close was asked for by the user.
    ''' </summary>
    Private m_cancel As Integer
    ''' <summary>
    ''' True from the start of zipping until the prepare result is handled. FormClosed uses it to
    ''' offer removal of the job at the head of PrepQueue.
    ''' </summary>
    Private m_cancel_zipping As Boolean
    ''' <summary>
    ''' Set only by FormClosing, when the user cancels outside zipping. FormClosed then offers
    ''' removal of the job at the head of TransferQueue. It is cleared when a transfer succeeds or a
    ''' retry begins.
    ''' </summary>
    Private m_cancel_xfering As Boolean

    ''' <summary>
    ''' Use ReadOnly Property IsCancelled to static ReadOnly property from other objects
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property IsCancelled() As Boolean
        Get
            ' Other objects can poll this without seeing the raw click count; any number of clicks
            ' counts as cancelled.
            IsCancelled = (m_cancel <> 0)
        End Get
    End Property

#End Region

#Region "Delegates"
    ''' <summary>
    ''' ExitProgramDelegate() delegate
    ''' </summary>
    ''' <remarks></remarks>
    Private Delegate Sub ExitProgramDelegate()
    ''' <summary>
    ''' UpdateProgressDelegate(short Value) delegate
    ''' </summary>
    ''' <param name="Value">Percent of progress [0..100]</param>
    ''' <remarks></remarks>
    Private Delegate Sub UpdateProgressDelegate(ByVal Value As Short)
    ''' <summary>
    ''' UpdateStatus1Delegate(string Message) delegate
    ''' </summary>
    ''' <param name="Message">Message sent to 'Status1' control</param>
    ''' <remarks></remarks>
    Private Delegate Sub UpdateStatus1Delegate(ByVal Message As String)
    ''' <summary>
    ''' UpdateStatus2Delegate(string Message) delegate
    ''' </summary>
    ''' <param name="Message">Message sent to 'Status2' control</param>
    ''' <remarks></remarks>
    Private Delegate Sub UpdateStatus2Delegate(ByVal Message As String)
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' start closing sequence
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ExitProgram()
        ' Close must run on the UI thread. From another thread, such as a timer callback, the call
        ' is sent through Invoke, which waits until the UI thread has run it.
        If Me.InvokeRequired Then
            Me.Invoke(New ExitProgramDelegate(AddressOf ExitProgram))
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' update progress bar percentage
    ''' if value is less than zero, use marquee mode
    ''' </summary>
    ''' <param name="Value">Percent [0..100]</param>
    ''' <remarks></remarks>
    Public Sub UpdateProgress(ByVal Value As Short)
        ' Progress calls arrive from transfer events and timer ticks, so the call is sent to the
        ' UI thread with the value boxed in a one-element argument array.
        If Me.InvokeRequired Then
            Dim args(0) As [Object]
            args(0) = Value
            Me.Invoke(New UpdateProgressDelegate(AddressOf UpdateProgress), args)
        Else
            ' A negative value means the total is unknown, so the bar switches to Marquee and its
            ' Value is left as it was. For example, -1 animates the bar, while 0 resets it to an
            ' empty Blocks bar.
            If Value < 0 Then
                pbProgress.Style = ProgressBarStyle.Marquee
            Else
                pbProgress.Style = ProgressBarStyle.Blocks
                pbProgress.Value = Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' update status window 1
    ''' </summary>
    ''' <param name="Message">status message</param>
    ''' <remarks></remarks>
    Public Sub UpdateStatus1(ByVal Message As String)
        ' Uses the same marshalling as UpdateProgress, so the label is only ever set on the UI
        ' thread.
        If Me.InvokeRequired Then
            Dim args(0) As [Object]
            args(0) = Message
            Me.Invoke(New UpdateStatus1Delegate(AddressOf UpdateStatus1), args)
        Else
            lblStatus1.Text = Message
        End If
    End Sub

    ''' <summary>
    ''' update status window 2
    ''' </summary>
    ''' <param name="Message">status message</param>
    ''' <remarks></remarks>
    Public Sub UpdateStatus2(ByVal Message As String)
        ' The FTP and HTTP progress events write their status text here, while their display-init
        ' events write to Status1.
        If Me.InvokeRequired Then
            Dim args(0) As [Object]
            args(0) = Message
            Me.Invoke(New UpdateStatus2Delegate(AddressOf UpdateStatus2), args)
        Else
            lblStatus2.Text = Message
        End If
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' user cancel event
    ''' </summary>
    ''' <param name="sender">unused</param>
    ''' <param name="e">unused</param>
    ''' <remarks></remarks>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The click is logged and counted before the close starts, so FormClosing sees m_cancel >
        ' 0.
        WriteLog(LOG_FILE, My.Resources.IDS_USERCANCEL)
        m_cancel += 1
        ' Closing can be held up by dialogs or a busy step. From the fifth click on, End stops the
        ' process at once, without the queue clean-up in FormClosed.
        If (m_cancel > 4) Then
            WriteLog(LOG_FILE, "Alright already!")
            End
        End If
        ' The close runs through FormClosing and FormClosed, where the interrupted job may be
        ' deleted.
        Me.ExitProgram()
    End Sub

    ''' <summary>
    ''' compress and store job
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessPrepareQ()
        ' Finds the first valid job document in PrepQueue, reads its LAUNCH settings and zips the
        ' listed files plus the document into one archive. It reports the outcome only through
        ' g_AppMode and a Timer1 restart, and the next tick acts on it.
        Dim TextDoc As String
        Dim i As Integer
        Dim s As String
        Dim fileList() As String
        Dim fileCollection As New ArrayList
        Dim ai As ClassIniFile

        Dim IsEncrypted As Boolean, IsCompressed As Boolean, IsZipped As Boolean
        Dim FilePrefix As String, CompressionLevel As Integer
        Dim CurrentVersion As String
        Dim EncryptionKey As String

        Dim obj As ClassLicensing

        ' get first doc from one of the queues

        On Error GoTo PPQError

        ' One licensing object, built for the current transfer mode, checks every candidate
        ' document in the loop below.
        obj = New ClassLicensing(g_TransferMode)

        ' Discards unusable entries until one passes the license check. The accepted document
        ' stays at the head of PrepQueue, because the modePrepareSuccess step reads it again
        ' through GetNextDoc.
        Do
            WriteLog(LOG_FILE, My.Resources.IDS_CHECKPREPQ)

            TextDoc = MainForm.PrepQueue.GetNextDoc()
            ' "<<EOF>>" from GetNextDoc means PrepQueue has nothing left to take, so the program
            ' closes instead of zipping.
            If (TextDoc = "<<EOF>>") Then
                MainForm.ExitProgram()
                Exit Sub
            End If

            ' An empty entry is removed without touching any files, and the loop reads the next
            ' one.
            If TextDoc = "" Then
                MainForm.PrepQueue.Remove()

            Else
                ' ai is built before the check, so after Exit Do it already holds the settings of
                ' the accepted document.
                ai = New ClassIniFile(TextDoc)

                ' verify file is a job file
                If Not (obj.VerifyLicense(TextDoc, IsCompressed, IsEncrypted, False)) Then
                    ' A document that fails the check is logged and removed, and the loop moves on
                    ' rather than ending the run.
                    WriteLog(LOG_FILE, My.Resources.IDS_BADLICENSE & " (" & TextDoc & ")")
                    MainForm.PrepQueue.Remove()
                Else
                    Exit Do
                End If

            End If

        Loop

        ' An expired license ends the whole run, not just this job. The job stays in PrepQueue.
        If Not (obj.VerifyExpiration(TextDoc, False)) Then
            MessageBox.Show(My.Resources.IDS_LICENSEEXPIRED, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MainForm.ExitProgram()
            Exit Sub
        End If

        ' The level is non-zero only when the license allows compression and EnableCompression is
        ' "Y". A missing or non-numeric level becomes 9: "fast" gives 9, "5" gives 5, and
        ' EnableCompression "N" gives 0.
        If IsCompressed Then
            If ai.GetString("LAUNCH", "EnableCompression", "Y") = "Y" Then

                s = ai.GetString("LAUNCH", "CompressionLevel", "9")

                If Not IsNumeric(s) Then
                    s = "9"

                End If
                CompressionLevel = s
            Else
                CompressionLevel = 0
            End If
        Else
            CompressionLevel = 0
        End If

        ' EncryptionKey stays empty unless both the license and EnableEncryption allow encryption.
        ' The stored ProviderPassword is decrypted only when it is passed to CompressFiles.
        EncryptionKey = ""

        If IsEncrypted Then

            If ai.GetString("LAUNCH", "EnableEncryption", "Y") = "Y" Then
                EncryptionKey = ai.GetString("LAUNCH", "ProviderPassword", "")
            End If

        End If

        ' The document's CurrentVersion is compared as a number with this build's version. When it
        ' is higher, the update URL and message are stored on PrepQueue for FormClosed to show
        ' after the run.
        CurrentVersion = ai.GetString("LAUNCH", "CurrentVersion", "0")

        If CDbl(CurrentVersion) > CDbl(My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & My.Application.Info.Version.Revision) Then
            MainForm.PrepQueue.m_strUpdateURL = ai.GetString("LAUNCH", "HelperLocation", "")
            MainForm.PrepQueue.m_strUpdateMSG = ai.GetString("LAUNCH", "NewSoftwareMessage", "")
        End If

        ' The zip path is the app data folder plus the document's FilePrefix: prefix "job42" gives
        ' APP_DATA_FOLDER & "job42.zip". The login step rebuilds the same path to find the upload.
        FilePrefix = ai.GetString("LAUNCH", "FilePrefix", "")
        FilePrefix = APP_DATA_FOLDER & FilePrefix & ".zip"

        WriteLog(LOG_FILE, String.Format(My.Resources.IDS_STORING, "job files", FilePrefix & "..."))

        ' Attachments are read as File1, File2, and so on, stopping at the first missing key, so
        ' File1 and File3 without File2 yields only File1. A file missing on disk is logged and
        ' skipped rather than failing the job.
        i = 1
        Do
            s = ai.GetString("LAUNCH", "File" & i, "")
            ' The Integer.MaxValue check stops the loop before i += 1 can overflow.
            If ((s = "") Or (i = Integer.MaxValue)) Then Exit Do

            If (File.Exists(s)) Then
                fileCollection.Add(s)
            Else
                WriteLog(LOG_FILE, String.Format(My.Resources.IDS_MISSINGFILE, s))
            End If

            i += 1
        Loop

        ' add main text file to collection
        fileCollection.Add(TextDoc)

        ' ToArray with the String type produces the string array that CompressFiles takes. The job
        ' document itself is the last entry.
        fileList = fileCollection.ToArray(GetType(String))

        ' Set while the job is zipped, so that a cancel then removes the prepared job.
        m_cancel_zipping = True
        ' An error in the call leaves IsZipped False, so Resume Next can't mark the job prepared.
        IsZipped = Compression.Zip.CompressFiles(fileList, FilePrefix, CompressionLevel, DeCrypt(EncryptionKey), Compression.Zip.PathType.None, True, False)
        ' The outcome is only recorded in g_AppMode. Moving the job between queues is left to
        ' Timer1_Elapsed.
        If IsZipped Then
            g_AppMode = AppMode.modePrepareSuccess
        Else
            g_AppMode = AppMode.modePrepareFail
        End If

        ' The tick that called this method stopped Timer1, so this restart is what lets the next
        ' state step run.
        MainForm.Timer1.Start()

        Exit Sub

' Any runtime error is logged with its description and number, and execution continues at the
' statement after the one that failed.
PPQError:
        WriteLog(LOG_FILE, "ProcessPrepareQ()  " & Err.Description & " (" & Err.Number & ")")
        Resume Next

    End Sub

    ''' <summary>
    ''' determine type of transfer and send files
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessTransferQ()
        ' Picks the next usable job from TransferQueue and builds connection settings from the job
        ' document and the helper INI. It then starts either an FTP logon or an HTTP connection
        ' test, whose result comes back through the SetMode and EnableTimer handlers.
        Dim f As ClassIniFile
        Dim ai As ClassIniFile
        Dim doc As String, ret As String
        Dim zipFile As String
        Dim FirewallType As FirewallType
        Dim FilePrefix As String
        Dim IsEncrypted As Boolean
        Dim IsCompressed As Boolean
        Dim FileSize As Long
        Dim MaxFileSize As Long
        Dim URL As String
        ' Passed to both license checks; it becomes True only when the queue is a test queue.
        Dim TestMode As Boolean = False
        Dim intTransferMode As Integer

        On Error GoTo ptqError

' GoTo StartOver re-enters the outer loop, so a new ClassLicensing is built for the switched
' transfer mode.
StartOver:
        While True

            Dim obj As New ClassLicensing(g_TransferMode)

            ' Ends with Exit While only once a job is accepted: its zip exists and either fits
            ' AvailableStorageBytes or the user answers Yes to the space prompt. Rejected jobs are
            ' removed, and most also have their files deleted.
            While True

                WriteLog(LOG_FILE, My.Resources.IDS_CHECKTRANSQ)

                doc = MainForm.TransferQueue.GetNextDoc

                ' An empty entry is removed without deleting files.
                If doc = "" Then
                    MainForm.TransferQueue.Remove()

                ElseIf doc = "<<EOF>>" Then
                    ' Leaves without starting any transfer, so g_AppMode is unchanged and the
                    ' timer stays stopped. Each caller in Timer1_Elapsed then checks for "<<EOF>>"
                    ' and closes.
                    Exit Sub

                ElseIf Not (File.Exists(doc)) Then
                    ' A listed document that no longer exists on disk is dropped without a
                    ' message.
                    MainForm.TransferQueue.Remove()

                Else
                    ai = New ClassIniFile(doc)
                    ' A document can override the transfer mode, and the default "-1" means it
                    ' does not. A global HTTP mode with a document mode for FTP switches
                    ' g_TransferMode for every later job as well.
                    intTransferMode = ai.GetString("LAUNCH", "TransferMode", "-1")

                    If intTransferMode <> -1 Then
                        If intTransferMode <> g_TransferMode Then
                            g_TransferMode = intTransferMode
                            WriteLog(LOG_FILE, "Switching transfer mode using document as source.")
                            GoTo StartOver
                        End If
                    End If

                    ' Only a test queue turns on TestMode. That flag relaxes the license and
                    ' expiry checks in whatever way ClassLicensing defines.
                    If (MainForm.TransferQueue.GetQueueType() = LaunchQueues.QueueType.qTest) Then
                        TestMode = True
                    End If

                    ' verify file is a job file; if not allow process to continue
                    If Not (obj.VerifyLicense(doc, IsCompressed, IsEncrypted, TestMode)) Then
                        WriteLog(LOG_FILE, My.Resources.IDS_BADLICENSE & " (" & doc & ")")
                        MessageBox.Show(My.Resources.IDS_BADLICENSE, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        ' Remove returns the name of the removed entry, which DeleteJobFiles uses
                        ' to clear that job's files.
                        ret = MainForm.TransferQueue.Remove()
                        DeleteJobFiles(ret)
                    Else

                        ' An expired license stops the program, even when other jobs are still
                        ' queued.
                        If Not (obj.VerifyExpiration(doc, TestMode)) Then
                            MessageBox.Show(My.Resources.IDS_LICENSEEXPIRED, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            MainForm.ExitProgram()
                            Exit Sub
                        End If

                        ' A test queue supplies its own file. Otherwise the zip sits beside the
                        ' document, with the last three characters swapped for "zip", so
                        ' "C:\q\job.txt" becomes "C:\q\job.zip".
                        If (TestMode) Then
                            zipFile = MainForm.TransferQueue.GetTestFile
                        Else
                            zipFile = doc.Substring(0, Len(doc) - Len("txt")) & "zip"
                        End If

                        If File.Exists(zipFile) Then

                            FilePrefix = ai.GetString("LAUNCH", "FilePrefix", "")
                            FileSize = FileLen(zipFile)
                            ' AvailableStorageBytes defaults to "0". A document without it
                            ' therefore makes any non-empty zip exceed the limit, for example 1200
                            ' > 0, and the user is asked.
                            MaxFileSize = ai.GetString("LAUNCH", "AvailableStorageBytes", "0")

                            If FileSize > MaxFileSize Then

                                WriteLog(LOG_FILE, String.Format(My.Resources.IDS_NOFILESSPACE, FilePrefix))
                                ' No removes and deletes the job, and the loop tries the next one.
                                ' Yes accepts the job and goes on to the upload.
                                If MessageBox.Show(String.Format(My.Resources.IDS_NOFILESSPACE, FilePrefix), My.Application.Info.Title, MessageBoxButtons.YesNo, _
                                                       MessageBoxIcon.Question) = DialogResult.No Then
                                    ret = MainForm.TransferQueue.Remove()
                                    DeleteJobFiles(ret)
                                Else
                                    Exit While

                                End If
                            Else
                                Exit While
                            End If
                        Else
                            ' can not open zip file that does not exist
                            ret = MainForm.TransferQueue.Remove()
                            ' A job whose zip is missing can't be sent, so its entry and files are
                            ' removed and the loop continues.
                            DeleteJobFiles(ret)
                        End If

                    End If

                End If

            End While

            ' The outer loop runs once unless StartOver jumps back. This Exit While ends it after
            ' the inner loop has accepted a job.
            Exit While

        End While

        ' Firewall settings come from the helper INI, not from the job. FirewallInUse "0" forces
        ' ftNone whatever FirewallType says.
        f = New ClassIniFile(INI_FILE)
        FirewallType = f.GetString("Firewall Info", "FirewallType", "0")
        If f.GetString("Firewall Info", "FirewallInUse", "0") = "0" Then
            FirewallType = FirewallType.ftNone
        End If

        ' Only FTP and HTTP start anything. Any other mode falls through to the end with no
        ' transfer started.
        Select Case g_TransferMode

            Case TransferMode.modeFTP
                Dim PassivePort As Object
                Dim FirewallHostname As String, FirewallPort As Object
                Dim Hostname As String, Path As String
                Dim Port As Object, LogonName As String, LogonPassword As String
                Dim FTPUserID As String, FTPPassword As String

                FTPUserID = ""
                FTPPassword = ""

                ' For ftNone and ftTransparent, the firewall host and port are simply the FTP
                ' server's. Every other type reads them from the INI. Transparent and other types
                ' also pass the firewall's user and decrypted password, while ftNone passes empty
                ' strings.
                Select Case FirewallType
                    Case FirewallType.ftNone
                        FirewallHostname = ai.GetString("LAUNCH", "FTPHost", "")
                        FirewallPort = CLng(ai.GetString("LAUNCH", "FTPPort", "21"))

                        Hostname = ai.GetString("LAUNCH", "FTPHost", "")
                        Port = CLng(ai.GetString("LAUNCH", "FTPPort", "21"))
                        LogonName = ai.GetString("LAUNCH", "FTPUserID", "")
                        LogonPassword = DeCrypt(ai.GetString("LAUNCH", "FTPPassword", ""))

                    Case FirewallType.ftTransparent
                        FirewallHostname = ai.GetString("LAUNCH", "FTPHost", "")
                        FirewallPort = CLng(ai.GetString("LAUNCH", "FTPPort", "21"))

                        Hostname = ai.GetString("LAUNCH", "FTPHost", "")
                        Port = CLng(ai.GetString("LAUNCH", "FTPPort", "21"))
                        FTPUserID = f.GetString("Firewall Info", "FTPUserID", "")
                        FTPPassword = DeCrypt(f.GetString("Firewall Info", "FTPPassword", ""))
                        LogonName = ai.GetString("LAUNCH", "FTPUserID", "")
                        LogonPassword = DeCrypt(ai.GetString("LAUNCH", "FTPPassword", ""))

                    Case Else
                        FirewallHostname = f.GetString("Firewall Info", "FTPHost", "")
                        FirewallPort = CLng(f.GetString("Firewall Info", "FTPPort", "21"))
                        FTPUserID = f.GetString("Firewall Info", "FTPUserID", "")
                        FTPPassword = DeCrypt(f.GetString("Firewall Info", "FTPPassword", ""))

                        Port = CLng(ai.GetString("LAUNCH", "FTPPort", "21"))
                        Hostname = ai.GetString("LAUNCH", "FTPHost", "")

                        LogonName = ai.GetString("LAUNCH", "FTPUserID", "")
                        LogonPassword = DeCrypt(ai.GetString("LAUNCH", "FTPPassword", ""))

                End Select

                ' Passive mode is the default. "PORT" in either the job or the INI's Helper Info,
                ' in any letter case, selects active mode.
                Path = ai.GetString("LAUNCH", "FTPDirectory", "")
                If UCase(ai.GetString("LAUNCH", "DataSocketMode", "")) = "PORT" Or UCase(f.GetString("Helper Info", "DataSocketMode", "")) = "PORT" Then
                    PassivePort = False
                Else
                    PassivePort = True
                End If

                ' The logon result returns through FTPTransfer_SetMode and
                ' FTPTransfer_EnableTimer. The upload itself is started later, in the
                ' modeLoginSuccess step.
                MainForm.FTPTransfer.Initialize(FirewallHostname, FirewallPort, Hostname, Port, LogonName, LogonPassword, FTPUserID, FTPPassword, Path, PassivePort, FirewallType)
                MainForm.FTPTransfer.CompressionOn = IsCompressed
                MainForm.FTPTransfer.SuccessXferURL = ai.GetString("LAUNCH", "SuccessfulTransferURL", "")
                MainForm.FTPTransfer.FailedXferURL = ai.GetString("LAUNCH", "FailedTransferURL", "")
                MainForm.FTPTransfer.onLogon()
                Exit Sub

                '*********************************************************************
            Case TransferMode.modeHTTP
                Dim ServerHost As String, ServerPage As String, UseSSL As String
                Dim ServerLogon As String, ServerPassword As String
                Dim Port As Short

                ServerHost = ai.GetString("LAUNCH", "ServerHost", "")
                ServerPage = ai.GetString("LAUNCH", "ServerPage", "")
                ' Host and page are joined as they stand, with no separator added between them.
                URL = ServerHost & ServerPage
                ' SSL is on by default. The Port key defaults to 443 with SSL and 80 without, and
                ' is converted to Short.
                UseSSL = ai.GetString("LAUNCH", "ServerSSL", "Y")
                If UCase(UseSSL) = "Y" Then
                    Port = ai.GetString("LAUNCH", "Port", "443")
                Else
                    Port = ai.GetString("LAUNCH", "Port", "80")
                End If
                ServerLogon = ai.GetString("LAUNCH", "ServerLogin", "")
                ServerPassword = DeCrypt(ai.GetString("LAUNCH", "ServerPassword", ""))
                ' HTTP needs nothing more from the helper INI, so f is released here.
                f = Nothing

                ' An empty URL means neither ServerHost nor ServerPage is set, and the whole run
                ' ends.
                If (URL = "") Then
                    MessageBox.Show(My.Resources.IDS_NOHOST, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    MainForm.ExitProgram()
                    Exit Sub
                End If

                Select Case FirewallType

                End Select

                ' UseSSL is passed as the raw string read from the document.
                MainForm.HTTPTransfer.Initialize(FirewallType, URL, UseSSL, Port, ServerLogon, ServerPassword)
                ' The modePrepareSuccess step also reads HTTPTransfer.CompressionOn to choose its
                ' log message.
                MainForm.HTTPTransfer.CompressionOn = IsCompressed
                MainForm.HTTPTransfer.SuccessXferURL = ai.GetString("LAUNCH", "SuccessfulTransferURL", "")
                MainForm.HTTPTransfer.FailedXferURL = ai.GetString("LAUNCH", "FailedTransferURL", "")

                ai = Nothing
                ' TestConnection has the role that onLogon has for FTP. Its result returns through
                ' HTTPTransfer_SetMode and HTTPTransfer_EnableTimer.
                MainForm.HTTPTransfer.TestConnection()

                Exit Select

                '*********************************************************************
        End Select

        On Error GoTo 0
        Exit Sub
ptqError:

        ' Errors are logged and execution resumes at the next statement, so later steps run with
        ' whatever values were already set.
        WriteLog(LOG_FILE, "ProcessTransferQ()  " & Err.Description & " (" & Err.Number & ")")
        Resume Next

    End Sub

    ''' <summary>
    ''' Runs after the form closes. It offers to delete an interrupted job and opens the failure
    ''' URL, then closes connections and finally shows any pending update notice.
    ''' </summary>
    Private Sub MainWindow_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim strJob As String = ""
        Dim strFailedURL As String = ""

        ' TypeName gives "Nothing" for an unset reference, so this guards against a missing
        ' transfer object.
        If (TypeName(MainForm.HTTPTransfer) <> "Nothing") Then
            strFailedURL = MainForm.HTTPTransfer.FailedXferURL
        End If

        ' Only a user cancel sets these flags in FormClosing, so a normal end after the last job
        ' skips the prompt. The prompt's default button is No.
        If (m_cancel_xfering) Or (m_cancel_zipping) Then
            If (MessageBox.Show(My.Resources.IDS_DELETEJOB, My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then

                ' FormClosing leaves at most one of the two flags set, so strJob comes from a
                ' single queue.
                If (m_cancel_zipping) Then
                    strJob = PrepQueue.Remove
                End If

                If (m_cancel_xfering) Then
                    strJob = TransferQueue.Remove
                End If

                ' DeleteJobFiles is only called when Remove gave back a job name.
                If (strJob <> "") Then
                    DeleteJobFiles(strJob)

                End If

                ' The failure page opens only when it parses as an absolute http or https address.
                If strFailedURL <> "" AndAlso IsWebUrl(strFailedURL) Then
                    ' need to open file in browser
                    Process.Start(strFailedURL)
                End If

            End If

        End If

        ' Connections are closed whether or not a job was cancelled.
        If (TypeName(MainForm.HTTPTransfer) <> "Nothing") Then
            MainForm.HTTPTransfer.CloseAllConnections()

        End If

        If (TypeName(MainForm.FTPTransfer) <> "Nothing") Then
            MainForm.FTPTransfer.CloseConnection()

        End If

        ' ProcessPrepareQ sets this notice when a job asks for a newer version. A blank message
        ' falls back to the resource text, and the URL is opened only if it is an http or https
        ' address.
        If (PrepQueue.m_strUpdateURL <> "") Then
            If PrepQueue.m_strUpdateMSG = "" Then
                PrepQueue.m_strUpdateMSG = My.Resources.IDS_UPDATEHELPER
            End If


            MessageBox.Show(PrepQueue.m_strUpdateMSG, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            If IsWebUrl(PrepQueue.m_strUpdateURL) Then
                Process.Start(PrepQueue.m_strUpdateURL)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs before FormClosed and turns the cancel count and the zipping flag into the two flags
    ''' FormClosed acts on.
    ''' </summary>
    Private Sub MainWindow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A cancel while a job is zipped is a cancel of that job, not of a transfer; any other
        ' close leaves the job alone.
        If m_cancel > 0 Then
            ' A cancel during zipping leaves m_cancel_xfering False. A cancel at any other time
            ' sets it True.
            m_cancel_xfering = Not m_cancel_zipping
        Else
            ' Without a user cancel the zipping flag is cleared, so FormClosed shows no prompt.
            m_cancel_zipping = False
        End If
    End Sub

    ''' <summary>
    ''' monitors globals to determine next action
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        ' Each tick performs one step of the state machine keyed on g_AppMode. A step either
        ' starts work whose completion restarts the timer later, or calls ExitProgram.
        Dim doc As String
        Dim ai As ClassIniFile
        Dim FilePrefix As String
        ' Two form fields: a text field with the submit time and the uploaded file.
        Dim item(1) As ClassHTTP.UploadItem
        Dim ret As String
        Dim p As System.Diagnostics.ProcessStartInfo

        Try

            ' this timer is fired at even degree events: after validation of conditions in other objects

            Timer1.Stop()

            ' The timer is stopped before this Select, so a slow step is not re-entered by the
            ' next half-second tick. It restarts only on request.
            Select Case g_AppMode
                Case AppMode.modeIdle
                    ' allow either queue to have control of the next AppMode change
                    If PrepQueue.Count() <> 0 Then
                        ' PrepQueue has priority: every job is prepared before any upload starts.
                        ProcessPrepareQ()
                    ElseIf (TransferQueue.Count() <> 0) Then
                        ' The retry budget is reset to the queue length before each transfer
                        ' round. With 3 jobs, failures reduce it to 2 and then 1, each allowing a
                        ' reshuffle; at 0 the queue is not reshuffled again.
                        TransferQueue.m_intTriesLeft = TransferQueue.Count
                        ProcessTransferQ()

                        ' ProcessTransferQ may have emptied the queue by dropping bad jobs. In
                        ' that case nothing was started and the program closes.
                        If TransferQueue.GetNextDoc() = "<<EOF>>" Then
                            ExitProgram()
                            Exit Sub

                        End If

                    Else
                        ' No More Files To Send, Exit Program
                        ExitProgram()
                    End If

                Case AppMode.modePrepareSuccess
                    ' Shift position from prep queue to transfer queue
                    MainForm.UpdateProgress(0)
                    MainForm.UpdateStatus1("")
                    MainForm.UpdateStatus2("")
                    ' Zipping is finished, so from here on a cancel counts as a transfer cancel.
                    m_cancel_zipping = False

                    If (MainForm.HTTPTransfer.CompressionOn) Then
                        WriteLog(LOG_FILE, My.Resources.IDS_COMPRESSDONE)
                    Else
                        WriteLog(LOG_FILE, My.Resources.IDS_STOREDONE)
                    End If

                    ' The head of PrepQueue is the job ProcessPrepareQ just zipped. It moves to
                    ' the end of TransferQueue and the retry budget is reset.
                    doc = PrepQueue.GetNextDoc()
                    PrepQueue.Remove()
                    TransferQueue.Add(doc)
                    TransferQueue.m_intTriesLeft = TransferQueue.Count

                    ' The remaining prep jobs are zipped first. Transfer starts only once
                    ' PrepQueue is empty.
                    If PrepQueue.GetNextDoc <> "<<EOF>>" Then
                        ProcessPrepareQ()

                    ElseIf (TransferQueue.GetNextDoc() <> "<<EOF>>") Then
                        ProcessTransferQ()

                        If TransferQueue.GetNextDoc() = "<<EOF>>" Then
                            ExitProgram()

                        End If

                    Else
                        ' No More Files To Compress, Exit Program
                        ExitProgram()
                        Exit Sub

                    End If

                ' A cancelled preparation closes without changing either queue in this step.
                Case AppMode.modePrepareCanceled

                    MainForm.UpdateProgress(0)
                    ExitProgram()

                ' A failed zip leaves the job at the head of PrepQueue. The step goes on to any
                ' pending uploads or closes.
                Case AppMode.modePrepareFail

                    MainForm.UpdateProgress(0)
                    m_cancel_zipping = False
                    WriteLog(LOG_FILE, My.Resources.IDS_COMPRESSFAIL)

                    ' skip file - if more in transfer que then process else exit
                    If TransferQueue.GetNextDoc() <> "<<EOF>>" Then
                        ProcessTransferQ()
                    Else
                        ExitProgram()
                    End If

                ' The logon or connection test succeeded, so the job at the head of TransferQueue
                ' is uploaded.
                Case AppMode.modeLoginSuccess
                    UpdateProgress(0)
                    UpdateStatus1("")
                    UpdateStatus2("")

                    doc = TransferQueue.GetNextDoc()
                    If doc <> "<<EOF>>" Then
                        ai = New ClassIniFile(doc)
                        FilePrefix = ai.GetString("LAUNCH", "FilePrefix", "")

                        ' A job without FilePrefix can't name its zip. It is removed and deleted,
                        ' and the next tick handles it as a failed transfer.
                        If (FilePrefix = "") Then
                            ret = TransferQueue.Remove()
                            DeleteJobFiles(ret)

                            g_AppMode = AppMode.modeTransferFail
                            Timer1.Start()
                            Exit Sub
                        End If

                        ' FTP uploads are started here and the method returns. HTTP goes on to
                        ' build form fields. Any other mode returns with the timer stopped.
                        Select Case g_TransferMode
                            Case TransferMode.modeFTP
                                If TransferQueue.GetQueueType = LaunchQueues.QueueType.qTest Then
                                    ' In test mode the FTP path is the prefix without ".zip",
                                    ' unlike HTTP, which takes GetTestFile.
                                    MainForm.FTPTransfer.onTransfer(APP_DATA_FOLDER & FilePrefix)
                                Else
                                    MainForm.FTPTransfer.onTransfer(APP_DATA_FOLDER & FilePrefix & ".zip")

                                End If

                                Exit Sub

                            Case TransferMode.modeHTTP
                                Exit Select

                            Case Else
                                Exit Sub

                        End Select

                        ' The submit time is the local Now string. The upload item points to the
                        ' zip by path, so prefix "job42" gives APP_DATA_FOLDER & "job42.zip".
                        item(0).FieldName = "File1_SubmitTime"
                        item(0).FieldValue = Now.ToString
                        item(0).FieldType = ClassHTTP.FormFieldType.typeField

                        If TransferQueue.GetQueueType = LaunchQueues.QueueType.qTest Then
                            item(1).FieldName = "File1"
                            item(1).FieldValue = TransferQueue.GetTestFile
                            item(1).FieldType = ClassHTTP.FormFieldType.typeUpload
                        Else
                            item(1).FieldName = "File1"
                            item(1).FieldValue = APP_DATA_FOLDER & FilePrefix & ".zip"
                            item(1).FieldType = ClassHTTP.FormFieldType.typeUpload
                        End If

                        ' The upload result returns through HTTPTransfer_SetMode and
                        ' HTTPTransfer_EnableTimer, in the same way as the connection test.
                        HTTPTransfer.OnTransfer(item)

                    End If

                Case AppMode.modeTransferSuccess
                    MainForm.UpdateProgress(0)
                    MainForm.UpdateStatus1("")
                    MainForm.UpdateStatus2("")
                    m_cancel_xfering = False

                    ' state complete only after file sent successfuly
                    ' state complete seperated from process to enable option to
                    ' exit and not send zip file or reattempt to send.
                    ' to faciliate this move from state=complete to idle should be here

                    ret = TransferQueue.Remove()
                    ' The sent job is removed and its files deleted before the success page opens,
                    ' so it is not sent again.
                    DeleteJobFiles(ret)

                    ' The success page of the active transfer object is opened through the shell,
                    ' but only for absolute http or https addresses.
                    Select Case g_TransferMode
                        Case TransferMode.modeFTP
                            If MainForm.FTPTransfer.SuccessXferURL <> "" Then
                                If IsWebUrl(MainForm.FTPTransfer.SuccessXferURL) Then
                                    p = New System.Diagnostics.ProcessStartInfo
                                    p.Verb = "open"
                                    p.WindowStyle = ProcessWindowStyle.Normal
                                    p.FileName = MainForm.FTPTransfer.SuccessXferURL
                                    p.UseShellExecute = True
                                    p.CreateNoWindow = True

                                    Process.Start(p)

                                End If
                            End If

                        Case TransferMode.modeHTTP
                            If Not (MainForm.HTTPTransfer.SuccessXferURL = "") Then
                                If IsWebUrl(MainForm.HTTPTransfer.SuccessXferURL) Then
                                    p = New System.Diagnostics.ProcessStartInfo
                                    p.Verb = "open"
                                    p.WindowStyle = ProcessWindowStyle.Normal
                                    p.FileName = MainForm.HTTPTransfer.SuccessXferURL
                                    p.UseShellExecute = True
                                    p.CreateNoWindow = True

                                    Process.Start(p)

                                End If
                            End If
                    End Select

                    ' Remaining uploads go first, then any prep jobs left. If neither queue has
                    ' work, the program closes.
                    If TransferQueue.GetNextDoc <> "<<EOF>>" Then
                        ProcessTransferQ()
                        If TransferQueue.GetNextDoc() = "<<EOF>>" Then
                            ExitProgram()
                            Exit Sub

                        End If

                    ElseIf PrepQueue.GetNextDoc <> "<<EOF>>" Then
                        ProcessPrepareQ()

                    Else
                        ExitProgram()
                        Exit Sub

                    End If

                Case AppMode.modeLoginFail, AppMode.modeTransferFail
                    MainForm.UpdateProgress(0)
                    If g_AppMode = AppMode.modeLoginFail Then
                        WriteLog(LOG_FILE, My.Resources.IDS_LOGINFAILED)
                    Else
                        WriteLog(LOG_FILE, My.Resources.IDS_TRANSFERFAILED)
                    End If

                    ' Each failure uses up one try from the budget set when the round began.
                    TransferQueue.m_intTriesLeft -= 1

                    ' Only transfer failures reshuffle, and only with more than one job queued and
                    ' tries left. A login failure, or a single queued job, always falls through.
                    If TransferQueue.Count > 1 And TransferQueue.m_intTriesLeft > 0 And Not g_AppMode = AppMode.modeLoginFail Then
                        m_cancel_xfering = False
                        WriteLog(LOG_FILE, My.Resources.IDS_SHUFFLETQ)
                        ' Shuffle changes which job is at the head of the queue, so
                        ' ProcessTransferQ tries a different job next.
                        TransferQueue.Shuffle()
                        ProcessTransferQ()

                    ElseIf PrepQueue.GetNextDoc <> "<<EOF>>" Then
                        m_cancel_xfering = False
                        ' Otherwise pending prep work resumes. With none left, the program closes
                        ' and the failed job stays in TransferQueue.
                        ProcessPrepareQ()

                    Else
                        ExitProgram()
                        Exit Sub

                    End If

            End Select

        Catch ex As Exception
            ' Exceptions are only logged and the timer stays stopped, so no further step runs
            ' until something restarts Timer1.
            WriteLog(LOG_FILE, ": Timer1()  " & ex.ToString & vbNewLine & "at line " & Err.Erl)

        End Try

    End Sub

    ''' <summary>
    ''' Accepts only absolute URIs with the http or https scheme. Relative paths and other schemes
    ''' return False. Every Process.Start call in this class is guarded by this check.
    ''' </summary>
    Private Shared Function IsWebUrl(ByVal value As String) As Boolean
        Dim u As Uri = Nothing
        Return Uri.TryCreate(value, UriKind.Absolute, u) AndAlso _
            (u.Scheme = Uri.UriSchemeHttp OrElse u.Scheme = Uri.UriSchemeHttps)
    End Function

    ''' <summary>
    ''' A transfer object raises this after it has set the new mode through SetMode, so the next
    ''' tick acts on that mode.
    ''' </summary>
    Private Sub HTTPTransfer_EnableTimer() Handles HTTPTransfer.EnableTimer
        Timer1.Start()

    End Sub

    ''' <summary>
    ''' Errors from the UI update are swallowed so that a progress call can't break the transfer
    ''' callback. DoEvents then processes pending window messages.
    ''' </summary>
    Private Sub HTTPTransfer_HTTPDisplayInit(ByVal Display As String, ByVal Percent As Short) Handles HTTPTransfer.HTTPDisplayInit
        Try
            UpdateProgress(Percent)
            UpdateStatus1(Display)
        Catch ex As Exception
        End Try

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Progress percent and status text from HTTP go to the bar and the second label.
    ''' </summary>
    Private Sub HTTPTransfer_HTTPTransferProgress(ByVal Status As String, ByVal Percent As Short) Handles HTTPTransfer.HTTPTransferProgress
        Try
            UpdateProgress(Percent)
            UpdateStatus2(Status)
        Catch ex As Exception
        End Try

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Every protocol message is logged. ShowUser adds a modal message box.
    ''' </summary>
    Private Sub HTTPTransfer_ProtocolLog(ByVal Message As String, ByVal ErrorCode As Integer, ByVal ShowUser As Boolean) Handles HTTPTransfer.ProtocolLog
        WriteLog(LOG_FILE, Message)
        If ShowUser Then
            MessageBox.Show(Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End If

    End Sub

    ''' <summary>
    ''' The transfer objects change g_AppMode only through this handler and its FTP twin. The new
    ''' mode takes effect on the next tick.
    ''' </summary>
    Private Sub HTTPTransfer_SetMode(ByVal Mode As AppMode) Handles HTTPTransfer.SetMode
        g_AppMode = Mode

    End Sub

    ''' <summary>
    ''' Same role as HTTPTransfer_EnableTimer: it resumes the state machine after an FTP step.
    ''' </summary>
    Private Sub FTPTransfer_EnableTimer() Handles FTPTransfer.EnableTimer
        Timer1.Start()

    End Sub

    ''' <summary>
    ''' Same handling as the HTTP display-init event: errors are swallowed and DoEvents follows.
    ''' </summary>
    Private Sub FTPTransfer_FTPDisplayInit(ByVal Display As String, ByVal Percent As Short) Handles FTPTransfer.FTPDisplayInit
        Try
            UpdateProgress(Percent)
            UpdateStatus1(Display)
        Catch ex As Exception
        End Try

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' FTP progress goes to the bar and the second label.
    ''' </summary>
    Private Sub FTPTransfer_FTPTransferProgress(ByVal Status As String, ByVal Percent As Short) Handles FTPTransfer.FTPTransferProgress
        Try
            UpdateProgress(Percent)
            UpdateStatus2(Status)
        Catch ex As Exception
        End Try

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Logs every FTP message and shows it when ShowUser is set.
    ''' </summary>
    Private Sub FTPTransfer_ProtocolLog(ByVal message As String, ByVal ErrorCode As Integer, ByVal ShowUser As Boolean) Handles FTPTransfer.ProtocolLog
        WriteLog(LOG_FILE, message)
        If (ShowUser) Then
            MessageBox.Show(message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End If

    End Sub

    ''' <summary>
    ''' Sets the mode the next Timer1 tick acts on.
    ''' </summary>
    Private Sub FTPTransfer_SetMode(ByVal Mode As AppMode) Handles FTPTransfer.SetMode
        g_AppMode = Mode

    End Sub

    ''' <summary>
    ''' Sets up the global paths and the form, handles test mode, reads the transfer mode and starts
    ''' the first tick in modeIdle.
    ''' </summary>
    Private Sub MainWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ini As ClassIniFile

        ' MainForm is the global through which ProcessPrepareQ and ProcessTransferQ reach this
        ' form's queues and transfer objects, so it is set first.
        MainForm = Me

        Me.CenterToScreen()

        ' The job zips, the log and the helper INI all live under one per-user application data
        ' folder.
        APP_DATA_FOLDER = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LAUNCH! Web Helper\"
        LOG_FILE = APP_DATA_FOLDER & "LAUNCH! Web.log"
        INI_FILE = APP_DATA_FOLDER & "LAUNCH! Web.ini"

        ' make sure APP_DATA_FOLDER is created once, at program startup
        Try
            ' If the folder can't be created, the failure is logged and the form closes.
            Dim di As DirectoryInfo = New DirectoryInfo(APP_DATA_FOLDER)
            If Not (di.Exists) Then
                Directory.CreateDirectory(APP_DATA_FOLDER)
            End If

        Catch ex As Exception
            WriteLog(LOG_FILE, ex.Message & vbNewLine & APP_DATA_FOLDER)
            Me.Close()
        End Try

        Me.Icon = My.Resources.Lweb

        If My.Application.Info.Title <> "" Then
            Me.Text = "LAUNCH! Web Sender"
        Else
            Me.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If

        lblStatus1.Text = My.Resources.IDS_INITIALIZING
        lblStatus2.Text = ""
        pbProgress.Value = 0
        btnCancel.Text = My.Resources.IDB_CANCEL

        ' The cancel count starts at zero, so IsCancelled is false until the first click.
        m_cancel = 0

        ' look for test parameter
        If (InStr(1, Command(), "-test", CompareMethod.Text)) Then
            ' special case - enable testMode
            ' runs a proactive Q for testing license file
            ' does not affect NEXT lines of code below
            TransferQueue = New LaunchQueues(LaunchQueues.QueueType.qTest, "")
            TransferQueue.BuildTestQ()
            WriteLog(LOG_FILE, "Test Mode" & vbNewLine)

        End If

        ' With both queues empty there is nothing to do, so the form closes without starting the
        ' timer.
        If (PrepQueue.Count() = 0) And (TransferQueue.Count() = 0) Then
            Me.Close()
            Exit Sub

        End If

        ini = New ClassIniFile(INI_FILE)
        ' The helper INI's mode defaults to "0" and is converted to TransferMode. Anything other
        ' than modeFTP is logged as HTTP.
        g_TransferMode = ini.GetString("Helper Info", "TransferMode", "0")

        If (g_TransferMode = TransferMode.modeFTP) Then
            WriteLog(LOG_FILE, "Using FTP transfer")
        Else
            WriteLog(LOG_FILE, "Using HTTP transfer")

        End If

        g_AppMode = AppMode.modeIdle
        ' The first tick comes after 500 ms, in modeIdle, and picks which queue to work on.
        Timer1.Start()

    End Sub

#End Region

    ''' <summary>
    ''' Fills the shared icon and assembly name globals after the designer has built the controls.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MY_ICON = My.Resources.Lweb
        MY_HELPER_APP_ASSEMBLY = My.Application.Info.AssemblyName
        MY_HELPER_APP_PRODUCTNAME = My.Application.Info.ProductName

        Me.Icon = MY_ICON

    End Sub

End Class
