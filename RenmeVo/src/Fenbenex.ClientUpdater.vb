' Runs as a Windows form that lists files recorded in a SQL Server database and drives their
' update on this workstation. On load it reads command-line switches, detects the installed ES and
' Progression setups, and settles a version and server. It first checks for rows for RenmeVo.exe
' itself; if any count, it starts BrinoVex.exe with a connection string and ends. Otherwise it
' queries the remaining files for the chosen version, has Cls_SQLControl fill and count them,
' lists them in lvFiles and shows the count. Clicking Get Files hands the work to
' Cls_SQLControl.UpdateClient, whose ProcessingFile events update the Process and Status columns
' and the progress bar, while two options are read from and saved to the registry key made by
' Cls_Update.
Imports FenbeNex
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32
Public Class frmClientUpdater
    ''' <summary>
    ''' Database name passed to every SetSqlConnwDB call here and placed in the connection string
    ''' given to BrinoVex.exe.
    ''' </summary>
    Private Const CLOCKSDB As String = "MSLLOCKDB"
    Private Const CMASTERDB As String = "Master"
    Private bUpdate As Boolean = False
    Private StargetDir As String
    Private sESServer As String = ""
    Private sESDrive As String = ""
    Private sESPath As String = ""
    Private sProgServer As String = ""
    Private sProgDrive As String = ""
    Private sProgPath As String = ""
    ''' <summary>
    ''' Install path of the chosen version, copied from sESPath or sProgPath, and the main path
    ''' FillDataSet receives.
    ''' </summary>
    Private sPath As String = ""
    ''' <summary>
    ''' Windows drive root from Cls_Update.GetWinDrive, used as a prefix that relative names such as
    ''' wsdebug.txt and Program Files paths are appended to directly.
    ''' </summary>
    Private pStr_WinDrive As String = ""
    ''' <summary>
    ''' Chosen version: "ES", "Progression", the value picked in frmVersions, or empty when none
    ''' could be settled.
    ''' </summary>
    Private sMacVersion As String = ""
    Private pBol_DeskTopNoPrompt As Boolean = False
    Private pBol_ValidateGac As Boolean = True
    ''' <summary>
    ''' Connection settings start empty and are filled either from the detected install or through
    ''' frmConnect.
    ''' </summary>
    Private pStr_Server As String = ""
    Private pStr_DB As String = ""
    Private pStr_User As String = ""
    Private pStr_Pass As String = ""
    ''' <summary>
    ''' Set to True again in Load before any connection, so every SetSqlConnwDB call in this form
    ''' asks for Windows authentication.
    ''' </summary>
    Private pBol_WinAuth As Boolean = True
    ''' <summary>
    ''' File total set by SetCount and shown as the m in the Processing n of m status text.
    ''' </summary>
    Private pInt_Count As Integer = 0
    ''' <summary>
    ''' Starting text of the count label; SetCount appends to it.
    ''' </summary>
    Private pStr_Line0 As String = "There "
    Private pCls_Update As Cls_Update
    Private ThreadLocal As System.Threading.Thread
    Private WithEvents pCls_Sql As Cls_SQLControl
    Private Reg As RegistryKey
    ''' <summary>
    ''' Run mode from the command line: 0 interactive (also with DEBUG), 1 for ES and 2 for
    ''' Progression (the modes the usage text calls no UI), -1 for ALL, 3 to show usage and stop.
    ''' </summary>
    Private pInt_Auto As Integer = 0
    Private pBol_Debug As Boolean = False
    ''' <summary>
    ''' Lets ProcessingFile mark the first row as Updating only once; nothing in this form sets it
    ''' back to True.
    ''' </summary>
    Private pBol_FirstOne As Boolean = True
    ''' <summary>
    ''' Debug log, created only when DEBUG is passed; Cls_Update gets the same writer through
    ''' SetDebug.
    ''' </summary>
    Private pDB_Writer As StreamWriter

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmClientUpdater_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' iStep records how far loading got; both Catch blocks put it in the error message to
        ' locate the failing stage.
        Dim iStep As Integer = 0
        Dim dsUpdate As New DataSet()
        Dim iCount As Integer = 0
        Dim bAutoUpdate As Boolean = False
        Dim sUser As String = Environment.UserName
        Dim sSqlString As String
        Dim sErr As String = ""
        Dim bEnterprise As Boolean
        Dim bProgression As Boolean

        Try
            Dim strArgs() As String
            Dim i As Integer
            Dim ConnectionString As String = ""

            ' Index 0 is the program path, so the scan starts at 1; matching ignores case and the
            ' first recognised switch wins, e.g. arguments P ALL give mode 2.
            strArgs = Environment.GetCommandLineArgs

            pInt_Auto = 0
            If UBound(strArgs) > 0 Then
                For i = 1 To UBound(strArgs)

                    If strArgs(i).ToUpper = "E" Then
                        pInt_Auto = 1
                        Exit For
                    End If

                    If strArgs(i).ToUpper = "P" Then
                        pInt_Auto = 2
                        Exit For
                    End If
                    If strArgs(i).ToUpper = "ALL" Then
                        pInt_Auto = -1
                        Exit For
                    End If
                    If strArgs(i).ToUpper = "DEBUG" Then
                        pInt_Auto = 0
                        pBol_Debug = True
                        Exit For
                    End If
                    If strArgs(i).ToUpper = "?" Then
                        pInt_Auto = 3
                        Exit For
                    End If
                Next

            End If

            ' Mode 3 shows the usage text and End stops the process before any form or database
            ' work.
            If pInt_Auto = 3 Then
                MsgBox("Usage: RenmeVo" & vbCrLf & "E (for ES with no UI)" & vbCrLf & "P (for Progression with no UI)" & vbCrLf & "ALL to forces update all regardless of date", MsgBoxStyle.Information)
                End
            End If
            Visible = False
            iStep = 1
            ' Fixes the thread culture to en-US so dates and numbers handled afterwards follow one
            ' format whatever the machine's settings.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            pCls_Update = New Cls_Update
            pCls_Sql = New Cls_SQLControl
            pStr_WinDrive = pCls_Update.GetWinDrive
            iStep = 2
            ' In debug mode an old wsdebug.txt at the drive root is replaced by a fresh log.
            If pBol_Debug Then

                If File.Exists(pStr_WinDrive & "wsdebug.txt") Then
                    File.Delete(pStr_WinDrive & "wsdebug.txt")
                End If
                pDB_Writer = File.CreateText(pStr_WinDrive & "wsdebug.txt")
                pCls_Update.SetDebug(pDB_Writer)
            End If
            iStep = 3
            ' Each call returns whether that install was found and fills its server, path and
            ' drive through the variables passed in.
            bEnterprise = pCls_Update.GetESInfo(sESServer, sESPath, sESDrive)
            iStep = 4
            bProgression = pCls_Update.GetProgressionInfo(sProgServer, sProgPath, sProgDrive)

            iStep = 5
            If pBol_Debug Then
                With Me.pDB_Writer
                    If bEnterprise Then
                        .WriteLine("ES   Sevr  : " & sESServer)
                        .WriteLine("ES   Path  : " & sESPath)
                        .WriteLine("ES   Drive : " & sESDrive)
                    End If
                    If bProgression Then
                        .WriteLine("Prog Sevr  : " & sProgServer)
                        .WriteLine("Prog Path  : " & sProgPath)
                        .WriteLine("Prog Drive : " & sProgDrive)
                        .WriteLine("Prog Config: " & sProgPath & "\Macsql.cfg")
                    End If
                    .Flush()
                End With
            End If
            ' Reg is needed right away: the version choice below reads and stores ClientUpdaterVer
            ' in it.
            Reg = pCls_Update.CreateFenbenexReg()

            iStep = 6
            Dim sVersion As String

            ' With both installs, interactive and ALL modes ask frmVersions, preselecting the
            ' saved ClientUpdaterVer (ES if absent) and saving the new pick; modes 1 and 2 force
            ' ES or Progression. With one install that one is used; with none, sMacVersion stays
            ' empty.
            sVersion = "ES"
            If bEnterprise And bProgression Then
                Select Case pInt_Auto
                    Case -1, 0
                        sVersion = Reg.GetValue("ClientUpdaterVer")
                        If IsNothing(sVersion) Then sVersion = "ES"
                        Dim dlgVersions As New frmVersions
                        sMacVersion = dlgVersions.LoadVersions(sVersion)
                        If IsNothing(sMacVersion) Then
                            sMacVersion = ""
                        Else
                            Reg.SetValue("ClientUpdaterVer", sMacVersion)
                        End If
                    Case 1
                        sMacVersion = "ES"
                    Case 2
                        sMacVersion = "Progression"
                End Select
            ElseIf bEnterprise Then
                sMacVersion = "ES"
            ElseIf bProgression Then
                sMacVersion = "Progression"
            End If

            iStep = 7
            ' No version settled: the version defaults from modes 1 and 2, frmConnect is asked for
            ' server and credentials, and the path falls back to the standard folder for that
            ' version under Program Files on the Windows drive.
            If sMacVersion.Trim.Length = 0 Then
                If pStr_Server = "" Or pStr_User = "" Or pStr_Pass = "" Then
                    Select Case pInt_Auto
                        Case 1
                            sMacVersion = "ES"
                        Case 2
                            sMacVersion = "Progression"
                    End Select
                    Dim dlgConnect As New frmConnect
                    dlgConnect.LoadConnection(sMacVersion, pStr_Server, pStr_User, pStr_Pass)
                    ' An empty server after the dialog is taken as a cancel and the form closes
                    ' without querying.
                    If pStr_Server = "" Then

                        Close()
                        Exit Sub
                    End If
                    If sMacVersion = "ES" Then
                        sESPath = pStr_WinDrive & "Program Files\Exact Software"
                        sPath = sESPath
                    Else
                        sProgPath = pStr_WinDrive & "Program Files\Common Files\Macola Shared"
                        sPath = sProgPath
                    End If
                End If
            Else

                ' With a detected install its server and path are used and the credentials stay
                ' empty.
                If sMacVersion = "ES" Then
                    pStr_Server = sESServer
                    sPath = sESPath
                ElseIf sMacVersion = "Progression" Then
                    pStr_Server = sProgServer
                    sPath = sProgPath
                End If
            End If

            iStep = 10
            If pBol_Debug Then
                With Me.pDB_Writer
                    .WriteLine("Version : " & sMacVersion)
                    .Flush()
                End With
            End If

            ' The two options are mirrored in the checkboxes; a missing registry value converts to
            ' False, and they are written back only by the button handlers and the
            ' SetDeskTopNoPrompt event.
            If Not IsNothing(Reg) Then
                pBol_DeskTopNoPrompt = Reg.GetValue("DeskTopNoPrompt")
                chkDontPrompt.Checked = pBol_DeskTopNoPrompt
                pBol_ValidateGac = Reg.GetValue("UpdValidateGac")
                chkValidateGac.Checked = pBol_ValidateGac
            End If

            pBol_WinAuth = True

            iStep = 11
            ' First pass: only rows for RenmeVo.exe, with no version filter, to see whether the
            ' program itself has an update before anything else is listed.
            sSqlString = pCls_Sql.BuildSqlString("", "= 'RenmeVo.exe'")

            If pCls_Sql.SetSqlConnwDB(pStr_Server, CLOCKSDB, pStr_User, pStr_Pass, pBol_WinAuth, ConnectionString) Then
                iStep = 12
                dsUpdate = pCls_Sql.GetDataSetwConn(sSqlString)
            Else
                dsUpdate = Nothing
            End If
            iStep = 13
            If Not IsNothing(dsUpdate) Then
                iStep = 14
                If dsUpdate.Tables.Count = 1 Then
                    iStep = 15
                    If dsUpdate.Tables(0).Rows.Count > 0 Then
                        iStep = 16
                        If pBol_Debug Then
                            With Me.pDB_Writer
                                .WriteLine("RenmeVo.exe Count : " & dsUpdate.Tables(0).Rows.Count)
                                .Flush()
                            End With
                        End If
                        iStep = 18
                        pCls_Sql.dataSetHead()
                        iStep = 19
                        ' Mode 0 is passed here whatever the command line; a zero return with at
                        ' least one counted file triggers the handoff below.
                        If pCls_Sql.FillDataSet(dsUpdate, iCount, Reg, pStr_WinDrive, sPath, sESPath, sProgPath, sUser, pBol_DeskTopNoPrompt, 0) = 0 Then
                            iStep = 20
                            If dsUpdate.Tables(0).Rows.Count > 0 And iCount > 0 Then
                                iStep = 21

                                bAutoUpdate = True

                            End If
                        End If
                    End If

                End If
            End If
            iStep = 30
            If bAutoUpdate Then

                ' The debug log is closed first because End stops the process right after the
                ' launch; a launch failure is reported, but the process still ends.
                If pBol_Debug Then
                    With Me.pDB_Writer
                        .WriteLine("LaunchClientUpdater: " & pStr_Server)
                        .Flush()
                        .Close()
                    End With
                End If

                If LaunchClientUpdater(pStr_Server, sErr) <> 0 Then
                    MsgBox(sErr, MsgBoxStyle.Information)
                End If
                End

            End If

            iStep = 31
            ' Second pass: files for the chosen version other than RenmeVo.exe.
            sSqlString = pCls_Sql.BuildSqlString(sMacVersion, "<> 'RenmeVo.exe'")
            If pBol_Debug Then

                With Me.pDB_Writer
                    .WriteLine("BuildSqlString: " & sSqlString)
                    .Flush()
                End With
            End If
            iStep = 32
            If pCls_Sql.SetSqlConnwDB(pStr_Server, CLOCKSDB, pStr_User, pStr_Pass, pBol_WinAuth, ConnectionString) Then
                iStep = 33
                If pBol_Debug Then

                    With Me.pDB_Writer
                        .WriteLine("SetSqlConnwDB: " & 0)
                        .Flush()
                    End With
                End If
                iStep = 34
                dsUpdate = pCls_Sql.GetDataSetwConn(sSqlString)
                iStep = 35
            Else
                dsUpdate = Nothing
            End If
            If pBol_Debug Then

                With Me.pDB_Writer
                    .WriteLine("Connection String: " & ConnectionString)
                    If IsNothing(dsUpdate) Then
                        .WriteLine("dsUpdate Data Set is nothing")
                    Else
                        .WriteLine("dsUpdate Data Set is Set")
                    End If
                    .Flush()
                End With
            End If


            iStep = 40
            ' If the query could not run, the user is asked once more for connection details and
            ' the query is retried on a fresh connection; a second failure leaves dsUpdate as
            ' Nothing.
            If IsNothing(dsUpdate) Then
                Dim DlgConnect As New frmConnect
                DlgConnect.LoadConnection(sMacVersion, pStr_Server, pStr_User, pStr_Pass)
                pCls_Sql.CloseSqlConn()
                If pCls_Sql.SetSqlConnwDB(pStr_Server, CLOCKSDB, pStr_User, pStr_Pass, pBol_WinAuth, ConnectionString) Then
                    dsUpdate = pCls_Sql.GetDataSetwConn(sSqlString)
                End If
                If pBol_Debug Then

                    With Me.pDB_Writer
                        .WriteLine("Connection String: " & ConnectionString)
                        .Flush()
                    End With
                End If

            End If
            iStep = 50
            pCls_Sql.dataSetHead()
            iStep = 51
            ' When no data set or no result table comes back, loading stops before the list, the
            ' count or the form are set up.
            If IsNothing(dsUpdate) OrElse dsUpdate.Tables.Count = 0 Then
                MsgBox("Error finding table:wsProductUpdater", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            iStep = 52
            ' Zeroed before the second fill so the count from the first pass is not carried into
            ' it.
            iCount = 0
            ' Unlike the first pass, the actual run mode reaches FillDataSet here.
            If pCls_Sql.FillDataSet(dsUpdate, iCount, Reg, pStr_WinDrive, sPath, sESPath, sProgPath, sUser, pBol_DeskTopNoPrompt, pInt_Auto) = 0 Then
                iStep = 60

                If pBol_Debug Then

                    With Me.pDB_Writer
                        .WriteLine("FillDataSet iCount: " & iCount)
                        .Flush()
                    End With

                End If
                iStep = 61
                ' The bar's range is the file count because ProcessingFile adds one per event;
                ' columns are built before rows are added.
                If iCount > 0 Then
                    pbUpdate.Maximum = iCount
                    pbUpdate.Minimum = 0
                    pbUpdate.Value = 0
                    iStep = 62
                    FilllvFiles()
                    iStep = 63
                    ' The list is filled from pCls_Sql.GetDataSet rather than from dsUpdate
                    ' directly.
                    Me.AddRowToList(pCls_Sql.GetDataSet)
                    iStep = 64
                End If
            End If

            Dim bSomethingToDo As Boolean = False

            ' Set True unconditionally, so the form is shown whenever loading reaches this point,
            ' including with zero files.
            bSomethingToDo = True

            iStep = 70
            If bSomethingToDo Then
                SetCount(iCount)
                iStep = 71
                Me.Show()
                Me.BringToFront()
                Me.Visible = True
                Me.Refresh()
            End If
            If pBol_Debug Then
                pDB_Writer.Flush()
                pDB_Writer.Close()
            End If
        Catch sql As SqlClient.SqlException
            ' SQL errors only report the step; other errors also exit the application. The Finally
            ' closes the debug log if one was created.
            MsgBox("Load Sq Error: " & iStep & "::" & sql.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Updater")
        Catch exp As Exception
            MsgBox("Load Error: " & iStep & "::" & exp.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Updater")

            Application.Exit()
        Finally
            If Not IsNothing(pDB_Writer) Then pDB_Writer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Resets lvFiles to seven columns in a fixed order; ProcessingFile relies on Process being
    ''' index 5 and Status index 6. The list stays hidden until AddRowToList finishes.
    ''' </summary>
    Private Sub FilllvFiles()
        Try

            With Me.lvFiles
                .Visible = False
                With .Columns
                    .Clear()
                    .Add("File", 220, HorizontalAlignment.Left)
                    .Add("Date", 80, HorizontalAlignment.Left)
                    .Add("Register", 60, HorizontalAlignment.Left)
                    .Add("Type", 140, HorizontalAlignment.Left)
                    .Add("Contract", 120, HorizontalAlignment.Left)
                    .Add("Process", 80, HorizontalAlignment.Left)
                    .Add("Status", 100, HorizontalAlignment.Left)
                End With
                .Items.Clear()
            End With
        Catch exp As Exception
            MsgBox("Error in FillvFiles" & exp.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one list row per data set row, in FilllvFiles column order: item code, date part of
    ''' fileversion, register, type label, contract, then empty Process and Status cells for
    ''' ProcessingFile to fill.
    ''' </summary>
    Public Sub AddRowToList(ByRef vdsUpdate As DataSet)
        Dim sFileType As String = "WorkStation"
        Dim lvItem As ListViewItem
        Dim drUpdate As DataRow
        Dim adt_tmpDate As DateTime
        Try

            For Each drUpdate In vdsUpdate.Tables(0).Rows
                lvItem = New ListViewItem(drUpdate.Item("itemcode").ToString)
                ' fileversion must convert to DateTime; a row that fails ends the loop in the
                ' Catch, leaving earlier rows in place and the list hidden.
                adt_tmpDate = drUpdate.Item("fileversion")

                lvItem.SubItems.Add(adt_tmpDate.Date)
                lvItem.SubItems.Add(drUpdate.Item("register"))

                ' S and M are compared case-sensitively, W and 6 after ToUpper; any other code is
                ' shown unchanged.
                If drUpdate.Item("filetype").ToString = "S" Then
                    sFileType = "Desktop ShortCut"
                Else
                    If drUpdate.Item("filetype").ToString = "M" Then
                        sFileType = "Program Menu"
                    Else
                        If drUpdate.Item("filetype").ToString.ToUpper = "W" Then
                            sFileType = "WorkStation Component"
                        Else
                            If drUpdate.Item("filetype").ToString.ToUpper = "6" Then
                                sFileType = "Install Component"
                            Else
                                sFileType = drUpdate.Item("filetype").ToString

                            End If

                        End If
                    End If
                End If
                lvItem.SubItems.Add(sFileType)


                lvItem.SubItems.Add(drUpdate.Item("Contract"))
                lvItem.SubItems.Add("")
                lvItem.SubItems.Add("")
                Me.lvFiles.Items.Add(lvItem)

            Next
            Me.lvFiles.Visible = True
        Catch exp As Exception
            Debug.Print("Error in AddRowToList " & exp.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Starts BrinoVex.exe from its fixed folder on the Windows drive, passing a
    ''' Windows-authentication, unpooled connection string for CLOCKSDB on sServer as its argument.
    ''' Returns -1 with sRtnErrMsg set when the file is missing or the start throws; otherwise it
    ''' reaches the end with no Return and gives the Integer default 0, which the caller takes as
    ''' success.
    ''' </summary>
    Private Function LaunchClientUpdater(ByVal sServer As String, ByRef sRtnErrMsg As String) As Integer
        Dim sConnectionString As String = ""
        Dim sExePath As String = pStr_WinDrive & "Program Files\FenbeNex\Client Updater\BrinoVex.exe"
        Try

            sConnectionString = "data source=" & sServer & ";initial catalog=" & CLOCKSDB & ";integrated security=SSPI;POOLING=FALSE"
            If System.IO.File.Exists(sExePath) = False Then
                sRtnErrMsg = "LaunchClientUpdater:" & sExePath & " :Not found" & vbCrLf & "You may have to run fenbenex product updater to get this file into the database"
                Return -1
            End If
            System.Diagnostics.Process.Start(sExePath, sConnectionString)

        Catch exp As Exception
            sRtnErrMsg = "LaunchClientUpdateRenew:" & sExePath & ":" & exp.Message
            Return -1
        End Try
    End Function


    Private Sub frmClientUpdater_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        If bUpdate = False Then
        End If

    End Sub
    ''' <summary>
    ''' Runs the update through Cls_SQLControl with the current options. Success is announced only
    ''' in modes 0 and -1; in modes 1 and 2 the form closes whatever the result.
    ''' </summary>
    Public Function UpdateClient() As Integer

        If pCls_Sql.UpdateClient(pCls_Update, pBol_ValidateGac, pBol_DeskTopNoPrompt, pInt_Auto) = 0 Then
            If pInt_Auto < 1 Then
                LblStatus.Text = "Update Complete"
                MsgBox("Successfully updated the workstation", MsgBoxStyle.Information, "FenbeNex Client Updater")
            End If
        End If

        If pInt_Auto > 0 Then Close()

    End Function

    ''' <summary>
    ''' Stores the option in the field and registry only when a key exists and the value differs
    ''' from the field; errors are ignored.
    ''' </summary>
    Private Sub SetDeskTopNoPrompt(ByVal vChecked As Boolean, ByRef vReg As RegistryKey)
        Try
            If Not IsNothing(vReg) Then
                If pBol_DeskTopNoPrompt <> vChecked Then
                    pBol_DeskTopNoPrompt = vChecked
                    vReg.SetValue("DeskTopNoPrompt", pBol_DeskTopNoPrompt)

                End If
            End If

        Catch exp As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as SetDeskTopNoPrompt, for UpdValidateGac.
    ''' </summary>
    Private Sub SetValidateGac(ByVal vChecked As Boolean, ByRef vReg As RegistryKey)
        Try
            If Not IsNothing(vReg) Then
                If pBol_ValidateGac <> vChecked Then
                    pBol_ValidateGac = vChecked
                    vReg.SetValue("UpdValidateGac", pBol_ValidateGac)

                End If
            End If

        Catch exp As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Progress event from Cls_SQLControl, where vItemNum is the zero-based list row just handled.
    ''' Its Status cell gets vStatus, the next row is marked Updating and scrolled into view, and
    ''' the label shows a one-based position, e.g. item 0 with 5 files shows Processing 1 of 5.
    ''' Errors are swallowed.
    ''' </summary>
    Private Sub pCls_Sql_ProcessingFile(ByVal vFile As String, ByVal vItemNum As Integer, ByVal vStatus As String) Handles pCls_Sql.ProcessingFile
        Try

            lvFiles.Items(vItemNum).SubItems(6).Text = vStatus

            If vItemNum < lvFiles.Items.Count Then
                ' The first row is never the next row of an earlier event, so it is marked
                ' Updating here, once.
                If pBol_FirstOne Then
                    lvFiles.Items(vItemNum).SubItems(5).Text = "Updating"

                    pBol_FirstOne = False
                End If

                If vItemNum + 1 < lvFiles.Items.Count Then
                    lvFiles.Items(vItemNum + 1).SubItems(5).Text = "Updating"
                    lvFiles.Items(vItemNum + 1).EnsureVisible()
                End If
            End If

            LblStatus.Text = "Processing " & (vItemNum + 1).ToString & " of " & pInt_Count.ToString
            lblUpdater.Refresh()
            ' One step per event, matching the Maximum set to the file count in Load.
            pbUpdate.Value += 1
            Refresh()
        Catch exp As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Cls_SQLControl can change the desktop-prompt option during an update; it is stored the same
    ''' way as the checkbox.
    ''' </summary>
    Private Sub pCls_Sql_SetDeskTopNoPrompt(ByVal vValue As Boolean) Handles pCls_Sql.SetDeskTopNoPrompt
        SetDeskTopNoPrompt(vValue, Me.Reg)
    End Sub

    ''' <summary>
    ''' Sets the total for the progress text and builds the count label; e.g. 1 appends is 1 file
    ''' and then to update to the starting text. With zero files Get Files is disabled and the
    ''' update label cleared.
    ''' </summary>
    Public Sub SetCount(ByVal vCount As Integer)
        pInt_Count = vCount

        btGetFiles.Enabled = True
        Select Case pInt_Count
            Case 0
                pStr_Line0 = pStr_Line0 & " are no files"
                LblUpdate.Text = ""
                btGetFiles.Enabled = False
            Case 1
                pStr_Line0 = pStr_Line0 & " is 1 file"
            Case Else
                pStr_Line0 = pStr_Line0 & " are " & pInt_Count.ToString & " files"
        End Select
        pStr_Line0 = pStr_Line0 & " to update"
        LblCount.Text = pStr_Line0

    End Sub

    Private Sub btClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btClose.Click
        ' Checkbox states are saved to the registry before closing.
        SetDeskTopNoPrompt(chkDontPrompt.Checked, Reg)
        SetValidateGac(chkValidateGac.Checked, Reg)
        Close()
    End Sub

    Private Sub btGetFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btGetFiles.Click
        ' Saves the options first so UpdateClient sees the current checkbox values, then disables
        ' the button so the update cannot start twice and swaps the count labels for the progress
        ' bar.
        SetDeskTopNoPrompt(chkDontPrompt.Checked, Reg)
        SetValidateGac(chkValidateGac.Checked, Reg)
        btGetFiles.Enabled = False
        LblCount.Visible = False
        LblUpdate.Visible = False
        pbUpdate.Visible = True
        UpdateClient()
    End Sub

End Class
