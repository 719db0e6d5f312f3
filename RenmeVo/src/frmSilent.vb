' Runs an update check on a background worker once the form is shown. The check picks the ES or
' Prog version, opens the database, queries the file list and loads the local Files.xml. It then
' fills the data sets and reports back through progress events: -1 with an error text, or 1 with
' the number of rows in dsCreateFiles. The progress handler then reports the error or shows the
' count and closes the form.
Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.Win32
Public Class frmSilent
    
    Private Sub frmSilent_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Starting the worker from Shown rather than Load lets the status label appear before the
    ''' check begins.
    ''' </summary>
    Private Sub frmSilent_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        lblStatus.Text = "Checking For Files..."
        bwUpdate.RunWorkerAsync()
    End Sub

    Private Sub bwUpdate_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwUpdate.DoWork
        CheckForFiles()
    End Sub
    Public Sub CheckForFiles()
        Dim iRowCnt2 As Integer
        Dim sConnection As String = ""
        Dim sSql As String = ""
        Dim dSet As DataSet
        Dim sError As String = ""
        Dim bConn As Boolean = False
        Dim sWinDrive As String = ""
        Dim bESRtn As Boolean = False
        Dim bProgRtn As Boolean = False
        Dim sServerName As String = ""
        Dim sESPath As String = ""
        Dim sESDrive As String = ""
        Dim sESRptPath As String = ""
        Dim sProgServer As String = ""
        Dim sProgPath As String = ""
        Dim sProgDrive As String = ""
        Dim sUserName As String = Environment.UserName
        Dim iReturnCode As Int16 = 0

        Try
            ' GetProgressionInfo is only tried when no ES install is found, and g_sMacVersion
            ' depends on bESRtn alone. So a failed Progression lookup still sets "Prog".
            bESRtn = GetESInfo(sServerName, sESPath, sESDrive, "")
            If bESRtn = False Then
                bProgRtn = GetProgressionInfo(sProgServer, sProgPath, sProgDrive, "")
            End If
            If bESRtn = True Then
                g_sMacVersion = "ES"
            Else
                g_sMacVersion = "Prog"
            End If

            bConn = SetSqlConnwDB(g_sServer, "MSLLOCKDB", "wisysuser", g_sFenbeNexPass, False, sConnection, sError)
            If bConn = False Then
                bwUpdate.ReportProgress(-1, sError)
                Exit Sub
            End If
            '*** get the list of files from the db 
            sSql = BuildSqlString(g_sMacVersion, "<> '" & "RenmeVo.exe" & "'")

            dSet = GetDataSetwConn(sSql)
            ' When no tables come back, the check ends and reports the failure.
            If dSet.Tables.Count = 0 Then
                bwUpdate.ReportProgress(-1, "Error finding table: wsProductUpdater")
                Exit Sub
            End If

            sWinDrive = GetWinDrive()
            ' Only the local-machine and Macola keys move under Wow6432Node on 64-bit; the
            ' current-user key is the same in both branches. The keys are set before
            ' InitializeFileSettings runs.
            If b64Bit = True Then 'time to change some registry information
                CEXACTINFOCU = "Software\Exact\Exact for Windows\4.0\"
                CEXACTINFOLM = "Software\Wow6432Node\Exact\Exact for Windows\4.0\"
                CPROGWFE = "SOFTWARE\Wow6432Node\Macola\Versions\Progression Workflow Explorer"
                CPROGMAIN = "SOFTWARE\Wow6432Node\Macola\Versions\Progression"
            Else
                CEXACTINFOCU = "Software\Exact\Exact for Windows\4.0\"
                CEXACTINFOLM = "Software\Exact\Exact for Windows\4.0\"
                CPROGWFE = "SOFTWARE\Macola\Versions\Progression Workflow Explorer"
                CPROGMAIN = "SOFTWARE\Macola\Versions\Progression"
            End If
            InitializeFileSettings()

            Dim sAppDataLoc As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

            g_sAppDataDir = sAppDataLoc & "\Fenbenex\Updater"
            '*** put the dataset into xml file.
            g_sFileDataXML = g_sAppDataDir & "\Files.xml"

            ' Files.xml is written from the empty dsFiles only when the folder is created, so the
            ' ReadXml below has a file to load on a first run.
            If Not Directory.Exists(g_sAppDataDir) Then
                '*** create directory 
                Directory.CreateDirectory(g_sAppDataDir)
                'add datset xml file.
                dsFiles.WriteXml(g_sFileDataXML)
            End If
            dsFiles.ReadXml(g_sFileDataXML)

            dataSetHead()
            ' The count is reset to 0 for FillDataSet and then replaced by the dsCreateFiles row
            ' count once the fill succeeds.
            iRowCnt2 = 0 'set the count for downloading the file again.


            iReturnCode = FillDataSet(dSet, iRowCnt2, sWinDrive, sESRptPath, sESPath, sProgPath, sUserName, True, 0, sError)

            If iReturnCode <> 0 Then
                bwUpdate.ReportProgress(-1, sError)
                Exit Sub
            End If

            iRowCnt2 = dsCreateFiles.Tables(0).Rows.Count
            ' With 3 rows in dsCreateFiles, this reports progress 1 with state 3, and the handler
            ' shows 3 and closes the form.
            bwUpdate.ReportProgress(1, iRowCnt2) ' update.

        Catch ex As Exception
            ' Every exception in the check ends up as a -1 report, so nothing is thrown out of
            ' DoWork.
            sError = ex.Message
            bwUpdate.ReportProgress(-1, sError)

        End Try
    End Sub
    ''' <summary>
    ''' BackgroundWorker raises this on the form's thread, so the message box and Close run there.
    ''' Any value other than -1 or 1 is ignored.
    ''' </summary>
    Private Sub bwUpdate_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bwUpdate.ProgressChanged
        ' report the change of work
        If e.ProgressPercentage = -1 Then
            ReportError(e.UserState)
        Else
            If e.ProgressPercentage = 1 Then
                'completed Successfully. 
                MsgBox(e.UserState)
                Me.Close()
            Else
                Exit Sub
            End If
        End If


    End Sub
    Public Sub ReportError(ByVal sRtnEr As String)

    End Sub


End Class
