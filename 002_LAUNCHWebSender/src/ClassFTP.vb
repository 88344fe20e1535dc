' Runs an FTP client over raw sockets that logs on through one of several firewall or proxy login
' schemes and uploads a single file, reporting progress and outcome through events rather than
' return values. Initialize stores hosts, credentials, directory, passive flag and firewall type;
' onLogon then opens the control connection and runs one login helper, and onTransfer changes
' directory, sets binary type and calls Upload. Every command goes through SendCommand, which
' writes one CRLF-terminated line and blocks in ReadReply until a reply line whose code is
' followed by a space arrives, leaving its text, code and first digit in shared fields for the
' caller to test. Upload gets its data connection from CreateDataSocket, passive via PASV or
' active via PORT and an asynchronous accept, and retries once with the other mode. The reply and
' socket fields are overwritten by each command, so calls must not overlap.
Imports System.IO
Imports System.ComponentModel
Imports System.Net
Imports System.Text
Public Class ClassFTP

    ''' <summary>
    ''' Because a VB array declaration gives the upper bound, m_aBuffer below holds BLOCK_SIZE + 1 =
    ''' 4097 bytes, and all reads use that full Length.
    ''' </summary>
    Public Const BLOCK_SIZE As Integer = 4096

    ''' <summary>
    ''' Shared by ReadLine for reply bytes and by Upload for file chunks; its contents only mean
    ''' something until the next read.
    ''' </summary>
    Private m_aBuffer(BLOCK_SIZE) As Byte
    ''' <summary>
    ''' Replies and commands go through ASCII, so any reply byte above 127 decodes as '?'.
    ''' </summary>
    Private ASCII As Encoding = Encoding.ASCII
    ''' <summary>
    ''' Byte count of the last Receive or file Read; ReadLine's loop and Upload's send loop both
    ''' test it.
    ''' </summary>
    Private m_iBytes As Integer

    ''' <summary>
    ''' Control connection, created in onLogon and set to Nothing by Cleanup; CreateDataSocket also
    ''' reads the addresses of both its ends.
    ''' </summary>
    Private m_objClientSocket As System.Net.Sockets.Socket
    ''' <summary>
    ''' Full three-digit code of the last reply, e.g. 227 for a PASV answer.
    ''' </summary>
    Private m_iRetValue As Integer
    ''' <summary>
    ''' First digit of the last reply code, compared against FTPResponse; 331 gives 3 (FTP_CONTINUE)
    ''' and 230 gives 2 (FTP_COMPLETE).
    ''' </summary>
    Private m_iResponse As Integer
    Private m_bLoggedIn As Boolean
    ''' <summary>
    ''' Accumulates raw text inside ReadLine and then holds the chosen reply line; ReadReply clears
    ''' it before each read.
    ''' </summary>
    Private m_sMes As String
    ''' <summary>
    ''' Last reply line, parsed for the code fields and copied into MessageString when an operation
    ''' fails.
    ''' </summary>
    Private m_sReply As String

    ''' <summary>
    ''' Data connection: the passive socket, the active listening socket, or the accepted socket
    ''' that ReceiveCallback writes here from a thread-pool thread.
    ''' </summary>
    Private m_DataSocket As System.Net.Sockets.Socket = Nothing
    ''' <summary>
    ''' Pending active-mode accept; CreateDataSocket waits on its handle and Upload resets it when
    ''' it drops the data socket.
    ''' </summary>
    Private m_asyncAccept As System.IAsyncResult = Nothing

    ''' <summary>
    ''' Server name sent in SITE, OPEN or user@host USER arguments and shown in progress text; the
    ''' control connection itself dials m_firewall_host.
    ''' </summary>
    Private m_ftp_host As String
    Private m_ftp_port As Long
    Private m_ftp_user As String
    Private m_ftp_pass As String

    ''' <summary>
    ''' Endpoint that onLogon actually dials; Initialize fills it from strRemoteHost and
    ''' lngRemotePort.
    ''' </summary>
    Private m_firewall_host As String
    Private m_firewall_port As Long
    Private m_firewall_user As String
    Private m_firewall_pass As String
    Private m_ftp_dir As String

    Private m_strSuccessXferURL As String
    Private m_strFailedXferURL As String
    Private m_bCompressionOn As Boolean

    ''' <summary>
    ''' Selects the login helper in onLogon; values not listed there fall back to L_NormalLogin.
    ''' </summary>
    Private m_firewall_type As FirewallType
    ''' <summary>
    ''' True for PASV, False for PORT; Upload flips it once when a data connection fails, and the
    ''' flipped value stays for later uploads.
    ''' </summary>
    Private m_passive_mode As Boolean

    ''' <summary>
    ''' Raised when onLogon finishes and at the end of each transfer path, including the failure
    ''' exits inside CreateDataSocket.
    ''' </summary>
    Public Event EnableTimer()
    Public Event SetMode(ByVal Mode As AppMode)
    ''' <summary>
    ''' ShowUser is True for failure messages meant for the user; connection progress passes False.
    ''' </summary>
    Public Event ProtocolLog(ByVal message As String, ByVal ErrorCode As Integer, ByVal ShowUser As Boolean)
    ''' <summary>
    ''' Percent is -1 while connecting and 0 when a file send begins.
    ''' </summary>
    Public Event FTPDisplayInit(ByVal Display As String, ByVal Percent As Short)
    ''' <summary>
    ''' Status is a rate string such as "512.00 Kbps"; Percent is clamped to at most 100.
    ''' </summary>
    Public Event FTPTransferProgress(ByVal Status As String, ByVal Percent As Short)

    ''' <summary>
    ''' Holds the server reply explaining the latest failure; failing paths set it, successful ones
    ''' leave the earlier value in place.
    ''' </summary>
    Private m_sMessageString As String

    ''' <summary>
    ''' Mirrors the first digit of an FTP reply code as left in m_iResponse: 1 preliminary, 2
    ''' completed, 3 more input needed, 4 transient failure, 5 permanent failure.
    ''' </summary>
    Public Enum FTPResponse
        FTP_PRELIM = 1
        FTP_COMPLETE = 2
        FTP_CONTINUE = 3
        FTP_RETRY = 4
        FTP_ERROR = 5
    End Enum

    Public Property MessageString() As String
        Get
            Return m_sMessageString
        End Get

        Set(ByVal Value As String)
            m_sMessageString = Value
        End Set
    End Property

    Public Property SuccessXferURL() As String
        Get
            Return m_strSuccessXferURL
        End Get
        Set(ByVal Value As String)
            m_strSuccessXferURL = Value
        End Set
    End Property

    Public Property FailedXferURL() As String
        Get
            Return m_strFailedXferURL
        End Get
        Set(ByVal Value As String)
            m_strFailedXferURL = Value
        End Set
    End Property

    Public Property CompressionOn() As Boolean
        Get
            Return m_bCompressionOn
        End Get
        Set(ByVal Value As Boolean)
            m_bCompressionOn = Value
        End Set
    End Property

    ''' <summary>
    ''' Arguments are Object and converted implicitly on assignment, so a value that cannot convert,
    ''' such as non-numeric port text, throws here. strFTPPort lands in m_ftp_port, while onLogon
    ''' connects to m_firewall_port from lngRemotePort.
    ''' </summary>
    Public Sub Initialize(ByVal strRemoteHost As Object, ByVal lngRemotePort As Object, ByVal strFTPHost As Object, ByVal strFTPPort As Object, ByVal strFTPUser As Object, ByVal strFTPPass As Object, ByVal strFWUser As Object, ByVal strFWPass As Object, ByVal strFTPDir As Object, ByVal bFTPpasv As Object, ByVal inFWType As Object)
        m_firewall_host = strRemoteHost
        m_firewall_port = lngRemotePort
        m_firewall_user = strFWUser
        m_firewall_pass = strFWPass

        m_ftp_host = strFTPHost
        m_ftp_port = strFTPPort
        m_ftp_user = strFTPUser
        m_ftp_pass = strFTPPass
        m_ftp_dir = strFTPDir

        m_passive_mode = bFTPpasv
        m_firewall_type = inFWType
    End Sub


    ''''''''''''
    ' FTP calls
    ''''''''''''

    Public Sub onLogon()
        ' Stays False unless a login helper returns True, so a bad greeting falls through to the
        ' Cleanup below.
        Dim bSuccess As Boolean

        ' A new logon starts logged out, so an earlier success is not reported again.
        m_bLoggedIn = False

        ' create the socket instance
        m_objClientSocket = New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)

        RaiseEvent FTPDisplayInit(My.Resources.IDS_CONNECTING, -1)
        RaiseEvent ProtocolLog(My.Resources.IDS_CONNECTING + " (" + m_ftp_host + ")", 0, False)

        Try
            ' A host that can't be looked up, or a failed connect, reports login failure and
            ' re-enables the timer before returning.
            ' connect to the remote host
            Dim ep As System.Net.IPEndPoint = New System.Net.IPEndPoint(System.Net.Dns.GetHostEntry(m_firewall_host).AddressList(0), m_firewall_port)
            m_objClientSocket.Connect(ep)
        Catch ex As Exception
            Cleanup()
            RaiseEvent ProtocolLog(ex.Message, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            RaiseEvent EnableTimer()
            Exit Sub
        End Try


        '  Get the status returned after connecting
        ReadReply()

        ' A server must greet with 220 before any login command; any other code, such as 421,
        ' closes the connection with the greeting kept in MessageString.
        If m_iRetValue <> 220 Then
            CloseConnection()
            MessageString = m_sReply
            RaiseEvent SetMode(AppMode.modeLoginFail)
        Else
            ' Each helper sends its own USER, PASS, ACCT, SITE or OPEN sequence and raises
            ' modeLoginFail itself on a rejected reply.
            Select Case m_firewall_type
                Case FirewallType.ftNone
                    bSuccess = L_NormalLogin()
                Case FirewallType.ftSite
                    bSuccess = L_SiteLogin()
                Case FirewallType.ftUserAfterLogin
                    bSuccess = L_UserAfterLogin()
                Case FirewallType.ftProxyOpen
                    bSuccess = L_ProxyOpen()
                Case FirewallType.ftTransparent
                    bSuccess = L_Transparent()
                Case FirewallType.ftUserNoLogin
                    bSuccess = L_UserNoLogin()
                Case FirewallType.ftFUserAtHost
                    bSuccess = L_FUserAtHost()
                Case FirewallType.ftUserAtHostFUser
                    bSuccess = L_UserAtHostFUser()
                Case FirewallType.ftUserAtFUserAtHost
                    bSuccess = L_UserAtFUserAtHost()
                Case FirewallType.ftRaptor
                    bSuccess = L_UserFUser()
                Case Else
                    bSuccess = L_NormalLogin()
            End Select
        End If

        ' On success the control connection stays open for onTransfer; on failure Cleanup drops
        ' it, doing nothing if a helper already did.
        If bSuccess Then
            m_bLoggedIn = True
            RaiseEvent SetMode(AppMode.modeLoginSuccess)
        Else
            Cleanup()
        End If

        RaiseEvent EnableTimer()
    End Sub

    ''' <summary>
    ''' A 213 reply such as "213 1024" has its text after the code and space parsed, giving 1024;
    ''' any other code returns 0, so 0 stands for both no size and an empty file.
    ''' </summary>
    Public Function GetFileSize(ByVal sFileName As String) As Long
        SendCommand("SIZE " & sFileName)
        ' return 0 if the size is not available
        GetFileSize = 0

        ' if the file does exist then return the size .
        If m_iRetValue = 213 Then
            ' Long.Parse throws if anything but a number follows the four-character prefix.
            GetFileSize = Long.Parse(m_sReply.Substring(4))
        Else
            MessageString = m_sReply
        End If

    End Function

    ''' <summary>
    ''' USER then PASS: 2xx after USER means no password is needed, 3xx asks for PASS, anything else
    ''' fails at once; after PASS both 2xx and 3xx count as logged in. It raises modeLoginSuccess
    ''' itself, and onLogon raises it again on a True return; on failure it calls Cleanup and raises
    ''' modeLoginFail.
    ''' </summary>
    Private Function L_NormalLogin() As Boolean
        L_NormalLogin = False
        SendCommand("USER " & m_ftp_user)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            m_bLoggedIn = True
            RaiseEvent SetMode(AppMode.modeLoginSuccess)
        Else
            If m_iResponse <> FTPResponse.FTP_CONTINUE Then
                Cleanup()
                MessageString = m_sReply
                RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
                RaiseEvent SetMode(AppMode.modeLoginFail)
                ' m_bLoggedIn was cleared by onLogon, so this returns False.
                Return m_bLoggedIn
            End If
            SendCommand("PASS " & m_ftp_pass)
            If Not (m_iResponse = FTPResponse.FTP_CONTINUE) And Not (m_iResponse = FTPResponse.FTP_COMPLETE) Then
                Cleanup()
                MessageString = m_sReply
                RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
                RaiseEvent SetMode(AppMode.modeLoginFail)
            Else
                m_bLoggedIn = True
                RaiseEvent SetMode(AppMode.modeLoginSuccess)
            End If
        End If
        L_NormalLogin = m_bLoggedIn
    End Function

    ''' <summary>
    ''' Logs on to the firewall with its own user and password, asks it to connect onward with SITE
    ''' host, then runs L_NormalLogin against the FTP server; a 2xx to the firewall USER skips the
    ''' firewall PASS.
    ''' </summary>
    Private Function L_SiteLogin() As Boolean
        ' Any runtime error, including a socket exception thrown in SendCommand, is logged and
        ' execution resumes at the next statement, so the following reply checks see fields left
        ' by the previous command.
        On Error GoTo ERR_LSITELOGIN

        SendCommand("USER " + m_firewall_user)
        If m_iResponse <> FTPResponse.FTP_COMPLETE Then
            If m_iResponse = FTPResponse.FTP_CONTINUE Then
                SendCommand("PASS " + m_firewall_pass)
                If Not (m_iResponse = FTPResponse.FTP_COMPLETE) And Not (m_iResponse = FTPResponse.FTP_CONTINUE) Then
                    L_SiteLogin = False
                    Exit Function
                End If
            Else
                RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
                RaiseEvent SetMode(AppMode.modeLoginFail)
                L_SiteLogin = False
                Exit Function
            End If
        End If
        SendCommand("SITE " & m_ftp_host)
        If Not (m_iResponse = FTPResponse.FTP_COMPLETE) And Not (m_iResponse = FTPResponse.FTP_CONTINUE) Then
            RaiseEvent ProtocolLog(My.Resources.IDS_GENCONNERROR, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_SiteLogin = False

            Exit Function
        End If

        If Not L_NormalLogin() Then
            L_SiteLogin = False
            Exit Function
        End If

        L_SiteLogin = True
        Exit Function

ERR_LSITELOGIN:
        RaiseEvent ProtocolLog("SiteLogin()  " & Err.Description & " (" & Err.Number & ")", 0, False)
        ' Resume Next returns to the statement after the one that raised the error.
        Resume Next
    End Function

    ''' <summary>
    ''' Firewall login first (USER, and PASS when asked), then USER user@host naming the target
    ''' server, then PASS with the server password; a 2xx at either server step ends early with
    ''' success.
    ''' </summary>
    Private Function L_UserAfterLogin() As Boolean

        On Error GoTo ERR_LUSERAFTERLOGIN

        SendCommand("USER " & m_firewall_user)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            '  do nothing
        Else
            If m_iResponse = FTPResponse.FTP_CONTINUE Then
                SendCommand("PASS " & m_firewall_pass)
                If (m_iResponse = FTPResponse.FTP_CONTINUE) Or (m_iResponse = FTPResponse.FTP_COMPLETE) Then
                    '  do nothing
                Else
                    RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
                    RaiseEvent SetMode(AppMode.modeLoginFail)
                    L_UserAfterLogin = False
                    Exit Function
                End If
            Else
                RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
                RaiseEvent SetMode(AppMode.modeLoginFail)
                L_UserAfterLogin = False
                Exit Function
            End If
        End If
        ' With user "u" and host "h" this sends "USER u@h", so the firewall reads the target from
        ' the part after @.
        SendCommand("USER " & m_ftp_user & "@" & m_ftp_host)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserAfterLogin = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserAfterLogin = False
            Exit Function
        End If

        SendCommand("PASS " & m_ftp_pass)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserAfterLogin = True
            Exit Function
        End If

        ' A 3xx after the server PASS is still taken as success.
        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserAfterLogin = False
            Exit Function
        End If

        L_UserAfterLogin = True

        Exit Function

ERR_LUSERAFTERLOGIN:
        RaiseEvent ProtocolLog("UserAfterLogin()  " & Err.Description & " (" & Err.Number & ")", 0, False)
        Resume Next
    End Function

    Private Function L_ProxyOpen() As Boolean

        On Error GoTo ERR_LPROXYOPEN

        ' Asks the proxy to OPEN the FTP host, then performs a plain login.
        SendCommand("OPEN " & m_ftp_host)
        ' Both 2xx and 3xx to OPEN let the login go on.
        If Not (m_iResponse = FTPResponse.FTP_COMPLETE) And Not (m_iResponse = FTPResponse.FTP_CONTINUE) Then
            RaiseEvent ProtocolLog(My.Resources.IDS_GENCONNERROR, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_ProxyOpen = False
            Exit Function
        End If
        If Not L_NormalLogin() Then
            L_ProxyOpen = False
            Exit Function
        End If

        L_ProxyOpen = True

        Exit Function

ERR_LPROXYOPEN:
        RaiseEvent ProtocolLog("ProxyOpen()  " & Err.Description & " (" & Err.Number & ")", 0, False)
        Resume Next
    End Function

    ''' <summary>
    ''' Authenticates to the firewall, then sends the plain server USER and PASS on the same control
    ''' connection; unlike L_SiteLogin, the firewall PASS must answer 3xx and a 2xx there counts as
    ''' failure.
    ''' </summary>
    Private Function L_Transparent() As Boolean
        On Error GoTo ERR_LTRANSPARENT

        SendCommand("USER " & m_firewall_user)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            '  do nothing
        Else
            If m_iResponse = FTPResponse.FTP_CONTINUE Then
                SendCommand("PASS " & m_firewall_pass)
                If m_iResponse <> FTPResponse.FTP_CONTINUE Then
                    RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
                    RaiseEvent SetMode(AppMode.modeLoginFail)
                    L_Transparent = False
                    Exit Function
                End If
            Else
                RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
                RaiseEvent SetMode(AppMode.modeLoginFail)
                L_Transparent = False
                Exit Function
            End If
        End If

        ' The same control socket now carries the server login.
        SendCommand("USER " + m_ftp_user)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_Transparent = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_Transparent = False
            Exit Function
        End If
        SendCommand("PASS " + m_ftp_pass)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_Transparent = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_Transparent = False
            Exit Function
        End If
        L_Transparent = True

        Exit Function

ERR_LTRANSPARENT:
        RaiseEvent ProtocolLog("Transparent()  " & Err.Description & " (" & Err.Number & ")", 0, False)
        Resume Next
    End Function

    ''' <summary>
    ''' No firewall credentials: one USER user@host names both the server and the account, then the
    ''' server PASS follows.
    ''' </summary>
    Private Function L_UserNoLogin() As Boolean

        On Error GoTo ERR_LUSERNOLOGIN

        SendCommand("USER " & m_ftp_user & "@" & m_ftp_host)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserNoLogin = True
            Exit Function
        End If
        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserNoLogin = False
            Exit Function
        End If

        SendCommand("PASS " & m_ftp_pass)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserNoLogin = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserNoLogin = False
            Exit Function
        End If

        L_UserNoLogin = True

        Exit Function

ERR_LUSERNOLOGIN:
        RaiseEvent ProtocolLog("UserNoLogin()  " & Err.Description & " (" & Err.Number & ")", 0, False)
        Resume Next
    End Function

    ''' <summary>
    ''' Firewall user is joined to the server host ("USER fu@h"), its password is sent as PASS and
    ''' must answer 3xx, then the server user and password follow as a second USER/PASS pair.
    ''' </summary>
    Private Function L_FUserAtHost() As Boolean

        On Error GoTo ERR_LFUSERATHOST

        SendCommand("USER " & m_firewall_user & "@" & m_ftp_host)
        If m_iResponse <> FTPResponse.FTP_COMPLETE Then
            If m_iResponse <> FTPResponse.FTP_CONTINUE Then
                RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
                RaiseEvent SetMode(AppMode.modeLoginFail)
                L_FUserAtHost = False
                Exit Function
            End If
            SendCommand("PASS " & m_firewall_pass)
            If m_iResponse <> FTPResponse.FTP_CONTINUE Then
                RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
                RaiseEvent SetMode(AppMode.modeLoginFail)
                L_FUserAtHost = False
                Exit Function
            End If
        End If

        SendCommand("USER " & m_ftp_user)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_FUserAtHost = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_FUserAtHost = False
            Exit Function
        End If

        SendCommand("PASS " & m_ftp_pass)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_FUserAtHost = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_FUserAtHost = False
            Exit Function
        End If

        L_FUserAtHost = True
        ' Switches off the error handler before the normal exit.
        On Error GoTo 0

        Exit Function

' This handler has no Resume, so control reaches End Function and the function returns whatever
' was assigned before the error, False if nothing was.
ERR_LFUSERATHOST:
        RaiseEvent ProtocolLog("CloseAllSockets()  " & Err.Description & " (" & Err.Number & ")", 0, False)
    End Function

    ''' <summary>
    ''' One USER carries server user, host and firewall user ("USER u@h fu"), PASS the server
    ''' password, and ACCT the firewall password when PASS still answers 3xx; a 2xx at any step ends
    ''' with success.
    ''' </summary>
    Private Function L_UserAtHostFUser() As Boolean

        On Error GoTo ERR_LUSERATHOSTFUSER

        SendCommand("USER " & m_ftp_user & "@" & m_ftp_host & " " & m_firewall_user)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserAtHostFUser = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserAtHostFUser = False
            Exit Function
        End If

        SendCommand("PASS " & m_ftp_pass)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserAtHostFUser = True
            Exit Function
        End If
        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserAtHostFUser = False
            Exit Function
        End If

        SendCommand("ACCT " & m_firewall_pass)

        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserAtHostFUser = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserAtHostFUser = False
            Exit Function
        End If

        L_UserAtHostFUser = True

        Exit Function

ERR_LUSERATHOSTFUSER:
        RaiseEvent ProtocolLog("UserAtHostFUser()  " & Err.Description & " (" & Err.Number & ")", 0, False)
        Resume Next
    End Function

    ''' <summary>
    ''' Packs both users and the host into USER as "u@fu@h" and both passwords into PASS as "p@fp",
    ''' so PASS is the last step and a 3xx there also counts as success.
    ''' </summary>
    Private Function L_UserAtFUserAtHost() As Boolean

        On Error GoTo ERR_LUSERATFUSERATHOST

        SendCommand("USER " & m_ftp_user & "@" & m_firewall_user & "@" & m_ftp_host)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserAtFUserAtHost = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserAtFUserAtHost = False
            Exit Function
        End If
        SendCommand("PASS " & m_ftp_pass & "@" & m_firewall_pass)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserAtFUserAtHost = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserAtFUserAtHost = False
            Exit Function
        End If

        L_UserAtFUserAtHost = True

        Exit Function

ERR_LUSERATFUSERATHOST:
        RaiseEvent ProtocolLog("UserAtFUserAtHost()  " & Err.Description & " (" & Err.Number & ")", 0, False)
        Resume Next
    End Function

    ''' <summary>
    ''' Users joined by a space ("USER u fu"), PASS with the server password, then ACCT with the
    ''' firewall password when PASS answers 3xx; a 2xx at any step ends with success.
    ''' </summary>
    Private Function L_UserFUser() As Boolean

        On Error GoTo ERR_LUSERFUSER

        SendCommand("USER " & m_ftp_user & " " & m_firewall_user)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserFUser = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_BADUSER, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserFUser = False
            Exit Function
        End If

        SendCommand("PASS " & m_ftp_pass)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserFUser = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserFUser = False
            Exit Function
        End If

        SendCommand("ACCT " & m_firewall_pass)
        If m_iResponse = FTPResponse.FTP_COMPLETE Then
            L_UserFUser = True
            Exit Function
        End If

        If m_iResponse <> FTPResponse.FTP_CONTINUE Then
            RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED, 0, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
            L_UserFUser = False
            Exit Function
        End If

        L_UserFUser = True

        Exit Function

ERR_LUSERFUSER:
        RaiseEvent ProtocolLog("UserFUser(Raptor)  " & Err.Description & " (" & Err.Number & ")", 0, False)
        Resume Next
    End Function

    Public Sub SetBinaryMode(ByVal bMode As Boolean)
        If bMode Then
            SendCommand("TYPE I")
        Else
            SendCommand("TYPE A")
        End If

        If m_iRetValue <> 200 Then MessageString = m_sReply
    End Sub

    ''' <summary>
    ''' Needs a logged-on control connection from onLogon; a failed CWD ends with modeTransferFail,
    ''' otherwise Upload raises the final mode and EnableTimer.
    ''' </summary>
    Public Sub onTransfer(ByVal sFileName As String)

        '  attempt to change the remote directory
        If ChangeDirectory(m_ftp_dir) = False Then
            RaiseEvent SetMode(AppMode.modeTransferFail)
            RaiseEvent EnableTimer()
            Exit Sub
        End If

        '  set to binary mode
        SetBinaryMode(True)

        '  upload the file
        Upload(sFileName)
    End Sub

    ''' <summary>
    ''' Opens the data connection, sends STOR with only the file name, streams the file in
    ''' m_aBuffer.Length chunks while raising progress, closes the data socket to end the file, then
    ''' reads the final reply, where 226 or 250 means success.
    ''' </summary>
    Public Sub Upload(ByVal sFileName As String)
        '  Abstract:   Uploads a file to the remote site

        Dim bFileNotFound As Boolean
        Dim start_time, ReceivedBytes, FileSize As Long
        Dim KBytesPerSec As Double
        Dim PercentDone As Integer
        Dim fs As FileStream
        Dim lTime As Long
        Dim sSpeed As String
        ' Restart offset used by REST and the file seek; it starts at 0, and a REST reply other
        ' than 350 sets it back to 0 so the whole file is sent.
        Dim Space As Long = 0

        Dim Mbits As Double
        ' Allows one mode switch: the first failed connection flips PASV/PORT, a second one leaves
        ' through Exit Sub.
        Dim bWasPassiveTried As Boolean

        bWasPassiveTried = False

        ' A missing file sends no STOR, so no empty file is left on the server.
        If Not File.Exists(sFileName) Then
            MessageString = m_sReply
            RaiseEvent SetMode(AppMode.modeTransferFail)
            RaiseEvent EnableTimer()
            Exit Sub
        End If

        Do
            ' See if we are still connected
            m_DataSocket = Me.CreateDataSocket()
            ' Each path in CreateDataSocket that returns Nothing has already raised
            ' modeTransferFail and EnableTimer, so nothing more is raised here.
            If m_DataSocket Is Nothing Then Exit Sub
            ' Both messages show the file name only, not the local path.
            RaiseEvent FTPDisplayInit(String.Format(My.Resources.IDS_SENDING, System.IO.Path.GetFileName(sFileName), "ftp://" + m_ftp_host), 0)
            RaiseEvent ProtocolLog(String.Format(My.Resources.IDS_SENDING, System.IO.Path.GetFileName(sFileName), "ftp://" + m_ftp_host), 0, False)

            ' Send the Restart command if the file already exists
            If Space > 0 Then
                SendCommand("REST " & Space)
                If m_iRetValue <> 350 Then Space = 0
            End If

            ' Send the command to retrieve the file
            SendCommand("STOR " & System.IO.Path.GetFileName(sFileName))
            ' 125 and 150 are preliminary replies saying the data connection is open or about to
            ' open. Any other code marks the transfer failed. With the data connection open the
            ' upload ends there, since no closing reply follows; otherwise the loop goes on to
            ' check the data socket.
            If Not (m_iRetValue = 125 Or m_iRetValue = 150) Then
                MessageString = m_sReply
                RaiseEvent SetMode(AppMode.modeTransferFail)
                If m_DataSocket.Connected Then
                    m_DataSocket.Close()
                    m_DataSocket = Nothing
                    m_asyncAccept = Nothing
                    RaiseEvent EnableTimer()
                    Exit Sub
                End If
            End If


            ' Need to check the data socket to see if we connected
            If m_DataSocket.Connected = False Then
                Try
                    ' Being the router opens a Socket on the router for
                    ' our connection we need to send the router any data
                    ' to open the way. The data will not confuse the
                    ' Server since we already issued the command.
                    m_DataSocket.Send(ASCII.GetBytes("0"))
                Catch ex As Exception
                    ' Router failure to open up channel probably.
                    System.Threading.Thread.Sleep(100)
                End Try
            End If

            ' Lets the UI process messages while an active-mode accept may still complete on a
            ' thread-pool thread.
            My.Application.DoEvents()

            ' Test the connection
            If m_DataSocket.Connected = True Then
                ' Leaves the retry loop with a connected data socket and the preliminary STOR
                ' reply already read.
                Exit Do
            End If

            ' A STOR answered 1xx still owes its final reply, which is read before the next command.
            If m_iResponse = FTPResponse.FTP_PRELIM Then ReadReply()

            If bWasPassiveTried Then
                RaiseEvent EnableTimer()
                Exit Sub
            Else
                ' Toggle the Passive mode setting
                RaiseEvent ProtocolLog(IIf(m_passive_mode, "PASV failed. Switching to PORT", "PORT failed. Switching to PASV").ToString, 0, False)
                ' The new value takes effect in the next CreateDataSocket call at the top of the
                ' loop.
                m_passive_mode = Not m_passive_mode
                bWasPassiveTried = True
            End If
        Loop

        '  check for errors
        bFileNotFound = False

        ' Checked again because the file may have gone while the data connection was being set up.
        If File.Exists(sFileName) = True Then
            fs = New FileStream(sFileName, FileMode.Open, FileAccess.Read)
            FileSize = fs.Length

            ' seek to the beginning
            If Space <> 0 Then fs.Seek(Space, SeekOrigin.Begin)

            ' Upload the File
            Try

                ' Whole seconds, rounded by CLng; TickCount wraps after about 24.9 days of uptime,
                ' and the clamps below stop a negative rate from showing.
                start_time = CLng(Environment.TickCount / 1000)

                ' The first chunk is read before the loop, so ReceivedBytes counts bytes read from
                ' the file, including the chunk about to be sent; each pass sends, reports, then
                ' reads the next.
                m_iBytes = fs.Read(m_aBuffer, 0, m_aBuffer.Length)
                ReceivedBytes = m_iBytes
                While m_iBytes > 0
                    m_DataSocket.Send(m_aBuffer, m_iBytes, System.Net.Sockets.SocketFlags.None)
                    My.Application.DoEvents()

                    lTime = CLng(Environment.TickCount / 1000)
                    ' Forces at least one second of elapsed time, which stops a division by zero
                    ' during the first second.
                    If (lTime - start_time) < 1 Then lTime = start_time + 1
                    ' 131072 bytes is one megabit (1024 × 1024 / 8) and 128 bytes one kilobit, so
                    ' both are bits per second: 262144 bytes over 2 s gives "1.00 Mbps", while
                    ' 65536 bytes over 1 s gives Mbits 0.5 and shows "512.00 Kbps".
                    Mbits = (ReceivedBytes / 131072) / (lTime - start_time)
                    If Mbits < 0 Then Mbits = 0
                    KBytesPerSec = (ReceivedBytes / 128) / (lTime - start_time)
                    If KBytesPerSec < 0 Then KBytesPerSec = 0

                    If Mbits < 1 Then
                        sSpeed = Format(KBytesPerSec, "###0.00") + " Kbps"
                    Else
                        sSpeed = Format(Mbits, "###0.00") + " Mbps"
                    End If

                    '  reset current download rate and % done
                    PercentDone = CInt(ReceivedBytes / FileSize * 100)
                    ' For 8194 of 16388 bytes PercentDone is 50; an empty file never reaches this,
                    ' as its first Read returns 0.
                    If PercentDone > 100 Then PercentDone = 100

                    RaiseEvent FTPTransferProgress(sSpeed, PercentDone)

                    m_iBytes = fs.Read(m_aBuffer, 0, m_aBuffer.Length)
                    ReceivedBytes = ReceivedBytes + m_iBytes
                End While
            Catch ex As Exception
                ' A send failure stops the loop and marks the transfer failed, yet still falls
                ' through to close the file and read the reply.
                RaiseEvent SetMode(AppMode.modeTransferFail)
            End Try
            fs.Close()

        Else
            '  ELSE for File.Exists
            bFileNotFound = True
        End If          '  File.Exists

        ' Closing the data connection is what tells the server the file has ended; only then does
        ' it send the final STOR reply read below.
        If m_DataSocket.Connected Then m_DataSocket.Close()
        m_DataSocket = Nothing
        m_asyncAccept = Nothing

        ' MessageString keeps the STOR reply text for this case.
        If bFileNotFound = True Then
            MessageString = m_sReply
            ' The closed data connection still brings the final reply to STOR.
            ReadReply()
            RaiseEvent SetMode(AppMode.modeTransferFail)
        Else
            ReadReply()

            ' Any other final code, such as 451 or 552, fails the transfer with its text in
            ' MessageString.
            If Not (m_iRetValue = 226 Or m_iRetValue = 250) Then
                MessageString = m_sReply
                RaiseEvent SetMode(AppMode.modeTransferFail)
            Else
                RaiseEvent SetMode(AppMode.modeTransferSuccess)
            End If

        End If  ' bFileNotFound

        RaiseEvent EnableTimer()
    End Sub


    ''' <summary>
    ''' "." keeps the login directory and returns True without sending anything; otherwise only 250
    ''' to CWD counts, and the reply text is kept on failure. A Nothing name throws on Equals.
    ''' </summary>
    Public Function ChangeDirectory(ByVal sDirName As String) As Boolean
        '  Abstract:   Changes the remote directory to the specified directory

        Dim bRetval As Boolean
        bRetval = True

        'If sDirName Is . then do not try to change the directory
        If (sDirName.Equals(".")) Then Return bRetval
        SendCommand("CWD " & sDirName)

        If m_iRetValue <> 250 Then
            bRetval = False
            MessageString = m_sReply
        End If
        Return bRetval
    End Function

    ''' <summary>
    ''' QUIT goes out only while the control socket is connected, and SendCommand waits for its
    ''' reply before Cleanup closes the socket.
    ''' </summary>
    Public Sub CloseConnection()
        If Not (m_objClientSocket Is Nothing) Then
            If m_objClientSocket.Connected Then
                SendCommand("QUIT")
            End If
        End If
        Cleanup()
    End Sub

    '''''''''''''''''''''
    '  Private Functions
    '''''''''''''''''''''
    Private Sub ReadReply()
        ' ReadLine appends to m_sMes, so clearing it keeps text from the previous reply out; "331
        ' Password required" then gives 331 and 3, and a line under three characters throws in
        ' Substring.
        m_sMes = ""
        m_sReply = ReadLine()
        m_iRetValue = Integer.Parse(m_sReply.Substring(0, 3))
        m_iResponse = Integer.Parse(m_sReply.Substring(0, 1))
    End Sub

    ''' <summary>
    ''' Closes and forgets only the control socket; Upload closes the data socket. A second call
    ''' does nothing because the field is already Nothing.
    ''' </summary>
    Private Sub Cleanup()
        If Not (m_objClientSocket Is Nothing) Then
            m_objClientSocket.Close()
            m_objClientSocket = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Receives until a read returns fewer bytes than the buffer, splits on LF and keeps the last
    ''' complete line. A line whose fourth character is not a space, such as "220-Welcome", belongs
    ''' to a multi-line reply, so it reads again with a cleared buffer; the nested call leaves its
    ''' line in m_sMes, which this call then returns.
    ''' </summary>
    Private Function ReadLine(Optional ByVal bClearMes As Boolean = False) As String
        '  Abstract:   Read the output from the server
        Dim seperator As Char = CChar(vbLf)
        Dim mess() As String

        ' see if we need to clear the message and then initalize the
        ' buffer to nothing
        If bClearMes Then m_sMes = ""

        Do
            Array.Clear(m_aBuffer, 0, BLOCK_SIZE)
            ' Receive blocks until data arrives; a server close returns 0 bytes, and the
            ' Substring(3, 1) check below then throws on the short text.
            m_iBytes = m_objClientSocket.Receive(m_aBuffer, m_aBuffer.Length, System.Net.Sockets.SocketFlags.None)
            m_sMes = m_sMes + ASCII.GetString(m_aBuffer, 0, m_iBytes)
            '  Changed to operate until bytes read is less than buffer length.
            ' FTP servers might break up large responses into multiple packets
        Loop While m_iBytes >= m_aBuffer.Length

        ' "220 Ready" followed by CR LF splits into "220 Ready" plus CR and an empty string, so
        ' the second-to-last element is the reply line; its trailing CR sits past the code the
        ' callers parse.
        mess = m_sMes.Split(seperator)

        ' don't check the last character since it is blank
        If m_sMes.Length > 2 Then
            m_sMes = mess(mess.Length - 2)
        Else
            m_sMes = mess(0)
        End If

        ' Throws when the kept line is shorter than four characters.
        If Not (m_sMes.Substring(3, 1).Equals(" ")) Then
            ReadLine(True)
        End If

        Return m_sMes
    End Function

    ''' <summary>
    ''' Writes the command plus CRLF in ASCII and reads one reply, so callers test m_iRetValue right
    ''' after; for a preliminary reply such as 150 to STOR the final reply must be read later with
    ''' ReadReply.
    ''' </summary>
    Private Sub SendCommand(ByVal sCommand As String)
        '  Abstract:   Sends a command to the server

        sCommand = sCommand & vbCrLf
        Dim cmd() As Byte
        cmd = ASCII.GetBytes(sCommand)
        m_objClientSocket.Send(cmd, cmd.Length, System.Net.Sockets.SocketFlags.None)
        ReadReply()
    End Sub

    ''' <summary>
    ''' Passive: sends PASV, parses the six numbers between the brackets and connects to the control
    ''' connection's server address on the port they give. Active: listens on an OS-chosen port at
    ''' this end's control address, sends PORT and waits up to two seconds for the server. A parse
    ''' or bind error raises failure and returns Nothing.
    ''' </summary>
    Protected Function CreateDataSocket() As System.Net.Sockets.Socket

        ' Indexes 0 to 6; the n > 5 check stops a seventh number before it is stored.
        Dim parts(6) As Integer
        Dim port As Integer
        Dim i, iFirstBrace, iSecondBrace As Integer
        Dim sAddress As String
        Dim n As Integer
        Dim strIP As String

        '  Create instances of the DataSocket and the local endpoint
        '  depending upon the value of m_passive_mode
        If m_passive_mode Then

            '  Issue the PASV command and get the reply
            SendCommand("PASV")
            ' A non-227 reply is noted but parsing still runs, and a reply without brackets then
            ' fails below.
            If m_iRetValue <> 227 Then
                MessageString = m_sReply
            End If

            ' Get the first and last ( position so we can isolate
            ' the IP address and Port number
            iFirstBrace = m_sReply.IndexOf("(")
            iSecondBrace = m_sReply.IndexOf(")")
            If iFirstBrace < 0 Or iSecondBrace <= iFirstBrace Then
                MessageString = m_sReply
                RaiseEvent SetMode(AppMode.modeTransferFail)
                RaiseEvent EnableTimer()
                Return Nothing
            End If

            'parse out the IP and port number
            sAddress = m_sReply.Substring(iFirstBrace + 1, iSecondBrace - iFirstBrace - 1)

            '  Parse the address which is in the form (h1,h2,h3,h4,p1,p2)
            'where h1.h2.h3.h4 (decimal) is the IP address
            'and p1,p2 (decimal) = port number
            '
            '  RFC959 for the parts are in bytes, so Max val = 255
            Dim nLen As Integer = sAddress.Length

            'loop through the parts and setup the IP address and the port #
            n = 0
            Dim cn As Char
            Dim sNum As String = ""
            ' Digits build sNum; a comma or the last character ends a number. Any other character,
            ' including a space, fails, and an empty number as in ",," makes Integer.Parse throw
            ' into the handler.
            For i = 0 To nLen - 1
                cn = Char.Parse(sAddress.Substring(i, 1))

                If Char.IsDigit(cn) Then
                    sNum = sNum + cn
                Else
                    If cn <> "," Then
                        MessageString = m_sReply
                        RaiseEvent SetMode(AppMode.modeTransferFail)
                        RaiseEvent EnableTimer()
                        Return Nothing
                    End If
                End If

                If cn = "," Or i + 1 = nLen Then
                    If n > 5 Then
                        MessageString = m_sReply
                        RaiseEvent SetMode(AppMode.modeTransferFail)
                        RaiseEvent EnableTimer()
                        Return Nothing
                    End If
                    Try
                        parts(n) = Integer.Parse(sNum)
                        n = n + 1
                        sNum = ""
                    Catch exp As Exception
                        MessageString = m_sReply
                        RaiseEvent SetMode(AppMode.modeTransferFail)
                        RaiseEvent EnableTimer()
                        Return Nothing
                    End Try
                End If
            Next i

            For i = 0 To 5
                ' n <> 6 is tested on the first pass, so fewer than six numbers fail; each part
                ' must also fit in one byte.
                If n <> 6 OrElse parts(i) > 255 Then
                    MessageString = m_sReply
                    RaiseEvent SetMode(AppMode.modeTransferFail)
                    RaiseEvent EnableTimer()
                    Return Nothing
                End If
            Next i

            ' FORMAT: h1.h2.h3.h4,p1,p2
            '  port is calculated by (p1 * 256) + p2 where p1 and p2 are the last
            '  two digits of the info we got
            port = parts(4) * 256
            ' With p1 = 19 and p2 = 137 the port is 19 × 256 + 137 = 5001.
            port = port + parts(5)

            ' Create the socket instance
            m_DataSocket = New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)

            '  Connect to the address of the control connection on the
            ' port the server gave us
            Dim DataEndPoint As New System.Net.IPEndPoint(CType(m_objClientSocket.RemoteEndPoint, System.Net.IPEndPoint).Address, port)
            ' The four address numbers are only range-checked; the data connection goes to the
            ' same server as the control connection.
            Try
                m_DataSocket.Connect(DataEndPoint)
            Catch exp As Exception
                ' A failed connect still returns the unconnected socket, and Upload's Connected
                ' test then treats it as a failed attempt.
                MessageString = m_sReply
                RaiseEvent SetMode(AppMode.modeTransferFail)
                RaiseEvent EnableTimer()
            End Try
        Else
            '  NOT PASV

            m_DataSocket = New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)

            ' PORT names this end's address on the control connection, which the server can reach;
            ' the first address of the host name may be one that it refuses as foreign.
            Dim localAddress As IPAddress = CType(m_objClientSocket.LocalEndPoint, IPEndPoint).Address

            ' get the ip endpoint value
            Dim DataEndPoint As New System.Net.IPEndPoint(localAddress, 0)

            Try
                ' Port 0 lets the OS pick a free port, read back from LocalEndPoint below; a
                ' backlog of 1 covers the single server connection.
                m_DataSocket.Bind(DataEndPoint)
                m_DataSocket.Listen(1)
            Catch exp As Exception
                MessageString = m_sReply
                RaiseEvent SetMode(AppMode.modeTransferFail)
                RaiseEvent EnableTimer()
                Return Nothing
            End Try

            port = CType(m_DataSocket.LocalEndPoint, System.Net.IPEndPoint).Port
            strIP = DataEndPoint.Address.ToString()

            ' BeginAccept is pending before PORT is sent, so the server cannot connect before the
            ' accept exists; ReceiveCallback then swaps m_DataSocket to the accepted socket.
            m_asyncAccept = m_DataSocket.BeginAccept(AddressOf ReceiveCallback, m_DataSocket)
            Dim portcommandarg As String
            Dim bytIP(3) As Byte
            Dim bytPort(1) As Byte
            ipstrTobyte(bytIP, strIP)
            portTobyte(bytPort, port)
            ' For local port 5001, bytPort holds 19 and 137, so the command ends ",19,137".
            portcommandarg = "PORT " & bytIP(0) & "," & bytIP(1) & "," & bytIP(2) & "," & bytIP(3) & "," & bytPort(0) & "," & bytPort(1)

            '  Send the PORT command
            SendCommand(portcommandarg)

            ' Returns once the server connects or after 2000 ms; an accept completing later still
            ' replaces m_DataSocket, which Upload reads again after STOR.
            m_asyncAccept.AsyncWaitHandle.WaitOne(2000, True)
        End If

        Return m_DataSocket

    End Function

    Private Sub ReceiveCallback(ByVal ar As System.IAsyncResult)
        '  Abstract:   Sets the Non-Passive DataSocket appropriatly when connected.
        Dim s As System.Net.Sockets.Socket = CType(ar.AsyncState, System.Net.Sockets.Socket)
        ' Runs on a thread-pool thread and swaps the listening socket reference for the accepted
        ' data connection, then closes the listening socket.
        m_DataSocket = s.EndAccept(ar)
        ' Closing the listener ends further connections without affecting the accepted socket.
        s.Close()
    End Sub

    ''' <summary>
    ''' Splits a dotted IPv4 string on its first three dots with 1-based InStr and Mid, filling
    ''' outArr(0) to outArr(3). The array goes ByVal, but arrays are references, so the caller's
    ''' array receives the bytes; a part above 255 makes CByte throw.
    ''' </summary>
    Private Sub ipstrTobyte(ByVal outArr() As Byte, ByVal inAddr As String)

        Dim index1, index2 As Integer

        index1 = 1
        index2 = InStr(index1, inAddr, ".")
        outArr(0) = CByte(Mid(inAddr, index1, index2 - index1))
        index1 = index2 + 1
        index2 = InStr(index1, inAddr, ".")
        outArr(1) = CByte(Mid(inAddr, index1, index2 - index1))
        index1 = index2 + 1
        index2 = InStr(index1, inAddr, ".")
        outArr(2) = CByte(Mid(inAddr, index1, index2 - index1))
        index1 = index2 + 1
        outArr(3) = CByte(Mid(inAddr, index1))

    End Sub

    ''' <summary>
    ''' High byte then low byte: port 5001 gives (5001 And &amp;HFF00) \ &amp;H100 = 19 and 5001 And
    ''' &amp;HFF = 137.
    ''' </summary>
    Private Sub portTobyte(ByVal outArr() As Byte, ByVal inPort As Long)

        outArr(0) = CByte((inPort And &HFF00) \ &H100)
        outArr(1) = CByte(inPort And &HFF)

    End Sub

End Class
