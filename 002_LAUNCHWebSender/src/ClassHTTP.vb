Imports System.IO
Imports System.Net
Imports System.Text
''' <summary>
''' Uploads one job over HTTP(S) as a multipart/form-data POST to the job portal's page. The calls
''' are synchronous, and each ends by raising SetMode and then EnableTimer, as ClassFTP does.
''' </summary>
Public Class ClassHTTP

    ''' <summary>
    ''' Size of the buffer OnTransfer reads a file in. Each full or partial block raises one
    ''' HTTPTransferProgress, so a 50000-byte file gives 13 of them: 12 blocks of 4096 bytes and one
    ''' of 848.
    ''' </summary>
    Public Const BLOCK_SIZE As Integer = 4096

    ''' <summary>
    ''' Full address built by Initialize from scheme, host, port and page. Every request
    ''' CreateRequest makes goes to it.
    ''' </summary>
    Private m_strURL As String
    ''' <summary>
    ''' When this is empty, CreateRequest sends no Authorization header and the password is not
    ''' used.
    ''' </summary>
    Private m_strLogon As String
    Private m_strPassword As String

    Private m_strSuccessXferURL As String
    Private m_strFailedXferURL As String
    Private m_bCompressionOn As Boolean

    ''' <summary>
    ''' The last request CreateRequest made. It is kept so CloseAllConnections can abort it while a
    ''' call is still running.
    ''' </summary>
    Private m_Request As HttpWebRequest = Nothing

    ''' <summary>
    ''' Raised once at the end of both TestConnection and OnTransfer, after SetMode, whether or not
    ''' the call succeeded.
    ''' </summary>
    Public Event EnableTimer()
    Public Event SetMode(ByVal Mode As AppMode)
    Public Event ProtocolLog(ByVal Message As String, ByVal ErrorCode As Integer, ByVal ShowUser As Boolean)
    ''' <summary>
    ''' Percent is -1 while TestConnection connects and 0 when an upload starts.
    ''' </summary>
    Public Event HTTPDisplayInit(ByVal Display As String, ByVal Percent As Short)
    Public Event HTTPTransferProgress(ByVal Status As String, ByVal Percent As Short)

    ''' <summary>
    ''' Tells OnTransfer how to write a part: typeField sends FieldValue as text, and typeUpload
    ''' sends the bytes of the file FieldValue names.
    ''' </summary>
    Public Enum FormFieldType
        typeField = 0
        typeUpload = 1
    End Enum

    ''' <summary>
    ''' One part of the form: a field's value, or for typeUpload the path of the file to send.
    ''' </summary>
    Public Structure UploadItem
        Public FieldName As String
        Public FieldValue As String
        Public FieldType As FormFieldType
    End Structure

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
    ''' inURL is ServerHost and ServerPage without a scheme: https when inUseSSL is "Y", else http,
    ''' on inPort. No proxy is set up for the firewall type.
    ''' </summary>
    Public Sub Initialize(ByVal inFirewallType As FirewallType, ByVal inURL As String, ByVal inUseSSL As String, _
                          ByVal inPort As Integer, ByVal inLogon As String, ByVal inPassword As String)
        Dim intSlash As Integer = inURL.IndexOf("/")
        Dim strHost As String = inURL
        Dim strPage As String = "/"

        If intSlash >= 0 Then
            strHost = inURL.Substring(0, intSlash)
            strPage = inURL.Substring(intSlash)
        End If
        ' UCase lets "y" pick https as well. Any other value, empty included, gives http.
        m_strURL = IIf(UCase(inUseSSL) = "Y", "https", "http") & "://" & strHost & ":" & inPort & strPage
        m_strLogon = inLogon
        m_strPassword = inPassword
    End Sub

    Private Function CreateRequest(ByVal inMethod As String) As HttpWebRequest
        Dim req As HttpWebRequest = CType(WebRequest.Create(m_strURL), HttpWebRequest)
        req.Method = inMethod
        ' KeepAlive off closes the connection after each answer, so TestConnection and OnTransfer
        ' each open their own.
        req.KeepAlive = False
        If m_strLogon <> "" Then
            ' Credentials go with the first request instead of waiting for a challenge. For
            ' example, "user" and "pw" become "Basic " plus the Base64 of the UTF-8 bytes of
            ' "user:pw".
            req.Headers(HttpRequestHeader.Authorization) = "Basic " & _
                Convert.ToBase64String(Encoding.UTF8.GetBytes(m_strLogon & ":" & m_strPassword))
        End If
        m_Request = req
        Return req
    End Function

    ''' <summary>
    ''' The status code of the answer and its text for the log; 0 when no answer came.
    ''' </summary>
    Private Function GetAnswer(ByVal req As HttpWebRequest, ByRef outMessage As String) As Integer
        Dim resp As HttpWebResponse = Nothing
        Try
            ' GetResponse also throws WebException for 4xx and 5xx answers. The answer is then
            ' taken from ex.Response, so a 401 still comes back as 401, not 0.
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException
            resp = CType(ex.Response, HttpWebResponse)
            outMessage = ex.Message
        End Try
        ' No response object means the server was never reached, for example a refused connection
        ' or an unknown name. The caller then gets 0 and keeps the exception text.
        If resp Is Nothing Then Return 0
        GetAnswer = resp.StatusCode
        ' A real answer replaces any exception text with the address, code and description, such
        ' as ": 401 Unauthorized".
        outMessage = m_strURL & ": " & CInt(resp.StatusCode) & " " & resp.StatusDescription
        ' The response body is never read; closing it frees the connection.
        resp.Close()
    End Function

    Public Sub TestConnection()
        Dim strMessage As String = ""
        Dim intStatus As Integer

        RaiseEvent HTTPDisplayInit(My.Resources.IDS_CONNECTING, -1)
        RaiseEvent ProtocolLog(My.Resources.IDS_CONNECTING & " (" & m_strURL & ")", 0, False)

        Try
            ' Any failure before an answer leaves intStatus at 0, which lands in the failure
            ' branch below.
            intStatus = GetAnswer(CreateRequest("GET"), strMessage)
        Catch ex As Exception
            strMessage = ex.Message
        End Try

        ' Only a 2xx status counts as a login. A 401 from a wrong password or a 404 for an unknown
        ' page fails.
        If intStatus >= 200 And intStatus < 300 Then
            RaiseEvent SetMode(AppMode.modeLoginSuccess)
        Else
            ' ShowUser is True here. A failed upload below logs with False.
            RaiseEvent ProtocolLog(My.Resources.IDS_LOGINFAILED & " " & strMessage, intStatus, True)
            RaiseEvent SetMode(AppMode.modeLoginFail)
        End If

        RaiseEvent EnableTimer()
    End Sub

    Public Sub OnTransfer(ByVal items() As UploadItem)
        ' The boundary is built from the clock's ticks in hex, so it changes with each call.
        Dim strBoundary As String = "----LAUNCHWeb" & DateTime.Now.Ticks.ToString("x")
        Dim parts As New ArrayList
        Dim item As UploadItem
        Dim lngTotal As Long = 0
        Dim lngSent As Long = 0
        Dim strHead As String
        Dim strMessage As String = ""
        Dim intStatus As Integer
        Dim req As HttpWebRequest
        Dim fs As FileStream
        Dim aBuffer(BLOCK_SIZE - 1) As Byte
        Dim iBytes As Integer
        Dim strFile As String = ""

        Try
            ' Each part is its header text, then for an upload the file's bytes and a line break.
            For Each item In items
                If item.FieldType = FormFieldType.typeUpload Then
                    ' Only the file name, not its folder, goes into the filename attribute.
                    ' strFile keeps the last upload's name for the status text and stays empty
                    ' when no part is an upload.
                    strFile = Path.GetFileName(item.FieldValue)
                    strHead = "--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & item.FieldName & _
                        """; filename=""" & strFile & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf
                    ' File bytes are not part of the header, so their length plus the CRLF written
                    ' after them is counted here. The file must keep this size until it is sent,
                    ' or the count no longer matches ContentLength.
                    lngTotal += New FileInfo(item.FieldValue).Length + 2
                Else
                    strHead = "--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & item.FieldName & _
                        """" & vbCrLf & vbCrLf & item.FieldValue & vbCrLf
                End If
                ' Headers are encoded once and reused by the write loop, so the counted bytes are
                ' exactly the bytes sent.
                Dim aHead() As Byte = Encoding.UTF8.GetBytes(strHead)
                parts.Add(aHead)
                lngTotal += aHead.Length
            Next
            Dim aTail() As Byte = Encoding.UTF8.GetBytes("--" & strBoundary & "--" & vbCrLf)
            ' Example: a 120-byte field head, a 150-byte upload head, a 50000-byte file and a
            ' 50-byte tail give 120 + 150 + 50000 + 2 + 50 = 50322.
            lngTotal += aTail.Length

            RaiseEvent HTTPDisplayInit(String.Format(My.Resources.IDS_SENDING, strFile, m_strURL), 0)
            RaiseEvent ProtocolLog(String.Format(My.Resources.IDS_SENDING, strFile, m_strURL), 0, False)

            req = CreateRequest("POST")
            req.ContentType = "multipart/form-data; boundary=" & strBoundary
            ' With write buffering off, the body streams straight out. ContentLength must
            ' therefore be set before GetRequestStream and must equal the bytes written, or the
            ' request fails.
            req.ContentLength = lngTotal
            req.AllowWriteStreamBuffering = False
            Using body As Stream = req.GetRequestStream()
                ' parts was filled in the same order as items, so parts(i) is the header of
                ' items(i).
                For i As Integer = 0 To items.Length - 1
                    Dim aHead() As Byte = CType(parts(i), Byte())
                    body.Write(aHead, 0, aHead.Length)
                    lngSent += aHead.Length
                    If items(i).FieldType = FormFieldType.typeUpload Then
                        fs = New FileStream(items(i).FieldValue, FileMode.Open, FileAccess.Read)
                        iBytes = fs.Read(aBuffer, 0, aBuffer.Length)
                        While iBytes > 0
                            body.Write(aBuffer, 0, iBytes)
                            lngSent += iBytes
                            ' The percentage counts headers too. With lngTotal 50322 and 20000
                            ' bytes sent, it is 2000000 \ 50322 = 39. Integer division keeps it
                            ' within 0 to 100, so CShort cannot overflow.
                            RaiseEvent HTTPTransferProgress(String.Format(My.Resources.IDS_TRANSFERSTATS, lngSent, lngTotal), CShort(lngSent * 100 \ lngTotal))
                            iBytes = fs.Read(aBuffer, 0, aBuffer.Length)
                        End While
                        fs.Close()
                        ' This CRLF ends the file part; it is the 2 bytes added per upload above.
                        body.Write(Encoding.ASCII.GetBytes(vbCrLf), 0, 2)
                        lngSent += 2
                    End If
                Next
                ' Leaving the Using block closes the body stream, which completes the request
                ' before GetAnswer waits for the answer.
                body.Write(aTail, 0, aTail.Length)
            End Using
            ' Raised once more after the body is written, so the display reaches 100 even when the
            ' last block left it lower.
            RaiseEvent HTTPTransferProgress(String.Format(My.Resources.IDS_TRANSFERSTATS, lngTotal, lngTotal), 100)

            intStatus = GetAnswer(req, strMessage)
        Catch ex As Exception
            strMessage = ex.Message
        End Try

        If intStatus >= 200 And intStatus < 300 Then
            RaiseEvent ProtocolLog(My.Resources.IDS_SENDSUCCESS, 0, False)
            RaiseEvent SetMode(AppMode.modeTransferSuccess)
        Else
            RaiseEvent ProtocolLog(My.Resources.IDS_TRANSFERFAILED & " " & strMessage, intStatus, False)
            RaiseEvent SetMode(AppMode.modeTransferFail)
        End If

        RaiseEvent EnableTimer()
    End Sub

    Public Sub CloseAllConnections()
        ' Does nothing before the first request. Abort makes a blocked write or GetResponse throw,
        ' and that call then reports a failure.
        If Not (m_Request Is Nothing) Then
            m_Request.Abort()
            m_Request = Nothing
        End If
    End Sub

End Class
