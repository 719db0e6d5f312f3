''' <summary>RenmeVo's jobs, one short test each, through the program's own classes.</summary>
<Collection("Workstation")>
Public Class RenmeVoJobs
    ''' <summary>R1: without administrator rights the program warns and stops; silent mode stops without a word.</summary>
    <Fact>
    Public Sub R1_RefusesToRunWithoutAdministratorRights()
        NewDrive()
        Using p = StartProgram(BuiltExe("RenmeVo"), "", "65534")
            Assert.True(WaitFor(Function() WindowNames().Contains("FenbeNex Client Updater"), 60))
            Process.Start("xdotool", "search --onlyvisible --name ""FenbeNex Client Updater"" key Return").WaitForExit()
            Assert.True(p.WaitForExit(30000))
        End Using
        Using p = StartProgram(BuiltExe("RenmeVo"), "-MS", "65534")
            Assert.True(p.WaitForExit(60000))
        End Using
        Assert.DoesNotContain("SQL Server Credentials", WindowNames())
    End Sub

    ''' <summary>R3: no licence type on the server gives the message, and the window closes.</summary>
    <Fact>
    Public Sub R3_LicenceCheckRefusesWithoutLicenceType()
        ResetRenmeVo()
        NewDrive()
        Using d As New Dialogs()
            Dim f As New RenmeVo.frmMain()
            f.Show()
            Assert.True(WaitFor(Function() f.IsDisposed))
            Assert.Equal("Error: Unable to find License Type." & vbCrLf, d.AllText())
        End Using
    End Sub
End Class
