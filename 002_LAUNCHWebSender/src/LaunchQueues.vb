Imports System
Imports System.IO
''' <summary>
''' Keeps a job queue as a text file with one job per line, oldest first. Add appends at the end,
''' GetNextDoc reads the first line, and Remove takes the first line off; Count, Clear and Shuffle
''' are built from these. Each call opens and closes the file itself, so no handle is held between
''' calls.
''' </summary>
Public Class LaunchQueues
    Public Enum QueueType
        qPrepare
        qTransfer
        qTest
    End Enum

    ''' <summary>
    ''' Sentinel that GetNextDoc returns when there is no queue file, the file is empty, or reading
    ''' fails; it has the same value as modCommon.cEOF.
    ''' </summary>
    Public Const cEOF = "<<EOF>>"
    ''' <summary>
    ''' Joined to the queue file name by plain concatenation, so it must end with a path separator.
    ''' </summary>
    Dim m_app_data_folder As String
    Dim m_queue_file As String
    Dim m_Queue_Type As QueueType
    Private m_Test_File As String
    Public m_strUpdateURL As String
    Public m_strUpdateMSG As String
    Public m_intTriesLeft As Integer

    ReadOnly Property GetQueueType() As QueueType
        Get
            Return m_Queue_Type
        End Get
    End Property
    ReadOnly Property GetTestFile() As String
        Get
            Return m_Test_File
        End Get
    End Property

    ''' <summary>
    ''' A non-empty inQueueLocation replaces the per-user application data folder and is used as
    ''' given, so the caller must include the trailing backslash: "D:\Q\" gives "D:\Q\Transfer.lch",
    ''' but "D:\Q" gives "D:\QTransfer.lch". The queue type alone picks the file name.
    ''' </summary>
    Public Sub New(inQueueType As QueueType, Optional inQueueLocation as string = "")
        m_Test_File = ""

        If inQueueLocation = "" Then
            m_app_data_folder = System.Environment. _
                      GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & _
                      "\LAUNCH! Web Helper\"
        Else
            m_app_data_folder = inQueueLocation
        End If

        m_Queue_Type = inQueueType
        Select Case inQueueType
        Case QueueType.qPrepare
            m_queue_file = "Prepare.lch"
        Case QueueType.qTransfer
            m_queue_file = "Transfer.lch"
        Case QueueType.qTest
            m_queue_file = "TestX.lch"
        End Select
    End Sub
    ''' <summary>
    ''' Appends one line to the queue and returns True once it is written. It returns False on an
    ''' I/O error, and also for an empty item, because the function exits before its result is set.
    ''' Only the file is created, so the folder must already exist.
    ''' </summary>
    Public Function Add(ByVal inItem As String) As Boolean
        Dim fs As System.IO.FileStream = Nothing
        Dim sw As System.IO.StreamWriter = Nothing
        ' add a job to the queue

        If inItem = "" Then Exit Function

        Try
            fs = New System.IO.FileStream( _
                     m_app_data_folder + m_queue_file, _
                     IO.FileMode.OpenOrCreate, IO.FileAccess.Write)

            sw = New System.IO.StreamWriter(fs)

            ' OpenOrCreate starts at position 0, so without this seek the new line would overwrite
            ' the first jobs in the file.
            sw.BaseStream.Seek(0, SeekOrigin.End)

            sw.WriteLine(inItem)

            sw.Close() : sw = Nothing
            fs.Close() : fs = Nothing
            Add = True
        Catch ex As Exception
            Add = False
        End Try
    End Function

    ''' <summary>
    ''' Empties the queue by calling Remove once for each job counted at the start, and returns that
    ''' count. With bRemoveFiles, each removed line is treated as a file path and that file is
    ''' deleted. The same path with its last three characters changed to "zip" is deleted too, so
    ''' "C:\Q\0001.txt" also deletes "C:\Q\0001.zip".
    ''' </summary>
    Public Function Clear(ByVal bRemoveFiles As Boolean) As Integer
        ' count number of jobs
        Dim nJobs As Integer
        Dim I As Integer
        Dim strItem As String

        nJobs = Count()

        For I = 1 To nJobs
            ' An error on one job is dropped and the loop moves on to the next job. For example, a
            ' line shorter than three characters makes Left fail.
            Try
                strItem = Remove()
                If bRemoveFiles Then
                    If System.IO.File.Exists(strItem) Then
                        Kill(strItem)
                    End If
                    If System.IO.File.Exists(Left(strItem, Len(strItem) - Len("zip")) & "zip") Then
                        Kill(Left(strItem, Len(strItem) - Len("zip")) & "zip")
                    End If
                End If
            Catch ex As Exception
            End Try
        Next

        Clear = nJobs

    End Function

    ''' <summary>
    ''' Counts the non-empty lines in the queue file. A missing file gives 0, and a read error
    ''' returns the count reached so far.
    ''' </summary>
    Public Function Count() As Integer
        ' count number of jobs
        Dim fs As System.IO.FileStream = Nothing
        Dim strItem As String
        Dim nItemCount As Integer
        Dim sr As System.IO.StreamReader = Nothing

        nItemCount = 0

        Try
            If File.Exists(m_app_data_folder + m_queue_file) Then
                fs = New System.IO.FileStream( _
                m_app_data_folder + m_queue_file, _
                        IO.FileMode.Open, IO.FileAccess.Read)

                sr = New System.IO.StreamReader(fs)

                Do While sr.EndOfStream = False
                    strItem = sr.ReadLine()
                    ' Blank lines are not counted, so the lines "A", "", "B" give 2.
                    If strItem <> "" Then nItemCount = nItemCount + 1
                Loop


                sr.Close() : sr = Nothing
                fs.Close() : fs = Nothing
            End If
        Catch ex As Exception
        End Try
        Count = nItemCount
    End Function


    ''' <summary>
    ''' Returns the first line without removing it, or cEOF when there is nothing to read. An empty
    ''' first line comes back as "".
    ''' </summary>
    Public Function GetNextDoc() As String
        Dim fs As System.IO.FileStream = Nothing
        Dim strItem As String
        Dim sr As System.IO.StreamReader = Nothing


        strItem = cEOF

        Try
            If File.Exists(m_app_data_folder + m_queue_file) Then
                fs = New System.IO.FileStream( _
                    m_app_data_folder + m_queue_file, _
                            IO.FileMode.Open, IO.FileAccess.Read)

                sr = New System.IO.StreamReader(fs)

                If sr.EndOfStream = False Then
                    strItem = sr.ReadLine()
                End If

                sr.Close() : sr = Nothing
                fs.Close() : fs = Nothing
            End If
        Catch ex As Exception
        End Try
        GetNextDoc = strItem
    End Function

    ''' <summary>
    ''' Takes the first line off the queue and returns it. The remaining lines are read into a
    ''' collection and written back, or the queue file is deleted if none remain. Returns "" when
    ''' there is no queue file.
    ''' </summary>
    Public Function Remove() As String
        Dim fsRead As System.IO.FileStream = Nothing
        Dim fsWrite As System.IO.FileStream = Nothing
        Dim strTemp As String
        Dim strItem As String
        Dim sr As System.IO.StreamReader = Nothing
        Dim sw As System.IO.StreamWriter = Nothing
        Dim objCollection As New Collection
        ' remove the next job from the queue
        Remove = ""
        strItem = ""

        Try

            If File.Exists(m_app_data_folder + m_queue_file) Then

                fsRead = New System.IO.FileStream( _
                    m_app_data_folder + m_queue_file, _
                     IO.FileMode.Open, IO.FileAccess.Read)

                sr = New System.IO.StreamReader(fsRead)

                ' This first line is the job handed back; only the lines after it are kept.
                If sr.EndOfStream = False Then strItem = sr.ReadLine()

                Do While sr.EndOfStream = False
                    objCollection.Add(sr.ReadLine)
                Loop

                sr.Close() : sr = Nothing
                fsRead.Close() : fsRead = Nothing

                ' When no lines remain the file is deleted rather than left empty, so Count then
                ' reports 0 and GetNextDoc reports cEOF.
                If objCollection.Count < 1 Then
                    Kill(m_app_data_folder + m_queue_file)
                Else
                    ' The rest goes to a new file that replaces the queue only once it is whole.
                    fsWrite = New System.IO.FileStream( _
                                m_app_data_folder + m_queue_file + ".tmp", _
                                IO.FileMode.Create, IO.FileAccess.Write)

                    sw = New System.IO.StreamWriter(fsWrite)

                    For Each strTemp In objCollection
                        sw.WriteLine(strTemp)
                    Next
                    sw.Close() : sw = Nothing
                    fsWrite.Close() : fsWrite = Nothing
                    ' File.Replace puts the temp file in place of the queue file in one step;
                    ' passing Nothing means no backup copy is kept.
                    File.Replace(m_app_data_folder + m_queue_file + ".tmp", m_app_data_folder + m_queue_file, Nothing)
                End If
            End If
        Catch ex As Exception
            ' The job stays queued, so it is not returned as removed.
            WriteLog(LOG_FILE, "Remove()  " & ex.Message)
            strItem = ""
            ' Closing the reader releases the queue file when the failure happened during the
            ' read.
            If Not sr Is Nothing Then sr.Close()
            Try
                If Not fsWrite Is Nothing Then fsWrite.Close()
            Catch
            End Try
        End Try
        Remove = strItem
    End Function

    ''' <summary>
    ''' Builds a one-job test setup in the queue folder. It writes a data file, then a control file
    ''' 0000.txt that names the data file through FilePrefix along with transfer settings. Last it
    ''' writes a queue file whose single line is the control file's full path. On Error Resume Next
    ''' means any failing step is skipped silently.
    ''' </summary>
    Public Sub BuildTestQ()
        Dim fs As FileStream = Nothing
        Dim sw As StreamWriter = Nothing

        On Error Resume Next

        ' Set before any write, so GetTestFile returns this path even if the writes fail.
        m_Test_File = m_app_data_folder & "0000.tst"
        fs = New FileStream(m_Test_File, FileMode.Create, _
                                            FileAccess.Write)

        sw = New StreamWriter(fs)
        sw.WriteLine("Test data for the LAUNCH! Web Helper")
        sw.Close()
        sw = Nothing
        fs.Close()
        fs = Nothing

        '----------- create a first level file to test machine -----------------
        fs = New FileStream(m_app_data_folder & "0000.txt", FileMode.Create, _
                                            FileAccess.Write)
        sw = New StreamWriter(fs)
        sw.WriteLine("[Mime Type]")
        sw.WriteLine("application/x-launch")
        sw.WriteLine("[LAUNCH]")
        sw.WriteLine("FilePrefix=0000.tst")
        sw.WriteLine("FTPHost = ftp.printjobs.example")
        sw.WriteLine("FTPUserID = testuser")
        sw.WriteLine("FTPPassword=PASSWORD_PLACEHOLDER")
        sw.WriteLine("FTPDirectory=/pub/incoming")
        sw.WriteLine("ServerHost=www.printjobs.example")
        sw.WriteLine("ServerPage=/JobUpload.asp")
        sw.WriteLine("ServerSSL=Y")
        sw.WriteLine("ServerLogin=Helper")
        sw.WriteLine("ServerPassword=PASSWORD_PLACEHOLDER")
        'Added to test Compression and Encryption 
        sw.WriteLine("CompressionFlag=Y")
        sw.WriteLine("EncryptionFlag=Y")
        sw.WriteLine("SuccessfulTransferURL=http://www.printjobs.example/TestSucceeded.asp")
        sw.WriteLine("AvailableStorageBytes=9999999")
        sw.WriteLine("OSType=W")

        sw.WriteLine("EnableCompression=Y")
        sw.WriteLine("EnableEncryption=Y")

        sw.Close()
        sw = Nothing
        fs.Close()
        fs = Nothing

        '-------------- the Test Lch file ---------------------
        fs = New FileStream(m_app_data_folder & m_queue_file, FileMode.Create, _
                                              FileAccess.Write)
        sw = New StreamWriter(fs)
        sw.WriteLine(m_app_data_folder & "0000.txt")
        sw.Close()
        sw = Nothing
        fs.Close()
        fs = Nothing


    End Sub
    ''' <summary>
    ''' Moves the head job to the tail, so A,B,C becomes B,C,A. On an empty queue Remove returns ""
    ''' and Add writes nothing.
    ''' </summary>
    Public Sub Shuffle()
        Add(Remove)
    End Sub
End Class
