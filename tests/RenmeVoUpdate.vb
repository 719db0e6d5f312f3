''' <summary>
''' RenmeVo's update jobs behind the licence check, one short test each, through the code
''' that LoadFiles, the Update button and the menu run once the check has passed.
''' </summary>
<Collection("Workstation")>
Public Class RenmeVoUpdate
    Private Shared ReadOnly Version As New Date(2026, 3, 1, 9, 30, 0)

    ''' <summary>The ES client is found from its registry keys; with two clients the version window asks once; the choice is kept in SOFTWARE\FenbeNex, made on a first run.</summary>
    <Fact>
    Public Sub FindsTheErpClientAndAsksForTheVersionOnce()
        ' PrepareWorkstation deletes and recreates SOFTWARE\FenbeNex and the Exact key tree, so it
        ' must run before any registry value is written here, or those values would be wiped.
        Dim sDrive As String = PrepareWorkstation()
        Dim lm = Microsoft.Win32.Registry.LocalMachine
        ' The server and instance are stored with a space between them, yet GetESInfo is expected
        ' to hand back "SRV01\SQLEXPRESS", so the space comes back as a backslash.
        lm.OpenSubKey("SOFTWARE\FenbeNex", True).SetValue("UpdaterServer", "SRV01 SQLEXPRESS")
        Dim sES As String = Path.Combine(sDrive, "Exact Software"), sProg As String = Path.Combine(sDrive, "Macola")
        Directory.CreateDirectory(sES)
        Directory.CreateDirectory(sProg)
        ' The path prefix is the Wow6432Node form that PrepareWorkstation set, and the Root value
        ' under its Paths key is where the client folder is read from.
        lm.CreateSubKey(RenmeVo.GlobalMod.CEXACTINFOLM & "Paths").SetValue("Root", sES)
        Dim sServer As String = "", sPath As String = "", sESDrive As String = "", sErr As String = ""
        Assert.True(RenmeVo.GlobalMod.GetESInfo(sServer, sPath, sESDrive, sErr), sErr)
        ' The drive is expected to be the first three characters of the Root path, so a root of
        ' X:\Exact Software gives X:\.
        Assert.Equal({"SRV01\SQLEXPRESS", sES, sES.Substring(0, 3)}, {sServer, sPath, sESDrive})

        ' Counts how often the version window is raised; two passes are made below, and exactly
        ' one window is expected.
        Dim iShown As Integer = 0
        Using d As New Dialogs(), f As New RenmeVo.frmMain()
            ' The Dialogs handler is keyed by form name. It picks option index 1, ticks the
            ' don't-ask box and clicks OK. Index 1 is what is later read back as "Progression" and
            ' stored as Version "1".
            d.Handlers("frmMacolaVersion") = Sub(frm)
                                                 iShown += 1
                                                 Dim m = DirectCast(frm, RenmeVo.frmMacolaVersion)
                                                 m.rgVersion.SelectedIndex = 1
                                                 m.chkDontAsk.Checked = True
                                                 m.btOK.PerformClick()
                                             End Sub
            ' The first pass raises the window and saves the choice with don't-ask set. The second
            ' pass must take the saved choice without asking, which keeps iShown at 1.
            For i = 1 To 2
                Dim sTarget As String = "", sVersion As String = ""
                ' GetMacVersion returns 0 on success and fills the target folder and version name
                ' through its ByRef arguments.
                Assert.Equal(0L, f.GetMacVersion(sPath, sProg, sTarget, sVersion))
                Assert.Equal({"Progression", sProg}, {sVersion, sTarget})
            Next
            Assert.Equal(1, iShown)
            ' An empty AllText means no message box was raised during either pass.
            Assert.Equal("", d.AllText())
        End Using
        Dim reg = lm.OpenSubKey("SOFTWARE\FenbeNex")
        ' Both values are stored as strings: the don't-ask flag as "True" and the chosen option
        ' index as "1".
        Assert.Equal({"True", "1"}, {CStr(reg.GetValue("DontAskForVersion")), CStr(reg.GetValue("Version"))})

        ' On a first run LoadFiles makes the key and keeps the chosen version in it.
        lm.DeleteSubKeyTree("SOFTWARE\FenbeNex")
        ' CreateFenbenexReg recreates the deleted key and returns it writable. The value set on it
        ' must still be there after the form is disposed.
        Using f As New RenmeVo.frmMain()
            f.CreateFenbenexReg().SetValue("ClientUpdaterVer", "Progression")
        End Using
        Assert.Equal("Progression", lm.OpenSubKey("SOFTWARE\FenbeNex").GetValue("ClientUpdaterVer"))
    End Sub

    ''' <summary>BrinoVex.exe is renewed from the server; a newer RenmeVo.exe there hands over to it with the connection string, kept off its command line.</summary>
    <Fact>
    Public Sub RenewsBrinoVexAndHandsOverForANewerRenmeVo()
        Dim sDrive As String = PrepareWorkstation()
        ' ClearProducts empties the server's product rows, so the only rows counted are the ones
        ' added below.
        ClearProducts()
        ' The served BrinoVex is a shell script that writes its arguments, a "|", and the
        ' FENBENEX_CONNECTION environment variable into handed-over.txt. The later check that the
        ' text starts with "|" therefore shows the arguments were empty and the connection string
        ' travelled in the environment.
        Dim brinoVex As Byte() = Text.Encoding.ASCII.GetBytes("#!/bin/sh" & vbLf & "printf '%s|%s' ""$*"" ""$FENBENEX_CONNECTION"" > handed-over.txt" & vbLf)
        AddProduct("BrinoVex.exe", Version, "", 0, "w", "ES", brinoVex)
        ' The server's RenmeVo.exe is 100 bytes and stamped Version. The local copy is 90 bytes
        ' and recorded a week earlier, so CheckForNewUpdater must see the server copy as newer.
        AddProduct("RenmeVo.exe", Version, "", 0, "w", "ES", Bytes(100, 1))
        Dim sClientDir As String = Path.Combine(sDrive, "Program Files (x86)", "FenbeNex", "Client Updater")
        Directory.CreateDirectory(sClientDir)
        File.WriteAllBytes(Path.Combine(sClientDir, "RenmeVo.exe"), Bytes(90, 2))
        ' Records the local file's time under its bare name, seven days before Version.
        RenmeVo.GlobalMod.SetFileDateTime("RenmeVo.exe", Inv(Version.AddDays(-7)))
        ' The connection has to exist before UpdateClientRenew and the queries that follow.
        Connect()
        Using d As New Dialogs(), f As New RenmeVo.frmMain()
            f.UpdateClientRenew()
            ' The script has to arrive byte for byte in the Client Updater folder, where
            ' LaunchBrinoVex starts it.
            Assert.Equal(brinoVex, File.ReadAllBytes(Path.Combine(sClientDir, "BrinoVex.exe")))

            ' dataSetHead is called before GetDataSetwConn, in the same order that ListFiles uses.
            RenmeVo.GlobalMod.dataSetHead()
            Dim iCount As Integer = 0
            ' The "= 'RenmeVo.exe'" filter selects only the updater's own row, so iCount can reach
            ' 1 only through that newer copy.
            f.CheckForNewUpdater(RenmeVo.GlobalMod.GetDataSetwConn(RenmeVo.GlobalMod.BuildSqlString("ES", "= 'RenmeVo.exe'")), iCount, "", "", "", "", Environment.UserName, False, 0)
            Assert.Equal(1, iCount)
            ' The arguments are held in an array so that any ByRef results written by the private
            ' method land back in it.
            Dim args As Object() = {RenmeVo.GlobalMod.g_sServer, ""}
            Assert.Equal(0, CallPrivate(f, "LaunchBrinoVex", args))
            ' The script runs in another process, so the test polls until the file exists and is
            ' non-empty. The file can exist before the text is written.
            Assert.True(WaitFor(Function() File.Exists("handed-over.txt") AndAlso File.ReadAllText("handed-over.txt").Length > 0))
            ' Only the part up to "Password=" is compared: catalog FenbeNex and user wisysuser.
            Assert.StartsWith("|data source=" & Server & ";initial catalog=FenbeNex;User Id=wisysuser;Password=", File.ReadAllText("handed-over.txt"))
            Assert.Equal("", d.AllText())
        End Using
    End Sub

    ''' <summary>The files due for the client's release are shown in the grid with the count line.</summary>
    <Fact>
    Public Sub ListsTheFilesToUpdateInTheGrid()
        PrepareWorkstation()
        ClearProducts()
        ' Two rows are for the ES release and one for Prog. Listing with base "Exact" counts 2,
        ' which leaves Other.dll out.
        AddProduct("Tool.exe", Version, "Tools", 0, "w", "ES", Bytes(1500, 1))
        AddProduct("Readme.txt", Version, "", 0, "w", "ES", Bytes(20, 2))
        AddProduct("Other.dll", Version, "", 0, "w", "Prog", Bytes(20, 3))
        Assert.Equal(2, ListFiles("Exact"))
        Using d As New Dialogs(), f As New RenmeVo.frmMain()
            ' A ProgressChanged at 100 percent is what fills the count label, enables the button
            ' and loads the grid, as asserted below.
            CallPrivate(f, "bwCheckFiles_ProgressChanged", Nothing, New ComponentModel.ProgressChangedEventArgs(100, Nothing))
            Assert.Equal("There are 2 files to update", f.LblCount.Text)
            Assert.True(f.btGetFiles.Enabled)
            Assert.Equal(2, f.gvFiles.RowCount)
            ' Joins a row's four column values with "|" so that each row can be checked in a
            ' single comparison.
            Dim cells = Function(r As Integer) String.Join("|", {"itemcode", "size", "targetdir", "fileversion"}.Select(Function(c) CStr(f.gvFiles.GetRowCellValue(r, c))))
            ' Readme.txt sorts first. Its 20 bytes show as "20 B", and its empty subfolder gives
            ' target "Exact". Tool.exe's 1500 bytes show as "1.5 KB", and its "Tools" subfolder
            ' gives "Exact\Tools".
            Assert.Equal("Readme.txt|20 B|Exact|" & Inv(Version), cells(0))
            Assert.Equal("Tool.exe|1.5 KB|Exact\Tools|" & Inv(Version), cells(1))
            Assert.IsAssignableFrom(Of Drawing.Image)(f.gvFiles.GetRowCellValue(1, "icon"))
            Assert.Equal("", d.AllText())
        End Using
    End Sub

    ''' <summary>Update puts the files, the shortcut and the interop library in place and records the history and the batch.</summary>
    <Fact>
    Public Sub UpdateButtonPutsFilesInTheirFoldersAndRecordsThem()
        Dim sDrive As String = PrepareWorkstation()
        ClearProducts()
        Sqlite("delete from wsHistUpdater")
        ' This Done row is the source of the CurVer values checked at the end: Version 3.0 and
        ' Batch 12, with a default value of 3.0.12.
        Sqlite("insert into wsHistUpdater(Contract, FName, FSize, FStatus, FDate, FDesc, FVersion, FDone) values('PES', 'Batch12.zip', '12', 'Done', 'Update', 'Batch 12', '3.0', 1)")
        Dim tool As Byte() = Bytes(1500, 1), readme As Byte() = Bytes(20, 2)
        ' With the 64-bit state that PrepareWorkstation sets, a target of \\Program Files\Acme is
        ' expected to land under Program Files (x86)\Acme.
        AddProduct("Tool.exe", Version, "\\Program Files\Acme", 0, "w", "ES", tool)
        AddProduct("Readme.txt", Version, "", 0, "w", "ES", readme)
        ' The shortcut row's type is "S". Its text is expected back with both paths rewritten to
        ' Program Files (x86).
        AddProduct("Acme.lnk", Version, "\\Users\Public\Desktop", 0, "S", "ES", Text.Encoding.UTF8.GetBytes("TargetPath=C:\Program Files\Acme\Tool.exe" & vbCrLf & "WorkingDirectory=C:\Program Files\Acme" & vbCrLf))
        ' Adds the interop row and notes whether a copy already sat beside the host. The Finally
        ' block disposes it, so a new copy is removed even when an assertion fails.
        Dim served As New InteropServed()
        ' The count stays at 2 even with the shortcut and interop rows added. The history below
        ' also holds only Tool and Readme.
        Assert.Equal(2, ListFiles("Exact"))
        Try
            Using d As New Dialogs(), f As New RenmeVo.frmMain()
                CallPrivate(f, "bwCheckFiles_ProgressChanged", Nothing, New ComponentModel.ProgressChangedEventArgs(100, Nothing))
                f.UpdateClick()
                ' The update runs on bwUpdate, so the test waits up to 60 for its first message.
                Assert.True(WaitFor(Function() d.Texts.Count > 0, 60))
                Assert.Equal("Successfully Updated Workstation", d.AllText())
                Assert.Equal("Close", f.btClose.Text)
                ' Waits for the worker to finish before the form is disposed, so the file checks
                ' below see the completed work.
                Assert.True(WaitFor(Function() Not f.bwUpdate.IsBusy))
            End Using
            Assert.Equal(tool, File.ReadAllBytes(Path.Combine(sDrive, "Program Files (x86)", "Acme", "Tool.exe")))
            Assert.Equal(readme, File.ReadAllBytes(Path.Combine(sDrive, "Exact", "Readme.txt")))
            Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Interop.IWshRuntimeLibrary.dll")), File.ReadAllBytes(served.Copy))
            Assert.Equal({"TargetPath=C:\Program Files (x86)\Acme\Tool.exe", "WorkingDirectory=C:\Program Files (x86)\Acme"}, File.ReadAllLines(Path.Combine(sDrive, "Users", "Public", "Desktop", "Acme.lnk")))
            ' Each history key is contract, then file name, then type, for example "PES" &
            ' "Readme.txt" & "w" gives PESReadme.txtw, and each maps to the attachment time.
            Assert.Equal({"PESReadme.txtw=" & Inv(Version), "PESTool.exew=" & Inv(Version)}, History())
            Dim curVer = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex\CurVer\PES")
            Assert.Equal({"3.0.12", "3.0", "12"}, {"", "Version", "Batch"}.Select(Function(s) CStr(curVer.GetValue(s))).ToArray())
            ' Once the history matches the server's times, listing again finds nothing to update.
            Assert.Equal(0, ListFiles("Exact"))
        Finally
            served.Dispose()
        End Try
    End Sub

    ''' <summary>Update All, confirmed, deletes Files.xml and AutoUpdater.log and checks the server again.</summary>
    <Fact>
    Public Sub UpdateAllPurgesTheHistoryAndChecksAgain()
        PrepareWorkstation()
        ' Writes a history entry with the same key shape as the one above, so there is something
        ' for Update All to purge.
        RenmeVo.GlobalMod.SetFileDateTime("PESTool.exew", Inv(Version))
        Dim sLog As String = Path.GetFullPath(Path.Combine(Application.StartupPath, "..", "AutoUpdater.log"))
        File.WriteAllText(sLog, "earlier run")
        Try
            ' The Dialogs answer of Yes confirms the irreversible-operation notice.
            Using d As New Dialogs(DialogResult.Yes), f As New RenmeVo.frmMain()
                CallPrivate(f, "mnuUpdateAll_ItemClick", Nothing, Nothing)
                ' Both files are already gone when the menu handler returns. Only the recheck that
                ' follows is awaited.
                Assert.False(File.Exists(RenmeVo.GlobalMod.g_sFileDataXML))
                Assert.False(File.Exists(sLog))
                Assert.True(WaitFor(Function() d.Texts.Count > 1))
                Assert.StartsWith("NOTICE: This operation is irreversible", d.Texts(0))
                ' The recheck reads the licence type. With no licence row in the test database, it
                ' stops at this error after the notice.
                Assert.StartsWith("Error: Unable to find License Type.", d.Texts(1))
            End Using
        Finally
            ' Deletes the log even when an assertion fails, since it sits outside the drive this
            ' test made.
            File.Delete(sLog)
        End Try
    End Sub
End Class

''' <summary>RenmeVo's state as Start.Main (64-bit) and LoadFiles leave it before the jobs behind the licence check.</summary>
Friend Module RenmeVoWorkstation
    ''' <summary>A new drive; module state as a new 64-bit process; SOFTWARE\FenbeNex and an empty Files.xml as LoadFiles makes them; the ES client chosen.</summary>
    Function PrepareWorkstation() As String
        ' ResetRenmeVo runs first so that module state left by an earlier test cannot leak into
        ' this one.
        ResetRenmeVo()
        Dim sDrive As String = NewDrive()
        RenmeVo.GlobalMod.b64Bit = True
        RenmeVo.GlobalMod.CEXACTINFOCU = "Software\Exact\Exact for Windows\4.0\"
        RenmeVo.GlobalMod.CEXACTINFOLM = "Software\Wow6432Node\Exact\Exact for Windows\4.0\"
        RenmeVo.GlobalMod.CPROGWFE = "SOFTWARE\Wow6432Node\Macola\Versions\Progression Workflow Explorer"
        RenmeVo.GlobalMod.CPROGMAIN = "SOFTWARE\Wow6432Node\Macola\Versions\Progression"
        RenmeVo.GlobalMod.sVersionDontAsk = "False"
        RenmeVo.GlobalMod.iVerNum = 0
        RenmeVo.GlobalMod.g_sMacVersion = "ES"
        Dim lm = Microsoft.Win32.Registry.LocalMachine
        ' Passing False means a missing key is not an error.
        lm.DeleteSubKeyTree("SOFTWARE\FenbeNex", False)
        lm.DeleteSubKeyTree("Software\Wow6432Node\Exact", False)
        ' Leaves an empty key, as a first LoadFiles would. Close releases the handle.
        lm.CreateSubKey("SOFTWARE\FenbeNex").Close()
        RenmeVo.GlobalMod.InitializeFileSettings()
        RenmeVo.GlobalMod.g_sAppDataDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Fenbenex\Updater"
        RenmeVo.GlobalMod.g_sFileDataXML = RenmeVo.GlobalMod.g_sAppDataDir & "\Files.xml"
        Directory.CreateDirectory(RenmeVo.GlobalMod.g_sAppDataDir)
        ' Writes the still-empty dsFiles as Files.xml, which History later reads back.
        RenmeVo.GlobalMod.dsFiles.WriteXml(RenmeVo.GlobalMod.g_sFileDataXML)
        Return sDrive
    End Function

    ''' <summary>Connects to the stand-in as LoadFiles does; returns the connection string.</summary>
    Function Connect() As String
        Dim sConn As String = "", sErr As String = ""
        Assert.True(RenmeVo.GlobalMod.SetSqlConnwDB(Server, RenmeVo.GlobalMod.g_sMSLLOCKDB, "wisysuser", "x", True, sConn, sErr), sErr)
        Return sConn
    End Function

    ''' <summary>LoadFiles' listing: the server's rows for the release, routed by FillDataSet with sBase as the client folder; returns the count.</summary>
    Function ListFiles(sBase As String) As Integer
        Connect()
        RenmeVo.GlobalMod.dataSetHead()
        Dim iCount As Integer = 0, sErr As String = ""
        ' The " <> 'RenmeVo.exe' " filter keeps the updater's own row out of the listing, so it
        ' never counts toward the number returned.
        Dim ds As DataSet = RenmeVo.GlobalMod.GetDataSetwConn(RenmeVo.GlobalMod.BuildSqlString(RenmeVo.GlobalMod.g_sMacVersion, " <> 'RenmeVo.exe' "))
        ' sBase is passed as both client folders. A return of 0 means success, with the count
        ' written to iCount.
        Assert.Equal(0L, RenmeVo.GlobalMod.FillDataSet(ds, iCount, RenmeVo.GlobalMod.g_sWinDrive, sBase, sBase, "", Environment.UserName, False, 0, sErr))
        Return iCount
    End Function

    ''' <summary>Files.xml as "File=AttachmentDateTime" lines, sorted.</summary>
    Function History() As String()
        Dim ds As New DataSet()
        ds.ReadXml(RenmeVo.GlobalMod.g_sFileDataXML)
        ' A Files.xml holding no rows can read back with no tables, so an empty array is returned.
        If ds.Tables.Count = 0 Then Return {}
        ' The ordinal sort gives the same order under any culture, which keeps the array
        ' comparison stable.
        Return ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) r("File").ToString() & "=" & r("AttachmentDateTime").ToString()).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    Function Bytes(iLength As Integer, iSeed As Integer) As Byte()
        ' Byte i is (i*7 + seed) mod 256, so seed 1 gives 1, 8, 15 and so on. Different seeds make
        ' different contents, so a swapped file fails its byte comparison.
        Return Enumerable.Range(0, iLength).Select(Function(i) CByte((i * 7 + iSeed) Mod 256)).ToArray()
    End Function

    Function Inv(d As Date) As String
        ' Uses the invariant culture so that expected strings match whatever the machine's culture
        ' is.
        Return d.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Calls a member that only reflection reaches; ByRef arguments come back in args.</summary>
    Function CallPrivate(target As Object, sName As String, ParamArray args() As Object) As Object
        ' The target is either a Type, for static members, or an instance.
        Dim t As Type = If(TypeOf target Is Type, DirectCast(target, Type), target.GetType())
        Dim m = t.GetMethod(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static)
        ' Invoke gets Nothing as its target for a static member. It writes ByRef results back into
        ' args.
        Return m.Invoke(If(TypeOf target Is Type, Nothing, target), args)
    End Function
End Module
