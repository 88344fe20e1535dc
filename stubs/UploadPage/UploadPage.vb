' Stand-in for the job portal's upload page, which can't be had here: a small HTTP server on
' 127.0.0.1 for the Sender's ClassHTTP. GET and HEAD of the page answer 200, a POST of
' multipart/form-data stores each file part under its file name in the folder and appends the
' plain fields to form.txt there; with a user and password, other credentials get 401; other
' paths get 404.
' Usage: mono UploadPage.exe PORT FOLDER PAGE [USER PASSWORD]
Imports System.IO
Imports System.Net
Imports System.Text

Public Class UploadPage

    Private m_Listener As New HttpListener
    Private m_strFolder As String
    Private m_strPage As String
    Private m_strAuth As String = ""

    Public Sub New(ByVal inPort As Integer, ByVal inFolder As String, ByVal inPage As String, _
                   Optional ByVal inUser As String = "", Optional ByVal inPassword As String = "")
        m_strFolder = inFolder
        m_strPage = inPage
        If inUser <> "" Then
            m_strAuth = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(inUser & ":" & inPassword))
        End If
        m_Listener.Prefixes.Add("http://127.0.0.1:" & inPort & "/")
    End Sub

    Public Shared Sub Main(ByVal args() As String)
        If args.Length < 3 Then
            Console.Error.WriteLine("Usage: UploadPage.exe PORT FOLDER PAGE [USER PASSWORD]")
            Environment.Exit(2)
        End If
        Dim page As New UploadPage(CInt(args(0)), args(1), args(2), If(args.Length > 3, args(3), ""), If(args.Length > 4, args(4), ""))
        page.Start()
        Console.WriteLine("Upload page on http://127.0.0.1:" & args(0) & args(2) & ", storing into " & args(1))
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub

    Public Sub Start()
        Directory.CreateDirectory(m_strFolder)
        m_Listener.Start()
        m_Listener.BeginGetContext(AddressOf OnRequest, Nothing)
    End Sub

    Public Sub [Stop]()
        m_Listener.Close()
    End Sub

    Private Sub OnRequest(ByVal ar As IAsyncResult)
        Dim ctx As HttpListenerContext
        Try
            ctx = m_Listener.EndGetContext(ar)
            m_Listener.BeginGetContext(AddressOf OnRequest, Nothing)
        Catch
            Exit Sub
        End Try
        Try
            ' The whole request is read first, whatever the answer.
            Dim body As New MemoryStream
            ctx.Request.InputStream.CopyTo(body)
            If ctx.Request.Url.AbsolutePath <> m_strPage Then
                ctx.Response.StatusCode = 404
            ElseIf m_strAuth <> "" And ctx.Request.Headers("Authorization") <> m_strAuth Then
                ctx.Response.StatusCode = 401
                ctx.Response.AddHeader("WWW-Authenticate", "Basic realm=""upload""")
            ElseIf ctx.Request.HttpMethod = "POST" Then
                Store(body.ToArray(), ctx.Request.ContentType)
                ctx.Response.StatusCode = 200
            ElseIf ctx.Request.HttpMethod = "GET" Or ctx.Request.HttpMethod = "HEAD" Then
                ctx.Response.StatusCode = 200
            Else
                ctx.Response.StatusCode = 405
            End If
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
            ctx.Response.StatusCode = 400
        End Try
        ctx.Response.Close()
    End Sub

    ' Splits the body at the boundary; each part is its headers, a blank line and its data.
    Private Sub Store(ByVal body() As Byte, ByVal contentType As String)
        Dim latin As Encoding = Encoding.GetEncoding(28591)
        Dim text As String = latin.GetString(body)
        Dim boundary As String = "--" & contentType.Substring(contentType.IndexOf("boundary=") + 9).Trim(""""c)
        Dim pos As Integer = text.IndexOf(boundary)
        While pos >= 0
            Dim start As Integer = pos + boundary.Length
            If text.Substring(start, 2) = "--" Then Exit While
            Dim nextPos As Integer = text.IndexOf(vbCrLf & boundary, start)
            If nextPos < 0 Then Exit While
            Dim part As String = text.Substring(start + 2, nextPos - start - 2)
            Dim headEnd As Integer = part.IndexOf(vbCrLf & vbCrLf)
            Dim head As String = part.Substring(0, headEnd)
            Dim data As String = part.Substring(headEnd + 4)
            Dim name As String = HeaderValue(head, "name")
            Dim fileName As String = HeaderValue(head, "filename")
            If fileName <> "" Then
                File.WriteAllBytes(Path.Combine(m_strFolder, Path.GetFileName(fileName)), latin.GetBytes(data))
            Else
                File.AppendAllText(Path.Combine(m_strFolder, "form.txt"), name & "=" & Encoding.UTF8.GetString(latin.GetBytes(data)) & vbLf)
            End If
            pos = nextPos + 2
        End While
    End Sub

    Private Shared Function HeaderValue(ByVal head As String, ByVal key As String) As String
        Dim at As Integer = head.IndexOf(" " & key & "=""")
        If at < 0 Then Return ""
        at += key.Length + 3
        Return head.Substring(at, head.IndexOf(""""c, at) - at)
    End Function

End Class
