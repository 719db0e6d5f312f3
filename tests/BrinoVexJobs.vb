''' <summary>BrinoVex's jobs: renewing RenmeVo.exe (with its window and silently) and the password encryption.</summary>
<Collection("Workstation")>
Public Class BrinoVexJobs
    Private Const RenewTarget As String = "\\Program Files\FenbeNex\Client Updater"

    ''' <summary>Started as RenmeVo starts it, BrinoVex writes the server's RenmeVo.exe into the Client Updater folder, records it in Files.xml, reports success and starts RenmeVo again (which asks for its server); a second run downloads nothing.</summary>
    <Fact>
    Public Sub RenewsClientUpdater()
        Dim sDir As String = InstallBrinoVex(NewDrive())
        Dim exe As Byte() = File.ReadAllBytes(BuiltExe("RenmeVo"))
        ClearProducts()
        AddProduct("RenmeVo.exe", #12/15/2026 12:00:00 PM#, RenewTarget, 0, "w", "ES", exe)
        Dim filesXml As String = Path.Combine(CommonData, "Fenbenex", "Updater", "Files.xml")
        If File.Exists(filesXml) Then File.Delete(filesXml)
        Dim renmeVo As String = Path.Combine(sDir, "RenmeVo.exe")
        Try
            RunBrinoVex(sDir)
            Assert.Equal(exe, File.ReadAllBytes(renmeVo))
            Assert.Contains("<File>RenmeVo.exe</File>", File.ReadAllText(filesXml))
            File.SetLastWriteTime(renmeVo, #1/1/2001#)
            RunBrinoVex(sDir)
            Assert.Equal(#1/1/2001#, File.GetLastWriteTime(renmeVo))
        Finally
            File.Delete(filesXml)
        End Try
    End Sub

    ''' <summary>Runs BrinoVex with RenmeVo's argument text, answers its success message and cancels the server window of the RenmeVo it starts.</summary>
    Private Sub RunBrinoVex(sDir As String)
        WithProgram(Path.Combine(sDir, "BrinoVex.exe"), "data source=" & Server & ";initial catalog=FenbeNex;User Id=wisysuser;Password=<password>;POOLING=FALSE",
                    Sub(p)
                        Assert.True(WaitFor(Function() WindowNames().Contains("FenbeNex Client Updater Renew"), 60))
                        Assert.True(PressUntilExit(p, "FenbeNex Client Updater Renew", "Return"))
                    End Sub)
        Assert.True(WaitFor(Function() WindowNames().Contains("SQL Server Credentials"), 60))
        PressKey("SQL Server Credentials", "Escape")
        Assert.True(WaitFor(Function() Not WindowNames().Contains("SQL Server Credentials"), 30))
    End Sub

    ''' <summary>A server database without the product table is reported (by the renew window and by the renew screen, which then closes), and so is a product row without its file; nothing is renewed.</summary>
    <Fact>
    Public Sub ReportsMissingTableOrFile()
        Dim drive As String = NewDrive()
        BrinoVex.ModStartUp.g_sConnectionString = "data source=" & Server & ";initial catalog=" & CatalogWithoutTables() & ";User Id=wisysuser;Password=x;POOLING=FALSE"
        ShowsTwoMessages(Function() New BrinoVex.frmMain(), "GetDataSetwConn SQL Error:SELECT itemcode, fileversion, targetdir, register, filetype, Contract FROM wsProductUpdater", "Error Finding Table")
        ShowsTwoMessages(Function() New BrinoVex.frmClientRenew(), "GetDataSetwConn SQL Error:SELECT itemcode", "Error finding table")
        ClearProducts()
        AddProduct("RenmeVo.exe", #12/15/2026 12:00:00 PM#, RenewTarget, 0, "w", "ES", Nothing)
        BrinoVex.ModStartUp.g_sConnectionString = "data source=" & Server & ";initial catalog=FenbeNex;User Id=wisysuser;Password=x;POOLING=FALSE"
        ShowsTwoMessages(Function() New BrinoVex.frmMain(), "GetAttachment:", "Failed to Update the FenbeNex Client Updater")
        Assert.False(Directory.Exists(Path.Combine(drive, "Program Files (x86)")))
    End Sub

    ''' <summary>Shows the window, which closes itself after two messages: the first starts with sFirst, the second is sSecond.</summary>
    Private Shared Sub ShowsTwoMessages(newForm As Func(Of Form), sFirst As String, sSecond As String)
        Using d As New Dialogs()
            Dim f As Form = newForm()
            f.Show()
            Assert.True(WaitFor(Function() f.IsDisposed, 60))
            Assert.Equal(2, d.Texts.Count)
            Assert.StartsWith(sFirst, d.Texts(0))
            Assert.Equal(sSecond, d.Texts(1))
        End Using
    End Sub

    ''' <summary>The FenbeNex key is made under SOFTWARE when it is missing, and that key is handed back.</summary>
    <Fact>
    Public Sub MakesFenbenexKey()
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\FenbeNex", False)
        Dim reg = New BrinoVex.Cls_Update().CreateFenbenexReg()
        Assert.Equal("HKEY_LOCAL_MACHINE\SOFTWARE\FenbeNex", reg.Name, ignoreCase:=True)
        reg.Close()
    End Sub

    ''' <summary>The silent renew (-MS -R) installs a missing RenmeVo.exe, replaces an older one by the server's newer one (versions read from the files), keeps one as new, relaunches RenmeVo with -MS -R, deletes its temporary copy and logs each step without an error.</summary>
    <Fact>
    Public Sub SilentRenewReplacesOlderClientUpdater()
        Dim sDir As String = InstallBrinoVex(NewDrive())
        Dim built As Byte() = File.ReadAllBytes(BuiltExe("RenmeVo"))
        Dim renmeVo As String = Path.Combine(sDir, "RenmeVo.exe")
        Dim older As Byte() = Patched(built, "4.2026.1215.1200", "4.2020.0101.1200")
        ClearProducts()
        AddProduct("RenmeVo.exe", #12/15/2026 12:00:00 PM#, RenewTarget, 0, "w", "ES", built)
        For Each installed In {Nothing, older, built}
            Dim bOlder As Boolean = installed IsNot built
            If installed IsNot Nothing Then File.WriteAllBytes(renmeVo, installed)
            Dim before As Integer = EventMessages().Count
            WithProgram(Path.Combine(sDir, "BrinoVex.exe"), "-MS -R" & Server, Sub(p) Assert.True(p.WaitForExit(60000)))
            Assert.True(WaitFor(Function() EventMessages().Skip(before).Contains("RenmeVo.clsSilent: Error: Unable to find License Type."), 60))
            Dim log As List(Of String) = EventMessages().Skip(before).ToList()
            Assert.Contains("BrinoVex.clsSilentRenew: WCR @Run:: DEBUG - needed RenmeVo to be updated: " & bOlder, log)
            Assert.Contains("BrinoVex.clsSilentRenew: WCR @LaunchUpdater():: DEBUG - Arguments: -MS -R" & Server, log)
            Assert.Equal(built, File.ReadAllBytes(renmeVo))
            Assert.False(File.Exists(Path.Combine(sDir, "RenmeVoTemp.exe")))
            Assert.DoesNotContain(log, Function(m) m.StartsWith("BrinoVex.clsSilentRenew:") AndAlso m.Contains("Error") AndAlso Not (installed Is Nothing AndAlso m.EndsWith("RenmeVo.exe] does not exist.")))
        Next
    End Sub

    ''' <summary>Each character becomes four hex digits (its code times the key's sum, 511), and Decrypt reverses it.</summary>
    <Fact>
    Public Sub EncryptDecrypt()
        Assert.Equal("81BF", BrinoVex.Encryption.Encrypt("A"))
        Dim sSecret As String = "Pass word 1!"
        Dim sHex As String = BrinoVex.Encryption.Encrypt(sSecret)
        Assert.Matches("^[0-9A-F]{48}$", sHex)
        Assert.Equal(sSecret, BrinoVex.Encryption.Decrypt(sHex))
    End Sub
End Class
