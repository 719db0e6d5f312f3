''' <summary>The rules and error paths that RenmeVo's update jobs rest on.</summary>
<Collection("Workstation")>
Public Class RenmeVoRules
    ''' <summary>
    ''' Fixed server timestamp shared by the rows and the history entries, so equal, older and newer
    ''' versions come from one value with AddDays.
    ''' </summary>
    Private Shared ReadOnly V As New Date(2026, 3, 1, 9, 30, 0)

    ''' <summary>Server rows as GetDataSetwConn(BuildSqlString(...)) returns them: itemcode, size, fileversion, targetdir, register, filetype, Contract.</summary>
    Private Shared Function ServerRows(ParamArray rows()() As Object) As DataSet
        Dim t As New DataTable()
        t.Columns.Add("itemcode")
        ' Typed columns let a row carry DBNull in size, which is how the unreadable-row case below
        ' makes FillDataSet fail.
        t.Columns.Add("size", GetType(Integer))
        t.Columns.Add("fileversion", GetType(Date))
        t.Columns.Add("targetdir")
        t.Columns.Add("register", GetType(Integer))
        t.Columns.Add("filetype")
        t.Columns.Add("Contract")
        ' Each array fills the columns by position, so its values must follow the column order
        ' above.
        For Each r In rows
            t.Rows.Add(r)
        Next
        Dim ds As New DataSet()
        ds.Tables.Add(t)
        Return ds
    End Function

    ''' <summary>
    ''' Reads one column of the first table as text in row order, so an assertion also pins the
    ''' order in which rows were listed.
    ''' </summary>
    Private Shared Function Column(ds As DataSet, sName As String) As String()
        Return ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) r(sName).ToString()).ToArray()
    End Function

    Private Shared Function Fill(ds As DataSet, ByRef iCount As Integer, sPath As String, sES As String, sProg As String, iAuto As Integer, ByRef sErr As String) As Long
        ' Each call starts with dataSetHead, and the later single-row assertions expect the lists
        ' to hold only that call's rows.
        RenmeVo.GlobalMod.dataSetHead()
        Return RenmeVo.GlobalMod.FillDataSet(ds, iCount, "C:\", sPath, sES, sProg, "user", False, iAuto, sErr)
    End Function

    <Fact>
    Public Sub FillDataSet_RoutesRowsAndSkipsWhatTheHistoryShowsInstalled()
        PrepareWorkstation()
        Dim gb As New Date(2026, 3, 13, 9, 30, 0)
        ' Local copies stand for what the workstation already has; new.dll, gone.dll and font2.ttf
        ' are left absent on purpose.
        Directory.CreateDirectory("Exact")
        For Each s In {"same.dll", "newer.dll", "font.ttf", "gb.dll", "done.exe"}
            File.WriteAllText(Path.Combine("Exact", s), "x")
        Next
        ' History keys join contract, item code and file type, e.g. PES + same.dll + w gives
        ' PESsame.dllw; done.exe is a runtime, so its key ends in r.
        For Each s In {"PESsame.dllw", "PESgone.dllw", "PESdone.exer"}
            RenmeVo.GlobalMod.SetFileDateTime(s, Inv(V))
        Next
        ' A history one day older than the server row makes newer.dll due even though the file is
        ' present.
        RenmeVo.GlobalMod.SetFileDateTime("PESnewer.dllw", Inv(V.AddDays(-1)))
        ' This entry is written day-first, yet gb.dll is still skipped, so the stored text must
        ' read as the same moment as the server version.
        RenmeVo.GlobalMod.SetFileDateTime("PESgb.dllw", gb.ToString(New Globalization.CultureInfo("en-GB")))
        Dim ds = ServerRows({"new.dll", 999, V, "", 0, "w", "PES"}, {"same.dll", 1, V, "", 0, "w", "PES"},
                            {"gone.dll", 1, V, "", 0, "w", "PES"}, {"newer.dll", 1500, V, "", 0, "w", "PES"},
                            {"gb.dll", 1, gb, "", 0, "w", "PES"}, {"font.ttf", 1, V, "", 0, "f", "PES"},
                            {"font2.ttf", 1536000, V, "", 0, "f", "PES"}, {"setup.exe", 1, V, "", 0, "r", "PES"},
                            {"done.exe", 1, V, "", 0, "r", "PES"}, {"desk.lnk", 1, V, "", 0, "S", "PES"},
                            {"menu.lnk", 1, V, "Acme", 0, "M", "PES"})
        Dim iCount As Integer = 1, sErr As String = ""
        Assert.Equal(0L, Fill(ds, iCount, "Exact", "", "", 0, sErr))
        Assert.Equal(5, iCount)
        ' Worked routing: same.dll and gb.dll match their history and exist, font.ttf exists, so
        ' all three are skipped; gone.dll has history but no file, so it is listed again; types w
        ' and f share this list.
        Assert.Equal({"new.dll", "gone.dll", "newer.dll", "font2.ttf"}, Column(RenmeVo.GlobalMod.dsCreateFiles, "itemcode"))
        ' Sizes are formatted from bytes: 999 stays "999 B", 1500 gives "1.5 KB" and 1536000 gives
        ' "1.54 MB", which fits dividing by 1000 per step and rounding to two places.
        Assert.Equal({"999 B", "1 B", "1.5 KB", "1.54 MB"}, Column(RenmeVo.GlobalMod.dsCreateFiles, "size"))
        ' setup.exe has no history and is listed; done.exe has a matching history and a local
        ' file, so it is left out.
        Assert.Equal({"setup.exe"}, Column(RenmeVo.GlobalMod.dsRuntimes, "itemcode"))
        ' Types S and M both go to the shortcut list, whatever their target folder.
        Assert.Equal({"desk.lnk", "menu.lnk"}, Column(RenmeVo.GlobalMod.dsShortcuts, "itemcode"))

        ' Auto (-1) lists every file again; runtimes still go to their own list.
        iCount = 0
        Assert.Equal(0L, Fill(ds, iCount, "Exact", "", "", -1, sErr))
        ' The order follows the server rows, with the previously skipped rows back in their
        ' places.
        Assert.Equal({"new.dll", "same.dll", "gone.dll", "newer.dll", "gb.dll", "font.ttf", "font2.ttf"}, Column(RenmeVo.GlobalMod.dsCreateFiles, "itemcode"))
        Assert.Equal({"setup.exe", "done.exe"}, Column(RenmeVo.GlobalMod.dsRuntimes, "itemcode"))

        ' A row the code cannot read gives the step it reached.
        Assert.Equal(-1L, Fill(ServerRows({"bad.dll", DBNull.Value, V, "", 0, "w", "PES"}), iCount, "Exact", "", "", 0, sErr))
        Assert.StartsWith("FillDataSet Error 16: ", sErr)
    End Sub

    <Fact>
    Public Sub FillDataSet_ChoosesEachRowsFolder()
        PrepareWorkstation()
        Dim ds = ServerRows({"a.dll", 1, V, "", 0, "w", "PES"}, {"b.dll", 1, V, "bin", 0, "w", "PES"},
                            {"c.dll", 1, V, "\\Windows\System32", 0, "w", "PES"}, {"d.dll", 1, V, "\Shared\Lib", 0, "w", "PES"},
                            {"e.lnk", 1, V, "", 0, "S", "PES"}, {"f.lnk", 1, V, "Acme", 0, "M", "PES"})
        Dim iCount As Integer = 0, sErr As String = ""
        ' With no explicit path the ES path is the base, and the Progression path is ignored while
        ' it is set.
        Assert.Equal(0L, Fill(ds, iCount, "", "C:\Program Files\Exact", "C:\Macola", 0, sErr))
        ' Worked targets with b64Bit on: empty targetdir takes the base moved to the (x86) folder,
        ' "bin" is appended to it, a double-backslash path is joined to the C:\ that Fill passes
        ' and moved for bitness, and a single-backslash path is kept as given.
        Assert.Equal({"C:\Program Files (x86)\Exact", "C:\Program Files (x86)\Exact\bin", "C:\Windows\SysWOW64", "\Shared\Lib"}, Column(RenmeVo.GlobalMod.dsCreateFiles, "targetdir"))
        ' S shortcuts go to the Desktop; M shortcuts go under Start Menu\Programs plus the row's
        ' targetdir.
        Assert.Equal({Environment.GetFolderPath(Environment.SpecialFolder.Desktop), Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\Programs\Acme"}, Column(RenmeVo.GlobalMod.dsShortcuts, "targetdir"))

        ' The explicit path comes first, then the ES path, then the Progression path.
        Dim one = ServerRows({"a.dll", 1, V, "", 0, "w", "PES"})
        Fill(one, iCount, "D:\Chosen", "C:\ES", "C:\Macola", 0, sErr)
        Assert.Equal({"D:\Chosen"}, Column(RenmeVo.GlobalMod.dsCreateFiles, "targetdir"))
        ' With the explicit and ES paths both empty the Progression path is used, and being
        ' outside Program Files it is not moved.
        Fill(one, iCount, "", "", "C:\Macola", 0, sErr)
        Assert.Equal({"C:\Macola"}, Column(RenmeVo.GlobalMod.dsCreateFiles, "targetdir"))
    End Sub

    <Fact>
    Public Sub BuildSqlString_SelectsTheReleaseAndLeavesOutTheExcluded()
        PrepareWorkstation()
        ClearProducts()
        Dim b As Byte() = Bytes(5, 1)
        AddProduct("a.dll", V, "", 1, "w", "ES", b)
        AddProduct("b.dll", V, "", 0, "6", "Prog", b)
        AddProduct("RenmeVo.exe", V, "", 0, "w", "ES", b)
        AddProduct("BrinoVex.exe", V, "", 0, "w", "ES", b)
        AddProduct("empty.dll", V, "", 0, "w", "ES", New Byte() {})
        AddProduct("other.dat", V, "", 0, "x", "ES", b)
        ' Inserted without an attachment, so this row's attachment is null and it must not be
        ' selected.
        Sqlite("insert into wsProductUpdater(itemcode, register, filetype, release) values('null.dll', 0, 'w', 'ES')")
        Connect()
        ' Runs the built query against the connected database and joins the returned item codes in
        ' order.
        Dim q = Function(sVersion As String, sExclude As String) String.Join(",", Column(RenmeVo.GlobalMod.GetDataSetwConn(RenmeVo.GlobalMod.BuildSqlString(sVersion, sExclude)), "itemcode"))
        ' Only ES rows with a non-empty attachment and a known file type return: empty.dll,
        ' null.dll and other.dat (type x) are dropped, whatever register says.
        Assert.Equal("BrinoVex.exe,RenmeVo.exe,a.dll", q("ES", ""))
        ' "Progression" selects rows whose release is Prog, here including file type 6.
        Assert.Equal("b.dll", q("Progression", ""))
        ' An empty version puts no release filter on the query.
        Assert.Equal("b.dll,BrinoVex.exe,RenmeVo.exe,a.dll", q("", ""))
        Assert.Equal("RenmeVo.exe", q("ES", "= 'RenmeVo.exe'"))
        ' The exclusion is a condition fragment whose left-hand item code the query supplies, so
        ' callers can chain more conditions with AND.
        Assert.Equal("a.dll", q("ES", " <> 'RenmeVo.exe'  AND ItemCode <> 'BrinoVex.exe' "))
    End Sub

    <Fact>
    Public Sub SetTargetDir_MovesProgramFilesAndSystem32OnlyOn64Bit()
        PrepareWorkstation()
        ' SetTargetDir changes its argument in place, so the lambda returns the same variable
        ' after the call.
        Dim SetDir = Function(s As String) As String
                         RenmeVo.GlobalMod.SetTargetDir(s)
                         Return s
                     End Function
        ' The Program Files match ignores case, and the replacement is written in its own casing.
        Assert.Equal("C:\Program Files (x86)\Acme", SetDir("C:\program files\Acme"))
        ' A path already under the (x86) folder is left alone, so the move cannot be applied
        ' twice.
        Assert.Equal("C:\PROGRAM FILES (X86)\Acme", SetDir("C:\PROGRAM FILES (X86)\Acme"))
        Assert.Equal("C:\Windows\SysWOW64\x.dll", SetDir("C:\Windows\System32\x.dll"))
        ' A path already holding SysWOW64 stays unchanged even though it also contains System32.
        Assert.Equal("C:\Windows\SysWOW64\System32", SetDir("C:\Windows\SysWOW64\System32"))
        ' Both moves apply to one path, and System32 is replaced outside the Windows folder too.
        Assert.Equal("C:\Program Files (x86)\Acme\SysWOW64", SetDir("C:\Program Files\Acme\System32"))
        RenmeVo.GlobalMod.b64Bit = False
        Assert.Equal("C:\Program Files\Acme\System32", SetDir("C:\Program Files\Acme\System32"))
    End Sub

    <Fact>
    Public Sub CreateShortCut_RewritesProgramFilesForTheBitnessAndKeepsACopy()
        PrepareWorkstation()
        Dim Lines = Function(sFile As String) String.Join("|", File.ReadAllLines(sFile))
        Dim sPlain As String = "TargetPath=C:\Program Files\Acme\Acme.exe|WorkingDirectory=C:\Program Files\Acme"
        Dim sX86 As String = "TargetPath=C:\Program Files (x86)\Acme\Acme.exe|WorkingDirectory=C:\Program Files (x86)\Acme"
        File.WriteAllLines("a.lnk", sPlain.Split("|"c))
        Dim sErr As String = ""
        ' Two passes show the rewrite is stable: the second run must not add another (x86).
        For i = 1 To 2
            Assert.True(RenmeVo.GlobalMod.CreateShortCut("a.lnk", "a.lnk", sErr), sErr)
            Assert.Equal(sX86, Lines("a.lnk"))
        Next
        ' A copy of the rewritten shortcut is kept under Program Files (x86)\Fenbenex\Temp, here
        ' relative to the working directory.
        Assert.Equal(sX86, Lines(Path.Combine("Program Files (x86)", "Fenbenex", "Temp", "a.lnk")))
        RenmeVo.GlobalMod.b64Bit = False
        Assert.True(RenmeVo.GlobalMod.CreateShortCut("a.lnk", "a.lnk", sErr), sErr)
        ' With b64Bit off the (x86) paths are turned back into plain Program Files ones.
        Assert.Equal(sPlain, Lines("a.lnk"))
        ' A missing source returns False, with the error text in the ByRef sErr.
        Assert.False(RenmeVo.GlobalMod.CreateShortCut("none.lnk", "none.lnk", sErr))
        Assert.StartsWith("CreateShortCut - ", sErr)

        ' EditShortCut rewrites the shortcut in place and keeps its other keys.
        RenmeVo.GlobalMod.b64Bit = True
        File.WriteAllLines("e.lnk", (sPlain & "|Arguments=-x").Split("|"c))
        Using f As New RenmeVo.frmMain()
            Assert.True(f.EditShortCut("e.lnk"))
        End Using
        Assert.Equal(sX86 & "|Arguments=-x", Lines("e.lnk"))
    End Sub

    ''' <summary>On a 32-bit workstation (Start.Main's 32-bit keys): no ES client key, no Paths key, no updater server, no FenbeNex key.</summary>
    <Fact>
    Public Sub GetESInfo_FailsOnAMissingKeyOrServer()
        PrepareWorkstation()
        RenmeVo.GlobalMod.b64Bit = False
        RenmeVo.GlobalMod.CEXACTINFOLM = "Software\Exact\Exact for Windows\4.0\"
        Dim lm = Microsoft.Win32.Registry.LocalMachine
        lm.DeleteSubKeyTree("Software\Exact", False)
        Dim sServer As String = "", sPath As String = "", sDrive As String = "", sErr As String = ""
        ' With the client key absent GetESInfo returns False and names the key in sErr.
        Assert.False(RenmeVo.GlobalMod.GetESInfo(sServer, sPath, sDrive, sErr))
        Assert.Equal("Failed to open key: [Software\Exact\Exact for Windows\4.0\]", sErr)
        lm.CreateSubKey(RenmeVo.GlobalMod.CEXACTINFOLM).Close()
        sErr = ""
        ' With the key but no Paths subkey, the failure arrives as an exception whose type name
        ' lands in sErr.
        Assert.False(RenmeVo.GlobalMod.GetESInfo(sServer, sPath, sDrive, sErr))
        Assert.Contains("NullReferenceException", sErr)
        lm.CreateSubKey(RenmeVo.GlobalMod.CEXACTINFOLM & "Paths").SetValue("Root", "C:\Exact")
        sErr = ""
        ' Path and drive are read (Root C:\Exact gives drive C:\), but an empty server still
        ' fails, and sErr reports all three values.
        Assert.False(RenmeVo.GlobalMod.GetESInfo(sServer, sPath, sDrive, sErr))
        Assert.Equal("Server: [] Path: [C:\Exact] Drive: [C:\]", sErr)
        lm.DeleteSubKeyTree("SOFTWARE\FenbeNex")
        sErr = ""
        Assert.False(RenmeVo.GlobalMod.GetESInfo(sServer, sPath, sDrive, sErr))
        Assert.Equal("Server: [] Path: [C:\Exact] Drive: [C:\]", sErr)
    End Sub

    <Fact>
    Public Sub GetMacVersion_TakesTheOnlyClientOrTheRememberedChoice()
        PrepareWorkstation()
        Directory.CreateDirectory("ES")
        Directory.CreateDirectory("Prog")
        Using d As New Dialogs(), f As New RenmeVo.frmMain()
            Dim Pick = Function(sES As String, sProg As String, sVersion As String) As String
                           Dim sTarget As String = ""
                           ' GetMacVersion fills sTarget and may change sVersion through ByRef, so
                           ' Pick returns both with the result, e.g. "ES|ES|0".
                           Dim iRet As Long = f.GetMacVersion(sES, sProg, sTarget, sVersion)
                           Return sVersion & "|" & sTarget & "|" & iRet
                       End Function
            d.Handlers("frmMacolaVersion") = Sub(frm) DirectCast(frm, RenmeVo.frmMacolaVersion).btCancel.PerformClick()
            Assert.Equal("ES|ES|0", Pick("ES", "none", ""))
            Assert.Equal("Progression|Prog|0", Pick("none", "Prog", ""))
            ' With neither folder found nothing is chosen, yet the result is still 0.
            Assert.Equal("||0", Pick("none", "none2", ""))
            ' A version passed in is kept, but no target folder is filled in.
            Assert.Equal("ES||0", Pick("ES", "Prog", "ES"))
            ' Both folders and no preset bring up the dialog; its Cancel sets the version to "Can"
            ' and returns 1.
            Assert.Equal("Can||1", Pick("ES", "Prog", ""))
            ' With the don't-ask flag set the stored choice is used without the dialog; iVerNum 1
            ' yields Progression here.
            RenmeVo.GlobalMod.sVersionDontAsk = "True"
            RenmeVo.GlobalMod.iVerNum = 1
            Assert.Equal("Progression|Prog|0", Pick("ES", "Prog", ""))
        End Using
    End Sub

    <Fact>
    Public Sub SetFileDateTime_UpdatesTheEntryOrAddsOne()
        PrepareWorkstation()
        RenmeVo.GlobalMod.SetFileDateTime("PESa.dllw", "03/01/2026 09:30:00")
        ' Keys match without regard to case: this call updates the first entry, which keeps its
        ' original spelling, while a new key is appended.
        RenmeVo.GlobalMod.SetFileDateTime("pesA.DLLw", "04/01/2026 09:30:00")
        RenmeVo.GlobalMod.SetFileDateTime("PESb.dllw", "05/01/2026 09:30:00")
        Assert.Equal({"PESa.dllw=04/01/2026 09:30:00", "PESb.dllw=05/01/2026 09:30:00"}, History())
    End Sub

    <Fact>
    Public Sub CheckForNewUpdater_ListsRenmeVoWhenNewerOrMissing()
        Dim sDrive As String = PrepareWorkstation()
        Using f As New RenmeVo.frmMain()
            Dim Check = Function(dServer As Date) As Integer
                            RenmeVo.GlobalMod.dataSetHead()
                            Dim iCount As Integer = 0
                            ' Resets the lists and counts how many RenmeVo.exe rows
                            ' CheckForNewUpdater adds for one server date.
                            f.CheckForNewUpdater(ServerRows({"RenmeVo.exe", 100, dServer, "", 0, "w", "PES"}), iCount, "", "", "", "", "user", False, 0)
                            Return iCount
                        End Function
            ' With no RenmeVo.exe in the client folder the updater is listed, with or without a
            ' history entry.
            Assert.Equal(1, Check(V))
            RenmeVo.GlobalMod.SetFileDateTime("RenmeVo.exe", Inv(V))
            Assert.Equal(1, Check(V))
            Dim sClientDir As String = Path.Combine(sDrive, "Program Files (x86)", "FenbeNex", "Client Updater")
            Directory.CreateDirectory(sClientDir)
            File.WriteAllText(Path.Combine(sClientDir, "RenmeVo.exe"), "x")
            ' Once the file exists, a server date equal to or older than the history lists
            ' nothing; only a newer one does.
            Assert.Equal(0, Check(V))
            Assert.Equal(0, Check(V.AddDays(-1)))
            Assert.Equal(1, Check(V.AddDays(1)))
            ' The target has no drive in front because Check passes empty base paths.
            Assert.Equal({"Program Files (x86)\FenbeNex\Client Updater"}, Column(RenmeVo.GlobalMod.dsCreateFiles, "targetdir"))

            ' Without BrinoVex.exe there is no hand-over.
            Dim args As Object() = {"srv", ""}
            Assert.Equal(-1, CallPrivate(f, "LaunchBrinoVex", args))
            Assert.StartsWith("LaunchBrinoVex:Program Files (x86)\FenbeNex\Client Updater\BrinoVex.exe :Not found", CStr(args(1)))
        End Using
    End Sub

    <Fact>
    Public Sub GetGenericFileVersion_ReadsTheFileVersionAsADate()
        Dim Read = Function(sFile As String) As String
                       ' The second slot receives the version date and the third the error,
                       ' through ByRef parameters.
                       Dim args As Object() = {sFile, "", ""}
                       Dim iRet = CallPrivate(GetType(RenmeVo.GlobalMod), "GetGenericFileVersion", args)
                       Return iRet.ToString() & "|" & CStr(args(1)) & "|" & CStr(args(2))
                   End Function
        Assert.Equal("0|" & New Date(2026, 12, 15, 12, 0, 0).ToString() & "|", Read(BuiltExe("BrinoVex")))
        ' A file whose version does not read as a date gives -1 and no date.
        Assert.StartsWith("-1||", Read(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Fenbenex.AllSystem.v4.1.dll")))
        Assert.Equal("-1||The file [nowhere.exe] does not exist.", Read("nowhere.exe"))
        ' A day-first workstation reads the same month-first version.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            Assert.Equal("0|" & New Date(2026, 12, 15, 12, 0, 0).ToString() & "|", Read(BuiltExe("BrinoVex")))
        Finally
            ' Restored in Finally so later tests keep the original culture even if the assertion
            ' fails.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>The older window's classes: the product key made on first run, and a null attachment is no download.</summary>
    <Fact>
    Public Sub ClientUpdaterClasses_MakeTheProductKeyAndRefuseANullAttachment()
        PrepareWorkstation()
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\FenbeNex")
        ' CreateFenbenexReg recreates the deleted key and returns it open under HKLM; Using closes
        ' it.
        Using key = New RenmeVo.Cls_Update().CreateFenbenexReg()
            Assert.Equal("HKEY_LOCAL_MACHINE\SOFTWARE\FenbeNex", key.Name, ignoreCase:=True)
        End Using
        ClearProducts()
        Sqlite("insert into wsProductUpdater(itemcode, register, filetype, release) values('null.dll', 0, 'w', 'ES')")
        Dim sql As New RenmeVo.Cls_SQLControl()
        Assert.True(sql.SetSqlConnwDB(Server, "FenbeNex", "wisysuser", "x", False, ""))
        Dim bOk As Boolean
        Using d As New Dialogs()
            ' A null attachment shows an error starting "GetAttachment:" and leaves bOk False.
            sql.GetAttachment("select attachment from wsproductupdater where itemcode = 'null.dll'", bOk)
            Assert.StartsWith("GetAttachment:", d.AllText())
        End Using
        Assert.False(bOk)
    End Sub

    ''' <summary>Where the silent run cannot make its own event source (a file stands in the way, as missing rights would), it still logs, under the Application log's source.</summary>
    <Fact>
    Public Sub Silent_LogsWhenItsEventSourceCannotBeMade()
        ResetRenmeVo()
        Dim sStore As String = Path.Combine(NewDrive(), "eventlog")
        ' The Application source folder exists so the fallback source can be used in the local
        ' store.
        Directory.CreateDirectory(Path.Combine(sStore, "Application", "Application"))
        ' A plain file where the RenmeVo.clsSilent source would go blocks creating that source.
        File.WriteAllText(Path.Combine(sStore, "Application", "RenmeVo.clsSilent"), "")
        Dim sType As String = Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE")
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Points the event log at the local folder for this run only; Finally restores the old
        ' value.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & sStore)
        Try
            Call New RenmeVo.clsSilent().Run()
            Assert.Equal({"Application: RenmeVo.clsSilent @New()", "Application: Error: Unable to find License Type."}, EventMessages())
        Finally
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", sType)
            Threading.Thread.CurrentThread.CurrentCulture = culture
            File.Delete(Path.Combine(Application.StartupPath, "..", "AutoUpdater.log"))
        End Try
    End Sub

    ''' <summary>A running program to update is closed first (frmRunningPrograms), and the runtimes are installed before the files.</summary>
    <Fact>
    Public Sub UpdateClick_ClosesRunningProgramsAndInstallsRuntimesFirst()
        Dim sDrive As String = PrepareWorkstation()
        ClearProducts()
        ' A random name keeps this process apart from anything else running.
        Dim sName As String = "acme" & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' A copy of sleep under that name gives a running process whose name matches the product
        ' sName.exe without its extension.
        File.Copy("/bin/sleep", Path.Combine(sDrive, sName))
        ' 120 seconds keeps it alive well past the update; Finally kills it if it survives.
        Dim p As Process = Process.Start(Path.Combine(sDrive, sName), "120")
        AddProduct(sName & ".exe", V, "Acme", 0, "w", "ES", Bytes(10, 1))
        ' The runtime is a shell script that writes runtime-ran.txt in its working directory,
        ' proving it ran.
        AddProduct("setup.exe", V, "Runtimes", 0, "r", "ES", Text.Encoding.ASCII.GetBytes("#!/bin/sh" & vbLf & "echo ran > runtime-ran.txt" & vbLf))
        AddProduct("go", V, "", 0, "w", "ES", Bytes(5, 3)) ' a name shorter than an extension
        Dim served As New InteropServed()
        ' Two files are due; setup.exe goes to the runtime list instead.
        Assert.Equal(2, ListFiles("Exact"))
        Try
            Using d As New Dialogs(), f As New RenmeVo.frmMain()
                ' btShutDown must end the matching process before any file is written.
                d.Handlers("frmRunningPrograms") = Sub(frm) DirectCast(frm, RenmeVo.frmRunningPrograms).btShutDown.PerformClick()
                CallPrivate(f, "bwCheckFiles_ProgressChanged", Nothing, New ComponentModel.ProgressChangedEventArgs(100, Nothing))
                f.UpdateClick()
                Assert.True(p.HasExited)
                ' Trim drops the newline that echo adds.
                Assert.Equal("ran", File.ReadAllText("runtime-ran.txt").Trim())
                Assert.True(WaitFor(Function() d.AllText().Contains("Successfully Updated Workstation"), 60))
                Assert.Contains("There are runtime files that need to be updated prior to install.", d.Texts)
            End Using
            Assert.Equal(Bytes(10, 1), File.ReadAllBytes(Path.Combine("Exact", "Acme", sName & ".exe")))
            ' Runtimes are recorded too, with an r suffix, and the short name go gives the key
            ' PESgow.
            Assert.Equal({"PES" & sName & ".exew=" & Inv(V), "PESgow=" & Inv(V), "PESsetup.exer=" & Inv(V)}, History())
        Finally
            If Not p.HasExited Then p.Kill()
            served.Dispose()
        End Try
    End Sub

    ''' <summary>A file that cannot be written asks Retry/Cancel; Cancel leaves it out of the history and the update goes on.</summary>
    <Fact>
    Public Sub UpdateClient_CancelledWriteIsNotRecorded()
        PrepareWorkstation()
        ClearProducts()
        AddProduct("ok.txt", V, "", 0, "w", "ES", Bytes(10, 1))
        AddProduct("blocked.txt", V, "", 0, "w", "ES", Bytes(10, 2))
        ' A folder with the file's name makes writing blocked.txt fail.
        Directory.CreateDirectory(Path.Combine("Exact", "blocked.txt"))
        Dim served As New InteropServed()
        Assert.Equal(2, ListFiles("Exact"))
        Try
            ' Every prompt is answered Cancel, so the Retry/Cancel prompt gives up on that file.
            Using d As New Dialogs(DialogResult.Cancel), f As New RenmeVo.frmMain()
                CallPrivate(f, "bwCheckFiles_ProgressChanged", Nothing, New ComponentModel.ProgressChangedEventArgs(100, Nothing))
                f.UpdateClick()
                Assert.True(WaitFor(Function() d.AllText().Contains("Successfully Updated Workstation"), 60))
                Assert.StartsWith("Error (", d.Texts(0))
                Assert.Contains("in CreateFile for target: Exact\blocked.txt", d.Texts(0))
            End Using
            Assert.Equal({"PESok.txtw=" & Inv(V)}, History())
        Finally
            served.Dispose()
        End Try
    End Sub

    ''' <summary>With nothing due the count line says so, Update is off, and the runtimes are offered.</summary>
    <Fact>
    Public Sub CheckFilesDone_OffersRuntimesWhenNothingElseIsDue()
        PrepareWorkstation()
        RenmeVo.GlobalMod.dataSetHead()
        ' One runtime row and no other files: the case in which runtimes are offered.
        RenmeVo.GlobalMod.dsRuntimes.Tables(0).Rows.Add(Nothing, "setup.exe", "1 B", "Runtimes", Inv(V), "0", "r", "PES", "setup.exe")
        ' Answering No declines the runtime offer, so nothing is installed.
        Using d As New Dialogs(DialogResult.No), f As New RenmeVo.frmMain()
            CallPrivate(f, "bwCheckFiles_ProgressChanged", Nothing, New ComponentModel.ProgressChangedEventArgs(100, Nothing))
            Assert.Equal("There are no files to update", f.LblCount.Text)
            Assert.False(f.btGetFiles.Enabled)
            Assert.StartsWith("There are no files to update." & vbCrLf & vbCrLf & "There are runtime files that need to be updated.", d.AllText())
            ' One file switches the count line to the singular wording.
            f.SetCount(1)
            Assert.Equal("There is 1 file to update", f.LblCount.Text)
        End Using
    End Sub
End Class
