' Refreshes the client updater program from a background worker once the form appears. The worker
' stops any running RenmeVo process, rebuilds the local Files.xml record under common application
' data, queries the database through Cls_SQLControl, and copies down new files when any were
' downloaded. Outcomes reach the UI thread through ReportProgress, with 0 for success and -1 plus
' a message for failure. ProgressChanged then shows the result, starts the updater on success, and
' closes the form. Load sets the 64-bit flag before Shown starts the worker, and that flag later
' picks the Program Files folder used to launch the updater.
Imports System.IO
Imports System.Data.SqlClient
Imports BrinoVex.ModStartUp
Imports Microsoft.Win32
Imports DevExpress.XtraEditors
Public Class frmMain
    Private Const CLOCKSDB As String = "MSLLOCKDB"
    Private Const CMASTERDB As String = "Master"
    Private bUpdate As Boolean = False
    Private StargetDir As String
    Private sESServer As String = ""
    Private sESDrive As String
    Private sESPath As String = ""
    Private sProgServer As String = ""
    Private sProgDrive As String = ""
    Private sProgPath As String = ""
    Private sPath As String = ""
    Private sMacVersion As String = ""
    Private pBol_DeskTopNoPrompt As Boolean = False

    Private pStr_Server As String = ""
    Private pStr_DB As String = ""
    Private pStr_User As String = ""
    Private pStr_Pass As String = ""
    Private pCls_Update As Cls_Update
    Private Reg As RegistryKey
    Private WithEvents pCls_Sql As Cls_SQLControl
    Private pInt_Auto As Integer = 0
    Private DefSkin As DevExpress.LookAndFeel.UserLookAndFeel = Me.LookAndFeel
    ''' <summary>
    ''' Replaces g_dsRegFiles with an empty dataset holding one "Files" table with File and
    ''' AttachmentDateTime columns, disposing the old one first. ClientUpdater_Run calls this before
    ''' touching Files.xml, so the XML always has a schema to load into.
    ''' </summary>
    Public Sub InitializeFileSettings()
        Dim dt As DataTable
        If Not IsNothing(g_dsRegFiles) Then
            g_dsRegFiles.Dispose()
        End If
        g_dsRegFiles = New DataSet
        g_dsRegFiles.Tables.Add("Files")
        dt = g_dsRegFiles.Tables("Files")
        dt.Columns.Add("File")
        dt.Columns.Add("AttachmentDateTime")
        dt = Nothing
        Return
    End Sub
    Private Sub ClientUpdater_Run()
        Dim ds As DataSet = New DataSet
        Dim intFilesDownloaded As Integer
        Dim sUserName As String = Environment.UserName
        Dim Sql As String
        Try

            ' Stopping running RenmeVo instances first keeps its files from being in use while
            ' they are replaced.
            KillUpdater()

            pCls_Update = New Cls_Update
            pCls_Sql = New Cls_SQLControl
            g_sWinDrive = pCls_Update.GetWinDrive
            InitializeFileSettings()


            Dim sAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            g_sAppDataDir = sAppData + "\Fenbenex\Updater"
            g_sFileDataXML = g_sAppDataDir + "\Files.xml"

            If Not Directory.Exists(g_sAppDataDir) Then
                Directory.CreateDirectory(g_sAppDataDir)
            End If

            ' On first run, writing the empty schema creates the file, so the ReadXml below never
            ' meets a missing path.
            If Not (File.Exists(g_sFileDataXML)) Then
                g_dsRegFiles.WriteXml(g_sFileDataXML)
            End If


            ' Loads the saved rows into the freshly built Files table.
            g_dsRegFiles.ReadXml(g_sFileDataXML)

            Reg = pCls_Update.CreateFenbenexReg()
            ' The key is only needed to exist here, so it is closed at once.
            If Not IsNothing(Reg) Then Reg.Close()
            If pCls_Sql.SetSqlConn(g_sConnectionString) Then

                sMacVersion = ""

                Sql = pCls_Sql.BuildSqlString
                ds = pCls_Sql.GetDataSetwConn(Sql)

                ' This runs on the worker thread, so closing is marshalled to the UI thread. No
                ' progress is reported on this path, so the user sees no message.
                If IsNothing(ds) Then
                    Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
                    Return
                End If
                pCls_Sql.dataSetHead()
                If ds.Tables.Count = 0 Then
                    ' Couldn't find the applications table
                    bwUpdate.ReportProgress(-1, "Error Finding Table")
                    Return
                End If

                sPath = ""


                ' The return value is not used. Only the download count left in intFilesDownloaded
                ' decides whether UpdateClient runs.
                If pCls_Sql.FillDataSet(ds, intFilesDownloaded, g_sWinDrive, sPath, sESPath, sProgPath, sUserName, pBol_DeskTopNoPrompt, StargetDir, pInt_Auto) = 0 Then
                End If

                If intFilesDownloaded > 0 Then
                    ' Files have been downloaded. Now copy + execute them

                    If UpdateClient(StargetDir, ds.Tables(0).Rows(0).Item("fileversion").ToString.Trim) <> 0 Then
                        bwUpdate.ReportProgress(-1, "Failed to Update the FenbeNex Client Updater")
                        Return
                    End If
                End If


            End If


            bwUpdate.ReportProgress(0)

        Catch ex As SqlException
            bwUpdate.ReportProgress(-1, ex.Message)
        Catch ex As Exception
            bwUpdate.ReportProgress(-1, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Hands the copy step to pCls_Sql together with the shared Cls_Update instance and
    ''' sMacVersion, which ClientUpdater_Run cleared before the query.
    ''' </summary>
    Public Function UpdateClient(ByVal vTargetDir As String, ByVal vFileDateTime As String) As Short
        Dim sFilePath As String = ""

        If pCls_Sql.UpdateClient(pCls_Update, sMacVersion, vTargetDir, vFileDateTime) Then
            UpdateClient = True
        End If
    End Function
    ''' <summary>
    ''' Returns 0 once the process starts. It returns -1 and fills sRtnErrMsg when the executable is
    ''' missing or Process.Start throws. vConnString is not passed to the started program.
    ''' </summary>
    Private Function LaunchClientUpdater(ByVal vConnString As String, ByRef sRtnErrMsg As String) As Integer

        Dim sMyConnString As String = vConnString
        Dim sProgramPath As String = ""

        ' The 64-bit flag from frmMain_Load chooses the Program Files (x86) folder.
        If g_is64Bit Then
            sProgramPath = g_sWinDrive & "Program Files (x86)\FenbeNex\Client Updater\RenmeVo.exe"
        Else
            sProgramPath = g_sWinDrive & "Program Files\FenbeNex\Client Updater\RenmeVo.exe"
        End If


        Try
            If Not File.Exists(sProgramPath) Then
                sRtnErrMsg = "LaunchClientUpdater:" & sProgramPath & " :Not found" & vbCrLf & _
                    "You may have to run fenbenex product updater to get this file into the database"
                Return -1
            Else
                Process.Start(sProgramPath)
            End If
        Catch ex As Exception
            sRtnErrMsg = "LaunchClientUpdater:" & sProgramPath & ":" & ex.Message
            Return -1
        End Try
        Return 0
    End Function
    Sub KillUpdater()
        Try

            ' Every process with that name is killed. An exception shows a message and skips any
            ' remaining processes, but the update run still continues.
            Dim oPros As Process()
            oPros = Process.GetProcessesByName("RenmeVo")
            For Each oPro As Process In oPros
                oPro.Kill()
            Next
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, System.Reflection.MethodBase.GetCurrentMethod.Name & " - " & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub bwUpdate_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwUpdate.DoWork
        ClientUpdater_Run()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A pointer size of 8 bytes means the process is running as 64-bit.
        If IntPtr.Size = 8 Then
            g_is64Bit = True
        Else
            g_is64Bit = False
        End If

    End Sub

    Private Sub frmMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Starting here rather than in Load lets the form appear before the long-running work
        ' begins.
        bwUpdate.RunWorkerAsync()
    End Sub

    Private Sub bwUpdate_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bwUpdate.ProgressChanged
        Dim strRtnErrMsg As String = ""

        ' On success the form is hidden before the message, and the updater is launched only after
        ' the user dismisses it.
        If e.ProgressPercentage = 0 Then
            Me.Hide()
            XtraMessageBox.Show(Me, "Successfully Renewed Client Updater", "FenbeNex Client Updater Renew", MessageBoxButtons.OK, MessageBoxIcon.Information)
            If LaunchClientUpdater(g_sConnectionString, strRtnErrMsg) <> 0 Then XtraMessageBox.Show(Me, strRtnErrMsg, "FenbeNex Client Updater Renew", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            bwUpdate.CancelAsync()

        ElseIf e.ProgressPercentage = -1 Then
            XtraMessageBox.Show(Me, e.UserState.ToString, "FenbeNex Client Updater Renew", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' Any report closes the form, whether it succeeded or failed.
        Me.Close()


    End Sub


End Class
