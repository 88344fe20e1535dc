' Collects files the user drags in or picks, shows each one with its shell icon, type name and
' size, and passes the finished job to a queued sender. MainForm_Load does the startup work in
' order: it sets the data folder paths, reads INI settings, logs the start, builds the prepare and
' transfer queues, offers to resume unsent work, registers once and then acts on any command-line
' command. Adding and removing items keeps the raw byte count in the fourth list column, and
' UpdateLaunchPadSize sums that column into the job-size label. Sending calls UpdateDocument,
' queues the resulting document file in the prepare queue and starts the sender. Every menu
' handler that touches PrepQueue or TransferQueue relies on Load having created them.
Imports System.Runtime.InteropServices
Imports System.IO

Public Class MainWindow

#Region " Window API Declarations "

    ''' <summary>
    ''' Fills the SHFILEINFO passed ByRef with the shell's icon handle, display name and type name
    ''' for a path. AddItemToLaunchPad is the only caller in this class.
    ''' </summary>
    Private Declare Auto Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, _
       ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, _
       ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr

    ''' <summary>
    ''' Used only by the resize handler, to read the frame thickness.
    ''' </summary>
    Private Declare Auto Function GetSystemMetrics Lib "user32.dll" (ByVal smIndex As Integer) As Integer

    ''' <summary>
    ''' Releases the icon handle that SHGetFileInfo hands back when SHGFI_ICON is requested.
    ''' </summary>
    Private Declare Auto Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' These flags are ORed together into uFlags. AddItemToLaunchPad combines the icon, small-icon,
    ''' display-name and type-name flags.
    ''' </summary>
    Private Const SHGFI_ICON As Integer = &H100
    Private Const SHGFI_SMALLICON As Integer = &H1
    Private Const SHGFI_LARGEICON = &H0
    Private Const SHGFI_DISPLAYNAME As Integer = &H200
    Private Const SHGFI_TYPENAME As Integer = &H400
    ''' <summary>
    ''' Index values for GetSystemMetrics. Only SM_CYFRAME is read in this class.
    ''' </summary>
    Private Const SM_CYCAPTION As Integer = 4
    Private Const SM_CYMENU As Integer = 15
    Private Const SM_CYFRAME As Integer = 33

    ''' <summary>
    ''' CharSet.Auto matches the Auto declaration of SHGetFileInfo. The MAX_PATH and 80 sizes match the
    ''' fixed string buffers the call fills.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure SHFILEINFO
        ''' <summary>
        ''' Sequential layout marshals fields by position, so their order and types must match the
        ''' native structure. hIcon receives a handle that the caller must free.
        ''' </summary>
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> _
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> _
        Public szTypeName As String
    End Structure

#End Region

#Region " Globals "

    ''' <summary>
    ''' Set to HTTP in Load only when the INI TransferMode key is "1". Otherwise it keeps its
    ''' default value.
    ''' </summary>
    Public g_TransferMode As TransferMode
    ''' <summary>
    ''' Read only in the constructor. When it is False, the HTTP menu item and its separator are
    ''' hidden.
    ''' </summary>
    Private g_ShowHTTPOption As Boolean = True
    Private HELP_URL As String
    Private CONFIG_MESSAGE As String
    ''' <summary>
    ''' Reset to empty at load and then set from the command line by GetCmd. Load compares it with
    ''' resource command strings to decide whether to run a one-shot action and close.
    ''' </summary>
    Public m_strDoCmd As String
    ''' <summary>
    ''' Both queues are created in MainForm_Load over the app data folder.
    ''' </summary>
    Private PrepQueue As LaunchQueues
    Private TransferQueue As LaunchQueues

#End Region

#Region " Form "

    Private Sub MainForm_Load( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Me.Load

        m_strDoCmd = ""

        'Set the window size and center it
        Me.Width = 640
        Me.Height = 480
        Me.CenterToScreen()
        ' A new form has an empty list, so Delete and Send stay disabled until AddItemToLaunchPad
        ' enables them.
        If lvLaunchPad.Items.Count < 1 Then
            DeleteToolStripMenuItem.Enabled = False
            btnDelete.Enabled = False
            SendToolStripMenuItem.Enabled = False
            btnSend.Enabled = False
        End If
        UpdateLaunchPadSize()
        '--- Setup data and log file locations 
        APP_DATA_FOLDER = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LAUNCH! Web Helper\"
        LOG_FILE = APP_DATA_FOLDER & "LAUNCH! Web.log"
        INI_FILE = APP_DATA_FOLDER & "LAUNCH! Web.ini"
        '--- Get ini settings
        Dim ini As ClassIniFile = New ClassIniFile(INI_FILE)
        '--- set transfer mode 
        If ini.GetString("Helper Info", "TransferMode", "0") = "1" Then
            HTTPToolStripMenuItem.Checked = True
            g_TransferMode = TransferMode.modeHTTP
        End If
        '--- check to see if store directory is present
        Try
            ' If the folder cannot be checked or created, the error names the folder path and the
            ' form is asked to close.
            Dim diStoreDir As DirectoryInfo = New DirectoryInfo(APP_DATA_FOLDER)
            If diStoreDir.Exists() = False Then
                Directory.CreateDirectory(APP_DATA_FOLDER)
            End If
        Catch
            MessageBox.Show(My.Resources.IDS_NODATAFOLDER & vbCrLf & APP_DATA_FOLDER, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try
        '--- Write entry to the log file 
        WriteLog(LOG_FILE, vbCrLf & Me.Text & " starting... " & Format(Now, "short date") & " " & Format(Now, "short time"))
        WriteLog(LOG_FILE, My.Computer.Info.OSFullName.ToString & " (" & My.Computer.Info.OSVersion.ToString & ")" & vbCrLf & "Web Browser for " & My.User.Name.ToString & " is " & GetBrowserName())
        '--- load the queues for further processing
        PrepQueue = New LaunchQueues(LaunchQueues.QueueType.qPrepare, APP_DATA_FOLDER)
        TransferQueue = New LaunchQueues(LaunchQueues.QueueType.qTransfer, APP_DATA_FOLDER)
        '--- if queues are not empty, ask user if they want to continue 
        If (PrepQueue.Count() > 0 Or TransferQueue.Count() > 0) Then
            If (MessageBox.Show(My.Resources.IDS_UNSENTJOBWARN, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then
                ' Passing Nothing starts the sender with no argument. The two-second Sleep runs on
                ' the UI thread, so the form is blocked while it waits.
                StartLWSender(Nothing)
                Threading.Thread.Sleep(2000)
            End If
        End If
        '--- register the app sending data back to launch web
        Dim iniReg As ClassIniFile = New ClassIniFile(INI_FILE)
        ' Registration runs when RegisterSuccess is "N" in any letter case, "0" or empty, and a
        ' missing key defaults to "N". The RegisterURL key overrides the resource URL. After
        ' RegisterHelper returns, the key is written as "Y", so later starts skip this block.
        Dim registrationSuccess, regUrl As String
        registrationSuccess = iniReg.GetString("Helper Info", "RegisterSuccess", "N")
        If UCase(registrationSuccess) = "N" Or _
            registrationSuccess = "0" Or _
            registrationSuccess = "" Then
            regUrl = iniReg.GetString("Helper Info", "RegisterURL", My.Resources.IDS_REGISTER_URL)
            RegisterHelper(regUrl)
            iniReg.WriteString("Helper Info", "RegisterSuccess", "Y")
        End If
        '--- get command line and do it
        GetCmd(Command())
        If m_strDoCmd = My.Resources.CMD_FirewallConf Then
        ElseIf m_strDoCmd = My.Resources.CMD_ReSend Then
            btnSend_Click(sender, e)
            Me.Close()
        ElseIf m_strDoCmd = My.Resources.CMD_Test Then
            TestToolStripMenuItem_Click(sender, e)
            Me.Close()
        ElseIf m_strDoCmd = My.Resources.CMD_SetFTP Then
            ' SetFTP and SetHTTP only persist the mode in the INI file. g_TransferMode for this
            ' run is not changed.
            ini.WriteString("Helper Info", "TransferMode", "0")
            Me.Close()
        ElseIf m_strDoCmd = My.Resources.CMD_SetHTTP Then
            ini.WriteString("Helper Info", "TransferMode", "1")
            Me.Close()
        End If
        '--- Fire up drag and drop methods
        lvLaunchPad.AllowDrop = True
    End Sub

    ''' <summary>
    ''' Resource strings replace the designer text here, so menus and buttons are localized before
    ''' Load runs.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        ' Trivial initializations
        MY_ICON = My.Resources.Lweb
        MY_HELPER_APP_TITLE = My.Application.Info.Title
        MY_HELPER_APP_ASSEMBLY = My.Application.Info.AssemblyName
        MY_HELPER_APP_PRODUCTNAME = My.Application.Info.ProductName  '(System.Reflection.Assembly.GetExecutingAssembly, System.Reflection.AssemblyProductAttribute)
        LAUNCHToolStripMenuItem.Text = My.Resources.IDM_LAUNCH
        HELP_URL = My.Resources.IDS_HELP_URL
        CONFIG_MESSAGE = My.Resources.IDS_CONFIGMSG
        '--- Localize 
        Me.Icon = MY_ICON
        ' When Title is empty, the name falls back to the assembly name with any extension
        ' stripped. For example, an assembly name of "a.b" gives "a".
        If (MY_HELPER_APP_TITLE <> "") Then
            Me.Text = MY_HELPER_APP_TITLE
        Else
            Me.Text = Path.GetFileNameWithoutExtension(MY_HELPER_APP_ASSEMBLY)
        End If
        Me.FileToolStripMenuItem.Text = My.Resources.IDM_FILE
        Me.AddToolStripMenuItem.Text = My.Resources.IDM_ADD
        Me.DeleteToolStripMenuItem.Text = My.Resources.IDM_DELETE
        Me.SendToolStripMenuItem.Text = My.Resources.IDM_SEND
        Me.ExitToolStripMenuItem.Text = My.Resources.IDM_EXIT
        If g_ShowHTTPOption = False Then
            Me.HTTPToolStripMenuItem.Visible = False
            Me.ToolStripSeparator5.Visible = False
        End If
        Me.HTTPToolStripMenuItem.Text = My.Resources.IDS_HTTPTRANSFER
        Me.ToolsToolStripMenuItem.Text = My.Resources.IDM_TOOLS
        Me.FirewallToolStripMenuItem.Text = My.Resources.IDM_FIREWALL
        Me.ClearToolStripMenuItem.Text = My.Resources.IDM_CLEAR
        Me.RestartToolStripMenuItem.Text = My.Resources.IDM_RESTART
        Me.TestToolStripMenuItem.Text = My.Resources.IDM_TEST
        Me.LogToolStripMenuItem.Text = My.Resources.IDM_LOGFILE
        Me.ViewLogToolStripMenuItem.Text = My.Resources.IDM_LOGFILE_VIEW
        Me.ClearLogToolStripMenuItem.Text = My.Resources.IDM_LOGFILE_CLEAR
        Me.HelpToolStripMenuItem.Text = My.Resources.IDM_HELP
        Me.AboutToolStripMenuItem.Text = My.Resources.IDM_ABOUT & " " & MY_HELPER_APP_TITLE
        Me.btnAdd.Text = My.Resources.IDS_BTN_ADD
        Me.btnDelete.Text = My.Resources.IDS_BTN_DELETE
        Me.btnSend.Text = My.Resources.IDS_BTN_SEND
        Me.lblHelp.Text = My.Resources.IDS_HELP1
    End Sub

    Private Sub ExitToolStripMenuItem_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click

        Me.Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click

        AboutHelper.ShowDialog()
    End Sub

    Private Sub MainForm_Resize( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles Me.Resize

        ' The frame height is doubled to count both window edges. The same value serves as the gap
        ' between controls.
        Dim nBorderThickness As Integer = GetSystemMetrics(SM_CYFRAME) * 2
        ' Layout is skipped while minimized, because the tiny form size could make the computed
        ' height negative.
        If Me.WindowState = FormWindowState.Minimized Then
        Else
            With (lvLaunchPad)
                ' Worked example: a 480-high form with the list top at 30, a 24-high menu, 23-high
                ' buttons and a border of 8 gives 480-30-72-74.75-8 = 295.25. That value is
                ' rounded to 295 when assigned to the Integer Height.
                .Height = Me.Height - .Top - MenuStrip1.Height * 3 - btnAdd.Height * 3.25 - nBorderThickness
                .Width = Me.Width - nBorderThickness
            End With

            ' Send is right-aligned to the list edge minus half a border. Delete and Add step
            ' leftwards one button width plus a border each, and both steps use the width of the
            ' button to their right.
            btnSend.Left = lvLaunchPad.Left + lvLaunchPad.Width - btnSend.Width - (nBorderThickness / 2)
            btnSend.Top = lvLaunchPad.Top + lvLaunchPad.Height + nBorderThickness

            btnDelete.Left = btnSend.Left - btnSend.Width - nBorderThickness
            btnDelete.Top = btnSend.Top

            btnAdd.Left = btnDelete.Left - btnDelete.Width - nBorderThickness
            btnAdd.Top = btnSend.Top

            lblKBytes.Top = btnSend.Top
            lblKBytes.Left = lvLaunchPad.Left + nBorderThickness
            lblHelp.Top = btnSend.Top + btnSend.Height + nBorderThickness
            lblHelp.Left = lvLaunchPad.Left + nBorderThickness
            lblHelp.Width = lvLaunchPad.Width
        End If
    End Sub

#End Region

#Region " LaunchPad "

    Private Sub lvLaunchPad_DragDrop( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs) Handles lvLaunchPad.DragDrop
        Try
            ' FileDrop data is an array of path strings. Any exception, such as a missing file,
            ' shows one generic message and stops adding the remaining files.
            For Each strFileName As Object In CType(e.Data.GetData(DataFormats.FileDrop), Array)
                AddItemToLaunchPad(strFileName.ToString())
            Next
            UpdateLaunchPadSize()
        Catch ex As Exception
            MessageBox.Show("Error Doing Drag/Drop")
        End Try
    End Sub

    Private Sub lvLaunchPad_DragEnter( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs) Handles lvLaunchPad.DragEnter

        ' Only file drops get the Copy effect. Other data leaves the effect at None, so DragDrop
        ' is not raised for it.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub btnAdd_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles btnAdd.Click

        ' Multiselect allows several files per pick, and RestoreDirectory puts the working
        ' directory back after the dialog closes.
        Dim OpenFileDialog1 As OpenFileDialog = New OpenFileDialog
        With OpenFileDialog1
            .Title = My.Resources.IDS_ADDFILES
            .FileName = ""
            .Multiselect = True
            .RestoreDirectory = True
            .Filter = "All Files (*.*)|*.*"
        End With
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            For Each strFileName As String In OpenFileDialog1.FileNames
                AddItemToLaunchPad(strFileName)
            Next
            UpdateLaunchPadSize()
        End If
    End Sub

    ''' <summary>
    ''' Skips duplicates, asks the shell for the file's icon and type, then adds a row holding the
    ''' path, the KB text, the type and the raw byte count. It also enables Send and Delete and
    ''' refreshes the size total.
    ''' </summary>
    Public Sub AddItemToLaunchPad(ByVal strFileName As String)

        ' Duplicates are matched case-insensitively on the full path.
        If LaunchPadItemExists(strFileName) Then
            Exit Sub
        End If

        Dim file As SHFILEINFO
        file = New SHFILEINFO()
        '--- Set the LaunchPad imagelist 
        lvLaunchPad.SmallImageList = imlLaunchPad
        lvLaunchPad.LargeImageList = imlLaunchPad
        '--- Initialize string to null characters, otherwise the function returns a string of 
        '--- unknown size 
        file.szDisplayName = New String(Chr(0), MAX_PATH)
        file.szTypeName = New String(Chr(0), 80)
        Dim li_FileInfo As System.IO.FileInfo = New System.IO.FileInfo(strFileName)
        ' Files between 1 and 1023 bytes count as 1024 and empty files stay 0. For example, 300
        ' bytes shows "1 KB" and 3000 bytes gives 2.93, shown as "3 KB".
        Dim sizBytes As Long = li_FileInfo.Length
        If sizBytes > 0 And sizBytes < 1024 Then
            sizBytes = 1024
        End If
        Dim sizKBytes As String = Format(sizBytes / 1024, "#,##0") & " KB"
        SHGetFileInfo(strFileName, 0, file, Marshal.SizeOf(file), SHGFI_DISPLAYNAME Or SHGFI_SMALLICON Or SHGFI_TYPENAME Or SHGFI_ICON)
        Dim fileType As String
        '--- Assign the type name which returned from the function. 
        fileType = file.szTypeName
        '--- Get the system icon 
        Dim icoFile As Icon
        ' FromHandle wraps the shell's handle without taking ownership. That is why DestroyIcon is
        ' called, and only after Images.Add has copied the image.
        icoFile = System.Drawing.Icon.FromHandle(file.hIcon)
        '--- Add that icon to the imagelist 
        imlLaunchPad.Images.Add(icoFile)
        '--- The imagelist keeps its own copy, so the shell's icon handle is freed 
        DestroyIcon(file.hIcon)
        ' The new icon is always the last image, so Count - 1 is its index. Deleting items never
        ' removes images, so older items' indexes stay valid.
        Dim launchItem As ListViewItem
        '--- Add a new item to the list and assign the icon index 
        '--- from the imagelist 
        launchItem = lvLaunchPad.Items.Add(strFileName, imlLaunchPad.Images.Count() - 1)
        '--- Layout the item in its appropriate columns in the listview 
        launchItem.SubItems.Add(sizKBytes)
        ' The sub-item order fixes the columns: 1 is the KB text, 2 is the type and 3 is the raw
        ' byte count. UpdateLaunchPadSize reads index 3, and ColumnWidthChanging keeps column 3
        ' hidden.
        launchItem.SubItems.Add(fileType)
        ' The stored count is the rounded-up value, so three 300-byte files total 3072 bytes and
        ' show as "3 KB".
        launchItem.SubItems.Add(sizBytes)
        If lvLaunchPad.Items.Count > 0 Then
            SendToolStripMenuItem.Enabled = True
            btnSend.Enabled = True
            DeleteToolStripMenuItem.Enabled = True
            btnDelete.Enabled = True
        End If
        UpdateLaunchPadSize()
    End Sub

    '--- Remove highlighted file(s) from launch pad 
    Public Sub RemoveFilesFromLPad()
        ' Remains 0 when nothing is removed. Otherwise it holds the index of the last removal.
        Dim NewSelection As Integer
        Dim i As Integer = 0
        While i < lvLaunchPad.Items.Count
            If lvLaunchPad.Items.Item(i).Selected = True Then
                lvLaunchPad.Items.Item(i).Remove()
                NewSelection = i
                ' The scan restarts at 0 after each removal so items shifted down by Remove are
                ' not skipped. As a result, selected items go in ascending order.
                i = 0
            Else
                i += 1
            End If
        End While
        If lvLaunchPad.Items.Count > 0 Then
            ' After a removal at index 2 (say C from A, B, C, D), index 1 (B) is selected. A
            ' removal at index 1 with more than one item left selects index 1, the item that moved
            ' into that slot. A removal at index 0 selects nothing.
            If NewSelection = 1 And lvLaunchPad.Items.Count > 1 Then
                NewSelection = 2
            End If
            If NewSelection <> 0 Then
                lvLaunchPad.Items.Item(NewSelection - 1).Selected = True
                lvLaunchPad.Select()
            End If
        Else
            SendToolStripMenuItem.Enabled = False
            btnSend.Enabled = False
            DeleteToolStripMenuItem.Enabled = False
            btnDelete.Enabled = False
        End If
        UpdateLaunchPadSize()
    End Sub

    ''' <summary>
    ''' Sums the raw byte column of every row and shows the total in KB. For example, 1024 + 4096
    ''' gives 5120, shown as "5 KB". A non-numeric cell would make CType throw.
    ''' </summary>
    Public Sub UpdateLaunchPadSize()
        '--- get total bytes for all files 
        Dim byteTotal As Long = 0
        Dim LPitem As ListViewItem
        For Each LPitem In lvLaunchPad.Items
            byteTotal += CType(LPitem.SubItems.Item(3).Text, Long)
        Next
        If byteTotal > 0 And byteTotal < 1024 Then
            byteTotal = 1024
        End If
        '--- recalculate KBytes 
        If byteTotal > 0 Then
            lblKBytes.Text = My.Resources.IDS_JOBSIZE & " " & Format(byteTotal / 1024, "#,##0") & " KB"
        Else
            lblKBytes.Text = My.Resources.IDS_JOBEMPTY
        End If
    End Sub
    ''' <summary>
    ''' Compares the lower-cased item text, which is the full path, against the lower-cased
    ''' argument. Returns at the first match.
    ''' </summary>
    Public Function LaunchPadItemExists(ByVal strSearchText As Object) As Boolean

        Dim LPitem As ListViewItem
        For Each LPitem In lvLaunchPad.Items
            If LCase(LPitem.Text) = LCase(strSearchText) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Disables adding, deleting, sending and the list itself. Nothing in this class re-enables
    ''' them.
    ''' </summary>
    Public Sub DisableActiveMode()
        AddToolStripMenuItem.Enabled = False
        btnAdd.Enabled = False
        DeleteToolStripMenuItem.Enabled = False
        btnDelete.Enabled = False
        SendToolStripMenuItem.Enabled = False
        btnSend.Enabled = False
        lvLaunchPad.Enabled = False
    End Sub

    Private Sub lvLaunchPad_ColumnWidthChanging( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles lvLaunchPad.ColumnWidthChanging

        ' Column 3 holds raw byte counts used only for totals, so resizing it is cancelled to keep
        ' it hidden.
        Select Case e.ColumnIndex
            Case 3
                e.Cancel = True
                e.NewWidth = 0
        End Select
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        RemoveFilesFromLPad()
    End Sub

    Private Sub lvLaunchPad_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvLaunchPad.KeyDown
        If e.KeyCode = Keys.Delete Then
            RemoveFilesFromLPad()
        End If
    End Sub

    Private Sub AddToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddToolStripMenuItem.Click
        btnAdd_Click(sender, e)
    End Sub

    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        btnDelete_Click(sender, e)
    End Sub

#End Region

#Region " Send "

    Private Sub SendToolStripMenuItem_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles SendToolStripMenuItem.Click

        btnSend_Click(sender, e)
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        ' UpdateDocument is expected to set g_strDocumentFile to a name relative to the data
        ' folder. The form closes whether or not anything was queued.
        UpdateDocument("launch")
        If g_strDocumentFile <> "" Then
            PrepQueue.Add(APP_DATA_FOLDER & g_strDocumentFile)
            StartLWSender(Nothing)
        Else
            WriteLog(LOG_FILE, "No document loaded to send")
        End If
        Me.Close()
    End Sub

    Private Sub LAUNCHToolStripMenuItem_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles LAUNCHToolStripMenuItem.Click

        ' Appends the OS type and the application version as a query string, plus a fragment
        ' pointing at the helper section.
        Process.Start(HELP_URL & "?OSType=WIN&SWVersion=" & My.Application.Info.Version.ToString & "#helper")
    End Sub

    Private Sub ClearToolStripMenuItem_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles ClearToolStripMenuItem.Click

        ' And evaluates both counts. Clear(True) then empties both queues only after the user
        ' confirms.
        If TransferQueue.Count() = 0 And PrepQueue.Count() = 0 Then
            MessageBox.Show(My.Resources.IDS_CLEARQMT, MY_HELPER_APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            If MessageBox.Show(My.Resources.IDS_CLEARQ, MY_HELPER_APP_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                PrepQueue.Clear(True)
                TransferQueue.Clear(True)
                WriteLog(LOG_FILE, My.Resources.IDS_CLEARQMT)
                MessageBox.Show(My.Resources.IDS_CLEARQMT, MY_HELPER_APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Private Sub RestartToolStripMenuItem_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles RestartToolStripMenuItem.Click

        '--- restart LWSender 
        If TransferQueue.Count() > 0 Or PrepQueue.Count() > 0 Then
            ' The sender is restarted only when either queue still holds work.
            StartLWSender(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs the sender with the "-test" argument instead of queued work.
    ''' </summary>
    Private Sub TestToolStripMenuItem_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TestToolStripMenuItem.Click
        '--- run helper function and show output 
        StartLWSender("-test")
    End Sub

#End Region

#Region " Startup "

    Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        '--- show configuration message if this is the config only version 
        If g_bConfigOnly = True Then
            MessageBox.Show(CONFIG_MESSAGE, MY_HELPER_APP_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

#End Region

#Region " MainWindow Tools "

    Private Sub ToolsToolStripMenuItem_DropDownOpening( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles ToolsToolStripMenuItem.DropDownOpening

        ' Recomputed each time the menu opens, so Clear and Restart track the current queue
        ' counts.
        If TransferQueue.Count() = 0 And PrepQueue.Count() = 0 Then
            ClearToolStripMenuItem.Enabled = False
            RestartToolStripMenuItem.Enabled = False
        Else
            ClearToolStripMenuItem.Enabled = True
            RestartToolStripMenuItem.Enabled = True
        End If
    End Sub

#End Region

#Region " LWHelper Log "

    Private Sub ViewLogToolStripMenuItem_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles ViewLogToolStripMenuItem.Click

        ' Notepad is located through the windir environment variable and gets the log path as its
        ' argument.
        Process.Start(Environ("windir") + "\notepad.exe", LOG_FILE)
    End Sub

    Private Sub ClearLogToolStripMenuItem_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles ClearLogToolStripMenuItem.Click

        If MessageBox.Show(My.Resources.IDS_CLEARLOGWARN, MY_HELPER_APP_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' Resume Next keeps a missing or locked log file from raising an error. WriteLog then
            ' starts the file again with a blank line.
            On Error Resume Next
            Kill(LOG_FILE)
            WriteLog(LOG_FILE, vbCrLf)
            On Error GoTo 0
        End If
    End Sub

#End Region

    Private Sub FirewallToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirewallToolStripMenuItem.Click
        ' Opens the firewall dialog modally through its default form instance.
        Firewall.ShowDialog()
    End Sub

    Private Sub HTTPToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HTTPToolStripMenuItem.Click
        ' Persists "1" when the HTTP item reads as checked at click time, otherwise "0". Only the
        ' INI file changes here, not g_TransferMode.
        Dim ini As ClassIniFile = New ClassIniFile(INI_FILE)
        Dim strMode As String = "0"
        If HTTPToolStripMenuItem.Checked Then
            strMode = "1"
        End If
        ini.WriteString("Helper Info", "TransferMode", strMode)
    End Sub


End Class
