Imports System.Data.SqlClient
Public Class frmClientRenew
    Const CLOCKSDB As String = "MSLLOCKDB"
    Const CMASTERDB As String = "Master"
    Dim bUpdate As Boolean = False
    Dim StargetDir As String
    Dim sESServer As String = ""
    Dim sESDrive As String
    Dim sESPath As String = ""
    Dim sProgServer As String = ""
    Dim sProgDrive As String = ""
    Dim sProgPath As String = ""
    Dim sPath As String = ""
    Dim pStr_WinDrive As String = ""
    Dim sMacVersion As String = ""
    Dim pBol_DeskTopNoPrompt As Boolean = False
    Dim pStr_Server As String = ""
    Dim pStr_DB As String = ""
    Dim pStr_User As String = ""
    Dim pStr_Pass As String = ""
    Dim pBol_WinAuth As Boolean = True
    ''' <summary>
    ''' Created fresh on each run in frmClientUpdater_Run and handed to pCls_Sql.UpdateClient, so it
    ''' is Nothing until the timer has ticked.
    ''' </summary>
    Dim pCls_Update As Cls_Update
    ''' <summary>
    ''' Registry key from pCls_Update.CreateFenbenexReg; SetDeskTopNoPrompt writes through it and
    ''' does nothing while it is Nothing.
    ''' </summary>
    Dim Reg As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' Declared WithEvents so its ProcessingFile and SetDeskTopNoPrompt events reach this form's
    ''' handlers below.
    ''' </summary>
    Private WithEvents pCls_Sql As Cls_SQLControl
    Dim pInt_Auto As Integer = 0
    ''' <summary>
    ''' One-shot delay: Load arms it, and the first Tick disables it before starting the renew run.
    ''' </summary>
    Private WithEvents pTmr_instance As New Timer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmClientRenew_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged

    End Sub

    Private Sub frmClientUpdater_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Disabling before setting Interval and re-enabling restarts the countdown, so the run
            ' starts 3000 ms after the form loads.
            pTmr_instance.Enabled = False
            pTmr_instance.Interval = 3000
            pTmr_instance.Enabled = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Renew")
        End Try
    End Sub

    Private Sub frmClientUpdater_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If bUpdate = False Then
        End If

    End Sub

    Sub UpdateClient()
        Dim sLocalErrMsg As String = ""

        ' A return of 0 means the renew succeeded; only then is the form hidden and the updater
        ' started. The form closes either way.
        If pCls_Sql.UpdateClient(pCls_Update, False, True, 0) = 0 Then
            Me.Hide()
            MsgBox("Successfully Renewed Client Updater", MsgBoxStyle.Information, "FenbeNex Client Updater Renew")
            ' sLocalErrMsg is filled through the ByRef argument only when LaunchClientUpdater
            ' reports failure.
            If LaunchClientUpdater(g_sConnectionString, sLocalErrMsg) <> 0 Then MsgBox(sLocalErrMsg, MsgBoxStyle.Exclamation, "FenbeNex Client Updater Renew")
        End If
        Me.Close()
    End Sub
    ''' <summary>
    ''' Returns 0 (the Integer default) once the process starts, or -1 with a message in sRtnErrMsg
    ''' if the file is missing or Process.Start throws.
    ''' </summary>
    Private Function LaunchClientUpdater(ByVal vConnString As String, ByRef sRtnErrMsg As String) As Integer
        Dim sConnectionString As String = vConnString
        ' pStr_WinDrive is joined directly, so it must end with a separator, e.g. "C:\" gives
        ' "C:\Program Files\FenbeNex\...".
        Dim sClientUpdatePath As String = pStr_WinDrive & "Program Files\FenbeNex\Client Updater\RenmeVo.exe"
        ' On 64-bit Windows the updater lives under the x86 program folder, so the path is rebuilt
        ' from the same drive.
        If g_is64Bit Then sClientUpdatePath = pStr_WinDrive & "Program Files (x86)\FenbeNex\Client Updater\RenmeVo.exe"

        Try
            ' Checking first gives a specific "not found" message instead of a generic exception
            ' text.
            If System.IO.File.Exists(sClientUpdatePath) = False Then
                sRtnErrMsg = "LaunchClientUpdater:" & sClientUpdatePath & " :Not found" & vbCrLf & "You may have to run fenbenex product updater to get this file into the database"
                LaunchClientUpdater = -1
                Exit Function
            End If
            System.Diagnostics.Process.Start(sClientUpdatePath)
        Catch ex As Exception
            sRtnErrMsg = "LaunchClientUpdater:" & sClientUpdatePath & ":" & ex.Message
            LaunchClientUpdater = -1
        End Try
    End Function

    ''' <summary>
    ''' Writes only when the value differs from the cached pBol_DeskTopNoPrompt, so repeated events
    ''' cause no repeated registry writes; exceptions are caught and ignored.
    ''' </summary>
    Private Sub SetDeskTopNoPrompt(ByVal vChecked As Boolean, ByRef vReg As Microsoft.Win32.RegistryKey)
        Try
            If IsNothing(vReg) = False Then
                If pBol_DeskTopNoPrompt = vChecked Then Exit Sub
                pBol_DeskTopNoPrompt = vChecked
                vReg.SetValue("DeskTopNoPrompt", pBol_DeskTopNoPrompt)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub pCls_Sql_ProcessingFile(ByVal vFile As String, ByVal vItemNum As Integer, ByVal Status As String) Handles pCls_Sql.ProcessingFile
        'update message
        lblUpdater.Text = "Updating: " & vFile
        ' Explicit refreshes repaint the label now; otherwise the text may not show until control
        ' returns to the form's message loop.
        lblUpdater.Refresh()
        Me.Refresh()

    End Sub


    Private Sub pCls_Sql_SetDeskTopNoPrompt(ByVal vValue As Boolean) Handles pCls_Sql.SetDeskTopNoPrompt
        SetDeskTopNoPrompt(vValue, Reg)
    End Sub

    Private Sub pTmr_instance_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pTmr_instance.Tick

        ' Disabled first so the run happens once even if it takes longer than the interval.
        pTmr_instance.Enabled = False

        frmClientUpdater_Run()

    End Sub
    ''' <summary>
    ''' Order matters: helpers and drive come first, then the connection, query and FillDataSet,
    ''' whose ByRef outputs decide whether UpdateClient runs. Every path ends by closing the form.
    ''' </summary>
    Private Sub frmClientUpdater_Run()

        Dim Ds_Updates As DataSet = New DataSet()
        Dim intNumUpdates As Integer

        Dim uname As String = Environment.UserName

        Dim sSql As String

        Try
            pCls_Update = New Cls_Update
            pCls_Sql = New Cls_SQLControl
            ' Must be set before UpdateClient, because LaunchClientUpdater builds its path from
            ' pStr_WinDrive.
            pStr_WinDrive = pCls_Update.GetWinDrive
            Reg = pCls_Update.CreateFenbenexReg
            If pCls_Sql.SetSqlConn(g_sConnectionString) = True Then

                sMacVersion = ""
                sSql = pCls_Sql.BuildSqlString()
                Ds_Updates = pCls_Sql.GetDataSetwConn(sSql)

                ' A null dataset closes the form without a message, unlike the empty-tables case
                ' below.
                If IsNothing(Ds_Updates) Then
                    Me.Close()
                    Exit Sub
                End If


                pCls_Sql.dataSetHead()

                If Ds_Updates.Tables.Count = 0 Then
                    MsgBox("Error finding table", MsgBoxStyle.OkOnly)
                    Me.Close()
                    Exit Sub
                End If

                sPath = ""
                ' FillDataSet returns its results through ByRef arguments, among them
                ' intNumUpdates, StargetDir and pInt_Auto; its return code is not acted on.
                If pCls_Sql.FillDataSet(Ds_Updates, intNumUpdates, pStr_WinDrive, sPath, sESPath, sProgPath, uname, pBol_DeskTopNoPrompt, StargetDir, pInt_Auto) = 0 Then
                End If
                'note stargetdir for udpates are passed out from fill dataset function

                If intNumUpdates > 0 Then
                    ' UpdateClient closes the form itself; the Close at the end of this method
                    ' then runs as well.
                    UpdateClient()
                Else
                    Me.Close()
                End If
            End If

        Catch sqlerror As SqlException
            ' SQL errors are caught before the general handler so their message is shown on its
            ' own.
            MsgBox(sqlerror.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Renew")
            Me.Close()
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Renew")
            Me.Close()
            Exit Sub
        End Try
        Me.Close()
    End Sub

End Class
