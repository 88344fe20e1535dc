Option Explicit On 
Imports System.IO
Public Class LaunchQueues

    ''' <summary>
    ''' The numeric value of each member only decides, in the constructor, which queue file name an
    ''' instance reads and writes.
    ''' </summary>
    Public Enum QueueType
        qPrepare = 0
        qTransfer = 1
        qTest = 2
    End Enum

    ''' <summary>
    ''' Returned by GetNextDoc when the queue file is missing, empty or unreadable, so callers can
    ''' tell "nothing queued" apart from a real entry; Remove does not use it and returns an empty
    ''' string instead.
    ''' </summary>
    Public Const cEOF As String = "<<EOF>>"
    Private m_app_data_folder As String
    Private m_queue_file As String
    Private m_Queue_Type As QueueType
    Private m_Test_File As String = ""

    'Used for updating transfer status to form main.....
    Public m_strUpdateURL As String
    Public m_strUpdateMSG As String
    Public m_intTriesLeft As Integer

    Public ReadOnly Property GetQueueType() As QueueType
        Get
            Return m_Queue_Type
        End Get
    End Property

    Public ReadOnly Property GetTestFile() As String
        Get
            Return m_Test_File
        End Get
    End Property

    '************************************************************************************************
    '* Name: New (Constructor)
    '* Abstract: Specify which queue to manipulate.
    '************************************************************************************************
    Public Sub New(ByVal inQueueType As QueueType, Optional ByVal inQueueLocation As String = "")

        ' The default folder ends in a backslash, but a caller-supplied location is used exactly
        ' as given, so it must already end with a path separator because file names are appended
        ' by plain concatenation.
        If inQueueLocation = "" Then
            m_app_data_folder = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LAUNCH! Web Helper\"
        Else
            m_app_data_folder = inQueueLocation
        End If
        m_Queue_Type = inQueueType

        ' Each queue type maps to its own file in the same folder, so instances built with
        ' different types never share a queue.
        Select Case inQueueType
            Case QueueType.qPrepare
                m_queue_file = "Prepare.lch"
            Case QueueType.qTransfer
                m_queue_file = "Transfer.lch"
            Case QueueType.qTest
                m_queue_file = "TestX.lch"
        End Select

    End Sub

    '************************************************************************************************
    '* Name: Add
    '* Abstract: Add one instruction set to the Document Conversion Queue
    '************************************************************************************************
    Public Function Add(ByVal inItem As String) As Boolean
        Dim fs As FileStream = Nothing
        Dim sw As StreamWriter = Nothing

        ' An empty item returns False without opening the file; Shuffle relies on this so that a
        ' failed or empty Remove does not append a blank line.
        If inItem = "" Then Exit Function

        Try
            ' OpenOrCreate keeps the existing content, and the later seek to the end turns the
            ' write into an append, so new jobs always go to the tail of the queue.
            fs = New FileStream(m_app_data_folder & m_queue_file, FileMode.OpenOrCreate, FileAccess.Write)
            sw = New StreamWriter(fs)
            'Why were we checking for EOF??  EOF doesn't get buried in file.... we're using readline(s)
            sw.BaseStream.Seek(0, SeekOrigin.End)
            sw.WriteLine(inItem)
            sw.Close()
            sw = Nothing
            fs.Close()
            fs = Nothing

            Add = True
        Catch x As Exception
            Add = False
        End Try
    End Function

    '************************************************************************************************
    '* Name: Clear
    '* Abstract: Clear current set of instructions
    '************************************************************************************************
    Public Function Clear(ByVal bRemoveFiles As Boolean) As Integer
        Dim lJobCount As Integer = 0
        Dim strFileOrFolder As String
        Dim ctr As Integer

        ' The job count is taken once before the loop, and the returned value is this starting
        ' count, not the number of entries actually popped.
        lJobCount = Count()
        For ctr = 1 To lJobCount
            Try
                ' Each pass pops the head entry, so after the loop the queue file has been
                ' rewritten or deleted by Remove.
                strFileOrFolder = Remove()
                If bRemoveFiles Then
                    If File.Exists(strFileOrFolder) Then
                        Kill(strFileOrFolder)
                    End If

                    ' The last three characters of the popped path are swapped for "zip" to find a
                    ' companion file, e.g. "C:\Q\0001.txt" becomes "C:\Q\0001.zip"; a path shorter
                    ' than three characters makes Left throw, which the Catch swallows for that
                    ' entry.
                    If File.Exists(Left(strFileOrFolder, Len(strFileOrFolder) - Len("zip")) & "zip") Then
                        Kill(Left(strFileOrFolder, Len(strFileOrFolder) - Len("zip")) & "zip")
                    End If
                End If

            Catch x As Exception

            End Try
        Next
        Clear = lJobCount

    End Function

    '************************************************************************************************
    '* Name: Count
    '* Abstract: Number of jobs in the current queue
    '************************************************************************************************
    Public Function Count() As Integer
        Dim fs As FileStream = Nothing
        Dim sr As StreamReader = Nothing

        Count = 0

        Try
            ' A missing queue file simply leaves the count at zero.
            If File.Exists(m_app_data_folder & m_queue_file) Then

                fs = New FileStream(m_app_data_folder & m_queue_file, FileMode.Open, FileAccess.Read)
                sr = New StreamReader(fs)
                If sr.EndOfStream Then
                    'Skip Counting
                Else
                    While Not sr.EndOfStream
                        ' Blank lines are not counted as jobs, so a file holding "a", "", "b"
                        ' counts as 2.
                        If sr.ReadLine() <> "" Then Count = Count + 1
                    End While
                End If
                sr.Close()
                sr = Nothing
                fs.Close()
                fs = Nothing

            End If

        Catch x As Exception

        End Try
    End Function

    '************************************************************************************************
    '* Name: GetNextDoc
    '* Abstract: Returns the next Document To be transferred ... or sent.
    '************************************************************************************************
    Public Function GetNextDoc() As String
        Dim fs As FileStream = Nothing
        Dim sr As StreamReader = Nothing

        ' The sentinel is the default result, kept if the file does not exist, is empty or cannot
        ' be read.
        GetNextDoc = cEOF

        Try
            If File.Exists(m_app_data_folder & m_queue_file) Then

                fs = New FileStream(m_app_data_folder & m_queue_file, FileMode.Open, FileAccess.Read)
                sr = New StreamReader(fs)
                If sr.EndOfStream Then
                    'No Monkey
                Else
                    ' Only the first line is read and the file is left untouched, so repeated
                    ' calls return the same head entry until Remove is called.
                    GetNextDoc = sr.ReadLine()
                End If
                sr.Close()
                sr = Nothing
                fs.Close()
                fs = Nothing
            End If

        Catch x As Exception

        End Try
    End Function


    '************************************************************************************************
    '* Name: Remove
    '* Abstract: Pop an instruction set from the top of the quueue file. NOTE: Unlike the
    '* 'GetNextDoc' call, this actually removes the instruction set.
    '************************************************************************************************
    Public Function Remove() As String
        Dim fs As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Dim sw As StreamWriter = Nothing
        Dim strJob As String = ""
        Dim coll As New Collection

        ' Remove returns an empty string, not cEOF, when there is no file or the file is empty.
        Remove = strJob

        Try
            If File.Exists(m_app_data_folder & m_queue_file) Then

                fs = New FileStream(m_app_data_folder & m_queue_file, FileMode.Open, FileAccess.Read)
                sr = New StreamReader(fs)
                If sr.EndOfStream Then
                    'No Monkey
                Else
                    strJob = sr.ReadLine()
                End If

                'Add Remainder of Jobs to a collection
                Do While Not sr.EndOfStream
                    ' Every remaining line, blank ones included, is buffered in memory so the file
                    ' can be rewritten without its head.
                    coll.Add(sr.ReadLine())
                Loop
                ' The reader and stream are closed before the file is deleted or replaced, because
                ' the open handle would block those operations.
                sr.Close()
                sr = Nothing
                fs.Close()
                fs = Nothing

                'Rewrite Queue File Minus the Top Element
                If coll.Count < 1 Then
                    ' When the popped job was the last one, the file is deleted rather than left
                    ' empty, so Count and GetNextDoc then take their missing-file path.
                    Kill(m_app_data_folder & m_queue_file)
                Else
                    ' The rest goes to a new file that replaces the queue only once it is whole.
                    fs = New FileStream(m_app_data_folder & m_queue_file & ".tmp", FileMode.Create, FileAccess.Write)
                    sw = New StreamWriter(fs)
                    Dim strJob2 As String
                    For Each strJob2 In coll
                        sw.WriteLine(strJob2)
                    Next
                    sw.Close()
                    sw = Nothing
                    fs.Close()
                    fs = Nothing
                    ' File.Replace swaps the finished temporary file in for the queue file;
                    ' passing Nothing means no backup copy of the old queue is kept.
                    File.Replace(m_app_data_folder & m_queue_file & ".tmp", m_app_data_folder & m_queue_file, Nothing)
                End If

            End If

        Catch x As Exception
            ' The job stays queued, so it is not returned as removed.
            strJob = ""
            If Not sr Is Nothing Then sr.Close()
            ' Closing the stream is guarded separately so a cleanup error cannot escape the Catch
            ' block and hide the empty result.
            Try
                If Not fs Is Nothing Then fs.Close()
            Catch
            End Try
        End Try

        Return strJob
    End Function

    '************************************************************************************************
    '* Name: BuildTestQ
    '* Abstract: Used for testing.
    '************************************************************************************************
    Public Sub BuildTestQ()
        'For Testing
        Dim fs As FileStream = Nothing
        Dim sw As StreamWriter = Nothing

        ' On Error Resume Next makes any failing step be skipped silently, so the method can leave
        ' only some of the three test files written.
        On Error Resume Next
        ' The test data path is kept in a field so GetTestFile can report it after the build.
        m_Test_File = m_app_data_folder & "0000.tst"
        fs = New FileStream(m_Test_File, FileMode.Create, FileAccess.Write)
        sw = New StreamWriter(fs)
        sw.WriteLine("Test data for the LAUNCH! Web Helper")
        sw.Close()
        sw = Nothing
        fs.Close()
        fs = Nothing

        ' The instruction file names the test data file through its FilePrefix entry, and its path
        ' is what gets queued below.
        fs = New FileStream(m_app_data_folder & "0000.txt", FileMode.Create, FileAccess.Write)
        sw = New StreamWriter(fs)

        sw.WriteLine("[Mime Type]")
        sw.WriteLine("application/x-launch")

        sw.WriteLine("[LAUNCH]")
        sw.WriteLine("FilePrefix=0000.tst")
        sw.WriteLine("FTPHost = ftp.jobportal.example")
        sw.WriteLine("FTPUserID = testuser")
        sw.WriteLine("FTPPassword=PASSWORD_PLACEHOLDER")
        sw.WriteLine("FTPDirectory=/pub/incoming")
        sw.WriteLine("ServerHost=www.jobportal.example")
        sw.WriteLine("ServerPage=/JobUpload.asp")
        sw.WriteLine("ServerSSL=Y")
        sw.WriteLine("ServerLogin=Helper")
        sw.WriteLine("ServerPassword=PASSWORD_PLACEHOLDER")
        sw.WriteLine("CompressionFlag=Y")
        sw.WriteLine("EncryptionFlag=Y")
        sw.WriteLine("SuccessfulTransferURL=http://www.jobportal.example/TestSucceeded.asp")
        sw.WriteLine("AvailableStorageBytes=9999999")
        sw.WriteLine("OSType=W")
        sw.WriteLine("EnableCompression=Y")
        sw.WriteLine("EnableEncryption=Y")

        sw.Close()
        sw = Nothing
        fs.Close()
        fs = Nothing

        ' FileMode.Create truncates the queue, so after this call it holds exactly one job, the
        ' path of the instruction file just written, whatever was queued before.
        fs = New FileStream(m_app_data_folder & m_queue_file, FileMode.Create, FileAccess.Write)
        sw = New StreamWriter(fs)
        sw.WriteLine(m_app_data_folder & "0000.txt")
        sw.Close()
        sw = Nothing
        fs.Close()
        fs = Nothing

    End Sub

    '************************************************************************************************
    '* Name: Shuffle
    '* Abstract: Used when an instruction set was popped and a failure occurred, while attempting to
    '* process it.
    '************************************************************************************************
    Public Sub Shuffle()
        ' Moves the head job to the tail: Remove pops it and Add appends it again. With a single
        ' job, Remove deletes the file and Add recreates it with that same job; if Remove returns
        ' an empty string, Add writes nothing.
        Add(Remove())
    End Sub

End Class
