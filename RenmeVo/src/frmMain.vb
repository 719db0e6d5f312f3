Option Explicit On

Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Globalization
Imports System.Xml
Imports DevExpress.XtraEditors

''' <summary>
''' Main form of the client updater. Shown starts bwCheckFiles, whose LoadFiles finds the license
''' type and install paths and fills dsCreateFiles, dsRuntimes and dsShortcuts. Its progress handler
''' then shows the grid and, in auto mode, calls UpdateClick. UpdateClick checks for running
''' programs and runtimes, then starts bwUpdate. UpdateClient writes each file on the worker thread
''' and reports numeric progress codes. ReportProgressChangedNormal turns those codes into grid
''' icons and status text. Both workers touch the form-level fields below, so each field's meaning
''' depends on which stage has run.
''' </summary>
Public Class frmMain

#Region "Constants"
    'Used to set and Validate database connections
    Const __DB_MSLLOCK As String = "FenbeNex"
    Const __DB_MASTER As String = "Master"
    ''' <summary>
    ''' Fixed account for the lock database. LoadFiles passes it with _LOCKSDB_PASS to SetSqlConnwDB
    ''' for the license check and the RenmeVo.exe query. ShowVersionViaAllSystem passes it to
    ''' ConnectionInfo.Parameters.
    ''' </summary>
    Const _LOCKSDB_USER As String = "wisysuser"
    ''' <summary>
    ''' Read once from appSettings when the form is constructed. It goes into every connection that
    ''' uses _LOCKSDB_USER, and into the connection string LaunchBrinoVex hands to its child
    ''' process.
    ''' </summary>
    ReadOnly _LOCKSDB_PASS As String = System.Configuration.ConfigurationManager.AppSettings("FenbeNexPass")
    ReadOnly FENBENEX_PASS As String = System.Configuration.ConfigurationManager.AppSettings("FenbeNexAppRolePass")           'Do not Change this
    Const FENBENEX_USER As String = "wisysapprole"         'Do not Change this
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Event delegates and functions"

#Region "Progress Events"

    'Event that is fired everytime a file is being processed
    Public Delegate Sub ProcessingFileEventHandler(ByVal vFile As String, ByVal vItemNum As Integer, ByVal Status As String)
    ''' <summary>
    ''' Raised only by UpdateClient, with the row index and "Item Not Selected", for rows the
    ''' desktop-prompt rule skipped.
    ''' </summary>
    Public Event ProcessingFile As ProcessingFileEventHandler

#End Region

#Region "Setting events"
    Public Delegate Sub SetDeskTopNoPromptEventHandler(ByVal vValue As Boolean)
    ''' <summary>
    ''' Raised with True by GetDeskTopOk when the dialog returns Abort or Yes.
    ''' </summary>
    Public Event SetDeskTopNoPrompt As SetDeskTopNoPromptEventHandler
#End Region

#End Region

#Region "Module level Declarations"
    Dim DateFormat As System.IFormatProvider = New CultureInfo("en-US", True)
    Private m_bUpdate As Boolean = False
    ''' <summary>
    ''' Bin directory of the product LoadFiles settles on. LoadFiles passes it as vPath to
    ''' CheckForNewUpdater and FillDataSet.
    ''' </summary>
    Private sPath As String = ""
    ''' <summary>
    ''' True from UpdateClick until progress code 5000 arrives. While it is True, ExitWithWarning
    ''' asks before closing.
    ''' </summary>
    Private m_bUpdating As Boolean = False
    ''' <summary>
    ''' Loaded from the registry value DeskTopNoPrompt. A missing value converts to False.
    ''' UpdateClient and CheckForNewUpdater skip filetype "S" rows when it is True.
    ''' </summary>
    Private m_bDeskTopNoPrompt As Boolean = False
    ''' <summary>
    ''' The True default only holds when Reg is Nothing. LoadFiles otherwise overwrites it from
    ''' UpdValidateGac, so a missing value becomes False.
    ''' </summary>
    Private m_bValidateGac As Boolean = True
    ''' <summary>
    ''' LoadFiles sets this to True before each SetSqlConnwDB call.
    ''' </summary>
    Private m_bWinAuth As Boolean = False
    ''' <summary>
    ''' Set by SetCount. LoadFiles declares a local of the same name, so its counting never touches
    ''' this field.
    ''' </summary>
    Private pInt_Count As Integer = 0
    Private pStr_Line0 As String = "There"
    Private ThreadLocal As Thread
    Private sAttachDate As String
    ''' <summary>
    ''' Application key from CreateFenbenexReg. It is read-only or Nothing when the user cannot
    ''' write it, and LoadFiles both reads and writes values through it.
    ''' </summary>
    Private Reg As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' Mode switch read by LoadFiles: -1 or 0 lets the registry and GetMacVersion choose the
    ''' product, 1 forces "ES" and 2 forces "Progression". The value is also passed to FillDataSet.
    ''' </summary>
    Private pInt_Auto As Integer = 0
    ''' <summary>
    ''' Turned on only through SetDebug. When it is on, LoadFiles recreates wsdebug.txt and logs its
    ''' steps there.
    ''' </summary>
    Private m_bDebug As Boolean = False
    Private m_bFirstOne As Boolean = True
    ''' <summary>
    ''' Log writer created by LoadFiles. It is closed at the end of LoadFiles and again in its
    ''' Finally.
    ''' </summary>
    Private pDB_Writer As StreamWriter
    ''' <summary>
    ''' Counter shared by the loops in UpdateClient and added to their progress bases. The file loop
    ''' starts it at 0 so the code equals the grid row; later loops restart at 1 so code 1000 stays
    ''' distinct.
    ''' </summary>
    Private iLoop As Integer
    ''' <summary>
    ''' Written by UpdateClient after each file attempt. ReportProgressChangedNormal reads it to
    ''' pick the icon of the row before the one being reported.
    ''' </summary>
    Private pStr_Status As String = ""
    ''' <summary>
    ''' Created on the first progress code above 1000 other than 5000, and disposed when 5000
    ''' arrives.
    ''' </summary>
    Private frmStatusWait As frmStatusWait
#End Region

#Region "Private methods and functions"

    ''' <summary>
    ''' Deletes the stored file list and the log, then reruns the check. The next LoadFiles
    ''' therefore starts from an empty Files.xml, with no recorded dates.
    ''' </summary>
    Private Sub PurgeFiles()
        Try
            If File.Exists(g_sFileDataXML) Then
                File.Delete(g_sFileDataXML)
            End If

            ' The file name is appended to StartupPath with no separator, so
            ' g_sAutoUpdaterLogFilename has to carry its own leading backslash.
            If File.Exists(Application.StartupPath & g_sAutoUpdaterLogFilename) Then
                File.Delete(Application.StartupPath & g_sAutoUpdaterLogFilename)
            End If

            'Update Files
            bwCheckFiles.RunWorkerAsync()
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ViewServer()
        Try
            If File.Exists(g_sFileDataXML) Then
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ChangeServer()
        Try

            If File.Exists(g_sFileDataXML) Then
            End If

        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, from the Get Files button or from the check handler in auto mode. It
    ''' shows at most one running-programs dialog and then the runtimes dialog, both modal, before
    ''' bwUpdate starts. The update therefore waits for the user to close both.
    ''' </summary>
    Public Sub UpdateClick()
        m_bUpdating = True

        ' The Close button turns into Cancel. While m_bUpdating is set, Cancel goes through
        ' ExitWithWarning's confirmation.
        btClose.Enabled = True
        btClose.Text = "Cancel"
        btGetFiles.Enabled = False

        Dim runnings As Process()
        For Each row As DataRow In dsCreateFiles.Tables(0).Rows
            If row("item").ToString.Trim.ToUpper.EndsWith(".EXE") Then
                ' The process name is the item minus its last four characters; for example,
                ' "Orders.exe" gives "Orders". One running match opens the dialog and ends the
                ' scan.
                runnings = Process.GetProcessesByName(Mid(row("item").ToString.Trim, 1, Len(row("item").ToString.Trim) - 4))
                If runnings.Length > 0 Then
                    Dim frmR As New frmRunningPrograms
                    frmR.dsFiles = dsCreateFiles
                    frmR.ShowDialog()
                    Exit For
                End If
            End If
        Next

        ' dsRuntimes and dsCreateFiles must already have been built by dataSetHead; otherwise
        ' Tables(0) throws here.
        If dsRuntimes.Tables(0).Rows.Count > 0 Then
            XtraMessageBox.Show("There are runtime files that need to be updated prior to install.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            'Launch the Program Runtimes window
            Dim frm As New frmLaunchRuntimes
            frm.dsEXE = dsRuntimes
            frm.ShowDialog()
        End If

        ' UpdateClient now runs on the worker thread. From here on, the UI learns of its progress
        ' only through bwUpdate_ProgressChanged.
        bwUpdate.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Decodes UpdateClient's progress codes. A code below 1000 is the grid row being written, and
    ''' 1000 means every file has been written. 1001 to 1999, 2001 to 2999 and 3001 to 3999 mean
    ''' registration, font and shortcut number n, and 5000 means finished. For example, 2003 shows
    ''' "Installing Fonts (3 of N)", where N is the dsFonts row count.
    ''' </summary>
    Private Sub ReportProgressChangedNormal(ByVal e As System.ComponentModel.ProgressChangedEventArgs)

        If e.ProgressPercentage < 1000 Then
            ' The reported row gets the in-progress image. The row before it gets the image for
            ' pStr_Status, which then still holds the result of that earlier file. For example,
            ' code 4 marks row 4 as in progress and row 3 as completed or failed.
            gvFiles.SetRowCellValue(e.ProgressPercentage, "icon", ImageList1.Images(5))

            LblCount.Text = "Updating: " & gvFiles.GetRowCellValue(e.ProgressPercentage, "itemcode")
            If e.ProgressPercentage > 0 Then
                If pStr_Status = "Completed" Then
                    gvFiles.SetRowCellValue(e.ProgressPercentage - 1, "icon", ImageList1.Images(0))
                Else
                    gvFiles.SetRowCellValue(e.ProgressPercentage - 1, "icon", ImageList1.Images(1))
                End If
            End If
            gvFiles.FocusedRowHandle = e.ProgressPercentage
        End If
        ' No row comes after the last one, so code 1000 settles the last row's icon using the
        ' final status.
        If e.ProgressPercentage = 1000 Then
            If pStr_Status = "Completed" Then
                gvFiles.SetRowCellValue(gvFiles.RowCount - 1, "icon", ImageList1.Images(0))
            Else
                gvFiles.SetRowCellValue(gvFiles.RowCount - 1, "icon", ImageList1.Images(1))
            End If
        End If

        ' The wait form is centred across this form and placed at the middle height of pnGrid. For
        ' example, Left 100, Width 800 and a 300-wide wait form give Left 350.
        If e.ProgressPercentage > 1000 And e.ProgressPercentage <> 5000 Then
            If IsNothing(frmStatusWait) Then
                frmStatusWait = New frmStatusWait
                frmStatusWait.Left = CInt(Me.Left + (Me.Width - frmStatusWait.Width) / 2)
                frmStatusWait.Top = CInt(Me.Top + pnGrid.Top + pnGrid.Height / 2)
                frmStatusWait.Show(Me)
            End If
        End If
        If e.ProgressPercentage > 1000 And e.ProgressPercentage < 2000 Then
            LblCount.Text = "Registering Components"
            ' Subtracting the base gives the 1-based item number; for example, 1002 gives "(2 of
            ' N)".
            frmStatusWait.lblStatus.Text = "Registering Components (" & e.ProgressPercentage - 1000 & " of " & CStr(dsRegisterDLL.Tables(0).Rows.Count) & ")"
        ElseIf e.ProgressPercentage > 2000 And e.ProgressPercentage < 3000 Then
            LblCount.Text = "Installing Fonts"
            frmStatusWait.lblStatus.Text = "Installing Fonts (" & e.ProgressPercentage - 2000 & " of " & CStr(dsFonts.Tables(0).Rows.Count) & ")"
        ElseIf e.ProgressPercentage > 3000 And e.ProgressPercentage < 4000 Then
            LblCount.Text = "Adding Shortcuts"
            frmStatusWait.lblStatus.Text = "Adding Shortcut (" & e.ProgressPercentage - 3000 & " of " & CStr(dsShortcuts.Tables(0).Rows.Count) & ")"
        End If


        ' Final code: it clears the updating flag so closing no longer asks for confirmation, and
        ' then shows the success message.
        If e.ProgressPercentage = 5000 Then
            If Not IsNothing(frmStatusWait) Then
                frmStatusWait.Dispose()
            End If
            btClose.Enabled = True
            btClose.Text = "Close"
            m_bUpdating = False

            LblCount.Text = "Successfully Updated Workstation"
            XtraMessageBox.Show("Successfully Updated Workstation", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' The reboot notice appears only when at least one font row was queued during this
            ' run.
            If dsFonts.Tables(0).Rows.Count > 0 Then
                XtraMessageBox.Show("Barcode Fonts have been installed." & vbCrLf & vbCrLf & "PLEASE REBOOT COMPUTER before using the Label Print Manager", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' In auto mode the form closes itself, and FormClosed then relaunches sCallingEXE.
            If UpdaterMode = UpdateMode.Auto Then
                Me.Close()
            End If
        End If

    End Sub
#End Region

#Region " DeskTop Validation "
    ''' <summary>
    ''' Maps the dialog result to whether the file may be written. Cancel gives False. Abort sets
    ''' no-prompt and gives False. OK gives True. Yes sets no-prompt and gives True. Any exception
    ''' leaves the function result unassigned, so it returns False.
    ''' </summary>
    Private Function GetDeskTopOk(ByVal vItem As String, ByVal vItemDesc As String) As Boolean
        Dim lbOk2UpdateFile As Boolean = False

        Try
            Dim frm As New FrmDeskTop
            With frm
                .StartPosition = FormStartPosition.CenterScreen
                .txtFileName.Text = vItem
                .TxtFileDesc.Text = vItemDesc
                Dim dgRslt As DialogResult = .ShowDialog
                Select Case dgRslt
                    Case Windows.Forms.DialogResult.Cancel
                    Case Windows.Forms.DialogResult.Abort
                        RaiseEvent SetDeskTopNoPrompt(True)
                    Case Windows.Forms.DialogResult.OK
                        lbOk2UpdateFile = True
                    Case Windows.Forms.DialogResult.Yes
                        RaiseEvent SetDeskTopNoPrompt(True)
                        lbOk2UpdateFile = True
                End Select
            End With
            GetDeskTopOk = lbOk2UpdateFile
        Catch ex As Exception
            Debug.Print("Error in GetDeskTop Validation " & ex.Message)
        End Try
    End Function
#End Region

#Region "Public methods and functions"

    ''' <summary>
    ''' Opens or creates the .lnk named by sShortcut. On a 64-bit system it moves TargetPath and
    ''' WorkingDirectory from "Program Files" to "Program Files (x86)", leaving paths that already
    ''' contain "(x86)" alone. It then saves the link. Any exception, including a failed Save,
    ''' returns False.
    ''' </summary>
    Public Function EditShortCut(ByVal sShortcut As Object) As Boolean

        Try
            Dim oShell As IWshRuntimeLibrary.WshShell = _
            New IWshRuntimeLibrary.WshShellClass
            Dim oShortcut As IWshRuntimeLibrary.IWshShortcut = CType(oShell.CreateShortcut(sShortcut), IWshRuntimeLibrary.IWshShortcut)
            Dim pInt_Start As Int16
            Dim pInt_Start2 As Int16
            If b64Bit Then
                pInt_Start = InStr(oShortcut.TargetPath.ToUpper, "PROGRAM FILES", CompareMethod.Text)
                If pInt_Start <> 0 Then
                    pInt_Start2 = InStr(oShortcut.TargetPath.ToUpper, "PROGRAM FILES (X86)", CompareMethod.Text)
                    If pInt_Start2 = 0 Then
                        ' The text is cut around the 13-character match, which is found
                        ' case-insensitively. For example, "C:\Program Files\App\a.exe" matches at
                        ' 4 and becomes "C:\" & "Program Files (x86)" & "\App\a.exe".
                        oShortcut.TargetPath = Mid(oShortcut.TargetPath, 1, pInt_Start - 1) & "Program Files (x86)" & Mid(oShortcut.TargetPath, pInt_Start + 13, Len(oShortcut.TargetPath))
                    End If
                End If
                pInt_Start = InStr(oShortcut.WorkingDirectory.ToUpper, "PROGRAM FILES", CompareMethod.Text)
                If pInt_Start <> 0 Then
                    pInt_Start2 = InStr(oShortcut.WorkingDirectory.ToUpper, "PROGRAM FILES (X86)", CompareMethod.Text)
                    If pInt_Start2 = 0 Then
                        oShortcut.WorkingDirectory = Mid(oShortcut.WorkingDirectory, 1, pInt_Start - 1) & "Program Files (x86)" & Mid(oShortcut.WorkingDirectory, pInt_Start + 13, Len(oShortcut.WorkingDirectory))
                    End If
                End If
            End If
            oShortcut.Save()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fetches the 'w'-type attachment for the fixed item and writes it as BrinoVex.exe in the
    ''' Client Updater folder. The 32-bit or 64-bit Program Files path is chosen by b64Bit. It
    ''' returns 2 on a SqlException and 1 on any other exception. Success has no Return, so it gives
    ''' the default 0.
    ''' </summary>
    Public Function UpdateClientRenew() As Long
        Dim dsHist As New DataSet
        Dim pBol_Ok As Boolean = False
        Dim i As Integer = -1
        Dim pStr_Error As String = ""
        Dim pCls_NetComm As Cls_NetCom = New Cls_NetCom
        Dim bByPassNetCom As Boolean = False
        Dim bBol_New As Boolean = False
        Dim bRegistryChange As Boolean = False
        Dim pStr_Result As String = ""
        Dim pStr_ErrMsg As String = String.Empty
        Dim pStr_SQL As String
        Dim pByt_Image() As Byte

        Try

            i = i + 1

            ' "top 1" keeps the query to a single row when the table holds several matches.
            pStr_SQL = "select top 1 attachment from wsproductupdater where itemcode = 'brinovex.exe' and filetype = 'w'"
            pByt_Image = GetAttachment(pStr_SQL, pBol_Ok, pStr_ErrMsg)
            If pBol_Ok Then
                Dim bCreated As Boolean = False
                Dim pStrDestination As String = ""

                If b64Bit Then
                    pStrDestination = g_sWinDrive & "Program Files (x86)\FenbeNex\Client Updater\BrinoVex.exe"
                    If Not Directory.Exists(g_sWinDrive & "Program Files (x86)\FenbeNex\Client Updater") Then
                        Directory.CreateDirectory(g_sWinDrive & "Program Files (x86)\FenbeNex\Client Updater")
                    End If
                Else
                    pStrDestination = g_sWinDrive & "Program Files\FenbeNex\Client Updater\BrinoVex.exe"
                    If Not Directory.Exists(g_sWinDrive & "Program Files\FenbeNex\Client Updater") Then
                        Directory.CreateDirectory(g_sWinDrive & "Program Files\FenbeNex\Client Updater")
                    End If
                End If
                Dim pStr_RtnError As String = ""
                ' Only one write attempt is made, with no retry prompt. The message CreateFile
                ' leaves in pStr_RtnError is not shown, and the result lands only in the local
                ' pStr_Result.
                bCreated = CreateFile(pStr_RtnError, pStrDestination, pByt_Image)
                If bCreated Then
                    pStr_Result = "Completed"
                Else
                    pStr_Result = "Failed"
                End If
            Else
                XtraMessageBox.Show(pStr_ErrMsg, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As SqlClient.SqlException
            XtraMessageBox.Show("Error updating Client Renew " & vbCrLf & vbCrLf & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 2
        Catch ex As Exception
            XtraMessageBox.Show("Error updating Client Renew " & vbCrLf & vbCrLf & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        End Try

    End Function

    ''' <summary>
    ''' Runs on bwUpdate's worker thread. It writes each dsCreateFiles row to its target directory
    ''' and queues registrations and fonts. It then processes those queues, writes the interop
    ''' library next to the executable and adds the dsShortcuts links, reporting codes throughout. A
    ''' file's date is recorded through SetFileDateTime only after its last step succeeds. It
    ''' returns 2 for a SqlException and 1 for other exceptions, and otherwise ends with the default
    ''' 0.
    ''' </summary>
    Public Function UpdateClient(ByVal vValidateGac As Boolean, ByVal vDeskTopNoPrompt As Boolean, Optional ByVal vAuto As Integer = 0) As Long
        Dim dsHist As New DataSet
        Dim pBol_Ok As Boolean = False
        Dim i As Integer = -1
        Dim pRows As DataRow
        Dim pStr_Error As String = ""
        Dim pCls_NetComm As Cls_NetCom = New Cls_NetCom
        Dim rw As DataRow
        Dim bByPassNetCom As Boolean = False
        Dim bBol_New As Boolean = False
        Dim bRegistryChange As Boolean = False
        Dim pReg As Microsoft.Win32.RegistryKey
        Dim pStr_ErrMsg As String = String.Empty
        Dim pByt_Image() As Byte
        Dim pStr_SQL As String
        Dim pStr_Dir As String = ""
        Dim pStr_RtnError As String = "X"
        Dim bCreated As Boolean = False

        Try
            InitializeStorageDatasets()

            ' Opening the key for writing throws when the user lacks rights. The outer Catch then
            ' returns 1 before any file is written.
            pReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", True)
            If Not IsNothing(pReg) Then pReg.Close()

            iLoop = 0
            For Each pRows In dsCreateFiles.Tables(0).Rows
                bwUpdate.ReportProgress(iLoop)

                Dim bOk2UpdateFile As Boolean = True
                i = i + 1
                ' The desktop rule applies only when vAuto is below 1. It then skips filetype "S"
                ' rows if vDeskTopNoPrompt is set. bwUpdate_DoWork leaves vAuto at its default of
                ' 0.
                If vAuto < 1 Then
                    If pRows("filetype").ToString() = "S" Then
                        If vDeskTopNoPrompt = True Then
                            bOk2UpdateFile = False
                        Else
                            bOk2UpdateFile = True
                        End If
                    End If
                End If
                If bOk2UpdateFile = True Then
                    If g_sMacVersion = "ES" Then
                        ' The release filter is 'ES' only when g_sMacVersion is exactly "ES"; any
                        ' other value, "Progression" included, queries 'Prog'. Single quotes in
                        ' the values are doubled, so "O'Brien.dll" becomes 'O''Brien.dll'.
                        pStr_SQL = "select attachment from wsproductupdater where itemcode = '" & pRows("itemcode").ToString.Replace("'", "''") & "' and (filetype = '" & pRows("filetype").ToString.Trim.Replace("'", "''") & "') and release = 'ES'"
                    Else
                        pStr_SQL = "select attachment from wsproductupdater where itemcode = '" & pRows("itemcode").ToString.Replace("'", "''") & "' and (filetype = '" & pRows("filetype").ToString.Trim.Replace("'", "''") & "') and release = 'Prog'"
                    End If
                    pByt_Image = GetAttachment(pStr_SQL, pBol_Ok, pStr_ErrMsg)
                    If pBol_Ok Then
                        pStr_Dir = pRows("targetdir").ToString.Trim

                        SetTargetDir(pStr_Dir)

                        If Not Directory.Exists(pStr_Dir) Then
                            'Create the directory structure
                            Directory.CreateDirectory(pStr_Dir)
                        End If
                        ' The "X" seed forces at least one attempt. The loop repeats while
                        ' CreateFile leaves a message, ending when it returns none or the user
                        ' picks Cancel. bCreated keeps only the last attempt's result.
                        pStr_RtnError = "X"
                        While pStr_RtnError.Length > 0
                            bCreated = CreateFile(pStr_RtnError, pStr_Dir & "\" & pRows("itemcode").ToString.Trim, pByt_Image)
                            If pStr_RtnError.Length > 0 Then
                                If XtraMessageBox.Show(pStr_RtnError, "Fenbenex Client updater", MessageBoxButtons.RetryCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                                    pStr_RtnError = ""
                                Else
                                    'Warning raised during CreateFile.... Try again after fixing problem
                                End If
                            End If
                        End While
                        If bCreated Then
                            pStr_Status = "Completed"
                        Else
                            pStr_Status = "Failed"
                        End If

                        If bCreated Then
                            ' Register codes "1", "3", "4" and "5" go to the registration queue,
                            ' and filetype "f" goes to the font queue. For queued rows, the file
                            ' date is written later by those passes, so a failed registration
                            ' leaves the date unrecorded.
                            If pRows("register") = "1" Or pRows("register") = "3" Or pRows("register") = "4" Or pRows("register") = "5" Then
                                rw = dsRegisterDLL.Tables(0).NewRow
                                rw("FileName") = pStr_Dir & "\" & pRows("itemcode").ToString
                                rw("Register") = pRows("Register")
                                rw("item") = pRows("itemcode").ToString.Trim
                                rw("filelocation") = pRows("filetype").ToString.Trim
                                rw("attachmentdatetime") = pRows("fileversion")
                                rw("contract") = pRows("contract")
                                dsRegisterDLL.Tables(0).Rows.Add(rw)
                            ElseIf pRows("filetype").ToString.Trim = "f" Then
                                rw = dsFonts.Tables(0).NewRow
                                rw("FileName") = pStr_Dir & "\" & pRows("itemcode").ToString
                                ' The font name drops the last four characters, using the length
                                ' of the "item" column; for example, "Code39.ttf" gives "Code39".
                                ' InstallFont later appends " (TrueType)" to it.
                                rw("Name") = Mid(pRows("itemcode"), 1, Len(pRows("item")) - 4)
                                rw("item") = pRows("itemcode").ToString
                                rw("filelocation") = pRows("filetype").ToString.Trim
                                rw("attachmentdatetime") = pRows("fileversion")
                                rw("contract") = pRows("contract")
                                dsFonts.Tables(0).Rows.Add(rw)
                            Else
                                If pRows("filetype").ToString() = "S" Or pRows("filetype").ToString = "M" Then
                                    bBol_New = CreateShortCut(pRows("itemcode").ToString.Trim, pStr_Dir & "\" & pRows("itemcode").ToString.Trim, pStr_ErrMsg)
                                    If Not bBol_New Then
                                        XtraMessageBox.Show(pStr_ErrMsg, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End If
                                End If
                                ' The date key is contract, item code and filetype run together;
                                ' for example, "PES", "a.dll" and "w" give "PESa.dllw". The
                                ' registration and font passes build the same key from their own
                                ' columns.
                                SetFileDateTime(pRows("contract").ToString.Trim & pRows("itemcode").ToString.Trim & pRows("filetype").ToString.Trim, pRows("fileversion").ToString.Trim)
                            End If
                        End If
                    Else
                        XtraMessageBox.Show(pStr_ErrMsg, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    ' Skipped rows are only announced through the event; nothing is written for
                    ' them, and their grid row stays at its paused image.
                    RaiseEvent ProcessingFile(pRows("itemcode"), i, "Item Not Selected")
                End If
                ' The counter advances for skipped rows too, so each progress code keeps matching
                ' its grid row.
                iLoop = iLoop + 1
            Next

            bwUpdate.ReportProgress(1000)
            iLoop = 1
            For Each rw In dsRegisterDLL.Tables(0).Rows
                bwUpdate.ReportProgress(1000 + iLoop)
                ' Code "1" libraries are unregistered and then registered through Regsvr32. A
                ' failed unregister is ignored, but a failed Register throws to the outer Catch,
                ' which ends the remaining passes with 1.
                If rw("register") = "1" Then
                    Dim pDll As New DllRegServer(rw("filename").ToString.Trim)

                    Try
                        pDll.UnRegister()
                    Catch ex As Exception
                        'Looks like it is not registered
                    End Try

                    pDll.Register()
                    SetFileDateTime(rw("contract").ToString.Trim & rw("item").ToString.Trim & rw("filelocation").ToString.Trim, rw("attachmentdatetime").ToString.Trim)
                ElseIf rw("register") = "3" Or rw("register") = "4" Or rw("register") = "5" Then
                    ' Codes "3", "4" and "5" go through pCls_NetComm with the numeric code as its
                    ' mode; for example, "4" becomes 4 through Val and CInt. Framework
                    ' availability is checked again for every row. Any failure shows a message and
                    ' skips recording the date.
                    With pCls_NetComm
                        If b64Bit Then
                            .FenbeNexNetFolder = "Program Files (x86)\FenbeNex\Bin"
                        Else
                            .FenbeNexNetFolder = "Program Files\FenbeNex\Bin"
                        End If

                        If Not .IsAvailable(NetComFramework.ver_4_0, pStr_Error) Then
                            XtraMessageBox.Show("<.Net Install Not found problem>: " + pStr_Error, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ElseIf Not .ProcessFile(CInt(Val(rw("Register"))), rw("filename").ToString.Trim, vValidateGac, pStr_Error) Then
                            XtraMessageBox.Show("<.Net Install and Register problem>: " + pStr_Error, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Else
                            SetFileDateTime(rw("contract").ToString.Trim & rw("item").ToString.Trim & rw("filelocation").ToString.Trim, rw("attachmentdatetime").ToString.Trim)
                        End If
                    End With
                End If
                iLoop = iLoop + 1
            Next
            iLoop = 1
            ' InstallFont's result is not checked, so the date is recorded even when the font did
            ' not load.
            For Each rw In dsFonts.Tables(0).Rows
                bwUpdate.ReportProgress(2000 + iLoop)
                FontHelper.InstallFont(rw("FileName").ToString.Trim, rw("Name").ToString.Trim)
                SetFileDateTime(rw("contract").ToString.Trim & rw("item").ToString.Trim & rw("filelocation").ToString.Trim, rw("attachmentdatetime").ToString.Trim)
                iLoop = iLoop + 1
            Next

            ' This library is fetched on every update run, whatever the file list holds. It is
            ' written into StartupPath, not into a row's target directory.
            pStr_SQL = "select attachment from wsproductupdater where itemcode = 'Interop.IWshRuntimeLibrary.dll' and filetype = 'w'"
            pByt_Image = GetAttachment(pStr_SQL, pBol_Ok, pStr_ErrMsg)
            If Not pBol_Ok Then
                XtraMessageBox.Show(pStr_ErrMsg, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            pStr_Dir = Application.StartupPath
            ' A failed download writes nothing.
            pStr_RtnError = If(pBol_Ok, "X", "")
            Do While pStr_RtnError.Length > 0
                bCreated = CreateFile(pStr_RtnError, pStr_Dir & "\" & "Interop.IWshRuntimeLibrary.dll", pByt_Image)
                If pStr_RtnError.Length > 0 Then
                    If XtraMessageBox.Show(pStr_RtnError, "Fenbenex Client updater", MessageBoxButtons.RetryCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                        pStr_RtnError = ""
                    Else
                        'Warning raised during CreateFile.... Try again after fixing problem
                    End If
                End If
            Loop


            iLoop = 1
            ' Add shortcuts
            For Each rw In dsShortcuts.Tables(0).Rows
                bwUpdate.ReportProgress(3000 + iLoop)
                ' Unlike the main file loop, this query has no release filter, so it can return
                ' rows of any release.
                pStr_SQL = "select attachment from wsproductupdater where itemcode = '" & rw("itemcode").ToString.Replace("'", "''") & "' and (filetype = '" & rw("filetype").ToString.Trim.Replace("'", "''") & "')"

                pByt_Image = GetAttachment(pStr_SQL, pBol_Ok, pStr_ErrMsg)
                If Not pBol_Ok Then
                    XtraMessageBox.Show(pStr_ErrMsg, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                pStr_Dir = rw("targetdir").ToString.Trim

                SetTargetDir(pStr_Dir)
                If Not Directory.Exists(pStr_Dir) Then
                    'Create the directory structure
                    Directory.CreateDirectory(pStr_Dir)
                End If
                ' A failed download skips the write, but CreateShortCut below still runs for the
                ' file path.
                pStr_RtnError = If(pBol_Ok, "X", "")
                While pStr_RtnError.Length > 0
                    bCreated = CreateFile(pStr_RtnError, pStr_Dir & "\" & rw("itemcode").ToString.Trim, pByt_Image)
                    If pStr_RtnError.Length > 0 Then
                        If XtraMessageBox.Show(pStr_RtnError, "FenbeNex Client Updater", MessageBoxButtons.RetryCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                            pStr_RtnError = ""
                        Else
                            'Warning raised during CreateFile.... Try again after fixing problem
                        End If
                    End If
                End While

                bBol_New = CreateShortCut(rw("itemcode").ToString.Trim, pStr_Dir & "\" & rw("itemcode").ToString.Trim, pStr_ErrMsg)
                If Not bBol_New Then
                    XtraMessageBox.Show(pStr_ErrMsg, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                iLoop = iLoop + 1
            Next
            ' Reported only after every pass has finished. Any exception above skips it, and then
            ' the final dialog never shows.
            bwUpdate.ReportProgress(5000)
        Catch ex As SqlClient.SqlException
            XtraMessageBox.Show(ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 2
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        End Try

        ' Runs after the success code has already been sent. Each wsHistUpdater row marked
        ' 'Update' is passed to UpdateCurrBatch, and a failure here returns 1 even though the
        ' files are already in place.
        Try
            Dim pStr_Type As String = "PES"
            Dim pStr_Desc As String = ""
            Dim pStr_Ver As String = ""
            Dim pStr_Size As String = ""
            Dim pSTr_File As String = ""

            pStr_SQL = "select Contract,FName,FSize,FStatus,FDate,FDesc,FVersion,FDone from dbo.wsHistUpdater "
            pStr_SQL += "where  FDate = 'Update'"
            dsHist = GetDataSetwConn(pStr_SQL)
            If dsHist.Tables.Count > 0 Then
                If dsHist.Tables(0).Rows.Count > 0 Then
                    For Each pRows In dsHist.Tables(0).Rows
                        pStr_Type = pRows("Contract")
                        pStr_Size = pRows("FSize").ToString
                        pSTr_File = pRows("FName").ToString
                        pStr_Desc = pRows("FDesc").ToString
                        pStr_Ver = pRows("FVersion").ToString
                        UpdateCurrBatch(pStr_Type, pStr_Ver, pStr_Size, pSTr_File, pStr_Desc)
                    Next
                End If
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        End Try

    End Function

    ''' <summary>
    ''' Starts the Client Updater executable without waiting for it. It returns 0 once the process
    ''' starts, and -1 when the file is missing or the start throws, with the text in sRtnErrMsg.
    ''' Pooling is switched off in the connection string it passes.
    ''' </summary>
    Private Function LaunchBrinoVex(ByVal sServer As String, ByRef sRtnErrMsg As String) As Integer
        Dim sParam As String = String.Empty
        Dim pUpd As String = String.Empty
        Try
            If b64Bit Then
                pUpd = g_sWinDrive & "Program Files (x86)\FenbeNex\Client Updater\BrinoVex.exe"
            Else
                pUpd = g_sWinDrive & "Program Files\FenbeNex\Client Updater\BrinoVex.exe"
            End If
            sParam = "data source=" & sServer & ";initial catalog=FenbeNex;User Id=wisysuser;Password=" & _LOCKSDB_PASS & ";POOLING=FALSE"
            If Not File.Exists(pUpd) Then
                sRtnErrMsg = "LaunchBrinoVex:" & pUpd & " :Not found" & vbCrLf & "You may have to run fenbenex product updater to get this file into the database"
                Return -1
            Else
                ' The connection string goes to BrinoVex in its environment, not on its command line.
                Dim psi As New ProcessStartInfo(pUpd) With {.UseShellExecute = False}
                psi.Environment("FENBENEX_CONNECTION") = sParam
                Process.Start(psi)
            End If
        Catch ex As Exception
            sRtnErrMsg = "LaunchBrinoVex:" & pUpd & ":" & ex.Message
            Return -1
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Keeps only the time of day, moved onto 1 January 1900, plus one second. The "/" in the
    ''' format and the conversion back to Date follow the thread culture, which LoadFiles sets to
    ''' en-US first. For example, 14:05:09 gives 1/1/1900 2:05:10 PM.
    ''' </summary>
    Public Function GetSystemDate() As Date
        Dim sDateTime As Date

        sDateTime = Format(Now(), "1/1/1900 hh:mm:ss tt")
        sDateTime = DateAdd(DateInterval.Second, 1, sDateTime)
        Return sDateTime
    End Function

    Public Sub SetDebug(ByVal vWriter As StreamWriter)
        m_bDebug = True
        pDB_Writer = vWriter
    End Sub

    ''' <summary>
    ''' The key created under SOFTWARE is named by __DB_MSLLOCK, the same name opened on the first
    ''' try, so later runs find it. The caller receives the open key.
    ''' </summary>
    Public Function CreateFenbenexReg() As Microsoft.Win32.RegistryKey
        Dim reg As Microsoft.Win32.RegistryKey
        Try
            reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", True)
            If IsNothing(reg) Then
                reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                reg = reg.CreateSubKey(__DB_MSLLOCK)
                'FenbeNex
            End If
        Catch ex As Exception
            ' No write access: the key read-only, Nothing when it is missing.
            reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex")
        End Try
        Return reg
    End Function

    ''' <summary>
    ''' Disposes and rebuilds dsCreateFiles, dsRuntimes and dsShortcuts with the same nine columns.
    ''' Only "icon" is typed, as Image, which SetPauseImage fills through column 0. It returns 0, or
    ''' 1 after showing a message.
    ''' </summary>
    Public Function dataSetHead() As Long
        'Build the data triggers
        Try
            'Data Set  Objects
            If Not IsNothing(dsCreateFiles) Then
                dsCreateFiles.Dispose()
            End If
            dsCreateFiles = New DataSet
            dsCreateFiles.Tables.Add("CreateFiles")

            dsCreateFiles.Tables(0).Columns.Add("icon", GetType(Image))
            dsCreateFiles.Tables(0).Columns.Add("itemcode")
            dsCreateFiles.Tables(0).Columns.Add("size")
            dsCreateFiles.Tables(0).Columns.Add("targetdir")
            dsCreateFiles.Tables(0).Columns.Add("fileversion")

            dsCreateFiles.Tables(0).Columns.Add("register")
            dsCreateFiles.Tables(0).Columns.Add("filetype")
            dsCreateFiles.Tables(0).Columns.Add("Contract")
            dsCreateFiles.Tables(0).Columns.Add("item")

            If Not IsNothing(dsRuntimes) Then
                dsRuntimes.Dispose()
            End If
            dsRuntimes = New DataSet
            dsRuntimes.Tables.Add("Runtimes")

            dsRuntimes.Tables(0).Columns.Add("icon", GetType(Image))
            dsRuntimes.Tables(0).Columns.Add("itemcode")
            dsRuntimes.Tables(0).Columns.Add("size")
            dsRuntimes.Tables(0).Columns.Add("targetdir")
            dsRuntimes.Tables(0).Columns.Add("fileversion")

            dsRuntimes.Tables(0).Columns.Add("register")
            dsRuntimes.Tables(0).Columns.Add("filetype")
            dsRuntimes.Tables(0).Columns.Add("Contract")
            dsRuntimes.Tables(0).Columns.Add("item")

            If Not IsNothing(dsShortcuts) Then
                dsShortcuts.Dispose()
            End If
            dsShortcuts = New DataSet
            dsShortcuts.Tables.Add("Shortcuts")

            dsShortcuts.Tables(0).Columns.Add("icon", GetType(Image))
            dsShortcuts.Tables(0).Columns.Add("itemcode")
            dsShortcuts.Tables(0).Columns.Add("size")
            dsShortcuts.Tables(0).Columns.Add("targetdir")
            dsShortcuts.Tables(0).Columns.Add("fileversion")

            dsShortcuts.Tables(0).Columns.Add("register")
            dsShortcuts.Tables(0).Columns.Add("filetype")
            dsShortcuts.Tables(0).Columns.Add("Contract")
            dsShortcuts.Tables(0).Columns.Add("item")
            Return 0
        Catch ex As SqlClient.SqlException
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        End Try
    End Function
    ''' <summary>
    ''' For each server row, it looks up the date recorded in dsFiles. A row is queued when no date
    ''' is recorded, when the server version is newer, or when the file is missing from the Client
    ''' Updater folder. Desktop rows are then dropped if vDeskTopNoPrompt is set, and vAuto -1
    ''' forces every row in. Queued rows are added to dsCreateFiles, and vCount grows by one for
    ''' each.
    ''' </summary>
    Public Function CheckForNewUpdater(ByRef vDataSet As DataSet, ByRef vCount As Integer, ByVal vWinDrive As String, ByVal vPath As String, ByVal vESPath As String, ByVal vProgPath As String, ByVal vUserName As String, ByVal vDeskTopNoPrompt As Boolean, ByVal vAuto As Integer) As Long

        Dim pInt As Integer
        Dim pRw_Row As DataRow
        Dim pRow As DataRow
        Dim pStr_Dir As String = ""
        Dim pStr_Size As String
        Dim pvFileDate As Date
        Dim pFound() As DataRow
        Dim pTmpDateTime As String = ""
        Dim pStr_PDir As String = ""
        Dim pBolReg As Boolean = False
        Dim pStr_Name As String = ""
        Dim pStr_Type As String = ""

        Try
            If vPath.Length > 0 Then
                pStr_PDir = vPath
            ElseIf vESPath.Length > 0 Then
                pStr_PDir = vESPath
            Else
                pStr_PDir = vProgPath
            End If

            For Each pRw_Row In vDataSet.Tables(0).Rows
                pStr_Type = pRw_Row("filetype").ToString
                pStr_Name = pRw_Row("itemcode").ToString.Trim
                If Not IsNothing(pStr_Type) Then
                    If pStr_Type = "M" Or pStr_Type = "S" Then
                        pStr_Name = pStr_Name & pStr_Type
                    End If
                End If

                ' Quotes in the item code are doubled so the filter expression stays a single
                ' literal.
                pFound = dsFiles.Tables("Files").Select("File = '" & pRw_Row("itemcode").ToString.Trim.Replace("'", "''") & "'")
                If pFound.Length = 0 Then
                    ' A file with no recorded date gets the midnight sentinel, which the test
                    ' below treats as "never installed".
                    pTmpDateTime = "#12:00:00 AM#"
                Else
                    pTmpDateTime = pFound(0).Item("AttachmentDateTime")
                End If

                If pTmpDateTime <> "" Then
                    pvFileDate = ConvertDateTime(pTmpDateTime)
                Else
                    pvFileDate = CDate("#12:00:00 AM#")
                End If

                If b64Bit Then
                    ' The target directory is always the Client Updater folder; vPath, vESPath and
                    ' vProgPath do not change it.
                    pStr_Dir = g_sWinDrive & "Program Files (x86)\FenbeNex\Client Updater"
                Else
                    pStr_Dir = g_sWinDrive & "Program Files\FenbeNex\Client Updater"
                End If

                pStr_Dir = pStr_Dir.Trim
                pBolReg = False
                If pvFileDate <> CDate("#12:00:00 AM#") Then

                    ' The file counts as current only if both checks hold: the server version is
                    ' no newer than the recorded date, and the file is present in the folder.
                    If ConvertDateTime(pRw_Row("fileversion")) <= pvFileDate And File.Exists(pStr_Dir & "\" & pRw_Row("itemcode").ToString.Trim) Then
                        Debug.WriteLine("Found " & pRw_Row("itemcode"))
                        ' Item was found in update directory
                    Else
                        Debug.WriteLine("Not Found " & pRw_Row("itemcode"))
                        pBolReg = True
                    End If
                Else
                    pBolReg = True
                End If
                If pStr_Type = "S" And vDeskTopNoPrompt Then
                    pBolReg = False
                End If

                ' This check runs last, so -1 also overrides the desktop suppression above.
                If vAuto = -1 Then
                    pBolReg = True
                End If

                If pBolReg Then
                    vCount = vCount + 1

                    pRow = dsCreateFiles.Tables(0).NewRow
                    pRow("itemcode") = IIf(Trim(pRw_Row("itemcode").ToString) = "", "", Trim(pRw_Row("itemcode")))
                    Debug.Print(pRw_Row("size").ToString)
                    pInt = pRw_Row("size")
                    ' Sizes use decimal thousands. For example, 800 gives "800 B", 1536 gives
                    ' "1.54 KB" and 2500000 gives "2.5 MB".
                    If pInt < 1000 Then
                        pStr_Size = CStr(pInt) & " B"
                    Else
                        If pInt >= 1000 And pInt < 1000000 Then
                            pStr_Size = Math.Round(pInt / 1000, 2).ToString & " KB"
                        Else
                            pStr_Size = Math.Round(pInt / 1000000, 2).ToString & " MB"
                        End If
                    End If

                    pRow("size") = pStr_Size
                    pRow("targetdir") = pStr_Dir
                    pRow("fileversion") = pRw_Row("fileversion")
                    pRow("register") = pRw_Row("register")
                    pRow("filetype") = pRw_Row("filetype")
                    pRow("Contract") = pRw_Row("Contract")
                    pRow("item") = IIf(Trim(pRw_Row("itemcode").ToString) = "", "", Trim(pRw_Row("itemcode")))
                    dsCreateFiles.Tables(0).Rows.Add(pRow)
                End If
            Next

        Catch ex As SqlClient.SqlException
            ' Neither Catch sets a return value, so the Long result is 0 on every path, and the
            ' caller's "= 0" test holds whenever the call returns.
            MsgBox("FillDataSet Sql Error:" & ex.Message)
        Catch ex As Exception
            MsgBox("FillDataSet Error:" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the two-column Files table that Files.xml is written from and read into. It has to
    ''' exist before ReadXml so the stored rows load into this schema.
    ''' </summary>
    Public Sub InitializeFileSettings()
        'Build the data triggers
        If Not IsNothing(dsFiles) Then
            dsFiles.Dispose()
        End If
        dsFiles = New DataSet
        dsFiles.Tables.Add("Files")
        With dsFiles.Tables("Files")
            .Columns.Add("File")
            .Columns.Add("AttachmentDateTime")
        End With   'dataset Table
    End Sub

#Region " Load Functions "
    ''' <summary>
    ''' Runs on bwCheckFiles' worker thread. It reads the license type, the install paths and the
    ''' product choice, loads Files.xml, and checks the RenmeVo.exe rows, launching the Client
    ''' Updater executable if any are due. It then fills the main list through FillDataSet.
    ''' Reporting -1 makes the progress handler close the form, and 100 makes it show the list.
    ''' pInt_FunctionPoint marks the last step reached, so error messages show where the failure
    ''' happened.
    ''' </summary>
    Public Function LoadFiles() As Int16

        Dim dsUpdate As New DataSet
        Dim pBol_Error0 As Boolean
        Dim pBol_Error1 As Boolean
        Dim pStr_ES As String = ""
        Dim pStr_ES_Bin As String = ""
        Dim pStr_ES_Drive As String = ""
        Dim pStr_Progression As String = ""
        Dim pStr_Progression_Bin As String = ""
        Dim pStr_Progression_Drive As String = ""
        Dim pInt_Count As Integer = 0
        Dim pTypeLogon As String = System.Environment.UserName
        Dim pDT_Stamp As DateTime
        Dim pStr_RtnError As String = ""
        Dim pStr_RetVal As String = ""
        Dim pStr_Exclude As String = String.Empty
        Dim pStr_Mac As String = String.Empty
        Dim pStr_SQL As String
        Dim pInt_FunctionPoint As Integer = 0
        Try

            pInt_FunctionPoint = 1
            ' Sets en-US on this worker thread only. GetSystemDate and the later date conversions
            ' on this thread depend on it.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            pDT_Stamp = GetSystemDate()

            pInt_FunctionPoint = 2
            If m_bDebug Then
                If File.Exists(g_sWinDrive & "wsdebug.txt") Then
                    File.Delete(g_sWinDrive & "wsdebug.txt")
                End If
                ' wsdebug.txt sits at the root of g_sWinDrive and is replaced on each run.
                pDB_Writer = File.CreateText(g_sWinDrive & "wsdebug.txt")
                SetDebug(pDB_Writer)
            End If


            pInt_FunctionPoint = 3
            Dim pInt_Type As Integer = -1
            Dim pBol_Final As Boolean = False
            m_bWinAuth = True
            If SetSqlConnwDB(g_sServer, g_sMSLLOCKDB, _LOCKSDB_USER, _LOCKSDB_PASS, m_bWinAuth, pStr_Mac, pStr_Exclude) Then
                pInt_Type = GetLicenseType(pStr_Exclude)
            End If

            ' -1 means either the lock database connection failed or GetLicenseType found nothing.
            ' Either way the form closes through the -1 progress code.
            If pInt_Type = -1 Then
                XtraMessageBox.Show("Error: Unable to find License Type." & vbCrLf & pStr_Exclude, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
                bwCheckFiles.ReportProgress(-1)
                Exit Function
            End If

            pInt_FunctionPoint = 4
            pStr_Exclude = String.Empty

            ' Only type 0 or 1 runs a lookup and sets g_sMacVersion. Any other type leaves
            ' pBol_Final False and leads to the warning below.
            Select Case pInt_Type
                Case 0
                    pBol_Error0 = False
                    pBol_Error0 = GetESInfo(pStr_ES, pStr_ES_Bin, pStr_ES_Drive, pStr_Exclude)
                    pBol_Final = pBol_Error0
                    g_sMacVersion = "ES"
                Case 1
                    pBol_Error1 = False
                    pBol_Error1 = GetProgressionInfo(pStr_Progression, pStr_Progression_Bin, pStr_Progression_Drive, pStr_Exclude)
                    pBol_Final = pBol_Error1
                    g_sMacVersion = "Progression"
            End Select

            If Not pBol_Final Then
                ' Yes shows the details and closes the form. No carries on with the default
                ' directories chosen below, creating them if needed.
                If XtraMessageBox.Show("According to server records your contract is for Macola " & g_sMacVersion & " (" & pInt_Type & ") but we are unable to read your Macola client configuration due to corruption or lack of permissions." & vbCrLf & "If you like we can continue without a Macola client and we will assume some defaults for legacy directories." & vbCrLf & vbCrLf & "Stop and show technical details?", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                    XtraMessageBox.Show("Error: " & vbCrLf & pStr_Exclude, "Technical Details", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    bwCheckFiles.ReportProgress(-1)
                    Exit Function
                Else
                    If g_sMacVersion = "ES" Then
                        If b64Bit Then
                            pStr_ES_Bin = g_sWinDrive & "Program Files (x86)\Exact Software"
                        Else
                            pStr_ES_Bin = g_sWinDrive & "Program Files\Exact Software"
                        End If
                        sPath = pStr_ES_Bin
                        If Not Directory.Exists(sPath) Then
                            Directory.CreateDirectory(sPath)
                        End If
                        If Not Directory.Exists(sPath & "\bin") Then
                            Directory.CreateDirectory(sPath & "\bin")
                        End If
                    Else
                        If b64Bit Then
                            pStr_Progression_Bin = g_sWinDrive & "Program Files (x86)\Common Files\Macola Shared"
                        Else
                            pStr_Progression_Bin = g_sWinDrive & "Program Files\Common Files\Macola Shared"
                        End If
                        sPath = pStr_Progression_Bin
                        If Not Directory.Exists(sPath) Then
                            Directory.CreateDirectory(sPath)
                        End If
                    End If
                End If
            End If

            pInt_FunctionPoint = 5

            If m_bDebug Then
                With pDB_Writer
                    If pBol_Error0 Then
                        .WriteLine("ES   Sevr  : " & pStr_ES)
                        .WriteLine("ES   Path  : " & pStr_ES_Bin)
                        .WriteLine("ES   Drive : " & pStr_ES_Drive)
                    End If
                    If pBol_Error1 Then
                        .WriteLine("Prog Sevr  : " & pStr_Progression)
                        .WriteLine("Prog Path  : " & pStr_Progression_Bin)
                        .WriteLine("Prog Drive : " & pStr_Progression_Drive)
                        .WriteLine("Prog Config: " & pStr_Progression_Bin & "\Macsql.cfg")
                    End If
                    .Flush()
                End With
            End If


            Reg = CreateFenbenexReg()

            pInt_FunctionPoint = 6
            Dim pUpd As String = "ES"
            ' At most one of the two flags is ever set, and both start False. They are therefore
            ' equal only when the single lookup failed or did not run.
            If pBol_Error0 = pBol_Error1 Then
                Select Case pInt_Auto
                    Case -1, 0
                        pUpd = Reg.GetValue("ClientUpdaterVer")
                        If IsNothing(pUpd) Then
                            pUpd = "ES"
                        End If
                        ' GetMacVersion decides only when g_sMacVersion is empty. After a type 0
                        ' or 1 license it is already set, and the call just returns 0. A non-zero
                        ' result, which the user's cancel gives, closes the form.
                        If GetMacVersion(pStr_ES_Bin, pStr_Progression_Bin, "", g_sMacVersion) <> 0 Then
                            bwCheckFiles.ReportProgress(-1)
                            Exit Function
                        Else
                            If IsNothing(g_sMacVersion) Then
                                g_sMacVersion = ""
                            Else
                                Reg.SetValue("ClientUpdaterVer", g_sMacVersion)
                            End If
                        End If
                    Case 1
                        g_sMacVersion = "ES"
                    Case 2
                        g_sMacVersion = "Progression"
                End Select
            End If
            ' With neither bin path known, both fall back to __STR_WISYSPATH.
            If pStr_ES_Bin = "" And pStr_Progression_Bin = "" Then
                pStr_ES_Bin = __STR_WISYSPATH
                pStr_Progression_Bin = __STR_WISYSPATH
            End If

            pInt_FunctionPoint = 7
            ' An empty version with incomplete connection details opens frmConnect, which fills
            ' g_sServer, g_sUser and g_sPass. An empty server afterwards closes the window.
            If g_sMacVersion.Trim.Length = 0 Then
                If g_sServer = "" Or g_sUser = "" Or g_sPass = "" Then

                    'No True server.... select a port and set up to it
                    Select Case pInt_Auto
                        Case 1
                            g_sMacVersion = "ES"
                        Case 2
                            g_sMacVersion = "Progression"
                    End Select


                    Dim frmC As New frmConnect
                    frmC.LoadConnection(g_sMacVersion, g_sServer, g_sUser, g_sPass)
                    If g_sServer = "" Then
                        ' LoadFiles runs on bwCheckFiles' worker thread; the window is closed on its own thread.
                        Me.Invoke(New MethodInvoker(AddressOf Me.Close))
                        Exit Function
                    Else
                        If g_sMacVersion = "ES" Then
                            pStr_ES_Bin = g_sWinDrive & "Program Files\Exact Software"
                            sPath = pStr_ES_Bin
                        Else
                            pStr_Progression_Bin = g_sWinDrive & "Program Files\Common Files\Macola Shared"
                            sPath = pStr_Progression_Bin
                        End If
                    End If
                End If
            Else
                If g_sMacVersion = "ES" Then
                    sPath = pStr_ES_Bin
                ElseIf g_sMacVersion = "Progression" Then
                    sPath = pStr_Progression_Bin
                End If
            End If


            pInt_FunctionPoint = 10
            If m_bDebug Then
                With pDB_Writer
                    .WriteLine("Version : " & g_sMacVersion)
                    .Flush()
                End With
            End If
            'Validate to see if need to write to registry key for Version of Macola
            If Not IsNothing(Reg) Then
                ' Both values come from the registry as objects and convert to Boolean. A missing
                ' value becomes False.
                m_bDeskTopNoPrompt = Reg.GetValue("DeskTopNoPrompt")
                m_bValidateGac = Reg.GetValue("UpdValidateGac")
            End If

            InitializeFileSettings()

            'Common application data directory: C:\Documents and Settings\All Users\Application Data\Fenbenex\Updater
            Dim pStrDir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            ' Files.xml lives under the all-users application data folder, the same path
            ' PurgeFiles deletes. An empty file is written first so ReadXml always has something
            ' to load.
            g_sAppDataDir = pStrDir & "\Fenbenex\Updater"
            g_sFileDataXML = g_sAppDataDir & "\Files.xml"

            If Not Directory.Exists(g_sAppDataDir) Then
                Directory.CreateDirectory(g_sAppDataDir)
            End If

            If Not File.Exists(g_sFileDataXML) Then
                dsFiles.WriteXml(g_sFileDataXML)
            End If
            dsFiles.ReadXml(g_sFileDataXML)

            'Check for new updater
            Dim pInt_ExcludeCode As Integer
            Dim bolNoUpd As Boolean = False

            Dim pStr_ExcludeType As String = String.Empty
            ' pStr_ExcludeType has two roles. When it is empty, UpdateClientRenew runs, and its
            ' text is appended to the main query later.
            pInt_ExcludeCode = DetermineExclusionClientRenew(pStr_Mac, pStr_ExcludeType, pStr_RetVal)

            pInt_FunctionPoint = 11

            pStr_SQL = BuildSqlString(g_sMacVersion, "= 'RenmeVo.exe'")

            If SetSqlConnwDB(g_sServer, g_sMSLLOCKDB, _LOCKSDB_USER, _LOCKSDB_PASS, m_bWinAuth, pStr_Mac, pStr_RetVal) Then

                pInt_FunctionPoint = 12

                If String.IsNullOrEmpty(pStr_ExcludeType) Then
                    UpdateClientRenew()
                End If
                dsUpdate = GetDataSetwConn(pStr_SQL)
            Else
                XtraMessageBox.Show(pStr_RetVal, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                dsUpdate = Nothing
            End If

            pInt_FunctionPoint = 13
            If Not IsNothing(dsUpdate) Then

                pInt_FunctionPoint = 14

                If dsUpdate.Tables.Count = 1 Then

                    pInt_FunctionPoint = 15
                    If dsUpdate.Tables(0).Rows.Count > 0 Then

                        pInt_FunctionPoint = 16
                        If m_bDebug Then
                            With pDB_Writer
                                .WriteLine("RenmeVo.exe Count : " & CStr(dsUpdate.Tables(0).Rows.Count))
                                .Flush()
                            End With
                        End If

                        pInt_FunctionPoint = 18
                        '****  make method .... Drop Tables and Create Table Storage for It
                        dataSetHead()

                        pInt_FunctionPoint = 19
                        ' vAuto 0 is passed, so the desktop suppression applies to this check.
                        ' bolNoUpd ends up True, which means launch, only when at least one
                        ' RenmeVo.exe row was queued.
                        If CheckForNewUpdater(dsUpdate, pInt_Count, g_sWinDrive, sPath, pStr_ES_Bin, pStr_Progression_Bin, pTypeLogon, m_bDeskTopNoPrompt, 0) = 0 Then
                            pInt_FunctionPoint = 20
                            If dsUpdate.Tables(0).Rows.Count > 0 And pInt_Count > 0 Then
                                pInt_FunctionPoint = 21
                                bolNoUpd = True
                            End If
                        End If
                    End If
                End If
            End If

            pInt_FunctionPoint = 30
            If bolNoUpd Then
                If m_bDebug Then
                    With pDB_Writer
                        .WriteLine("LaunchClientUpdater: " & g_sServer)
                        .Flush()
                    End With
                End If
                If Not LaunchBrinoVex(g_sServer, pStr_RtnError) = 0 Then
                    XtraMessageBox.Show(pStr_RtnError, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

            pInt_FunctionPoint = 31
            ' The main list leaves out RenmeVo.exe. Whatever text pStr_ExcludeType holds is
            ' appended to the condition unchanged.
            pStr_SQL = BuildSqlString(g_sMacVersion, " <> 'RenmeVo.exe' " & pStr_ExcludeType)
            If m_bDebug Then
                With pDB_Writer
                    .WriteLine("BuildSqlString: " & pStr_SQL)
                    .Flush()
                End With
            End If
            pInt_FunctionPoint = 32
            ' This connection differs from the earlier one: it uses the user's own credentials and
            ' the __DB_MSLLOCK database name, not the fixed account and g_sMSLLOCKDB.
            If SetSqlConnwDB(g_sServer, __DB_MSLLOCK, g_sUser, g_sPass, m_bWinAuth, pStr_Mac, pStr_RetVal) Then
                pInt_FunctionPoint = 33
                If m_bDebug Then
                    With pDB_Writer
                        .WriteLine("SetSqlConnwDB: " & CStr(0))
                        .Flush()
                    End With
                End If
                pInt_FunctionPoint = 34
                dsUpdate = GetDataSetwConn(pStr_SQL)
                pInt_FunctionPoint = 35
            Else
                XtraMessageBox.Show(pStr_RetVal, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                dsUpdate = Nothing
            End If
            If m_bDebug Then
                With pDB_Writer
                    .WriteLine("Connection String: " & pStr_Mac)
                    If IsNothing(dsUpdate) Then
                        .WriteLine("dsUpdate Data Set is nothing")
                    Else
                        .WriteLine("dsUpdate Data Set is Set")
                    End If
                    .Flush()
                End With
            End If


            pInt_FunctionPoint = 40
            ' When the first attempt yields no data set, frmConnect refreshes the credentials and
            ' the connection is closed and tried once more. A second failure ends the load without
            ' a progress report.
            If IsNothing(dsUpdate) Then
                Dim frmC As New frmConnect
                frmC.LoadConnection(g_sMacVersion, g_sServer, g_sUser, g_sPass)
                CloseSqlConn()
                If SetSqlConnwDB(g_sServer, __DB_MSLLOCK, g_sUser, g_sPass, m_bWinAuth, pStr_Mac, pStr_RetVal) Then
                    dsUpdate = GetDataSetwConn(pStr_SQL)
                Else
                    XtraMessageBox.Show(pStr_RetVal, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Function
                End If
                If m_bDebug Then
                    With pDB_Writer
                        .WriteLine("Connection String: " & pStr_Mac)
                        .Flush()
                    End With
                End If
            End If
            pInt_FunctionPoint = 50
            ' Rebuilding the tables here throws away the rows the RenmeVo.exe check added, so the
            ' grid lists only the main query's files.
            dataSetHead()
            pInt_FunctionPoint = 51
            If dsUpdate.Tables.Count = 0 Then
                XtraMessageBox.Show("Error finding table: wsProductUpdater", "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If
            pInt_FunctionPoint = 52
            pInt_Count = 0
            ' A non-zero result shows the step number with pStr_RetVal and exits the application.
            If FillDataSet(dsUpdate, pInt_Count, g_sWinDrive, sPath, pStr_ES_Bin, pStr_Progression_Bin, pTypeLogon, m_bDeskTopNoPrompt, pInt_Auto, pStr_RetVal) = 0 Then
                pInt_FunctionPoint = 60
                If m_bDebug Then
                    With pDB_Writer
                        .WriteLine("FillDataSet iCount: " & CStr(pInt_Count))
                        .Flush()
                    End With
                End If
                pInt_FunctionPoint = 61
            Else
                XtraMessageBox.Show("Load Error: " & CStr(pInt_FunctionPoint) & ": " & pStr_RetVal, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Application.Exit()
                Exit Function
            End If

            pInt_FunctionPoint = 70
            If m_bDebug Then
                pDB_Writer.Flush()
                ' Closing here and again in Finally is harmless, because a StreamWriter may be
                ' closed more than once.
                pDB_Writer.Close()
            End If

            ' Any value other than -1 makes the handler show dsCreateFiles.
            bwCheckFiles.ReportProgress(100)

        Catch ex As SqlClient.SqlException
            XtraMessageBox.Show("Load SQL Error: " & CStr(pInt_FunctionPoint) & ": " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch ex As Exception
            XtraMessageBox.Show("Load Error: " & CStr(pInt_FunctionPoint) & ": " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Application.Exit()
        Finally
            If m_bDebug Then pDB_Writer.Close()
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Acts only when vMacVersion is empty. With sVersionDontAsk "True", iVerNum 0 or 1 selects the
    ''' version. When both directories exist, or both paths are empty, frmMacolaVersion repeats
    ''' until it returns something, and "Can" gives 1. Otherwise the first existing directory wins,
    ''' "ES" first. If neither exists, the version stays empty and the function still returns 0.
    ''' </summary>
    Public Function GetMacVersion(ByVal vES As String, ByVal vProg As String, ByRef vTargetDir As String, ByRef vMacVersion As String) As Long
        If vMacVersion = "" Then
            If sVersionDontAsk = "True" Then
                If iVerNum = 0 Then
                    vTargetDir = vES
                    vMacVersion = "ES"
                ElseIf iVerNum = 1 Then
                    vTargetDir = vProg
                    vMacVersion = "Progression"
                End If
            Else
                If (Directory.Exists(vES) And Directory.Exists(vProg)) Or (vES = "" And vProg = "") Then
                    Do While vMacVersion = ""
                        Dim frm As New frmMacolaVersion
                        vMacVersion = frm.LoadVersions(iVerNum)

                        If vMacVersion = "ES" Then
                            vTargetDir = vES
                        ElseIf vMacVersion = "Progression" Then
                            vTargetDir = vProg
                        ElseIf vMacVersion = "Can" Then
                            Return 1
                        End If

                    Loop
                    ' The choice is saved through SetVerKey only after the dialog loop has ended
                    ' with a value other than "Can".
                    SetVerKey(iVerNum)
                Else
                    If Directory.Exists(vES) Then
                        vTargetDir = vES
                        vMacVersion = "ES"
                    ElseIf Directory.Exists(vProg) Then
                        vTargetDir = vProg
                        vMacVersion = "Progression"
                    End If
                End If
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Closes pCls_Conn if it is marked open, and returns the pBol_Conn flag from Finally. That
    ''' flag is False unless an exception other than SqlException hit while it was True.
    ''' </summary>
    Public Function CloseSqlConn() As Boolean
        Try
            If pBol_Conn Then
                If pCls_Conn.State = ConnectionState.Open Then
                    pCls_Conn.Close()
                End If
            End If
            pBol_Conn = False
        Catch ex As SqlClient.SqlException
            pBol_Conn = False
        Catch ex As Exception
        Finally
            CloseSqlConn = pBol_Conn
        End Try
    End Function

    Public Sub SetPauseImage(ByVal dsFiles As DataSet)
        Dim pRw As DataRow
        For Each pRw In dsFiles.Tables(0).Rows
            ' Column 0 is the "icon" column dataSetHead creates, so every listed row starts with
            ' the same paused image.
            pRw(0) = ImageList1.Images(2)
        Next
    End Sub

    Public Sub SetCount(ByVal vCount As Integer)

        pInt_Count = vCount

        btGetFiles.Enabled = True
        pStr_Line0 = "There"

        ' The text is built onto "There". 0 gives "There are no files to update" and disables Get
        ' Files, 1 gives "There is 1 file to update", and 7 gives "There are 7 files to update".
        Select Case pInt_Count
            Case 0
                pStr_Line0 += " are no files"
                btGetFiles.Enabled = False
            Case 1
                pStr_Line0 += " is 1 file"
            Case Else
                pStr_Line0 += " are " & pInt_Count.ToString & " files"
        End Select

        pStr_Line0 += " to update"
        LblCount.Text = pStr_Line0
    End Sub
#End Region

    ''' <summary>
    ''' Queries wsHistUpdater, qualified with the bracketed database name when one is given. For
    ''' example, "Db1" reads from [Db1].[dbo].wsHistUpdater, and an empty name reads the unqualified
    ''' table. With several matching rows, sVersion ends up with the FSize of the last one.
    ''' </summary>
    Private Shared Sub GetVersion(ByVal sDatabaseName As String, ByRef sVersion As String)
        Dim dsHist As DataSet
        Dim pStr_Type As String = "PES"
        Dim pStr_Desc As String = ""
        Dim pStr_Ver As String = ""
        Dim pStr_Size As String = ""
        Dim pSTr_File As String = ""
        Dim pStr_SQL As String = String.Empty
        Dim pRows As DataRow = Nothing

        Try
            dsHist = Nothing

            If Not String.IsNullOrEmpty(sDatabaseName) Then
                sDatabaseName = "[" & sDatabaseName & "]."
            End If

            pStr_SQL = "SELECt Contract,FName,FSize,FStatus,FDate,FDesc,FVersion,FDone from " & sDatabaseName & "[dbo].wsHistUpdater "
            pStr_SQL += "WHERe  FDate = 'Update' AND Contract LIKE 'PES' "

            dsHist = GetDataSetwConn(pStr_SQL)
            If dsHist.Tables.Count > 0 Then
                If dsHist.Tables(0).Rows.Count > 0 Then
                    For Each pRows In dsHist.Tables(0).Rows
                        pStr_Type = pRows("Contract")
                        sVersion = pRows("FSize").ToString
                        pSTr_File = pRows("FName").ToString
                        pStr_Desc = pRows("FDesc").ToString
                        pStr_Ver = pRows("FVersion").ToString
                    Next
                End If
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub ShowVersion()

        Dim pStr_Version As String = String.Empty
        Dim pVI As FileVersionInfo = Nothing

        Dim pStr_Ok As String = String.Empty
        Dim pStr_FileVer As String()

        Try
            pStr_FileVer = Nothing

            ' The paths are built from CurrentDirectory, not StartupPath, so the result depends on
            ' the folder the process was started in. The v4.1 library is checked before v3.0.
            If File.Exists(Environment.CurrentDirectory & "\..\bin\Fenbenex.AllSystem.v4.1.dll") Then
                pVI = FileVersionInfo.GetVersionInfo(Environment.CurrentDirectory & "\..\bin\Fenbenex.AllSystem.v4.1.dll")
                pStr_Ok = pVI.FileVersion
                pStr_FileVer = pStr_Ok.Split("."c)
                pStr_Ok = pStr_FileVer.GetValue(pStr_FileVer.Length - 1)
            ElseIf File.Exists(Environment.CurrentDirectory & "\..\bin\Fenbenex.AllSystem.v3.0.dll") Then
                pVI = FileVersionInfo.GetVersionInfo(Environment.CurrentDirectory & "\..\bin\Fenbenex.AllSystem.v3.0.dll")
                pStr_Ok = pVI.FileVersion
                pStr_FileVer = pStr_Ok.Split("."c)
                pStr_Ok = pStr_FileVer.GetValue(pStr_FileVer.Length - 1)
            Else
                pStr_Ok = "Not available until install is complete"
            End If
            GetVersion(__DB_MSLLOCK, pStr_Version)

            XtraMessageBox.Show("Client Updater version: [" & Me.ProductVersion & "]" & vbCrLf & "Client batch version: " & pStr_Ok & vbCrLf & "Server batch version: " & pStr_Version, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ExitWithWarning()

        Try
            If Not m_bUpdating Then
                Me.Close()
            Else
                If XtraMessageBox.Show("Are you sure you want to cancel the update?" & vbCrLf & vbCrLf & "All files that have been updated will remain updated." & vbCrLf & vbCrLf & "Cancelling the update could potentially cause some programs to not operate correctly.", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Exit Sub
                Else
                    Me.Close()
                End If
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the About screen's result, or -1 when any step throws. A non-zero result makes
    ''' mnuHelpAbout fall back to ShowVersion. Finally closes and disposes whatever objects were
    ''' created.
    ''' </summary>
    Private Function ShowVersionViaAllSystem() As Integer

        Dim iReturn As Integer = 0

        Dim ConnectionInfo As Fenbenex.AllSystem.ConnectionInfo = Nothing
        Dim pObjDesktop As Fenbenex.AllSystem.DesktopConnection = Nothing
        Dim pStr_Error As String = String.Empty
        iReturn = -1
        Try
            pObjDesktop = New Fenbenex.AllSystem.DesktopConnection()
            iReturn = pObjDesktop.Initialize("-V" & g_sMacVersion & " -R" & g_sServer & " -Uwisysuser -D" & g_sMSLLOCKDB, pStr_Error)
            ConnectionInfo = New Fenbenex.AllSystem.ConnectionInfo
            ConnectionInfo.Parameters(g_sServer, g_sMSLLOCKDB, _LOCKSDB_USER, _LOCKSDB_PASS, "macmss")
            iReturn = pObjDesktop.ShowAboutScreen("FenbeNex Client Updater", Application.ExecutablePath, ConnectionInfo, pStr_Error)
        Catch ex As Exception
            iReturn = -1
        Finally
            If Not IsNothing(ConnectionInfo) Then
                ConnectionInfo.CloseFenbenexConnection(0, pStr_Error)
                ConnectionInfo.Dispose()
            End If
            If Not IsNothing(pObjDesktop) Then
                pObjDesktop.Dispose()
            End If
            ConnectionInfo = Nothing
            pObjDesktop = Nothing
        End Try

        Return iReturn

    End Function

    ''' <summary>
    ''' Returns the last part of the library's FileVersion as an integer, or -1 when neither file
    ''' exists. If parsing throws, a message is shown and the initial 0 is returned.
    ''' </summary>
    Private Function GetAllSystemVersion() As Integer
        Dim pStr_Ok As String = String.Empty
        Dim iVersion As String = String.Empty
        Dim pVI As FileVersionInfo = Nothing
        Dim pStr_FileVer() As String = Nothing
        Dim iReturn As Integer = 0
        Try
            If File.Exists(Environment.CurrentDirectory & "\..\bin\Fenbenex.AllSystem.v4.1.dll") Then
                pVI = FileVersionInfo.GetVersionInfo(Environment.CurrentDirectory & "\..\bin\Fenbenex.AllSystem.v4.1.dll")
                pStr_Ok = pVI.FileVersion
                pStr_FileVer = pStr_Ok.Split("."c)
                pStr_Ok = pStr_FileVer.GetValue(pStr_FileVer.Length - 1)
                iReturn = CInt(pStr_Ok)
            ElseIf File.Exists(Environment.CurrentDirectory & "\..\bin\Fenbenex.AllSystem.v3.0.dll") Then
                pVI = FileVersionInfo.GetVersionInfo(Environment.CurrentDirectory & "\..\bin\Fenbenex.AllSystem.v3.0.dll")
                pStr_Ok = pVI.FileVersion
                pStr_FileVer = pStr_Ok.Split("."c)
                pStr_Ok = pStr_FileVer.GetValue(pStr_FileVer.Length - 1)
                iReturn = CInt(pStr_Ok)
            Else
                iReturn = -1
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return iReturn
    End Function

    Private Sub MinimumRequiredVersion()
        Dim pStr_Error As String = String.Empty
        Try

            ' The two menu items become visible only when the number GetAllSystemVersion returns
            ' reaches the threshold. At -1 or 0 they keep their designer setting.
            If GetAllSystemVersion() >= 561 Then
                mnuSetDebugFlags.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                mnuSyncSilentSettings.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            End If

        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Form Event Handlers"

#Region "Form specific Event handlers"
    'These are general overalll form handelers (load, close and shown)
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            pnUpdate.Visible = True
            MinimumRequiredVersion()
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Backgroundworker related functionality (DoWork & ReportProgress handelers)"

    Private Sub bwUpdate_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwUpdate.DoWork
        Try
            ' Passes the flags LoadFiles read from the registry. vAuto keeps its default of 0, so
            ' the desktop rule applies.
            UpdateClient(m_bValidateGac, m_bDeskTopNoPrompt)
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub bwUpdate_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bwUpdate.ProgressChanged
        'Report progress is call back from bwUpdate.DoWork. 
        Try
            ReportProgressChangedNormal(e)
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#End Region

#Region "Help Menu Events"

    Private Sub mnuHelpAbout_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuHelpAbout.ItemClick

        Dim iReturn As Integer = 0

        Try
            iReturn = ShowVersionViaAllSystem()
            If iReturn <> 0 Then
                ShowVersion()
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

    Private Sub btClose_Click(sender As System.Object, e As System.EventArgs) Handles btClose.Click
        Try
            ExitWithWarning()
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' In auto mode, closing relaunches the calling program without waiting for it.
    ''' </summary>
    Private Sub frmMain_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If sCallingEXE <> "" And UpdaterMode = UpdateMode.Auto Then
            Shell(sCallingEXE, AppWinStyle.NormalFocus, False)
        End If
    End Sub

    Private Sub frmMain_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        Try
            ' The check starts only after the form is on screen, so its progress reports have a
            ' visible window to update.
            bwCheckFiles.RunWorkerAsync()
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Background workers (do work and progress changed) "

    Private Sub bwCheckFiles_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwCheckFiles.DoWork
        Try
            LoadFiles()
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' -1 closes the form. Any other code shows the file list or, when there is none, offers the
    ''' runtimes instead. In auto mode UpdateClick is called afterwards whether or not files were
    ''' found.
    ''' </summary>
    Private Sub bwCheckFiles_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bwCheckFiles.ProgressChanged
        Dim bInstallRuntimes As Boolean = False
        Try
            pnUpdate.Visible = False

            If e.ProgressPercentage = -1 Then
                bwCheckFiles.CancelAsync()
                Me.Close()
                Exit Sub
            End If

            If dsCreateFiles.Tables(0).Rows.Count > 0 Then
                btGetFiles.Enabled = True
                btClose.Enabled = True
                btClose.Text = "Cancel"

                ' The bar's range is the number of files to write.
                pbUpdate.Properties.Maximum = dsCreateFiles.Tables(0).Rows.Count
                pbUpdate.Properties.Minimum = 0
                pbUpdate.EditValue = 0

                SetPauseImage(dsCreateFiles)
                gcFiles.DataSource = dsCreateFiles.Tables(0)
                SetCount(dsCreateFiles.Tables(0).Rows.Count)
            Else
                btGetFiles.Enabled = False
                btClose.Enabled = True
                btClose.Text = "Close"
                gcFiles.DataSource = Nothing
                SetCount(0)

                If dsRuntimes.Tables(0).Rows.Count > 0 Then
                    bInstallRuntimes = XtraMessageBox.Show("There are no files to update." & vbCrLf & vbCrLf & "There are runtime files that need to be updated. Would you like to install the runtimes?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                    If bInstallRuntimes Then
                        Dim frm As New frmLaunchRuntimes
                        frm.dsEXE = dsRuntimes
                        frm.ShowDialog()
                    End If
                End If
            End If

            bwCheckFiles.CancelAsync()

            If UpdaterMode = UpdateMode.Auto Then
                UpdateClick()
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Option menu events"

    Private Sub btGetFiles_Click(sender As System.Object, e As System.EventArgs) Handles btGetFiles.Click
        Try
            UpdateClick()
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuUpdateIncremental_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuUpdateIncremental.ItemClick
        Try
            btGetFiles_Click(sender, e)
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuUpdateAll_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuUpdateAll.ItemClick
        Try
            ' Only a Yes answer clears the history and rechecks, through PurgeFiles.
            If XtraMessageBox.Show("NOTICE: This operation is irreversible and will cause you to loose your update history on this machine." & vbCrLf & "Do you want to proceed?", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                PurgeFiles()
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuToolsOptionsViewserver_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuToolsOptionsViewserver.ItemClick
        Try
            XtraMessageBox.Show("Client connected to server: " & vbCrLf & g_sServer, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuToolsOptionsViewmacolaproduct_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuToolsOptionsViewmacolaproduct.ItemClick
        Try
            XtraMessageBox.Show("Client using macola product: " & vbCrLf & g_sMacVersion, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuFileExit_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuFileExit.ItemClick
        Try
            ExitWithWarning()
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub mnuSetDebugFlags_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuSetDebugFlags.ItemClick
        Dim frmDebug As frmDebug = Nothing

        Try
            frmDebug = New frmDebug
            frmDebug.ShowDialog()
        Catch ex As Exception
            XtraMessageBox.Show("Error: " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Sync Silent settings"
    ''' <summary>
    ''' Writes g_sServer into the first value node under the service's settings. The config path is
    ''' relative to the current directory. With XmlResolver set to Nothing, Load fetches no external
    ''' resources. The success message is shown even when no value node was found, and pErrStr gives
    ''' the step reached in error messages.
    ''' </summary>
    Private Sub mnuSyncSilentSettings_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuSyncSilentSettings.ItemClick
        Dim pErrStr As String = String.Empty
        Dim xAppConfig As String = "..\FenbeNex Client Service\FenbenexClientService.exe.config"

        Try
            pErrStr = "1"

            If File.Exists(xAppConfig) Then
                pErrStr = "2"
                pErrStr = "3"
                Dim xAppConfigXmlDoc As XmlDocument = New XmlDocument()
                xAppConfigXmlDoc.XmlResolver = Nothing
                xAppConfigXmlDoc.Load(xAppConfig)

                Dim oNode As XmlNode = xAppConfigXmlDoc.SelectSingleNode("/configuration/applicationSettings/FenbenexClientService.My.MySettings/setting/value")

                If Not (oNode Is Nothing) Then
                    oNode.InnerText = g_sServer
                    xAppConfigXmlDoc.Save(xAppConfig)

                End If

                pErrStr = "4"
                XtraMessageBox.Show("Silent mode settings have been sucessfully updated.", "FenbeNex Client Updater Service", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                XtraMessageBox.Show("Nothing to be done since Fenbenex Client Updater Service is not installed.", "FenbeNex Client Updater Service", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error(" & pErrStr & "): " & ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#End Region

#End Region

End Class
