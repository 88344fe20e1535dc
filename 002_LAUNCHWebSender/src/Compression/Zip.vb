Imports System.IO
Imports ICSharpCode.SharpZipLib

Namespace Compression

    ''' <summary>
    ''' Provides static Zip utility methods.
    ''' </summary>
    Public NotInheritable Class Zip
        Inherits Object

        ''' <summary>
        ''' Represents a zipped file entry in a ZipArchive.
        ''' </summary>
        Public Structure Entry
            ''' <summary>
            ''' Stays Nothing in a default Entry value, so every property below checks it and
            ''' returns a fallback instead of throwing.
            ''' </summary>
            Private m_Entry As ICSharpCode.SharpZipLib.Zip.ZipEntry

            ''' <summary>
            ''' Gets the name of the entry.
            ''' </summary>
            Public ReadOnly Property Name() As String
                Get
                    If m_Entry Is Nothing Then
                        Return Nothing
                    End If
                    Return m_Entry.Name
                End Get
            End Property

            ''' <summary>
            ''' Gets the size of the original file.
            ''' </summary>
            Public ReadOnly Property Size() As Long
                Get
                    If m_Entry Is Nothing Then
                        Return 0
                    End If
                    Return m_Entry.Size
                End Get
            End Property

            ''' <summary>
            ''' Gets the date and time of the last modification to the file.
            ''' </summary>
            Public ReadOnly Property ModifiedDate() As System.DateTime
                Get
                    If m_Entry Is Nothing Then
                        Return Date.MinValue
                    End If
                    Return m_Entry.DateTime
                End Get
            End Property

            ''' <summary>
            ''' Gets the attributes of the original file.
            ''' </summary>
            Public ReadOnly Property Attributes() As IO.FileAttributes
                Get
                    If m_Entry Is Nothing Then
                        ' Nothing converts to 0 here, so an empty Entry reports no attribute
                        ' flags.
                        Return Nothing
                    End If
                    ' Reads back the Integer cast of FileInfo.Attributes that CompressFiles stores
                    ' for each entry.
                    Return CType(m_Entry.ExternalFileAttributes, FileAttributes)
                End Get
            End Property

            ''' <summary>
            ''' Gets the size of the file within the ZipFile.
            ''' </summary>
            Public ReadOnly Property CompressedSize() As Long
                Get
                    If m_Entry Is Nothing Then
                        Return 0
                    End If
                    Return m_Entry.CompressedSize
                End Get
            End Property

            ''' <summary>
            ''' Gets the checksum for the original file.
            ''' </summary>
            Public ReadOnly Property Checksum() As Long
                Get
                    If m_Entry Is Nothing Then
                        Return 0
                    End If
                    Return m_Entry.Crc
                End Get
            End Property

            ''' <summary>
            ''' Gets the index of the file within the zip archive.
            ''' </summary>
            Public ReadOnly Property Index() As Integer
                Get
                    If m_Entry Is Nothing Then
                        ' -1 marks an Entry with no ZipEntry behind it, since real indexes start
                        ' at 0.
                        Return -1
                    End If
                    Return m_Entry.ZipFileIndex
                End Get
            End Property

            ''' <summary>
            ''' Initializes a new instance of the Entry structure.
            ''' </summary>
            ''' <param name="zipEntry">The ZipEntry to encapsulate.</param>
            Friend Sub New(ByVal zipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry)
                m_Entry = zipEntry
            End Sub
        End Structure

        ''' <summary>
        ''' Specifies the compression level to use when compressing files.
        ''' </summary>
        Public Enum CompressionLevel As Integer
            ''' <summary>
            ''' No compression is used.
            ''' </summary>
            None = 0
            ''' <summary>
            ''' The lowest available compression level.
            ''' </summary>
            Lowest = 1
            ''' <summary>
            ''' A low amount of compression is used to give the fastest speed possible.
            ''' </summary>
            Low = 2
            ''' <summary>
            ''' A mid-low amount of compression is used.
            ''' </summary>
            MediumLow = 3
            ''' <summary>
            ''' A mid-high amount of compression is used.
            ''' </summary>
            LowMedium = 4
            ''' <summary>
            ''' A good degree of compression at good speed.
            ''' </summary>
            Medium = 5
            ''' <summary>
            ''' A near maximum amount of compression.
            ''' </summary>
            HighMedium = 6
            ''' <summary>
            ''' A very high degree of compression with good speed.
            ''' </summary>
            MediumHigh = 7
            ''' <summary>
            ''' Heavy compression at the expense of time.
            ''' </summary>
            High = 8
            ''' <summary>
            ''' The highest available compression level.
            ''' </summary>
            Highest = 9
        End Enum

        ''' <summary>
        ''' Specifies how paths are stored in or restored from an archive.
        ''' </summary>
        Public Enum PathType As Integer
            ''' <summary>
            ''' Only the file name is stored or restored, so folder structure is dropped.
            ''' </summary>
            None = 0
            ''' <summary>
            ''' When compressing, names are relative to the source folder or the common root of the
            ''' files. When extracting, they are joined to the destination folder.
            ''' </summary>
            Relative = 1
            ''' <summary>
            ''' When compressing, names keep the full path. When extracting, they are joined to the
            ''' root of the destination drive.
            ''' </summary>
            Full = 2
        End Enum

        ' Prevent users from creating an instance of this class.
        Private Sub New()
            ' Nothing needed.
        End Sub

        ' The default compression level.
        Private Const DEFAULT_LEVEL As CompressionLevel = CompressionLevel.Medium

        ''' <summary>
        ''' The default compression level.
        ''' </summary>
        Public Shared ReadOnly Property DefaultLevel() As CompressionLevel
            Get
                ' The overloads below pass CompressionLevel.Medium directly, so changing
                ' DEFAULT_LEVEL alone changes only this property.
                Return DEFAULT_LEVEL
            End Get
        End Property

        ''' <summary>
        ''' Compresses a file into a zip file with the extension replaced by .zip.
        ''' </summary>
        ''' <param name="sourceName">The file to compress.</param>
        ''' <returns>True if the file was compressed, or False if an error occurred.</returns>
        Public Shared Function CompressFile(ByVal sourceName As String) As Boolean
            ' A one-element array (upper bound 0), so a single file goes through the shared
            ' CompressFiles path.
            Dim files As String() = New String(0) {}
            files(0) = sourceName
            ' C:\d\report.txt becomes C:\d\report.zip. Overwrite is False, so File.Open throws if
            ' that archive already exists. That includes a source that is itself a .zip file,
            ' whose archive name is its own name.
            Return CompressFiles(files, Path.ChangeExtension(sourceName, ".zip"), _
                CompressionLevel.Medium, String.Empty, PathType.Full, False, False)
        End Function

        ''' <summary>
        ''' Compresses a file into a zip file.
        ''' </summary>
        ''' <param name="sourceName">The file to compress.</param>
        ''' <param name="archiveName">The name of the zip file in which to include the compressed source file.</param>
        ''' <returns>True if the file was compressed, or False if an error occurred.</returns>
        Public Shared Function CompressFile(ByVal sourceName As String, ByVal archiveName As String) As Boolean
            Dim files As String() = New String(0) {}
            files(0) = sourceName
            ' Medium level, full paths, no password, no overwrite and no verification.
            Return CompressFiles(files, archiveName, CompressionLevel.Medium, _
                 String.Empty, PathType.Full, False, _
                False)
        End Function

        ''' <summary>
        ''' Compresses a file into a zip file.
        ''' </summary>
        ''' <param name="sourceName">The file to compress.</param>
        ''' <param name="archiveName">The name of the zip file in which to include the compressed source file.</param>
        ''' <param name="level">A CompressionLevel value designating the level of compression desired.</param>
        ''' <param name="includePath">True to include the full path when creating entries.</param>
        ''' <param name="overwrite">If True, any existing zip file by the same name will be overwritten.</param>
        ''' <param name="testData">True to verify that the file was compressed with no errors, False to skip verification.</param>
        ''' <returns>True if the file was compressed, or False if an error occurred.</returns>
        Public Shared Function CompressFile(ByVal sourceName As String, ByVal archiveName As String, ByVal level As CompressionLevel, _
            ByVal includePath As Boolean, ByVal overwrite As Boolean, ByVal testData As Boolean) As Boolean
            Dim files As String() = New String(0) {}
            files(0) = sourceName
            ' IIf returns Object, so DirectCast unboxes it back to PathType. True maps to Full and
            ' False to bare file names.
            Return CompressFiles(files, archiveName, level, String.Empty, DirectCast(IIf(includePath, PathType.Full, PathType.None), PathType), _
                overwrite, testData)
        End Function

        ''' <summary>
        ''' Compresses the contents of a folder into a zip file.
        ''' </summary>
        ''' <param name="sourceName">The full path of the folder to compress.</param>
        ''' <returns>True if the folder was compressed, or False if an error occurred.</returns>
        Public Overloads Shared Function CompressFolder(ByVal sourceName As String) As Boolean
            ' Recurses into subfolders and drops hidden files. C:\data is archived as C:\data.zip,
            ' with full paths kept in the entry names.
            Return CompressFiles(GetFiles(sourceName, True, True), sourceName & ".zip", _
                CompressionLevel.Medium, String.Empty, New ICSharpCode.SharpZipLib.Zip.ZipNameTransform(False), False, False)
        End Function

        ''' <summary>
        ''' Compresses the contents of a folder into a zip file.
        ''' </summary>
        ''' <param name="sourceName">The full path of the folder to compress.</param>
        ''' <param name="archiveName">The name of the zip file in which to include the contents of the source folder.</param>
        ''' <returns>True if the folder was compressed, or False if an error occurred.</returns>
        Public Overloads Shared Function CompressFolder(ByVal sourceName As String, ByVal archiveName As String) As Boolean
            ' Same defaults as above, but the caller chooses the archive name.
            Return CompressFiles(GetFiles(sourceName, True, True), archiveName, _
                 CompressionLevel.Medium, String.Empty, New ICSharpCode.SharpZipLib.Zip.ZipNameTransform(False), _
                 False, False)
        End Function

        ''' <summary>
        ''' Compresses the contents of a folder into a zip file.
        ''' </summary>
        ''' <param name="sourceName">The full path of the folder to compress.</param>
        ''' <param name="archiveName">The name of the zip file in which to include the contents of the source folder.</param>
        ''' <param name="recursive">True to include subfolders in the archive.</param>
        ''' <param name="excludeHidden">True to exclude hidden files when copying.</param>
        ''' <param name="level">A CompressionLevel value designating the level of compression desired.</param>
        ''' <param name="password">The password for the archive, or String.Empty if none.</param>
        ''' <param name="includePath">A PathType value indicating how to include paths.</param>
        ''' <param name="overwrite">If True, any existing zip file by the same name will be overwritten.</param>
        ''' <param name="testData">True to verify that the folder was compressed with no errors, False to skip verification.</param>
        ''' <returns>True if the folder was compressed, or False if an error occurred.</returns>
        Public Overloads Shared Function CompressFolder(ByVal sourceName As String, ByVal archiveName As String, ByVal recursive As Boolean, _
            ByVal excludeHidden As Boolean, ByVal level As CompressionLevel, ByVal password As String, _
            ByVal includePath As PathType, ByVal overwrite As Boolean, ByVal testData As Boolean) As Boolean
            ' Determine the pathname transform to use.
            Dim transform As ICSharpCode.SharpZipLib.Zip.ZipNameTransform
            ' None passes no transform, so the inner CompressFiles stores bare file names.
            ' Relative makes names relative to sourceName, and any other value behaves as Full.
            Select Case includePath
                Case PathType.None
                    transform = Nothing
                Case PathType.Relative
                    transform = New ICSharpCode.SharpZipLib.Zip.ZipNameTransform(True, sourceName)
                Case PathType.Full
                    transform = New ICSharpCode.SharpZipLib.Zip.ZipNameTransform(False)
                Case Else
                    transform = New ICSharpCode.SharpZipLib.Zip.ZipNameTransform(False)
            End Select
            Return CompressFiles(GetFiles(sourceName, recursive, excludeHidden), archiveName, _
                level, password, transform, overwrite, testData)
        End Function

        ''' <summary>
        ''' Compresses several files into a zip file.
        ''' </summary>
        ''' <param name="sourceNames">An array of file(s) to compress.</param>
        ''' <param name="archiveName">The name of the zip file in which to save the compressed source file.</param>
        ''' <returns>True if the files were compressed, or False if an error occurred.</returns>
        Public Overloads Shared Function CompressFiles(ByVal sourceNames As String(), ByVal archiveName As String) As Boolean
            ' Full paths, Medium level, no password, no overwrite and no verification.
            Return CompressFiles(sourceNames, archiveName, CompressionLevel.Medium, String.Empty, _
                New ICSharpCode.SharpZipLib.Zip.ZipNameTransform(False), False, False)
        End Function

        ''' <summary>
        ''' Compresses several files into a zip file.
        ''' </summary>
        ''' <param name="sourceNames">An array of file(s) to compress.</param>
        ''' <param name="archiveName">The name of the zip file in which to save the compressed source file.</param>
        ''' <param name="level">A CompressionLevel value designating the level of compression desired.</param>
        ''' <param name="password">The password for the archive, or String.Empty if none.</param>
        ''' <param name="includePath">A PathType value indicating how to include paths.</param>
        ''' <param name="overwrite">If True, any existing zip file by the same name will be overwritten.</param>
        ''' <param name="testData">True to verify that the files were compressed with no errors, False to skip verification.</param>
        ''' <returns>True if the files were compressed, or False if an error occurred.</returns>
        Public Overloads Shared Function CompressFiles(ByVal sourceNames As String(), ByVal archiveName As String, _
            ByVal level As CompressionLevel, ByVal password As String, ByVal includePath As PathType, _
            ByVal overwrite As Boolean, ByVal testData As Boolean) As Boolean
            Dim transform As ICSharpCode.SharpZipLib.Zip.ZipNameTransform
            ' Relative uses the folder GetCommonRoot finds for all sources. String.Empty is passed
            ' when none is found.
            Select Case includePath
                Case PathType.None
                    transform = Nothing
                Case PathType.Relative
                    transform = New ICSharpCode.SharpZipLib.Zip.ZipNameTransform(True, GetCommonRoot(sourceNames))
                Case PathType.Full
                    transform = New ICSharpCode.SharpZipLib.Zip.ZipNameTransform(False)
                Case Else
                    transform = New ICSharpCode.SharpZipLib.Zip.ZipNameTransform(False)
            End Select
            Return CompressFiles(sourceNames, archiveName, level, password, transform, overwrite, testData)
        End Function

        ' Because I hate redundant code, make the overloaded methods all call this one.
        Private Overloads Shared Function CompressFiles(ByVal sourceNames() As String, ByVal archiveName As String, _
            ByVal level As CompressionLevel, ByVal password As String, ByVal transform As ICSharpCode.SharpZipLib.Zip.ZipNameTransform, _
            ByVal overwrite As Boolean, ByVal testData As Boolean) As Boolean
            ' This FileStream is just used to lock the file.
            Dim lockStream As FileStream
            ' Opening the final name first makes CreateNew throw at once if the archive exists.
            ' The open handle holds the name until the temp archive replaces it. Exceptions here
            ' are not caught and reach the caller. With overwrite an existing archive is opened,
            ' not truncated, so it stays until a new one is whole.
            If overwrite Then
                lockStream = File.Open(archiveName, FileMode.OpenOrCreate)
            Else
                lockStream = File.Open(archiveName, FileMode.CreateNew)
            End If
            Dim zipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
            Dim pos As Integer
            Dim crc As ICSharpCode.SharpZipLib.Checksums.Crc32
            Dim inStream As FileStream
            Dim info As FileInfo

            Dim sourceName As String

            ' Use a temp file to make sure we don't trash any existing archive with the same name.
            Dim tempFile As String = Path.GetTempFileName()
            Dim outStream As ICSharpCode.SharpZipLib.Zip.ZipOutputStream
            Try
                ' GetTempFileName already created an empty file, and Create truncates it.
                outStream = New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Open(tempFile, FileMode.Create))
            Catch
                File.Delete(tempFile)
                Return False
            End Try
            ' Enum values 0 to 9 pass straight through as the deflate level, and 0 stores data
            ' uncompressed.
            outStream.SetLevel(level)
            ' In VB, Nothing compares equal to String.Empty, so a null password also leaves the
            ' archive unencrypted.
            If password <> String.Empty Then
                outStream.Password = password
            End If

            ' Loop through all of the files.
            pos = 0
            crc = New ICSharpCode.SharpZipLib.Checksums.Crc32
            ' pos counts files fully written. Leaving the loop early keeps it below Length, which
            ' marks the whole archive as failed. An empty list skips the loop, so the result then
            ' rests on VerifyArchive alone.
            While pos < sourceNames.Length
                sourceName = sourceNames(pos)
                ' The status line shows only the file name, while the log line below records the
                ' full path.
                MainForm.UpdateStatus1((String.Format(My.Resources.IDS_STORING, Path.GetFileName(sourceName), "the archive.")))

                ' Floating division before scaling: file index 3 of 8 gives 37.5, which CShort
                ' rounds to 38 (banker's rounding). Progress is reported before each file, so this
                ' loop never reports 100.
                MainForm.UpdateProgress(CShort(pos / sourceNames.Length * 100))
                WriteLog(LOG_FILE, String.Format(My.Resources.IDS_STORING, sourceName, "the job archive."))
                ' Make sure we can read the input file before we create an entry.
                Try
                    ' Opening first means an unreadable file stops the loop before an empty entry
                    ' is added.
                    inStream = File.OpenRead(sourceName)
                Catch
                    Exit While
                End Try

                ' Create the entry
                If transform Is Nothing Then
                    ' Two sources with the same file name produce entries with the same name here.
                    zipEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry(Path.GetFileName(sourceName))
                Else
                    zipEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry(transform.TransformFile(sourceName))
                End If

                ' Set the entries date/time and attributes.
                info = New FileInfo(sourceName)
                ' ExtractEntriesByIndex restores this timestamp and the attributes below onto
                ' extracted files.
                zipEntry.DateTime = info.LastWriteTime
                zipEntry.ExternalFileAttributes = CType(info.Attributes, Integer)

                ' Write the data.
                outStream.PutNextEntry(zipEntry)
                Try
                    ' Exit While inside Catch still runs Finally, so the entry and the input file
                    ' are closed after a failed copy.
                    CopyStream(inStream, outStream)
                Catch
                    Exit While
                Finally
                    ' CloseEntry completes the entry and sets its Crc, which the check below
                    ' compares against.
                    outStream.CloseEntry()
                    inStream.Close()
                End Try

                ' Make sure the input file didn't change.
                If GetChecksum(sourceName) <> zipEntry.Crc Then
                    ' A different CRC on re-reading means the file changed during the copy.
                    ' GetChecksum returns -1 when it cannot read the file, and -1 never matches.
                    Exit While
                End If
                pos += 1
                ' Lets the form repaint and handle input between files.
                Application.DoEvents()
            End While
            ' Closing writes the zip's central directory, and VerifyArchive needs the finished
            ' file.
            outStream.Close()

            ' Did we arrive here because we're done adding files or because something went wrong?
            Dim archiveOK As Boolean = ((pos = sourceNames.Length) AndAlso VerifyArchive(tempFile, testData))
            ' An empty file at the name is the placeholder that the lock stream made.
            Dim placeholder As Boolean = (lockStream.Length = 0)
            ' AndAlso skips verification when a file failed. The lock must be released before its
            ' file can be deleted.
            lockStream.Close()
            ' Removes the placeholder from the lock stream, or with overwrite the old archive that
            ' the new one replaces, because File.Move fails if the target exists.
            If archiveOK OrElse placeholder Then File.Delete(archiveName)
            If archiveOK Then
                File.Move(tempFile, archiveName)
                Return True
            Else
                ' A placeholder was deleted above, so a failed call leaves at archiveName only an
                ' archive that was there before.
                File.Delete(tempFile)
                Return False
            End If
        End Function

        ' Returns the names of the files in the specified folder, optionally recursing subfolders.
        Private Shared Function GetFiles(ByVal folder As String, ByVal recursive As Boolean, _
            ByVal excludeHidden As Boolean) As String()
            Dim info As IO.FileInfo
            Dim list As New Specialized.StringCollection
            Dim dir As String
            Dim sortable() As String
            Dim pos As Integer
            ' This folder's files come first, then each subfolder's files depth-first, in the
            ' order Directory returns them.
            list.AddRange(Directory.GetFiles(folder))
            If recursive Then
                For Each dir In Directory.GetDirectories(folder)
                    list.AddRange(GetFiles(dir, True, excludeHidden))
                Next
            End If

            ' Exclude hidden files and folders.
            If excludeHidden Then
                ' Walks backwards so RemoveAt does not shift entries that are not yet checked.
                ' Only each file's own Hidden attribute is tested.
                pos = list.Count - 1
                While pos >= 0
                    info = New FileInfo(list(pos))
                    If (info.Attributes And FileAttributes.Hidden) = FileAttributes.Hidden Then
                        list.RemoveAt(pos)
                    End If
                    pos -= 1
                End While
            End If
            ' Copy the results to a string array.
            ReDim sortable(list.Count - 1)
            ' An empty list gives ReDim sortable(-1), a zero-length array, so callers get an empty
            ' array rather than Nothing.
            list.CopyTo(sortable, 0)
            Return sortable
        End Function

        ' Determines the common root path of an array of file paths.
        Private Shared Function GetCommonRoot(ByVal fileNames() As String) As String
            Dim results As String
            Dim ok As Boolean
            ' No files means there is no common root.
            If fileNames.Length = 0 Then
                Return String.Empty
            End If

            ' This simple algorithm assumes that the first path is the longest...
            results = fileNames(0)
            ' Each pass climbs one folder, starting from the first file's own folder, then tests
            ' the other paths with a case-sensitive StartsWith. Example: C:\a\b\f.txt and
            ' C:\a\c\g.txt give C:\a, and files in one folder give that folder.
            ok = False
            While Not ok
                ' Reaching the root without a match leaves ok False and returns String.Empty.
                If Path.GetPathRoot(results) = results Then
                    ' It's not possible to go any higher.
                    Exit While
                End If
                results = Path.GetDirectoryName(results)
                ok = True
                For pos As Integer = 1 To fileNames.Length - 1
                    If Not fileNames(pos).StartsWith(results) Then
                        ok = False
                        Exit For
                    End If
                Next pos
            End While
            If ok Then
                Return results
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Extracts the first file matching a given name from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entry.</param>
        ''' <param name="entryName">The name of the entry to extract.</param>
        ''' <returns>True if the entry was extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntryByName(ByVal archiveName As String, ByVal entryName As String) As Boolean
            ' Extracts into the archive's own folder, with relative paths, no overwrite and no CRC
            ' check.
            Return ExtractEntriesByName(archiveName, Path.GetDirectoryName(archiveName), _
                New String() {entryName}, PathType.Relative, False, False)
        End Function

        ''' <summary>
        ''' Extracts the first file matching a given name from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entry.</param>
        ''' <param name="destinationFolder">The full path to the folder to which the extracted files and directories are written.</param>
        ''' <param name="entryName">The name of the entry to extract.</param>
        ''' <returns>True if the entry was extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntryByName(ByVal archiveName As String, ByVal destinationFolder As String, _
            ByVal entryName As String) As Boolean
            Return ExtractEntriesByName(archiveName, destinationFolder, New String() {entryName}, PathType.Relative, False, False)
        End Function

        ''' <summary>
        ''' Extracts the first file matching a given name from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entry.</param>
        ''' <param name="destinationFolder">The full path to the folder to which the extracted files and directories are written.</param>
        ''' <param name="entryName">The name of the entry to extract.</param>
        ''' <param name="includePath">A PathType value indicating how to include paths.</param>
        ''' <param name="overwrite">True to overwrite existing files, False to leave existing files alone.</param>
        ''' <param name="verify">True to verify that the checksum of extracted files match the checksums stored in the zip archive.</param>
        ''' <returns>True if the entry was extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntryByName(ByVal archiveName As String, ByVal destinationFolder As String, _
            ByVal entryName As String, ByVal includePath As PathType, _
            ByVal overwrite As Boolean, ByVal verify As Boolean) As Boolean
            Return ExtractEntriesByName(archiveName, destinationFolder, New String() {entryName}, _
                includePath, overwrite, verify)
        End Function

        ''' <summary>
        ''' Extracts an entry at the specified index from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entry.</param>
        ''' <param name="index">The index of the entry to extract.</param>
        ''' <returns>True if the entry was extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntryByIndex(ByVal archiveName As String, ByVal index As Integer) As Boolean
            ' Extracts into the archive's own folder, with relative paths, no overwrite and no CRC
            ' check.
            Return ExtractEntriesByIndex(archiveName, Path.GetDirectoryName(archiveName), _
                New Integer() {index}, PathType.Relative, False, False)
        End Function

        ''' <summary>
        ''' Extracts an entry at the specified index from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entry.</param>
        ''' <param name="destinationFolder">The full path to the folder to which the extracted files and directories are written.</param>
        ''' <param name="index">The index of the entry to extract.</param>
        ''' <returns>True if the entry was extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntryByIndex(ByVal archiveName As String, _
            ByVal destinationFolder As String, ByVal index As Integer) As Boolean
            Return ExtractEntriesByIndex(archiveName, destinationFolder, New Integer() {index}, _
                PathType.Relative, False, False)
        End Function

        ''' <summary>
        ''' Extracts an entry at the specified index from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entry.</param>
        ''' <param name="destinationFolder">The full path to the folder to which the extracted files and directories are written.</param>
        ''' <param name="index">The index of the entry to extract.</param>
        ''' <param name="includePath">A PathType value indicating how to include paths.</param>
        ''' <param name="overwrite">True to overwrite existing files, False to leave existing files alone.</param>
        ''' <param name="verify">True to verify that the checksum of extracted files match the checksums stored in the zip archive.</param>
        ''' <returns>True if the entry was extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntryByIndex(ByVal archiveName As String, ByVal destinationFolder As String, _
            ByVal index As Integer, ByVal includePath As PathType, _
            ByVal overwrite As Boolean, ByVal verify As Boolean) As Boolean
            Return ExtractEntriesByIndex(archiveName, destinationFolder, New Integer() {index}, _
                includePath, overwrite, verify)
        End Function

        ''' <summary>
        ''' Extracts files matching a set of given names from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entries.</param>
        ''' <param name="entryNames">An array of names of entries to extract.</param>
        ''' <returns>True if the entries were extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntriesByName(ByVal archiveName As String, ByVal entryNames() As String) As Boolean
            ' Extracts into the archive's own folder, with relative paths, no overwrite and no CRC
            ' check.
            Return ExtractEntriesByName(archiveName, Path.GetDirectoryName(archiveName), entryNames, PathType.Relative, False, False)
        End Function

        ''' <summary>
        ''' Extracts files matching a set of given names from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entries.</param>
        ''' <param name="destinationFolder">The full path to the folder to which the extracted files and directories are written.</param>
        ''' <param name="entryNames">An array of names of entries to extract.</param>
        ''' <returns>True if the entries were extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntriesByName(ByVal archiveName As String, ByVal destinationFolder As String, _
            ByVal entryNames() As String) As Boolean
            Return ExtractEntriesByName(archiveName, destinationFolder, entryNames, PathType.Relative, False, False)
        End Function

        ''' <summary>
        ''' Extracts files matching a set of given names from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entries.</param>
        ''' <param name="destinationFolder">The full path to the folder to which the extracted files and directories are written.</param>
        ''' <param name="entryNames">An array of names of entries to extract.</param>
        ''' <param name="includePath">A PathType value indicating how to include paths.</param>
        ''' <param name="overwrite">True to overwrite existing files, False to leave existing files alone.</param>
        ''' <param name="verify">True to verify that the checksum of extracted files match the checksums stored in the zip archive.</param>
        ''' <returns>True if the entries were extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntriesByName(ByVal archiveName As String, ByVal destinationFolder As String, _
            ByVal entryNames() As String, ByVal includePath As PathType, _
            ByVal overwrite As Boolean, ByVal verify As Boolean) As Boolean
            ' Try to open the archive.
            Dim entries As ICSharpCode.SharpZipLib.Zip.ZipFile
            Try
                ' An unreadable or invalid archive returns False instead of throwing.
                entries = New ICSharpCode.SharpZipLib.Zip.ZipFile(archiveName)
            Catch
                Return False
            End Try
            ' Sized to entryNames, so an empty array gives an empty index list. The archive is
            ' closed before extraction because ExtractEntriesByIndex opens it again.
            Dim indices(entryNames.GetUpperBound(0)) As Integer
            Dim idx As Integer

            ' Get an array of indexes matching the entries.
            For idx = 0 To entryNames.GetUpperBound(0)
                ' Matching ignores case, and FindEntry returns -1 for a name not present, which
                ' extracts nothing.
                indices(idx) = entries.FindEntry(entryNames(idx), True)
                If indices(idx) = -1 Then
                    entries.Close()
                    Return False
                End If
            Next idx

            ' Clean up
            entries.Close()

            ' Extract the entries
            Return ExtractEntriesByIndex(archiveName, destinationFolder, indices, _
                includePath, overwrite, verify)
        End Function

        ''' <summary>
        ''' Extracts files from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entries.</param>
        ''' <param name="indices">An array of file indexes to extract.</param>
        ''' <returns>True if the entries were extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntriesByIndex(ByVal archiveName As String, ByVal indices() As Integer) As Boolean
            Return ExtractEntriesByIndex(archiveName, Path.GetDirectoryName(archiveName), indices, PathType.Relative, False, False)
        End Function

        ''' <summary>
        ''' Extracts files from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entries.</param>
        ''' <param name="destinationFolder">The full path to the folder to which the extracted files and directories are written.</param>
        ''' <param name="indices">An array of file indexes to extract.</param>
        ''' <returns>True if the entries were extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntriesByIndex(ByVal archiveName As String, ByVal destinationFolder As String, _
            ByVal indices() As Integer) As Boolean
            Return ExtractEntriesByIndex(archiveName, destinationFolder, indices, PathType.Relative, False, False)
        End Function

        ''' <summary>
        ''' Extracts files from an archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entries.</param>
        ''' <param name="destinationFolder">The full path to the folder to which the extracted files and directories are written.</param>
        ''' <param name="indices">An array of file indexes to extract.</param>
        ''' <param name="includePath">A PathType value indicating how to include paths.</param>
        ''' <param name="overwrite">True to overwrite existing files, False to leave existing files alone.</param>
        ''' <param name="verify">True to verify that the checksum of extracted files match the checksums stored in the zip archive.</param>
        ''' <returns>True if the entries were extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractEntriesByIndex(ByVal archiveName As String, ByVal destinationFolder As String, _
            ByVal indices() As Integer, ByVal includePath As PathType, _
            ByVal overwrite As Boolean, ByVal verify As Boolean) As Boolean
            ' First, we try to open the archive.
            Dim archive As ICSharpCode.SharpZipLib.Zip.ZipFile
            Dim fileName As String
            Dim zipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
            Dim inStream As Stream
            Try
                ' An unreadable or invalid archive returns False instead of throwing.
                archive = New ICSharpCode.SharpZipLib.Zip.ZipFile(archiveName)
            Catch
                Return False
            End Try

            Dim pos As Integer
            Dim tempFile As FileStream
            Dim tempName As String

            ' All targets are checked before anything is written. An existing file therefore stops
            ' the call with an IOException, not False, and nothing is extracted.
            If overwrite = False Then
                ' If not overwriting, check if any of the target files exist.
                For pos = 0 To indices.GetUpperBound(0)
                    ' Zip names use '/', converted here to '\'. For entry docs/a.txt and
                    ' destination D:\out, None gives D:\out\a.txt and Relative gives
                    ' D:\out\docs\a.txt. Full or any other value gives D:\docs\a.txt. This mapping
                    ' must match the one in the loop below.
                    zipEntry = archive.EntryByIndex(indices(pos))
                    ' Determine what pathname to use for the entry.
                    Select Case includePath
                        Case PathType.None
                            fileName = Path.Combine(destinationFolder, _
                                Path.GetFileName(zipEntry.Name.Replace("/"c, "\"c)))
                        Case PathType.Relative
                            fileName = Path.Combine(destinationFolder, zipEntry.Name.Replace("/"c, "\"c))
                        Case PathType.Full
                            fileName = Path.Combine(Path.GetPathRoot(destinationFolder), _
                                zipEntry.Name.Replace("/"c, "\"c))
                        Case Else
                            fileName = Path.Combine(Path.GetPathRoot(destinationFolder), _
                                zipEntry.Name.Replace("/"c, "\"c))
                    End Select
                    If File.Exists(fileName) Then
                        archive.Close()
                        Throw New IO.IOException("The file """ & fileName & """ already exists.")
                    End If
                Next pos
            End If

            pos = 0
            ' Maps each staged temp file (key) to its destination (value). GetTempFileName makes
            ' keys unique, and Keys keeps insertion order, so Keys(pos) lines up with
            ' indices(pos).
            Dim tempNames As New Specialized.NameValueCollection
            Try
                ' Every entry is written to a temp file first, so no destination is touched until
                ' all entries are staged and checked. pos counts staged entries.
                While pos < indices.Length
                    ' Calculate the name of the output file for the entry.
                    zipEntry = archive.EntryByIndex(indices(pos))
                    Select Case includePath
                        Case PathType.None
                            fileName = Path.Combine(destinationFolder, _
                                Path.GetFileName(zipEntry.Name.Replace("/"c, "\"c)))
                        Case PathType.Relative
                            fileName = Path.Combine(destinationFolder, zipEntry.Name.Replace("/"c, "\"c))
                        Case PathType.Full
                            fileName = Path.Combine(Path.GetPathRoot(destinationFolder), _
                                zipEntry.Name.Replace("/"c, "\"c))
                        Case Else
                            fileName = Path.Combine(Path.GetPathRoot(destinationFolder), _
                                zipEntry.Name.Replace("/"c, "\"c))
                    End Select
                    Dim baseFolder As String
                    ' Each name is checked against the folder it was joined to: the destination
                    ' for None and Relative, and its drive root otherwise.
                    If includePath = PathType.None OrElse includePath = PathType.Relative Then
                        baseFolder = destinationFolder
                    Else
                        baseFolder = Path.GetPathRoot(destinationFolder)
                    End If
                    ' Example: entry ../x.txt under D:\out resolves to D:\x.txt, which is outside
                    ' D:\out\. Staging then stops and the rollback below runs.
                    If Not IsInFolder(fileName, baseFolder) Then
                        Exit While
                    End If
                    ' Save the output to a temp file.
                    tempName = Path.GetTempFileName
                    ' Add this to the list of temp files, so that a rollback removes it too.
                    tempNames.Add(tempName, fileName)
                    ' GetTempFileName already created an empty file, and Create truncates it.
                    tempFile = File.Open(tempName, FileMode.Create)
                    inStream = archive.GetInputStream(zipEntry)
                    Try
                        CopyStream(inStream, tempFile)
                    Finally
                        inStream.Close()
                        tempFile.Close()
                    End Try

                    ' Verify the checksum if told to do so.
                    If verify AndAlso GetChecksum(tempName) <> zipEntry.Crc Then
                        ' The CRC is compared only when verify is True. A mismatch, or -1 from an
                        ' unreadable temp file, stops staging.
                        Exit While
                    End If
                    ' The timestamp and attributes go on the staged file before it is moved into
                    ' place.
                    File.SetLastWriteTime(tempName, zipEntry.DateTime)
                    File.SetAttributes(tempName, CType(zipEntry.ExternalFileAttributes, _
                        FileAttributes))

                    pos += 1
                End While
            Catch
                ' An entry that can't be read stops staging, as a failed check does.
                If Not tempFile Is Nothing Then tempFile.Close()
            Finally
                ' Runs on every path; an exception from the loop is caught above, and the
                ' rollback below then runs.
                archive.Close()
            End Try

            ' Folders created while moving are recorded here so the rollback can delete them.
            Dim dirNames As New Specialized.StringCollection
            ' The move phase runs only when every entry was staged. pos is reset and then counts
            ' moved files.
            If pos = indices.Length Then
                ' Everything worked, so let's copy the files.
                pos = 0
                Try
                    While pos < indices.Length
                        tempName = tempNames.Keys(pos)
                        ' File.Move does not overwrite, so an existing destination is moved
                        ' aside first, beside its temp file, until every entry is in place. With
                        ' overwrite False the pre-check already found none.
                        If File.Exists(tempNames(tempName)) Then
                            File.Move(tempNames(tempName), tempName & ".old")
                        End If
                        If Not Directory.Exists(Path.GetDirectoryName(tempNames(tempName))) Then
                            Directory.CreateDirectory(Path.GetDirectoryName(tempNames(tempName)))
                            dirNames.Add(Path.GetDirectoryName(tempNames(tempName)))
                        End If
                        ' A folder entry's name ends in a separator: its folder is made just
                        ' above, and its empty temp file is not needed.
                        If tempNames(tempName).EndsWith("\") Then
                            File.Delete(tempName)
                        Else
                            File.Move(tempName, tempNames(tempName))
                        End If

                        pos += 1
                    End While
                Catch
                    ' Some type of error, so we fall through and clean up.
                End Try
            End If

            ' Empty indices leave pos at 0, which equals Length, so nothing is extracted and True
            ' is returned.
            If pos = indices.Length Then
                ' Everything went OK, so the files that were overwritten go.
                For Each tempName In tempNames.Keys
                    If File.Exists(tempName & ".old") Then File.Delete(tempName & ".old")
                Next
                Return True
            Else
                ' Something went wrong, so clean up.
                Dim dirName As String
                ' Recorded folders are deleted recursively, together with any files already moved
                ' into them.
                For Each dirName In dirNames
                    If Directory.Exists(dirName) Then
                        Directory.Delete(dirName, True)
                    End If
                Next
                Dim key As Object
                ' A temp file that still exists was never moved, so it is deleted. Otherwise it
                ' was moved, so its destination is deleted. Errors are ignored so the remaining
                ' cleanup still runs.
                For Each key In tempNames.Keys
                    tempName = CStr(key)
                    If File.Exists(tempName) Then
                        Try
                            File.Delete(tempName)
                        Catch
                            ' Ignore any errors.
                        End Try
                    ElseIf File.Exists(tempNames(tempName)) Then
                        Try
                            File.Delete(tempNames(tempName))
                        Catch
                            ' Ignore any errors.
                        End Try
                    End If
                    ' A file that was overwritten comes back.
                    Try
                        If File.Exists(tempName & ".old") Then File.Move(tempName & ".old", tempNames(tempName))
                    Catch
                        ' Ignore any errors.
                    End Try
                Next key
                Return False
            End If

        End Function

        ''' <summary>
        ''' Extracts all files from a zip archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entries.</param>
        ''' <returns>True if the files were extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractAllEntries(ByVal archiveName As String) As Boolean
            ' Extracts into the archive's own folder, with relative paths, no overwrite and no CRC
            ' check.
            Return ExtractAllEntries(archiveName, Path.GetDirectoryName(archiveName), PathType.Relative, False, False)
        End Function

        ''' <summary>
        ''' Extracts all files from a zip archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entries.</param>
        ''' <param name="destinationFolder">The full path to the folder to which the extracted files and directories are written.</param>
        ''' <returns>True if the files were extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractAllEntries(ByVal archiveName As String, ByVal destinationFolder As String) As Boolean
            Return ExtractAllEntries(archiveName, destinationFolder, PathType.Relative, False, False)
        End Function

        ''' <summary>
        ''' Extracts all files from a zip archive.
        ''' </summary>
        ''' <param name="archiveName">The name of the zip archive from which to extract the entries.</param>
        ''' <param name="destinationFolder">The full path to the folder to which the extracted files and directories are written.</param>
        ''' <param name="includePath">A PathType value indicating how to include paths.</param>
        ''' <param name="overwrite">True to overwrite existing files, False to leave existing files alone.</param>
        ''' <param name="verify">True to verify that the checksum of extracted files match the checksums stored in the zip archive.</param>
        ''' <returns>True if the files were extracted, or False if an error occurred.</returns>
        Public Overloads Shared Function ExtractAllEntries(ByVal archiveName As String, ByVal destinationFolder As String, _
            ByVal includePath As PathType, _
            ByVal overwrite As Boolean, ByVal verify As Boolean) As Boolean
            ' Try to open the archive.
            Dim archive As ICSharpCode.SharpZipLib.Zip.ZipFile
            Try
                archive = New ICSharpCode.SharpZipLib.Zip.ZipFile(archiveName)
            Catch
                Return False
            End Try
            ' archive.Size is the entry count. An empty archive gives an empty array, which
            ' extracts nothing and returns True. The archive is closed first because
            ' ExtractEntriesByIndex reopens it.
            Dim indices(archive.Size - 1) As Integer

            archive.Close()
            ' Get an array of indexes matching the entries.
            For i As Integer = 0 To indices.GetUpperBound(0)
                ' Index i is entry i, so entries are staged and moved in archive order.
                indices(i) = i
            Next

            ' Extract the entries
            Return ExtractEntriesByIndex(archiveName, destinationFolder, indices, includePath, overwrite, verify)
        End Function

        ''' <summary>
        ''' Checks a zip archive to see if it contains any errors.
        ''' </summary>
        ''' <param name="archiveName">The full name of the zip archive to test.</param>
        ''' <param name="testData">When True, check the CRC of the entries.</param>
        ''' <returns>True if the archive is valid, False if invalid.</returns>
        Public Shared Function VerifyArchive(ByVal archiveName As String, ByVal testData As Boolean) As Boolean
            ' The constructor is outside any Try, so an unreadable archive throws instead of
            ' returning False.
            Dim archive As New ICSharpCode.SharpZipLib.Zip.ZipFile(archiveName)
            Dim results As Boolean
            ' With testData True, entry data is also decompressed and checked against its CRC.
            ' With False, only the structure is tested.
            results = archive.TestArchive(testData)
            archive.Close()
            Return results
        End Function

        ' Determines whether a file name resolves to a location within the specified folder.
        Private Shared Function IsInFolder(ByVal fileName As String, ByVal folder As String) As Boolean
            Try
                Dim baseFull As String
                ' An empty folder stands for the current directory, the same base that GetFullPath
                ' uses for a path combined with an empty destination.
                If String.IsNullOrEmpty(folder) Then
                    baseFull = Directory.GetCurrentDirectory()
                Else
                    baseFull = Path.GetFullPath(folder)
                End If
                ' The trailing separator stops D:\outer\x from counting as inside D:\out.
                If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                    baseFull &= Path.DirectorySeparatorChar
                End If
                Dim fullName As String = Path.GetFullPath(fileName)
                ' Case is ignored, as in Windows paths.
                Return fullName.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
            Catch
                ' Paths that GetFullPath rejects count as outside the folder.
                Return False
            End Try
        End Function

        ' Copies a stream from one location to another in blocks of 128K.
        Private Shared Sub CopyStream(ByVal input As Stream, ByVal output As Stream)
            ' An upper bound of 131071 gives 131072 bytes (128 KiB).
            Dim buf(131071) As Byte
            Dim size As Integer
            size = input.Read(buf, 0, buf.Length)
            While size > 0
                ' Keeps the UI responsive between blocks during long copies.
                Application.DoEvents()
                output.Write(buf, 0, size)
                ' Read returning 0 marks the end of the input.
                size = input.Read(buf, 0, buf.Length)
            End While
        End Sub

        ' Calculates the checksum of a file.
        Private Shared Function GetChecksum(ByVal fileName As String) As Long
            Dim inStream As FileStream
            Try
                inStream = File.OpenRead(fileName)
            Catch
                ' -1 lies outside the CRC-32 range 0 to 4294967295, so a failed read never matches
                ' an entry's Crc.
                Return -1
            End Try
            Dim crc As New ICSharpCode.SharpZipLib.Checksums.Crc32
            Dim buf(131071) As Byte
            Dim size As Integer
            Try
                size = inStream.Read(buf, 0, buf.Length)
                While size > 0
                    crc.Update(buf, 0, size)
                    size = inStream.Read(buf, 0, buf.Length)
                End While
                Return crc.Value
            Catch
                Return -1
            Finally
                inStream.Close()
            End Try
        End Function
    End Class

End Namespace
