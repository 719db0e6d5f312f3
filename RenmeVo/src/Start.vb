' Main skins the UI, picks registry key paths and an install folder to match the process bitness,
' and reads command-line switches into module fields and globals. It then requires administrator
' membership, gets a server name from a switch or a connection dialog, and runs either the silent
' updater or the main form.
Imports System.Security.Principal
Module Start
    Public UpdaterMode As UpdateMode
    Public sCallingEXE As String = ""
    Public __STR_WISYSPATH As String = "C:\Program Files\FenbeNex"
    Public Enum UpdateMode
        Normal = 0
        Auto = 1
        Silent = 2
    End Enum
    Public Sub Main()
        DevExpress.UserSkins.OfficeSkins.Register()
        DevExpress.Skins.SkinManager.EnableFormSkins()
        Application.EnableVisualStyles()
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Office 2010 Blue"
        DevExpress.LookAndFeel.UserLookAndFeel.Default.UseDefaultLookAndFeel = False

        Dim sPathArray() As String

        Dim identity As Object
        Dim intCnt As Short
        Dim principal As Object

        Dim frmConnect As frmSQLConnect
        Dim SilentUpdater As clsSilent
        Dim frmStartup As frmMain

        ' An 8-byte pointer means a 64-bit process, which sees 32-bit registrations under
        ' Wow6432Node and 32-bit installs under Program Files (x86).
        If IntPtr.Size = 8 Then
            b64Bit = True
        Else
            b64Bit = False
        End If

        g_sWinDrive = GetWinDrive()

        If b64Bit = True Then
            CEXACTINFOCU = "Software\Exact\Exact for Windows\4.0\"

            'Local Machine stuff 
            CEXACTINFOLM = "Software\Wow6432Node\Exact\Exact for Windows\4.0\"
            CPROGWFE = "SOFTWARE\Wow6432Node\Macola\Versions\Progression Workflow Explorer"
            CPROGMAIN = "SOFTWARE\Wow6432Node\Macola\Versions\Progression"
            ' Plain concatenation assumes the drive string ends with a backslash.
            __STR_WISYSPATH = g_sWinDrive & "Program Files (x86)\FenbeNex"
        Else
            'Current User
            CEXACTINFOCU = "Software\Exact\Exact for Windows\4.0\"

            'Local Machine stuff
            CEXACTINFOLM = "Software\Exact\Exact for Windows\4.0\"
            CPROGWFE = "SOFTWARE\Macola\Versions\Progression Workflow Explorer"
            CPROGMAIN = "SOFTWARE\Macola\Versions\Progression"
            __STR_WISYSPATH = g_sWinDrive & "Program Files\FenbeNex"

        End If

        intCnt = 0

        UpdaterMode = UpdateMode.Normal

        sPathArray = Environment.GetCommandLineArgs

        ' Index 0 is the program itself, so switches start at 1. Prefixes match
        ' case-insensitively, and a later switch overwrites an earlier one.
        If UBound(sPathArray) > 0 Then
            For intCnt = 1 To UBound(sPathArray)
                ' "-MA" selects Auto and "-MS" selects Silent; any other "-M" leaves Normal.
                If Mid(sPathArray(intCnt).ToString.ToUpper, 1, 2) = "-M" Then
                    If Mid(sPathArray(intCnt).ToString, 3, 1).ToString.ToUpper = "A" Then
                        UpdaterMode = UpdateMode.Auto
                    ElseIf Mid(sPathArray(intCnt).ToString, 3, 1).ToString.ToUpper = "S" Then
                        UpdaterMode = UpdateMode.Silent
                    End If
                ElseIf Mid(sPathArray(intCnt).ToString.ToUpper, 1, 2) = "-R" Then
                    ' Everything after the prefix is kept, so "-RSQL01" sets the server to
                    ' "SQL01".
                    g_sServer = Mid(sPathArray(intCnt).ToString, 3, Len(sPathArray(intCnt).ToString))
                ElseIf Mid(sPathArray(intCnt).ToString.ToUpper, 1, 4) = "-EXE" Then
                    sCallingEXE = Mid(sPathArray(intCnt).ToString, 5, Len(sPathArray(intCnt).ToString))
                End If
            Next
        End If

        identity = WindowsIdentity.GetCurrent()
        principal = New WindowsPrincipal(identity)

        ' Under UAC an unelevated token reports False here even for an administrator account.
        g_isElevated = principal.IsInRole(WindowsBuiltInRole.Administrator)

        If g_isElevated = False Then
            ' Silent runs end quietly without a message.
            If UpdaterMode <> UpdateMode.Silent Then
                DevExpress.XtraEditors.XtraMessageBox.Show("Client Updater require administrator privileges to run.", "FenbeNex Client Updater", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            ' The connection dialog appears only when no -R switch supplied a server.
            If g_sServer = "" Then
                frmConnect = New frmSQLConnect()
                frmConnect.ShowDialog()
            End If

            ' This is checked again because the dialog can close without setting a server.
            If g_sServer = "" Then Exit Sub

            g_sUser = "wisysuser"
            g_sPass = g_sFenbeNexPass

            ' Silent mode runs with no form, and the other two modes both open the main form.
            If UpdaterMode = UpdateMode.Silent Then
                SilentUpdater = New clsSilent
                SilentUpdater.Run()
                Exit Sub
            Else
                frmStartup = New frmMain()
                frmStartup.ShowDialog()
                Exit Sub
            End If

        End If

    End Sub

End Module
