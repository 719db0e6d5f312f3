''' <summary>RenmeVo's jobs, one short test each, through the program's own classes.</summary>
<Collection("Workstation")>
Public Class RenmeVoJobs
    ''' <summary>Without administrator rights the program warns and stops; silent mode stops without a word.</summary>
    <Fact>
    Public Sub RefusesToRunWithoutAdministratorRights()
        Dim sExe As String = Path.Combine(NewDrive(), "RenmeVo.exe") ' a copy that the unprivileged user can read
        For Each sFile In Directory.GetFiles(Path.GetDirectoryName(BuiltExe("RenmeVo")))
            File.Copy(sFile, Path.Combine(Environment.CurrentDirectory, Path.GetFileName(sFile)))
        Next
        Using p = StartProgram(sExe, "", "65534")
            Assert.True(WaitFor(Function() WindowNames().Contains("FenbeNex Client Updater"), 60))
            Assert.True(PressUntilExit(p, "FenbeNex Client Updater", "Return"))
        End Using
        Using p = StartProgram(sExe, "-MS", "65534")
            Assert.True(p.WaitForExit(60000))
        End Using
        Assert.DoesNotContain("SQL Server Credentials", WindowNames())
    End Sub

    ''' <summary>No licence type on the server gives the message, and the window closes.</summary>
    <Fact>
    Public Sub LicenceCheckRefusesWithoutLicenceType()
        ResetRenmeVo()
        NewDrive()
        Using d As New Dialogs()
            Dim f As New RenmeVo.frmMain()
            f.Show()
            Assert.True(WaitFor(Function() f.IsDisposed))
            Assert.Equal("Error: Unable to find License Type." & vbCrLf, d.AllText())
        End Using
    End Sub

    ''' <summary>The server window offers the remembered server; OK tests the connection and stores the server (g_sServer, registry, Startup.xml; the file's ACL step fails on this host and its error is shown) and the main window opens; Cancel ends the program; LoadConnection hands the server back.</summary>
    <Fact>
    Public Sub ChooseUpdateServer()
        ResetRenmeVo()
        NewDrive()
        Dim startup As String = Path.Combine(CommonData, "Fenbenex", "Agility", "Startup.xml")
        If Directory.Exists(Path.GetDirectoryName(startup)) Then Directory.Delete(Path.GetDirectoryName(startup), True)
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\FenbeNex").SetValue("UpdaterServer", "remembered")
        RenmeVo.GlobalMod.g_sServer = ""
        Dim offered As String = Nothing
        Dim choose As Action(Of Form) = Sub(f)
                                            Dim c = DirectCast(f, RenmeVo.frmSQLConnect)
                                            offered = c.cmbServers.Text
                                            c.cmbServers.Text = Server
                                            c.btOK.PerformClick() ' stores the server; stays open here, as the ACL step fails
                                            c.btCancel.PerformClick()
                                        End Sub
        Using d As New Dialogs()
            d.Handlers("frmSQLConnect") = choose
            RenmeVo.Start.Main()
            Assert.Equal({"Operation is not supported on this platform.", "Error: Unable to find License Type." & vbCrLf}, d.Texts)
        End Using
        Assert.Equal("remembered", offered)
        Assert.Equal(Server, RenmeVo.GlobalMod.g_sServer)
        Assert.Equal(Server, Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex").GetValue("UpdaterServer"))
        Assert.Contains("<Server>" & Server & "</Server>", File.ReadAllText(startup))

        RenmeVo.GlobalMod.g_sServer = ""
        Using d As New Dialogs()
            d.Handlers("frmSQLConnect") = Sub(f) DirectCast(f, RenmeVo.frmSQLConnect).btCancel.PerformClick()
            RenmeVo.Start.Main()
            Assert.Empty(d.Texts)
        End Using
        Assert.Equal("", RenmeVo.GlobalMod.g_sServer)

        Dim sVersion As String = "", sServer As String = "", sUser As String = "", sPass As String = ""
        Using d As New Dialogs()
            d.Handlers("frmSQLConnect") = choose
            Call New RenmeVo.frmSQLConnect().LoadConnection(sVersion, sServer, sUser, sPass)
        End Using
        Assert.Equal(Server, offered)
        Assert.Equal(Server, sServer)
        File.Delete(startup)
    End Sub

    ''' <summary>Tools > Options > View server / View macola product show the server and the ERP product.</summary>
    <Fact>
    Public Sub ViewServerAndErpProduct()
        ResetRenmeVo()
        RenmeVo.GlobalMod.g_sMacVersion = "Progression"
        Using d As New Dialogs(), f As New RenmeVo.frmMain()
            ClickMenu(f, "Tools", "Options", "View server")
            ClickMenu(f, "Tools", "Options", "View macola product")
            Assert.Equal({"Client connected to server: " & vbCrLf & Server, "Client using macola product: " & vbCrLf & "Progression"}, d.Texts)
        End Using
    End Sub

    ''' <summary>Help > About shows the shared library's about screen with the connection; the version message behind it gives the library's build and the server's batch version.</summary>
    <Fact>
    Public Sub AboutShowsLibraryScreenElseVersionMessage()
        ResetRenmeVo()
        NewDriveWithLibrary()
        Sqlite("insert into wsHistUpdater(Contract, FName, FSize, FStatus, FDate, FDesc, FVersion, FDone) values ('PES', 'About', '27', 'Done', 'Update', 'batch', '4.0', 1)")
        Try
            Dim about As String = ""
            Using d As New Dialogs(), f As New RenmeVo.frmMain()
                d.Handlers("Form") = Sub(w)
                                         about = w.Text & vbLf & String.Join(vbLf, w.Controls.Cast(Of Control)().Select(Function(c) c.Text))
                                         w.Close()
                                     End Sub
                ClickMenu(f, "Help", "About")
                Assert.Empty(d.Texts)
                Assert.True(RenmeVo.GlobalMod.SetSqlConnwDB(Server, "FenbeNex", "wisysuser", "x", False, "", ""))
                CallPrivate(f, "ShowVersion")
                Assert.EndsWith("Client batch version: 561" & vbCrLf & "Server batch version: 27", d.AllText())
            End Using
            Assert.StartsWith("About FenbeNex Client Updater", about)
            Assert.Contains("Server: " & Server, about)
        Finally
            Sqlite("delete from wsHistUpdater where FName = 'About'")
        End Try
    End Sub

    ''' <summary>With build 561 of the shared library in ..\bin the debug flags entry shows; frmDebug lists the flags (building the INI when missing), and a changed flag is saved.</summary>
    <Fact>
    Public Sub SetDebugFlags()
        ResetRenmeVo()
        NewDriveWithLibrary()
        Dim ini As String = Path.Combine(CommonData, "Fenbenex", "DebugFlags.ini")
        If File.Exists(ini) Then File.Delete(ini)
        Dim listed As String = ""
        Using d As New Dialogs(), f As New RenmeVo.frmMain()
            RaiseLoad(f)
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Always, f.mnuSetDebugFlags.Visibility)
            d.Handlers("frmDebug") = Sub(w)
                                         Dim dbg = DirectCast(w, RenmeVo.frmDebug)
                                         Dim grid = dbg.TreeList1.Controls.OfType(Of DataGridView)().First()
                                         listed = String.Join(",", grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value))
                                         grid.Rows(1).Cells(1).Value = True
                                         dbg.btnSave.PerformClick()
                                     End Sub
            ClickMenu(f, "Tools", "Options", "Set Debug flags")
            Assert.StartsWith("Success", d.AllText())
        End Using
        Assert.StartsWith("General,LogErrors,LogSql,TraceCalls", listed)
        Assert.Contains("[General]" & Environment.NewLine & "LogErrors=1" & Environment.NewLine, File.ReadAllText(ini))
        File.Delete(ini)
    End Sub

    ''' <summary>Below build 561 the debug flags and sync entries stay hidden.</summary>
    <Fact>
    Public Sub DebugMenuHiddenBelowBuild561()
        ResetRenmeVo()
        NewDriveWithLibrary("560")
        Using f As New RenmeVo.frmMain()
            RaiseLoad(f)
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Never, f.mnuSetDebugFlags.Visibility)
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Never, f.mnuSyncSilentSettings.Visibility)
        End Using
    End Sub

    ''' <summary>Sync silent settings says so when the client service is not installed, else writes the server into its config file.</summary>
    <Fact>
    Public Sub SyncSilentSettings()
        ResetRenmeVo()
        Dim config As String = Path.Combine(NewDriveWithLibrary(), "FenbeNex Client Service", "FenbenexClientService.exe.config")
        Using d As New Dialogs(), f As New RenmeVo.frmMain()
            RaiseLoad(f)
            ClickMenu(f, "Tools", "Options", "Sync silent settings")
            Directory.CreateDirectory(Path.GetDirectoryName(config))
            File.WriteAllText(config, "<configuration><applicationSettings><FenbenexClientService.My.MySettings><setting name=""Server"" serializeAs=""String""><value>old</value></setting></FenbenexClientService.My.MySettings></applicationSettings></configuration>")
            ClickMenu(f, "Tools", "Options", "Sync silent settings")
            Assert.Equal({"Nothing to be done since Fenbenex Client Updater Service is not installed.", "Silent mode settings have been sucessfully updated."}, d.Texts)
        End Using
        Assert.Contains("<value>" & Server & "</value>", File.ReadAllText(config))
    End Sub

    ''' <summary>File > Exit closes at once; while an update runs it asks first: No keeps the window, Yes closes it.</summary>
    <Fact>
    Public Sub ExitWarnsWhileAnUpdateRuns()
        ResetRenmeVo()
        Using d As New Dialogs(DialogResult.No)
            Dim f As New RenmeVo.frmMain()
            Dim h As IntPtr = f.Handle
            ClickMenu(f, "File", "Exit")
            Assert.True(WaitFor(Function() f.IsDisposed, 5), "first " & d.AllText())
            Assert.Empty(d.Texts)
            Dim g As New RenmeVo.frmMain()
            h = g.Handle
            g.GetType().GetField("m_bUpdating", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(g, True)
            ClickMenu(g, "File", "Exit")
            Assert.False(WaitFor(Function() g.IsDisposed, 2))
            d.Answer = DialogResult.Yes
            ClickMenu(g, "File", "Exit")
            Assert.True(WaitFor(Function() g.IsDisposed, 5), "second " & d.AllText())
            Assert.Equal(2, d.Texts.Count)
            Assert.All(d.Texts, Sub(t) Assert.StartsWith("Are you sure you want to cancel the update?", t))
        End Using
    End Sub

    ''' <summary>In auto mode the listed files are updated without a click; then the window closes and starts the -EXE program.</summary>
    <Fact>
    Public Sub AutoModeUpdatesClosesAndRelaunches()
        ResetRenmeVo()
        Dim drive As String = NewDrive()
        ClearProducts()
        AddProduct("auto.txt", #1/2/2026#, "\\Auto", 0, "w", "ES", Text.Encoding.ASCII.GetBytes("auto"))
        RenmeVo.GlobalMod.g_sMacVersion = "ES"
        RenmeVo.GlobalMod.g_sFileDataXML = Path.Combine(drive, "Files.xml")
        RenmeVo.GlobalMod.InitializeFileSettings()
        RenmeVo.Start.UpdaterMode = RenmeVo.Start.UpdateMode.Auto
        RenmeVo.Start.sCallingEXE = CallerScript(Path.Combine(drive, "relaunched"))
        Try
            Using served As New InteropServed(), d As New Dialogs()
                Dim f As New RenmeVo.frmMain()
                Dim h As IntPtr = f.Handle
                Assert.True(RenmeVo.GlobalMod.SetSqlConnwDB(Server, "FenbeNex", "wisysuser", "x", False, "", ""))
                f.dataSetHead()
                Assert.Equal(0L, RenmeVo.GlobalMod.FillDataSet(RenmeVo.GlobalMod.GetDataSetwConn(RenmeVo.GlobalMod.BuildSqlString("ES", " <> 'RenmeVo.exe' ")), 0, "", "", "", "", "", False, 0, ""))
                CallPrivate(f, "bwCheckFiles_ProgressChanged", f, New ComponentModel.ProgressChangedEventArgs(100, Nothing))
                Assert.True(WaitFor(Function() f.IsDisposed, 60))
                Assert.Equal({"Successfully Updated Workstation"}, d.Texts)
            End Using
            Assert.Equal("auto", File.ReadAllText(Path.Combine(drive, "Auto", "auto.txt")))
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(drive, "relaunched")), 20))
        Finally
            RenmeVo.Start.UpdaterMode = RenmeVo.Start.UpdateMode.Normal
            RenmeVo.Start.sCallingEXE = ""
        End Try
    End Sub

    ''' <summary>Silent mode, as users run it, shows no window and logs the licence refusal to the event log; behind the check the update runs only when the AUTO row allows it, writes the files and logs its steps.</summary>
    <Fact>
    Public Sub SilentModeLogsAndUpdates()
        ResetRenmeVo()
        Dim drive As String = NewDrive()
        Dim before As Integer = EventMessages().Count
        WithProgram(BuiltExe("RenmeVo"), "-MS -R" & Server, Sub(p) Assert.True(p.WaitForExit(60000)))
        Assert.Equal({"RenmeVo.clsSilent: RenmeVo.clsSilent @New()", "RenmeVo.clsSilent: Error: Unable to find License Type."}, EventMessages().Skip(before))

        ClearProducts()
        AddProduct("silent.txt", #1/2/2026#, "\\Silent", 0, "w", "ES", Text.Encoding.ASCII.GetBytes("silent"))
        RenmeVo.GlobalMod.g_sMacVersion = "ES"
        RenmeVo.GlobalMod.g_sFileDataXML = Path.Combine(drive, "Files.xml")
        RenmeVo.GlobalMod.InitializeFileSettings()
        Assert.True(RenmeVo.GlobalMod.SetSqlConnwDB(Server, "FenbeNex", "wisysuser", "x", False, "", ""))
        RenmeVo.GlobalMod.dataSetHead()
        Assert.Equal(0L, RenmeVo.GlobalMod.FillDataSet(RenmeVo.GlobalMod.GetDataSetwConn(RenmeVo.GlobalMod.BuildSqlString("ES", " <> 'RenmeVo.exe' ")), 0, "", "", "", "", "", True, 0, ""))
        Dim silent As New RenmeVo.clsSilent()
        Assert.Equal(0, CallPrivate(silent, "isOkToUpdate"))
        Sqlite("insert into wsCompaniesUpdater(Contract, Version, CompanyDB, Selected) values ('auto', NULL, NULL, 1)")
        Try
            Assert.Equal(1, CallPrivate(silent, "isOkToUpdate"))
            Using New InteropServed()
                Assert.Equal(0L, CallPrivate(silent, "UpdateClient", False, True, "", 1))
            End Using
        Finally
            Sqlite("delete from wsCompaniesUpdater")
        End Try
        Assert.Equal("silent", File.ReadAllText(Path.Combine(drive, "Silent", "silent.txt")))
        Assert.Contains("<File>PESsilent.txtw</File>", File.ReadAllText(Path.Combine(drive, "Files.xml")))
        Assert.Contains("RenmeVo.clsSilent: Finished updating Workstation", EventMessages())
    End Sub
End Class
