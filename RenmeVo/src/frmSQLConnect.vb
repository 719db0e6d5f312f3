Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.AccessControl

''' <summary>
''' Lets the user pick a SQL Server, confirms the choice by opening a connection, and records it for
''' later runs. On load, the server saved under the local machine registry key is offered alone. If
''' there is none, or when the combo's second button is pressed, FillCboServers lists servers found
''' on the network plus localhost. OK sets g_sServer only after a connection opens, then writes it
''' to the registry and to a shared startup XML file whose permissions are widened for the Users
''' group. LoadConnection shows the form modally and reads g_sServer once it closes.
''' </summary>
Public Class frmSQLConnect

    Private Sub frmSQLConnect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Try to get the ServerName key fromt he registry
        Dim objRegKey As Microsoft.Win32.RegistryKey
        Dim sPassword As String = ""
        Dim sServer As String = Nothing


        Try
            ' If the key is absent, OpenSubKey returns Nothing, so GetValue throws and the catch
            ' creates the key under SOFTWARE. objRegKey then points at SOFTWARE, which is the key
            ' the Close below releases.
            Try
                objRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", True)
                sServer = objRegKey.GetValue("UpdaterServer")
                sPassword = objRegKey.GetValue("UpdaterPass")
            Catch ex As Exception
                objRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                objRegKey.CreateSubKey("FenbeNex").Close()
            End Try
            objRegKey.Close()

            cmbServers.Properties.Items.Clear()
            ' A saved server is listed alone so it is preselected without a network scan; the
            ' refresh button can still run the scan.
            If Not sServer Is Nothing Then
                cmbServers.Properties.Items.Add(sServer)
                cmbServers.SelectedIndex = 0
            Else
                FillCboServers()
            End If

        Catch ex As Exception
        End Try


    End Sub


    Private Sub cmbServers_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles cmbServers.ButtonClick
        ' Index 1 is the combo's second button, used here as a refresh that rescans the network.
        If e.Button.Index = 1 Then
            FillCboServers()
        End If
    End Sub


    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        Dim cn As SqlConnection = Nothing
        If cmbServers.Text = "" Then
            MsgBox("Please select a SQL Server.", MsgBoxStyle.Exclamation, "FenbeNex Client Updater")
            Exit Sub
        End If

        Try
            cn = New SqlConnection("data source = " & cmbServers.Text & ";initial catalog=" & g_sMSLLOCKDB & ";user=wisysuser;password=" & g_sFenbeNexPass)
            cn.Open()
            ' g_sServer changes only after Open succeeds, so a failed attempt leaves the previous
            ' choice, the registry and the startup file untouched.
            g_sServer = cmbServers.Text

            Dim objRegKey As Microsoft.Win32.RegistryKey
            objRegKey = Registry.LocalMachine.OpenSubKey("Software\FenbeNex", True)
            objRegKey.SetValue("UpdaterServer", g_sServer)
            objRegKey.Close()

            SaveStartupServer(g_sServer)

            Me.Close()

        Catch SqlEx As SqlException
            ' 18456 is SQL Server's login-failed error, and its message is shown as is; other
            ' errors also show their number.
            If SqlEx.Number = 18456 Then
                DevExpress.XtraEditors.XtraMessageBox.Show(SqlEx.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                DevExpress.XtraEditors.XtraMessageBox.Show("Sql error description = " & SqlEx.Message & vbCrLf & " SqlEx.number" & CStr(SqlEx.Number), "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If
        Catch Ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(Ex.Message, "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not IsNothing(cn) Then
                If cn.State = ConnectionState.Open Then
                    cn.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds the server to the CompanyServers table of a shared startup XML file, creating the file,
    ''' table and folder when needed. A server already listed is left as is, including its LastUsed
    ''' value, and only the file permissions are reapplied.
    ''' </summary>
    Public Sub SaveStartupServer(ByVal sServer As String)
        Dim sStartupFile As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Fenbenex\Agility\Startup.xml"
        Dim ds As DataSet = New DataSet

        If IO.File.Exists(sStartupFile) Then
            ds.ReadXml(sStartupFile)
            For Each r As DataRow In ds.Tables("CompanyServers").Rows
                If r("Server") = sServer Then
                    AddFileSecurity(sStartupFile)
                    Exit Sub
                End If
            Next

            Dim drNew As DataRow = ds.Tables("CompanyServers").NewRow
            drNew("Server") = sServer
            drNew("LastUsed") = DateTime.Now
            ds.Tables("CompanyServers").Rows.Add(drNew)
        Else
            ' Both columns are created untyped, so LastUsed holds the date converted to text.
            ds.Tables.Add("CompanyServers")
            ds.Tables("CompanyServers").Columns.Add("Server")
            ds.Tables("CompanyServers").Columns.Add("LastUsed")

            Dim drNew As DataRow = ds.Tables("CompanyServers").NewRow
            drNew("Server") = sServer
            drNew("LastUsed") = DateTime.Now
            ds.Tables("CompanyServers").Rows.Add(drNew)

        End If


        Dim startupFile As IO.FileInfo = New IO.FileInfo(sStartupFile)
        If startupFile.Directory.Exists = False Then
            startupFile.Directory.Create()
        End If

        ' Writing the schema keeps the table and column definitions in the file, so ReadXml
        ' rebuilds the same table on the next run.
        ds.WriteXml(sStartupFile, XmlWriteMode.WriteSchema)
        AddFileSecurity(sStartupFile)

    End Sub

    ''' <summary>
    ''' Grants the local Users group full control of the file, so accounts other than the one that
    ''' wrote it can read and rewrite it.
    ''' </summary>
    Public Sub AddFileSecurity(ByVal sFile As String)
        Dim fi As New FileInfo(sFile)
        Dim fs As New FileSecurity(sFile, AccessControlSections.All)
        fs.SetAccessRule(New FileSystemAccessRule("Users", FileSystemRights.FullControl, AccessControlType.Allow))
        fi.SetAccessControl(fs)

    End Sub

    ''' <summary>
    ''' Shows the dialog and hands back the server that OK stored in g_sServer. Cancel leaves it as
    ''' it was; the version, user and password are not asked for here.
    ''' </summary>
    Public Sub LoadConnection(ByRef vVersion As String, ByRef vServer As String, ByRef vUser As String, ByRef vPass As String)
        ' ShowDialog blocks until OK or Cancel closes the form.
        ShowDialog()
        vServer = g_sServer
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the network scan plus a trailing localhost, then selects the first
    ''' entry: a discovered server if any were found, otherwise localhost. Any error is swallowed,
    ''' leaving whatever was added so far, and the cursor is restored either way.
    ''' </summary>
    Private Sub FillCboServers()
        Dim cNetAPI32 As New clsNetAPI32
        Dim Servers As Collection

        Dim I As Integer

        Me.Cursor = Cursors.WaitCursor

        Try
            cmbServers.Properties.Items.Clear()
            cNetAPI32.GetListOfServers(Servers)

            ' The VB Collection is 1-based, hence 1 To Count.
            For I = 1 To Servers.Count
                cmbServers.Properties.Items.Add(Servers(I))
            Next

            cmbServers.Properties.Items.Add("localhost")

            cmbServers.SelectedIndex = 0

        Catch Ex As Exception

        End Try


        Me.Cursor = Cursors.Default

    End Sub
End Class
