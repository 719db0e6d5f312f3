''' <summary>
''' Registers and unregisters a COM library through Regsvr32.exe, silently, and waits for it. A
''' failed run throws, so callers that unregister first may ignore the error of a library that was
''' never registered.
''' </summary>
Class DllRegServer
    Private ReadOnly pStr_File As String

    Public Sub New(ByVal vFileName As String)
        pStr_File = vFileName
    End Sub

    Public Sub Register()
        RunRegsvr32("/s")
    End Sub

    Public Sub UnRegister()
        RunRegsvr32("/u /s")
    End Sub

    Private Sub RunRegsvr32(ByVal vSwitches As String)
        Using pPrc As Process = Process.Start(New ProcessStartInfo("Regsvr32.exe", vSwitches & " """ & pStr_File & """") With {.UseShellExecute = False})
            pPrc.WaitForExit()
            If pPrc.ExitCode <> 0 Then Throw New ApplicationException("Regsvr32 " & vSwitches & " " & pStr_File & " failed with code " & pPrc.ExitCode)
        End Using
    End Sub
End Class
