''' <summary>
''' BrinoVex's start and the globals its classes share. A connection string as the whole argument
''' text, or else in the FENBENEX_CONNECTION environment variable (as RenmeVo's LaunchBrinoVex
''' hands it over), starts frmMain; "-MS -R&lt;server&gt;" runs the silent renew instead.
''' </summary>
Module ModStartUp
    Public Enum UpdateMode
        Normal = 0
        Auto = 1
        Silent = 2
    End Enum

    Public g_UpdaterMode As UpdateMode = UpdateMode.Normal
    Public g_sConnectionString As String = ""
    Public g_sServer As String = ""
    Public g_dsRegFiles As DataSet
    Public g_sWinDrive As String = ""
    Public g_sAppDataDir As String = ""  'ApplicationData Directory
    Public g_sFileDataXML As String = "" 'Name of the xml file that contains past information
    Public g_is64Bit As Boolean = False

    Function GetWinDrive() As String
        Return New Cls_Update().GetWinDrive()
    End Function

    Function Get64Bit() As Boolean
        ' An 8-byte pointer means a 64-bit process, which installs under Program Files (x86).
        Return IntPtr.Size = 8
    End Function

    Public Sub Main()
        Dim sArgs() As String = Environment.GetCommandLineArgs()
        For Each sArg As String In sArgs
            If sArg.ToUpper = "-MS" Then
                g_UpdaterMode = UpdateMode.Silent
            ElseIf Mid(sArg.ToUpper, 1, 2) = "-R" Then
                g_sServer = Mid(sArg, 3)
            End If
        Next
        g_sWinDrive = GetWinDrive()
        g_is64Bit = Get64Bit()

        If g_UpdaterMode = UpdateMode.Silent Then
            g_sConnectionString = "data source=" & g_sServer & ";initial catalog=FenbeNex;User Id=wisysuser;Password=" & System.Configuration.ConfigurationManager.AppSettings("FenbeNexPass") & ";POOLING=FALSE"
            Call New clsSilentRenew().Run()
        Else
            g_sConnectionString = String.Join(" ", sArgs, 1, sArgs.Length - 1)
            If g_sConnectionString = "" Then g_sConnectionString = Environment.GetEnvironmentVariable("FENBENEX_CONNECTION")
            DevExpress.Skins.SkinManager.EnableFormSkins()
            Application.EnableVisualStyles()
            Call New frmMain().ShowDialog()
        End If
    End Sub
End Module
