Imports System
Imports System.IO
Imports System.Runtime
Imports System.Runtime.InteropServices
''' <summary>
''' Shared constants, globals and helper routines; LaunchQueues.Remove calls WriteLog here to record
''' failures.
''' </summary>
Public Module modCommon
    ''' <summary>
    ''' Windows path length limit; GetBrowserName sizes its result buffer with it.
    ''' </summary>
    Public Const MAX_PATH As Integer = 260
    Public Const SW_SHOWNOACTIVATE As Integer = 4

    Public CharSet As System.Runtime.InteropServices.CharSet
    Public Const SENDER_TITLE As String = "LAUNCH! Web Sender"
    Public MY_HELPER_APP_TITLE As String

    Public Const HELPER_TITLE As String = "LAUNCH! Web Helper"
    Public MY_HELPER_APP_ASSEMBLY As String
    Public MY_HELPER_APP_PRODUCTNAME As String
    Public MY_ICON As System.Drawing.Icon
    Public Const INIFILE_NAME As String = "LAUNCH! Web.ini"
    Public Const LOGFILE_NAME As String = "LAUNCH! Web.log"
    Public Const SENDER_EXE As String = "LAUNCH! Web Sender.exe"

    ''' <summary>
    ''' LaunchQueues.Remove passes LOG_FILE to WriteLog, so if it is unset, that log write fails
    ''' silently.
    ''' </summary>
    Public APP_DATA_FOLDER As String
    Public LOG_FILE As String
    Public INI_FILE As String

    Public Const EXT_TEXT As String = "txt"
    Public Const EXT_ZIP As String = "zip"
    ''' <summary>
    ''' These match the file names LaunchQueues picks for each queue type. Windows file names ignore
    ''' case, so "Testx.lch" and "TestX.lch" name the same file.
    ''' </summary>
    Public Const TRANSFERQ As String = "Transfer.lch"
    Public Const PREPAREQ As String = "Prepare.lch"
    Public Const TESTQ As String = "Testx.lch"
    Public Const EXTRAKEY As String = "LICENSE_SALT_PLACEHOLDER"
    ''' <summary>
    ''' Same value as LaunchQueues.cEOF, the sentinel for an empty queue.
    ''' </summary>
    Public Const cEOF As String = "<<EOF>>"

    'INI file specifics *********************************************************
    Public Const SPECS_SECTION As String = "SPECS"
    Public Const DATA_SECTION As String = "LAUNCH"
    Public Const SENDERVERSION_KEY As String = "SenderVersion"
    Public Const COMMAND_KEY As String = "Command1"
    Public Const COMPRESSION_KEY As String = "CompressionFlag"
    Public Const ENCRYPTION_KEY As String = "EncryptionFlag"
    Public Const FILEPREFIX_KEY As String = "FilePrefix"
    Public Const LPFILE_KEY As String = "File"
    Public Const CURRENTVER_KEY As String = "CurrentVersion"
    Public Const CURRENTVERLOC_KEY As String = "HelperLocation"
    Public Const NEWSWMESSAGE_KEY As String = "NewSoftwareMessage"
    Public Const OPENURL_KEY As String = "OpenURL"
    Public Const SUCCESSXFERURL_KEY As String = "SuccessfulTransferURL"
    Public Const FAILEDXFERURL_KEY As String = "FailedTransferURL"
    Public Const AVAILSTORAGE_KEY As String = "AvailableStorageBytes"
    Public Const PASSWORD_KEY As String = "ProviderPassword"
    Public Const USECOMPRESSION_KEY As String = "EnableCompression"
    Public Const USEENCRYPTION_KEY As String = "EnableEncryption"
    Public Const COMPRESSLEVEL_KEY As String = "CompressionLevel"

    Public Const FTPHOST_KEY As String = "FTPHost"
    Public Const FTPUSER_KEY As String = "FTPUserID"
    Public Const FTPPASSWORD_KEY As String = "FTPPassword"
    Public Const FTPDIRECTORY_KEY As String = "FTPDirectory"
    Public Const FTPPORT_KEY As String = "FTPPort"
    Public Const SOCKETMODE_KEY As String = "DataSocketMode"

    Public Const SERVERHOST_KEY As String = "ServerHost"
    Public Const SERVERPAGE_KEY As String = "ServerPage"
    Public Const SERVERSSL_KEY As String = "ServerSSL"
    Public Const SERVERPORT_KEY As String = "Port"
    Public Const SERVERLOGIN_KEY As String = "ServerLogin"
    Public Const SERVERPASSWORD_KEY As String = "ServerPassword"

    Public Const DEBUG_KEY As String = "Debug"

    Public Const FIREWALL_SECTION As String = "Firewall Info"
    Public Const FTYPE_KEY As String = "FirewallType"
    Public Const FINUSE_KEY As String = "FirewallInUse"

    Public Const GENERAL_SECTION As String = "Helper Info"
    Public Const REGISTERURL_KEY As String = "RegisterURL"
    Public Const REGISTERED_KEY As String = "RegisterSuccess"
    Public Const TRANSFERMODE_KEY As String = "TransferMode"

    ''' <summary>
    ''' The explicit numbers keep each member's value fixed even if the members are reordered.
    ''' </summary>
    Public Enum AppMode
        modeIdle = 0
        modePrepareSuccess = 1
        modePrepareFail = 2
        modePrepareCanceled = 3
        modeLoginFail = 4
        modeLoginSuccess = 5
        modeTransferSuccess = 6
        modeTransferFail = 7
        modeWinsockError = 8
    End Enum

    Public Enum FirewallType
        ftNone = 0
        ftSite = 1
        ftUserAfterLogin = 2
        ftProxyOpen = 3
        ftTransparent = 4
        ftUserNoLogin = 5
        ftFUserAtHost = 6
        ftUserAtHostFUser = 7
        ftUserAtFUserAtHost = 8
        ftRaptor = 9
    End Enum

    Public Enum TransferMode
        modeFTP = 0
        modeHTTP = 1
    End Enum
    Public g_AppMode As AppMode
    Public MainForm As MainWindow = Nothing

    ''' <summary>
    ''' Appends Buffer as one line to LogName and creates the file if it is missing. Errors are
    ''' never passed back to the caller.
    ''' </summary>
    Public Sub WriteLog(ByVal LogName As String, _
                        ByVal Buffer As String)
        Dim fs As System.IO.FileStream
        Dim sw As System.IO.StreamWriter

    ' A failed write goes on to the close, which releases the file either way.
    On Error Resume Next

    fs = New System.IO.FileStream( _
             LogName, System.IO.FileMode.OpenOrCreate, _
                      System.IO.FileAccess.Write)

    sw = New System.IO.StreamWriter(fs)

    ' Without this seek, OpenOrCreate starts at position 0 and would overwrite earlier log lines.
    sw.BaseStream.Seek(0, SeekOrigin.End)
    sw.WriteLine(Buffer)
    sw.Close()
        On Error GoTo 0
    End Sub



    ''' <summary>
    ''' Finds the program associated with .htm files. A throwaway file is created in the temp folder
    ''' so FindExecutable has a real file to look up, and the file is deleted afterwards. Returns
    ''' the executable path, cut at the first null.
    ''' </summary>
    Public Function GetBrowserName() As String
        Dim hi As Long
        Dim Buffer As String
        Dim strTempFile As String
        Dim strExe As String

        On Error Resume Next

        ' WriteLog is used here only to create the file; its content does not matter.
        WriteLog(System.IO.Path.GetTempPath() & "\~m~o~d.htm", "temp html file")
        ' The API writes the found path into this string, so it must first be filled to MAX_PATH
        ' characters.
        Buffer = Space(MAX_PATH)
        strTempFile = "~m~o~d.htm"
        strExe = System.IO.Path.GetTempPath
        hi = FindExecutable(strTempFile, _
                            strExe, _
                            Buffer)

        Kill(System.IO.Path.GetTempPath() & "\~m~o~d.htm")

        GetBrowserName = RMNULL(Buffer)

        On Error GoTo 0

    End Function

''' <summary>
''' ANSI shell32 entry point that looks up the executable associated with lpFile in lpDirectory and
''' writes its path into sResult.
''' </summary>
Declare Function FindExecutable Lib "shell32" Alias "FindExecutableA" ( _
        ByVal lpFile as string, _
        ByVal lpDirectory as string, _
        ByVal sResult as string) as IntPtr

''' <summary>
''' Returns the handle of a top-level window that matches the given class name and/or title, or a
''' zero handle if none matches.
''' </summary>
Declare Auto Function FindWindow Lib "user32.dll" ( _
        <MarshalAs(UnmanagedType.LPTStr)> ByVal lpClassName As String, _
        <MarshalAs(UnmanagedType.LPTStr)> ByVal lpWindowName As String) As IntPtr

    ''' <summary>
    ''' Cuts the string at its first null character, so "abc" &amp; vbNullChar &amp; "  " gives
    ''' "abc". A string with no null is returned unchanged.
    ''' </summary>
    Public Function RMNULL(ByVal Buffer As String) As String
        ' removes null characters from a string
        Dim I As Integer

        I = InStr(Buffer, vbNullChar)
        If I Then
            RMNULL = Left$(Buffer, I - 1)
        Else
            RMNULL = Buffer
        End If

    End Function

    ''' <summary>
    ''' Deletes a job's control file and the zip with the same base name. The zip name keeps the
    ''' text before the dot that precedes the first "txt" found anywhere in the path, in any case,
    ''' and adds ".zip". For "C:\Q\0001.txt", "txt" is at position 11, so Left keeps 9 characters
    ''' ("C:\Q\0001") and the zip name is "C:\Q\0001.zip".
    ''' </summary>
    Public Sub DeleteJobFiles(ByVal inControlFile As String)

        Dim strZipFile As String

        On Error Resume Next
        ' With no "txt" in the path, Left gets a negative length and fails. The error is skipped,
        ' no zip name is built, and only the control file is deleted. Errors from missing files
        ' are skipped as well.
        strZipFile = Left(inControlFile, InStr(1, inControlFile, EXT_TEXT, CompareMethod.Text) - 2) + ".zip"

        Kill(inControlFile)
        Kill(strZipFile)


        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Moves each ASCII letter 13 places within its own case and leaves other characters unchanged,
    ''' so "Abz" gives "Nom". Applying it twice gives back the original text.
    ''' </summary>
    Public Function rot13(ByVal rot13text As String) As String
        Dim i As Integer
        Dim schar As String
        Dim achar As Integer
        Dim enctext As String

        enctext = ""
        For i = 1 To Len(rot13text)
            schar = Mid(rot13text, i, 1)
            achar = Asc(schar)

            If achar >= Asc("a") And achar <= Asc("m") Then
                ' First half of the lower
                achar = achar + 13
            ElseIf achar >= Asc("n") And achar <= Asc("z") Then
                'Second half of the lower
                achar = achar - 13
            ElseIf achar >= Asc("A") And achar <= Asc("M") Then
                'First half of the upper
                achar = achar + 13
            ElseIf achar >= Asc("N") And achar <= Asc("Z") Then
                'Second half of the upper
                achar = achar - 13
            End If
            enctext = enctext + Chr(achar)
        Next
        rot13 = enctext
    End Function

    ''' <summary>
    ''' rot13 undoes itself, so this decodes text encoded by rot13 and would encode plain text in
    ''' the same way.
    ''' </summary>
    Public Function DeCrypt(ByVal inString As String) As String
        Dim strDecodeBuffer As String

        strDecodeBuffer = rot13(inString)
        DeCrypt = strDecodeBuffer
    End Function
End Module
