Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports LAUNCH_Web_Sender

''' <summary>A server the tests start as a process of its own on 127.0.0.1 and a free port.</summary>
Public Class ServerProcess
    Implements IDisposable

    ''' <summary>
    ''' Each server gets its own port, so servers in one test do not collide.
    ''' </summary>
    Public ReadOnly Port As Integer = FreePort()
    ''' <summary>
    ''' A new folder per server; the FTP server serves it and uploads land in it.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "launchweb-srv-" & Guid.NewGuid().ToString("N"))
    Private m_Process As System.Diagnostics.Process

    ''' <summary>Debian's pyftpdlib with one user and a folder that holds pub/incoming, writable unless asked.</summary>
    Public Shared Function Ftp(ByVal user As String, ByVal password As String, Optional ByVal writable As Boolean = True) As ServerProcess
        ' {0} and {1} are left for the constructor to fill with Port and Root. -w grants write
        ' access, so without it STOR is refused.
        Return New ServerProcess("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p {0} " & If(writable, "-w ", "") & "-d ""{1}"" -u """ & user & """ -P """ & password & """")
    End Function

    ''' <summary>The upload page stand-in, as the README starts it.</summary>
    Public Shared Function UploadPage(ByVal page As String, ByVal user As String, ByVal password As String) As ServerProcess
        ' UploadPage.exe is expected beside the test assembly and run under mono.
        Dim exe As String = Path.Combine(Path.GetDirectoryName(GetType(ServerProcess).Assembly.Location), "UploadPage.exe")
        Return New ServerProcess("mono", """" & exe & """ {0} ""{1}"" " & page & " " & user & " " & password)
    End Function

    Private Sub New(ByVal program As String, ByVal arguments As String)
        ' Made before the server starts, so pub/incoming exists for the first upload.
        Directory.CreateDirectory(Path.Combine(Root, "pub/incoming"))
        Dim psi As New ProcessStartInfo(program, String.Format(arguments, Port, Root))
        psi.UseShellExecute = False
        psi.RedirectStandardError = True
        psi.RedirectStandardOutput = True
        m_Process = System.Diagnostics.Process.Start(psi)
        ' Reading both outputs in the background keeps full pipes from stalling the server.
        m_Process.BeginErrorReadLine()
        m_Process.BeginOutputReadLine()
        ' Polls up to 100 times at 100 ms, about 10 seconds, until a connection succeeds. If it
        ' never does, the constructor returns anyway and the test fails on its first connect.
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                End Using
                Exit Sub
            Catch
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' One shared generator, so successive FreePort calls do not repeat the same sequence.
    ''' </summary>
    Private Shared r As New Random()

    ''' <summary>A free port below 32768: the Sender keeps the HTTP port in a Short.</summary>
    Public Shared Function FreePort() As Integer
        While True
            ' Next's upper bound is exclusive, so ports run from 20000 to 31999, all below 32768.
            Dim l As New TcpListener(IPAddress.Loopback, r.Next(20000, 32000))
            Try
                ' A port that is already taken throws SocketException on Start, and the loop tries
                ' another. Stopping the listener frees the port for the server.
                l.Start()
                FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
                l.Stop()
                Exit Function
            Catch ex As SocketException
            End Try
        End While
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills only a server that is still running; Root stays on disk.
        If Not m_Process.HasExited Then m_Process.Kill()
    End Sub

End Class

''' <summary>Records what ClassFTP or ClassHTTP raise.</summary>
Public Class TransferEvents
    Public Modes As New List(Of AppMode)
    Public TimerStarts As Integer
    Public Progress As Integer
    Public Log As String = ""
    ''' <summary>
    ''' WithEvents lets the Handles clauses below take the same events from both classes.
    ''' </summary>
    Public WithEvents Ftp As New ClassFTP
    Public WithEvents Http As New ClassHTTP

    Private Sub OnMode(ByVal Mode As AppMode) Handles Ftp.SetMode, Http.SetMode
        Modes.Add(Mode)
    End Sub
    Private Sub OnTimer() Handles Ftp.EnableTimer, Http.EnableTimer
        TimerStarts += 1
    End Sub
    Private Sub OnProgress(ByVal Status As String, ByVal Percent As Short) Handles Ftp.FTPTransferProgress, Http.HTTPTransferProgress
        Progress += 1
    End Sub
    Private Sub OnLog(ByVal Message As String, ByVal ErrorCode As Integer, ByVal ShowUser As Boolean) Handles Ftp.ProtocolLog, Http.ProtocolLog
        Log &= Message & vbLf
    End Sub
    ''' <summary>
    ''' Only valid after at least one SetMode; with none, Modes(-1) throws.
    ''' </summary>
    Public ReadOnly Property LastMode() As AppMode
        Get
            Return Modes(Modes.Count - 1)
        End Get
    End Property
End Class

''' <summary>
''' A scripted FTP control connection on 127.0.0.1: it greets with 220, hands each command to
''' answer with the writer for the reply, and says 221 to QUIT.
''' </summary>
Public Class ScriptedFtp
    Public ReadOnly Port As Integer
    ''' <summary>
    ''' Port 0 lets the system pick a free port, which the constructor reads back after Start.
    ''' </summary>
    Private m_Listener As New TcpListener(IPAddress.Loopback, 0)
    Private m_Script As Thread

    Public Sub New(ByVal answer As Action(Of String, StreamWriter))
        m_Listener.Start()
        Port = CType(m_Listener.LocalEndpoint, IPEndPoint).Port
        ' The script takes a single client and then ends. A second connection from the client
        ' under test is never accepted.
        m_Script = New Thread(Sub()
                                  Using c As TcpClient = m_Listener.AcceptTcpClient(), s As NetworkStream = c.GetStream()
                                      Dim r As New StreamReader(s)
                                      Dim w As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                                      w.WriteLine("220 ready")
                                      Dim line As String = r.ReadLine()
                                      ' The loop ends on QUIT or when the client closes the
                                      ' connection (ReadLine returns Nothing).
                                      While line IsNot Nothing AndAlso line <> "QUIT"
                                          answer(line, w)
                                          line = r.ReadLine()
                                      End While
                                      w.WriteLine("221 bye")
                                  End Using
                              End Sub)
        m_Script.Start()
    End Sub

    Public Sub Finish()
        ' Waits up to 5 seconds for the script to finish, then stops listening even if it has not.
        m_Script.Join(5000)
        m_Listener.Stop()
    End Sub
End Class

''' <summary>The Sender's transfer classes, zip step and queues, each as MainWindow calls it.</summary>
<Collection("UI")>
Public Class SenderPartsTests

    Private m_Folder As String = NewDataFolder()

    Private Function Payload(ByVal name As String, ByVal size As Integer) As String
        Dim data(size - 1) As Byte
        ' Seeded with the size, so the same size always gives the same bytes.
        Dim r As New Random(size)
        r.NextBytes(data)
        Dim f As String = m_Folder & name
        File.WriteAllBytes(f, data)
        Return f
    End Function

    <Fact>
    Public Sub Ftp_PassiveAndActiveUploadsArriveByteForByte()
        Using server As ServerProcess = ServerProcess.Ftp("joe", "pw1")
            For Each passive As Boolean In New Boolean() {True, False}
                Dim ev As New TransferEvents
                Dim f As String = Payload(If(passive, "pasv.zip", "port.zip"), 20000)
                ' The control connection and the FTP host are the same server here; the two empty
                ' strings are the firewall user and password, with no firewall.
                ev.Ftp.Initialize("127.0.0.1", server.Port, "127.0.0.1", server.Port, "joe", "pw1", "", "", "/pub/incoming", passive, FirewallType.ftNone)
                ev.Ftp.onLogon()
                Assert.Equal(AppMode.modeLoginSuccess, ev.LastMode)
                ' Another program reads the file while it is sent.
                Using hold As FileStream = File.OpenRead(f)
                    ' Another reader holds the file open with OpenRead, so the Sender must open it
                    ' with sharing that allows readers.
                    ev.Ftp.onTransfer(f)
                End Using
                ev.Ftp.CloseConnection()
                Assert.Equal(AppMode.modeTransferSuccess, ev.LastMode)
                ' One EnableTimer each from onLogon and onTransfer.
                Assert.Equal(2, ev.TimerStarts)
                Assert.True(ev.Progress > 0)
                ' No "Switching" line shows the chosen socket mode worked the first time.
                Assert.DoesNotContain("Switching", ev.Log)
                Assert.Equal(File.ReadAllBytes(f), File.ReadAllBytes(Path.Combine(server.Root, "pub/incoming", Path.GetFileName(f))))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Ftp_WrongPasswordUnknownHostMissingFolderOrFileOrRefusedStoreFails()
        Using server As ServerProcess = ServerProcess.Ftp("joe", "pw1")
            ' The same transfer object logs in once more, after a login that succeeded.
            Dim ev As New TransferEvents
            ev.Ftp.Initialize("127.0.0.1", server.Port, "127.0.0.1", server.Port, "joe", "pw1", "", "", "/pub/incoming", True, FirewallType.ftNone)
            ' This login succeeds, so the wrong password that follows is tested on an object that
            ' has logged in before.
            ev.Ftp.onLogon()
            ev.Ftp.CloseConnection()
            ev.Ftp.Initialize("127.0.0.1", server.Port, "127.0.0.1", server.Port, "joe", "wrong", "", "", "/pub/incoming", True, FirewallType.ftNone)
            ev.Ftp.onLogon()
            Assert.Equal(AppMode.modeLoginFail, ev.LastMode)
            ' The two EnableTimer raises come from the successful login and the failed one.
            Assert.Equal(2, ev.TimerStarts)

            ev = New TransferEvents
            ev.Ftp.Initialize("no-such-host.invalid", 21, "no-such-host.invalid", 21, "joe", "pw1", "", "", "/pub/incoming", True, FirewallType.ftNone)
            ev.Ftp.onLogon()
            Assert.Equal(AppMode.modeLoginFail, ev.LastMode)
            ' An unknown host fails during logon; with no transfer, only one timer start follows.
            Assert.Equal(1, ev.TimerStarts)

            ev = New TransferEvents
            ev.Ftp.Initialize("127.0.0.1", server.Port, "127.0.0.1", server.Port, "joe", "pw1", "", "", "/pub/incoming", True, FirewallType.ftNone)
            ev.Ftp.onLogon()
            ' A local file that does not exist fails the transfer, and nothing reaches the server.
            ev.Ftp.onTransfer(m_Folder & "gone.zip")
            ev.Ftp.CloseConnection()
            Assert.Equal(AppMode.modeTransferFail, ev.LastMode)
            Assert.False(File.Exists(Path.Combine(server.Root, "pub/incoming/gone.zip")))

            ev = New TransferEvents
            ' A remote folder that does not exist lets logon through (TimerStarts 2 counts logon
            ' and transfer) but fails the transfer.
            ev.Ftp.Initialize("127.0.0.1", server.Port, "127.0.0.1", server.Port, "joe", "pw1", "", "", "/no/such/folder", True, FirewallType.ftNone)
            ev.Ftp.onLogon()
            ev.Ftp.onTransfer(Payload("x.zip", 10))
            ev.Ftp.CloseConnection()
            Assert.Equal(AppMode.modeTransferFail, ev.LastMode)
            Assert.Equal(2, ev.TimerStarts)
        End Using

        ' A server that refuses the STOR once the passive data connection is open.
        Using server As ServerProcess = ServerProcess.Ftp("joe", "pw1", writable:=False)
            Dim ev As New TransferEvents
            ev.Ftp.Initialize("127.0.0.1", server.Port, "127.0.0.1", server.Port, "joe", "pw1", "", "", "/pub/incoming", True, FirewallType.ftNone)
            ev.Ftp.onLogon()
            Dim f As String = Payload("y.zip", 10)
            ' On its own thread, so the 20-second Join turns a hang into a failed assertion.
            ' Exceptions are swallowed so only the mode and timer count are checked.
            Dim upload As New Thread(Sub()
                                         Try
                                             ev.Ftp.onTransfer(f)
                                         Catch
                                         End Try
                                     End Sub)
            upload.Start()
            Assert.True(upload.Join(20000))
            Assert.Equal(AppMode.modeTransferFail, ev.LastMode)
            Assert.Equal(2, ev.TimerStarts)
        End Using
    End Sub

    <Fact>
    Public Sub Ftp_FirewallLoginsSendTheirCommands()
        Dim expected As New Dictionary(Of FirewallType, String)
        ' Host "ftp.example", user u and password p, firewall user fu and password fp. Each type
        ' has its own order, for example ftSite logs into the firewall and then names the host
        ' with SITE.
        expected(FirewallType.ftSite) = "USER fu|PASS fp|SITE ftp.example|USER u|PASS p"
        expected(FirewallType.ftUserAfterLogin) = "USER fu|PASS fp|USER u@ftp.example|PASS p"
        expected(FirewallType.ftProxyOpen) = "OPEN ftp.example|USER u|PASS p"
        expected(FirewallType.ftTransparent) = "USER fu|PASS fp|USER u|PASS p"
        expected(FirewallType.ftUserNoLogin) = "USER u@ftp.example|PASS p"
        expected(FirewallType.ftFUserAtHost) = "USER fu@ftp.example|PASS fp|USER u|PASS p"
        expected(FirewallType.ftUserAtHostFUser) = "USER u@ftp.example fu|PASS p|ACCT fp"
        expected(FirewallType.ftUserAtFUserAtHost) = "USER u@fu@ftp.example|PASS p@fp"
        expected(FirewallType.ftRaptor) = "USER u fu|PASS p|ACCT fp"
        For Each kv As KeyValuePair(Of FirewallType, String) In expected
            ' A scripted control connection that answers 331 to every command, which lets each
            ' login go through all of its steps. It is the firewall; the FTP host is only a name.
            Dim commands As New List(Of String)
            Dim script As New ScriptedFtp(Sub(line, w)
                                              commands.Add(line)
                                              ' 331 to every line keeps each login going to its
                                              ' last step; no command is ever refused.
                                              w.WriteLine("331 go on")
                                          End Sub)
            Dim ev As New TransferEvents
            ' The scripted server is the firewall on the control connection; the FTP host only
            ' appears inside the commands.
            ev.Ftp.Initialize("127.0.0.1", script.Port, "ftp.example", 21, "u", "p", "fu", "fp", "/", True, kv.Key)
            ev.Ftp.onLogon()
            ev.Ftp.CloseConnection()
            script.Finish()
            ' The list holds only the login commands, since the script stops collecting at QUIT.
            Assert.Equal(kv.Value, String.Join("|", commands))
            Assert.Equal(AppMode.modeLoginSuccess, ev.LastMode)
        Next
    End Sub

    <Fact>
    Public Sub Ftp_DataConnectionFailingAfterStor_IsAnsweredBeforeTheSwitch()
        ' A scripted server whose connection to the PORT address fails after it has answered the
        ' STOR with 150, so 425 follows; it takes a moment over PASV, and the passive retry then
        ' gets the file.
        Dim data As New TcpListener(IPAddress.Loopback, 0)
        data.Start()
        Dim received As New MemoryStream
        Dim stores As Integer = 0
        Dim script As New ScriptedFtp(Sub(line, w)
                                          Select Case line.Split(" "c)(0)
                                              ' PASS and any other command fall to Case Else and
                                              ' get 200.
                                              Case "USER" : w.WriteLine("331 go on")
                                              Case "CWD" : w.WriteLine("250 ok")
                                              Case "PASV"
                                                  ' The 200 ms pause before answering PASV is the
                                                  ' moment the test's own comment above describes.
                                                  Thread.Sleep(200)
                                                  Dim p As Integer = CType(data.LocalEndpoint, IPEndPoint).Port
                                                  ' The port is sent as two bytes: 40000 becomes
                                                  ' 156,64, because 156 * 256 + 64 = 40000.
                                                  w.WriteLine("227 Passive (127,0,0,1," & (p \ 256) & "," & (p Mod 256) & ")")
                                              Case "STOR"
                                                  w.WriteLine("150 opening")
                                                  stores += 1
                                                  ' The first STOR is the active attempt. After 150 it
                                                  ' waits 300 ms, then reports 425, so the failure
                                                  ' comes after the transfer looked started.
                                                  If stores = 1 Then
                                                      Thread.Sleep(300)
                                                      w.WriteLine("425 no data connection")
                                                  Else
                                                      ' The second STOR is the passive retry. It takes the
                                                      ' data connection on the listener PASV named and
                                                      ' copies everything into received.
                                                      Using d As TcpClient = data.AcceptTcpClient()
                                                          d.GetStream().CopyTo(received)
                                                      End Using
                                                      w.WriteLine("226 stored")
                                                  End If
                                              Case Else : w.WriteLine("200 ok")
                                          End Select
                                      End Sub)
        Dim ev As New TransferEvents
        ' False starts in active mode, so the fallback to PASV is what the test watches.
        ev.Ftp.Initialize("127.0.0.1", script.Port, "127.0.0.1", script.Port, "u", "p", "", "", "/", False, FirewallType.ftNone)
        ev.Ftp.onLogon()
        Dim f As String = Payload("z.zip", 3000)
        ev.Ftp.onTransfer(f)
        ev.Ftp.CloseConnection()
        script.Finish()
        data.Stop()
        ' The log line shows the Sender switched by itself after 425.
        Assert.Contains("PORT failed. Switching to PASV", ev.Log)
        Assert.Equal(AppMode.modeTransferSuccess, ev.LastMode)
        Assert.Equal(File.ReadAllBytes(f), received.ToArray())
    End Sub

    <Fact>
    Public Sub Zip_CompressFilesAsThePrepareQueueCallsIt()
        MainForm = New MainWindow
        Dim a As String = Payload("a.doc", 5000)
        Dim job As String = WriteJob(m_Folder, "job3.txt", "FilePrefix=job3", "File1=" & a)
        Dim zip As String = m_Folder & "job3.zip"
        ' Level 9, no password, PathType.None stores bare names, so the entries are "a.doc" and
        ' "job3.txt". The last two flags are as the prepare queue passes them.
        Assert.True(Compression.Zip.CompressFiles(New String() {a, job}, zip, 9, "", Compression.Zip.PathType.None, True, False))
        ' VerifyArchive reads the archive back and passes on a good one.
        Assert.True(Compression.Zip.VerifyArchive(zip, True))
        Dim z As New ICSharpCode.SharpZipLib.Zip.ZipFile(zip)
        Assert.NotNull(z.GetEntry("a.doc"))
        Assert.NotNull(z.GetEntry("job3.txt"))
        Assert.False(z.GetEntry("a.doc").IsCrypted)
        z.Close()

        ' A non-empty password encrypts each entry, and TestArchive passes once the same password
        ' is set.
        Assert.True(Compression.Zip.CompressFiles(New String() {a, job}, zip, 9, DeCrypt("frperg"), Compression.Zip.PathType.None, True, False))
        z = New ICSharpCode.SharpZipLib.Zip.ZipFile(zip)
        Assert.True(z.GetEntry("a.doc").IsCrypted)
        z.Password = "secret"
        Assert.True(z.TestArchive(True))
        z.Close()

        ' A missing input fails the whole call and leaves no partial archive behind.
        Assert.False(Compression.Zip.CompressFiles(New String() {a, m_Folder & "gone.doc"}, m_Folder & "bad.zip", 9, "", Compression.Zip.PathType.None, True, False))
        Assert.False(File.Exists(m_Folder & "bad.zip"))
        ' A job zipped again whose file has gone keeps the archive it had.
        Assert.False(Compression.Zip.CompressFiles(New String() {a, m_Folder & "gone.doc"}, zip, 9, "", Compression.Zip.PathType.None, True, False))
        ' Rezipping over an existing archive that fails keeps the earlier archive whole.
        Assert.True(Compression.Zip.VerifyArchive(zip, False))

        ' With Relative, a file in the data folder still gets its bare name as its entry.
        Assert.True(Compression.Zip.CompressFiles(New String() {a, job}, zip, 9, "", Compression.Zip.PathType.Relative, True, False))
        z = New ICSharpCode.SharpZipLib.Zip.ZipFile(zip)
        Assert.NotNull(z.GetEntry("a.doc"))
        z.Close()
    End Sub

    <Fact>
    Public Sub Zip_ExtractMakesFolderEntriesAndRollsBackToTheFilesThereBefore()
        MainForm = New MainWindow
        ' Entries as most archivers write them: a folder, then the files.
        Dim zip As String = m_Folder & "dirs.zip"
        ' "sub/" is a folder entry with no data; the two files get three bytes each.
        Using z As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(zip))
            For Each name As String In New String() {"sub/", "sub/b.doc", "c.doc"}
                z.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry(name))
                If Not name.EndsWith("/") Then z.Write(New Byte() {1, 2, 3}, 0, 3)
            Next
        End Using
        Dim dest As String = m_Folder & "out"
        ' The folder entry becomes a directory, so sub/b.doc is written under it.
        Assert.True(Compression.Zip.ExtractAllEntries(zip, dest))
        Assert.Equal(3, File.ReadAllBytes(dest & "/sub/b.doc").Length)
        ' Asking for a name the archive lacks returns False.
        Assert.False(Compression.Zip.ExtractEntryByName(zip, dest, "none.doc"))

        ' Overwriting b.doc, then failing on c.doc, where a folder stands: b.doc is as it was.
        File.WriteAllText(dest & "/sub/b.doc", "old")
        File.Delete(dest & "/c.doc")
        Directory.CreateDirectory(dest & "/c.doc")
        ' c.doc cannot be written over a directory, so the call fails, and b.doc, already
        ' overwritten, is put back as it was.
        Assert.False(Compression.Zip.ExtractAllEntries(zip, dest, Compression.Zip.PathType.Relative, True, False))
        Assert.Equal("old", File.ReadAllText(dest & "/sub/b.doc"))
    End Sub

    ''' <summary>Both parts keep a copy of LaunchQueues; the same rules hold for each.</summary>
    <Fact>
    Public Sub Queues_AddCountRemoveShuffleAndClear()
        For Each q As Object In New Object() {New LaunchQueues(LaunchQueues.QueueType.qPrepare, m_Folder), _
                                              New LAUNCH_Web_Helper.LaunchQueues(LAUNCH_Web_Helper.LaunchQueues.QueueType.qPrepare, m_Folder)}
            Assert.Equal(0, q.Count())
            ' An empty queue answers "<<EOF>>" rather than Nothing or an empty string.
            Assert.Equal("<<EOF>>", q.GetNextDoc())
            Dim one As String = WriteJob(m_Folder, "one.txt", "FilePrefix=one")
            File.WriteAllText(m_Folder & "one.zip", "z")
            ' Add takes the path as given; two.txt does not even have to exist.
            q.Add(one)
            q.Add(m_Folder & "two.txt")
            Assert.Equal(2, q.Count())
            ' With two jobs, Shuffle brings the second, two.txt, to the front.
            q.Shuffle()
            Assert.Equal(m_Folder & "two.txt", q.GetNextDoc())
            ' Another program reads the queue while the job is taken off it.
            Using hold As FileStream = File.OpenRead(m_Folder & "Prepare.lch")
                ' Remove returns the path it took off, and it works while another reader holds
                ' Prepare.lch open.
                Assert.Equal(m_Folder & "two.txt", q.Remove())
            End Using
            Assert.Equal(one, q.GetNextDoc())
            ' Clear returns how many jobs it dropped. True also deletes each job file, the zip
            ' beside it and the queue file.
            Assert.Equal(1, q.Clear(True))
            Assert.False(File.Exists(one))
            Assert.False(File.Exists(m_Folder & "one.zip"))
            Assert.False(File.Exists(m_Folder & "Prepare.lch"))
        Next
    End Sub

    <Fact>
    Public Sub Http_UploadArrivesByteForByteWithItsSubmitTime()
        Using page As ServerProcess = ServerProcess.UploadPage("/JobUpload.asp", "Helper", "pw2")
            Dim port As Integer = page.Port
            Dim store As String = page.Root
            Dim ev As New TransferEvents
            ' No scheme, "N" for plain http, and the port the page listens on; the firewall type
            ' is not used for HTTP.
            ev.Http.Initialize(FirewallType.ftNone, "127.0.0.1/JobUpload.asp", "N", port, "Helper", "pw2")
            ev.Http.TestConnection()
            Assert.Equal(AppMode.modeLoginSuccess, ev.LastMode)
            Dim f As String = Payload("job4.zip", 50000)
            ' Two parts: the submit time as a text field, then the file. The page stores the
            ' fields in form.txt and the file under its own name.
            Dim item(1) As ClassHTTP.UploadItem
            item(0).FieldName = "File1_SubmitTime"
            item(0).FieldValue = "12/15/2026 10:00:00"
            item(0).FieldType = ClassHTTP.FormFieldType.typeField
            item(1).FieldName = "File1"
            item(1).FieldValue = f
            item(1).FieldType = ClassHTTP.FormFieldType.typeUpload
            ev.Http.OnTransfer(item)
            Assert.Equal(AppMode.modeTransferSuccess, ev.LastMode)
            Assert.Equal(2, ev.TimerStarts)
            ' 50000 bytes take 13 blocks of at most 4096 bytes, plus one final 100% event, so
            ' Progress is 14.
            Assert.True(ev.Progress > 1)
            Assert.Equal(File.ReadAllBytes(f), File.ReadAllBytes(Path.Combine(store, "job4.zip")))
            Assert.Equal("File1_SubmitTime=12/15/2026 10:00:00", File.ReadAllText(Path.Combine(store, "form.txt")).Trim())
        End Using
    End Sub

    <Fact>
    Public Sub Http_WrongPasswordNoServerOrUnknownPageFails()
        Using page As ServerProcess = ServerProcess.UploadPage("/JobUpload.asp", "Helper", "pw2")
            Dim port As Integer = page.Port
            Dim ev As New TransferEvents
            ev.Http.Initialize(FirewallType.ftNone, "127.0.0.1/JobUpload.asp", "N", port, "Helper", "wrong")
            ev.Http.TestConnection()
            Assert.Equal(AppMode.modeLoginFail, ev.LastMode)

            ev = New TransferEvents
            ' A free port has nothing listening on it, so no answer comes and the status is 0.
            ev.Http.Initialize(FirewallType.ftNone, "127.0.0.1/JobUpload.asp", "N", ServerProcess.FreePort(), "Helper", "pw2")
            ev.Http.TestConnection()
            Assert.Equal(AppMode.modeLoginFail, ev.LastMode)

            ev = New TransferEvents
            ' An unknown page answers with a non-2xx status, so OnTransfer fails even without a
            ' TestConnection first.
            ev.Http.Initialize(FirewallType.ftNone, "127.0.0.1/Elsewhere.asp", "N", port, "Helper", "pw2")
            Dim item(0) As ClassHTTP.UploadItem
            item(0).FieldName = "File1"
            item(0).FieldValue = Payload("job5.zip", 100)
            item(0).FieldType = ClassHTTP.FormFieldType.typeUpload
            ev.Http.OnTransfer(item)
            Assert.Equal(AppMode.modeTransferFail, ev.LastMode)
            ' Only OnTransfer ran, hence one timer start.
            Assert.Equal(1, ev.TimerStarts)
        End Using
    End Sub

End Class

''' <summary>
''' The Sender's own flow: MainWindow's Load and its timer states, with the queues in the data
''' folder; test mode as Load builds it for -test.
''' </summary>
<Collection("UI")>
Public Class SenderFlowTests
    Implements IDisposable

    Private m_Folder As String = NewDataFolder()
    ''' <summary>
    ''' No is the answer to every question the Sender asks, including the storage question in
    ''' NotEnoughStorage.
    ''' </summary>
    Private m_Watcher As New DialogWatcher(DialogResult.No)
    ''' <summary>
    ''' A new window per test; it is disposed along with the watcher.
    ''' </summary>
    Private m_Form As New MainWindow

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Watcher.Dispose()
        ' Its X window goes too: the Helper looks for the Sender by that window's title.
        m_Form.Dispose()
        ' Lets the window close fully before the next test starts its own Sender.
        Application.DoEvents()
    End Sub

    ''' <summary>Shows the Sender and pumps its messages until it has closed itself.</summary>
    Private Sub RunSender()
        m_Form.Show()
        ' Waits until the Sender has hidden or disposed itself, up to PumpUntil's limit of 60.
        PumpUntil(Function() m_Form.IsDisposed OrElse Not m_Form.Visible, 60)
        Assert.False(m_Form.Visible)
    End Sub

    ''' <summary>The test queue and test job, as Load makes them for -test, pointed at this machine.</summary>
    Private Function BuildTestJob(ByVal ParamArray settings() As String) As ClassIniFile
        ' The test queue has no data folder argument; BuildTestQ writes the test job 0000.txt and
        ' its test file 0000.tst.
        m_Form.TransferQueue = New LaunchQueues(LaunchQueues.QueueType.qTest, "")
        m_Form.TransferQueue.BuildTestQ()
        Dim job As New ClassIniFile(m_Folder & "0000.txt")
        For Each s As String In settings
            ' Each setting is split on "=" and only the first two pieces are used, so a value must
            ' not contain "=" itself.
            job.WriteString("LAUNCH", s.Split("="c)(0), s.Split("="c)(1))
        Next
        Return job
    End Function

    <Fact>
    Public Sub EmptyQueues_ClosesItself()
        RunSender()
        ' With nothing queued, the Sender closes without logging a line.
        Assert.Equal("", ReadLog(m_Folder))
    End Sub

    <Fact>
    Public Sub PrepareJobWithWrongLicence_IsLoggedAndRemoved()
        Dim job As String = WriteJob(m_Folder, "job6.txt", "FilePrefix=job6", "LicField1=Company", "Company=ACME", "LicKey=WRONG")
        File.WriteAllText(m_Folder & "Prepare.lch", job & vbLf)
        RunSender()
        ' The log names the job by its full path after the bad-licence text.
        Assert.Contains(LAUNCH_Web_Sender.My.Resources.IDS_BADLICENSE & " (" & job & ")", ReadLog(m_Folder))
        Assert.False(File.Exists(m_Folder & "Prepare.lch"))
        ' The job is removed before zipping, so no archive is left.
        Assert.False(File.Exists(m_Folder & "job6.zip"))
    End Sub

    <Fact>
    Public Sub TestMode_Ftp_SendsTheTestFile()
        ' BuildTestQ's user and password (stored with rot13), on this machine's port.
        Using server As ServerProcess = ServerProcess.Ftp("testuser", DeCrypt("PASSWORD_PLACEHOLDER"))
            ' Points the test job at this machine's server instead of the host BuildTestQ writes.
            BuildTestJob("FTPHost=127.0.0.1", "FTPPort=" & server.Port)
            RunSender()
            Assert.Equal(File.ReadAllBytes(m_Folder & "0000.tst"), File.ReadAllBytes(Path.Combine(server.Root, "pub/incoming/0000.tst")))
            Assert.False(File.Exists(m_Folder & "0000.txt"))
            ' After a good test send, both the test job and the test queue file are gone.
            Assert.False(File.Exists(m_Folder & "TestX.lch"))
            Assert.Contains("http://www.printjobs.example/TestSucceeded.asp", ReadBrowserLog())
        End Using
    End Sub

    <Fact>
    Public Sub TestMode_FtpThroughFirewall_SendsTheTestFileToTheFirewall()
        ' [Firewall Info] as the Firewall dialog writes it; a pyftpdlib whose user is user@host
        ' stands in for a "USER with no logon" firewall. The job's FTP host is never looked up.
        Using firewall As ServerProcess = ServerProcess.Ftp("testuser@ftp.printjobs.example", DeCrypt("PASSWORD_PLACEHOLDER"))
            ' DataSocketMode goes under the INI's last section, before the new [Firewall Info].
            ' Empty firewall user and password fit ftUserNoLogin, which sends only "USER
            ' user@host" and the job's password.
            File.AppendAllText(m_Folder & "LAUNCH! Web.ini", "DataSocketMode=PASV" & vbLf & "[Firewall Info]" & vbLf & "FirewallInUse=1" & vbLf & _
                               "FirewallType=" & CInt(FirewallType.ftUserNoLogin) & vbLf & "FTPHost=127.0.0.1" & vbLf & "FTPPort=" & firewall.Port & vbLf & _
                               "FTPUserID=" & vbLf & "FTPPassword=" & vbLf)
            ' The job keeps its own FTP host, so the firewall server's account is named user@host
            ' to match.
            BuildTestJob()
            RunSender()
            Assert.Equal(File.ReadAllBytes(m_Folder & "0000.tst"), File.ReadAllBytes(Path.Combine(firewall.Root, "pub/incoming/0000.tst")))
            Assert.False(File.Exists(m_Folder & "0000.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub TestMode_Http_SendsTheTestFile()
        ' Switches the Sender to HTTP for this test's data folder.
        File.AppendAllText(m_Folder & "LAUNCH! Web.ini", "TransferMode=1" & vbLf)
        Using page As ServerProcess = ServerProcess.UploadPage("/JobUpload.asp", "Helper", DeCrypt("PASSWORD_PLACEHOLDER"))
            Dim port As Integer = page.Port
            ' ServerSSL=N keeps it on plain http at the page's port.
            BuildTestJob("ServerHost=127.0.0.1", "ServerSSL=N", "Port=" & port)
            RunSender()
            Assert.Equal(File.ReadAllBytes(m_Folder & "0000.tst"), File.ReadAllBytes(Path.Combine(page.Root, "0000.tst")))
            ' The Sender adds File1_SubmitTime as a form field beside the file.
            Assert.Contains("File1_SubmitTime=", File.ReadAllText(Path.Combine(page.Root, "form.txt")))
            Assert.False(File.Exists(m_Folder & "0000.txt"))
            Assert.Contains("http://www.printjobs.example/TestSucceeded.asp", ReadBrowserLog())
        End Using
    End Sub

    <Fact>
    Public Sub NotEnoughStorage_AsksAndNoDropsTheJob()
        Using server As ServerProcess = ServerProcess.Ftp("testuser", DeCrypt("PASSWORD_PLACEHOLDER"))
            ' One byte of storage is less than the test file needs, so the Sender asks before
            ' sending.
            BuildTestJob("FTPHost=127.0.0.1", "FTPPort=" & server.Port, "AvailableStorageBytes=1")
            RunSender()
            ' The question names the file, and the No from the watcher drops the job without
            ' sending it.
            Assert.True(m_Watcher.Saw(String.Format(LAUNCH_Web_Sender.My.Resources.IDS_NOFILESSPACE, "0000.tst")))
            Assert.False(File.Exists(m_Folder & "0000.txt"))
            Assert.False(File.Exists(Path.Combine(server.Root, "pub/incoming/0000.tst")))
        End Using
    End Sub

End Class
