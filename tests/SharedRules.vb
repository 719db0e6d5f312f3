''' <summary>
''' The rules and error paths that the jobs of both programs rest on: the framework tools lookup,
''' the licence refusal and the switches that the two starts read.
''' </summary>
<Collection("Workstation")>
Public Class SharedRules
    ''' <summary>No framework registered: IsAvailable and IsGacAvailable say why, and each instance answers from its first search; a tool's long output is read while it runs.</summary>
    <Fact>
    Public Sub NetCom_AnswersOnceWhenNoFrameworkIsRegistered()
        NewDrive()
        Dim n As New RenmeVo.Cls_NetCom()
        Dim s As String = ""
        Assert.False(n.IsAvailable(RenmeVo.NetComFramework.ver_4_0, s))
        Assert.Equal(".Net Framework not registered", s)
        Assert.False(n.IsGacAvailable(3, s))
        Assert.Equal(" Gacutil not found :Program Files\Fenbenex\Bin\GACUTIL.exe", s)
        s = "kept"
        Assert.False(n.IsAvailable(RenmeVo.NetComFramework.ver_4_0, s))
        Assert.False(n.IsGacAvailable(3, s))
        Assert.Equal("kept", s)
        Dim m As New RenmeVo.Cls_NetCom() With {.FenbeNexNetFolder = "Program Files (x86)\FenbeNex\Bin"}
        Assert.False(m.ProcessFile(3, "Lib.dll", False, s))
        Assert.Equal(" Gacutil not found :Program Files (x86)\FenbeNex\Bin\GACUTIL.exe", s)

        ' A tool that writes more than a pipe holds still ends, and its fourth line counts. (Mono
        ' takes the quotes that RunProg puts round the name as part of it, so the file has them.)
        File.WriteAllText("""gac""", "#!/bin/sh" & vbLf & "printf '1\n2\n3\nAssembly successfully added to the cache\n'; seq 100000" & vbLf)
        Process.Start("chmod", "+x '""gac""'").WaitForExit()
        Dim args As Object() = {"gac", " /if Lib.dll", "Lib.GAC", 3, True, ""}
        Dim run = Threading.Tasks.Task.Run(Function() CallPrivate(New RenmeVo.Cls_NetCom(), "RunProg", args))
        Assert.True(run.Wait(60000))
        Assert.True(CBool(run.Result), CStr(args(5)))
    End Sub

    ''' <summary>The licence type is refused (-1) without a connection, without a row, and where the database lacks the table (with the SQL error shown).</summary>
    <Fact>
    Public Sub Licence_RefusedWithoutConnectionRowOrTable()
        ResetRenmeVo()
        Dim s As String = ""
        Assert.Equal(-1, RenmeVo.GlobalMod.GetLicenseType(s))
        Assert.True(RenmeVo.GlobalMod.SetSqlConnwDB(Server, "FenbeNex", "wisysuser", "x", False, "", s))
        Assert.Equal(-1, RenmeVo.GlobalMod.GetLicenseType(s))
        Assert.Equal("", s)
        ResetRenmeVo()
        Assert.True(RenmeVo.GlobalMod.SetSqlConn("data source=" & Server & ";initial catalog=" & CatalogWithoutTables() & ";User ID=a;Password=b;POOLING=FALSE", s))
        Using d As New Dialogs()
            Assert.Equal(-1, RenmeVo.GlobalMod.GetLicenseType(s))
            Assert.StartsWith("GetDataSetwConn SQL Error:SELECT TOP 1 LicenseType FROM FenbenexLicense", d.AllText())
        End Using
    End Sub

    ''' <summary>RenmeVo's switches (Start.Main reads them from the command line): -R gives the server, -M the mode, -EXE the program to start after an auto run.</summary>
    <Theory>
    <InlineData("-R{0} -EXE{1}", False)>
    <InlineData("-ma -r{0} -exe{1}", True)>
    Public Sub RenmeVo_SwitchesChooseServerModeAndRelaunch(sArgs As String, bRelaunch As Boolean)
        Dim drive As String = NewDrive()
        Dim marker As String = Path.Combine(drive, "relaunched")
        StartSqlServer()
        WithProgram(BuiltExe("RenmeVo"), String.Format(sArgs, Server, CallerScript(marker)),
                    Sub(p)
                        Assert.True(WaitFor(Function() WindowNames().Contains("OK"), 60))
                        Assert.DoesNotContain("SQL Server Credentials", WindowNames())
                        Assert.True(PressUntilExit(p, "FenbeNex Client Updater", "Return"))
                    End Sub)
        Assert.Equal(bRelaunch, WaitFor(Function() File.Exists(marker), If(bRelaunch, 20, 2)))
    End Sub
End Class

''' <summary>What the tests of RenmeVo's menus, BrinoVex and the switches share.</summary>
Public Module Workbench
    ''' <summary>
    ''' Starts a built program from the working folder, lets the test drive it, and ends it if it
    ''' still runs then (a failing test leaves no window behind). The message boxes that this test
    ''' process answered stay on the display until its messages are pumped, so that comes first.
    ''' </summary>
    Public Sub WithProgram(sExe As String, sArgs As String, drive As Action(Of Process))
        Application.DoEvents()
        Using p = StartProgram(sExe, sArgs)
            Try
                drive(p)
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>Chooses a menu entry of the form's main menu, as the user does: ClickMenu(f, "Tools", "Options", "View server").</summary>
    Public Sub ClickMenu(f As Form, ParamArray sPath() As String)
        Dim items As ToolStripItemCollection = f.MainMenuStrip.Items
        Dim item As ToolStripItem = Nothing
        For Each sText As String In sPath
            item = items.Cast(Of ToolStripItem)().First(Function(i) i.Text = sText)
            If TypeOf item Is ToolStripMenuItem Then items = DirectCast(item, ToolStripMenuItem).DropDownItems
        Next
        item.PerformClick()
    End Sub

    ''' <summary>Runs a form's Load handlers, as Show does, without showing it (Shown would start the licence check).</summary>
    Public Sub RaiseLoad(f As Form)
        GetType(Form).GetMethod("OnLoad", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
    End Sub

    ''' <summary>A new drive (returned) whose working folder is its "C" subfolder, with the shared library (of that build) in ..\bin.</summary>
    Public Function NewDriveWithLibrary(Optional sBuild As String = "561") As String
        Dim root As String = NewDrive()
        Dim sLib As String = Path.Combine(RepoRoot, "stubs", "Fenbenex.AllSystem", "bin", "Debug", "net48", "Fenbenex.AllSystem.v4.1.dll")
        Directory.CreateDirectory(Path.Combine(root, "bin"))
        File.WriteAllBytes(Path.Combine(root, "bin", "Fenbenex.AllSystem.v4.1.dll"), Patched(File.ReadAllBytes(sLib), "4.1.0.561", "4.1.0." & sBuild))
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(root, "C")).FullName
        Return root
    End Function

    ''' <summary>The bytes with a UTF-16 string (as a version resource holds it) replaced by another of the same length.</summary>
    Public Function Patched(bytes() As Byte, sFrom As String, sTo As String) As Byte()
        Dim latin = Text.Encoding.GetEncoding(28591)
        Dim s As String = latin.GetString(bytes)
        Dim sOld As String = latin.GetString(Text.Encoding.Unicode.GetBytes(sFrom))
        Assert.Contains(sOld, s)
        Return latin.GetBytes(s.Replace(sOld, latin.GetString(Text.Encoding.Unicode.GetBytes(sTo))))
    End Function

    ''' <summary>Puts the built BrinoVex.exe and its dlls where RenmeVo's LaunchBrinoVex starts it; returns that folder.</summary>
    Public Function InstallBrinoVex(drive As String) As String
        Dim sDir As String = Path.Combine(drive, "Program Files (x86)", "FenbeNex", "Client Updater")
        Directory.CreateDirectory(sDir)
        Dim sBin As String = Path.GetDirectoryName(BuiltExe("BrinoVex"))
        For Each sFile In Directory.GetFiles(sBin, "*.dll").Concat({BuiltExe("BrinoVex"), BuiltExe("BrinoVex") & ".config"})
            File.Copy(sFile, Path.Combine(sDir, Path.GetFileName(sFile)))
        Next
        Return sDir
    End Function

    ''' <summary>A program (a shell script) that makes the marker file when started.</summary>
    Public Function CallerScript(sMarker As String) As String
        Dim sScript As String = sMarker & ".sh"
        File.WriteAllText(sScript, "#!/bin/sh" & vbLf & "touch '" & sMarker & "'" & vbLf)
        Process.Start("chmod", "+x """ & sScript & """").WaitForExit()
        Return sScript
    End Function

    ''' <summary>The event log's Application entries, as "source: message".</summary>
    Public Function EventMessages() As List(Of String)
        If Not Diagnostics.EventLog.Exists("Application") Then Return New List(Of String)
        For iTry As Integer = 1 To 20
            Try
                Using log As New Diagnostics.EventLog("Application")
                    Return log.Entries.Cast(Of Diagnostics.EventLogEntry)().Select(Function(e) e.Source & ": " & e.Message.Trim()).ToList()
                End Using
            Catch ex As NullReferenceException ' an entry that another process is still writing
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("the event log stayed half-written")
    End Function

    ''' <summary>A database on the stand-in that holds no tables; returns its name.</summary>
    Public Function CatalogWithoutTables() As String
        StartSqlServer()
        File.WriteAllBytes(Path.Combine(DataDir, "NoTables.db"), {})
        Return "NoTables"
    End Function

    ''' <summary>Presses the key on the windows of that name until the program ends (a key sent before its window takes keys is lost).</summary>
    Public Function PressUntilExit(p As Process, sWindow As String, sKey As String) As Boolean
        Return WaitFor(Function()
                           PressKey(sWindow, sKey)
                           Return p.WaitForExit(500)
                       End Function, 60)
    End Function

    ''' <summary>Sends a key to the windows of that name (another process's message box or dialog).</summary>
    Public Sub PressKey(sWindow As String, sKey As String)
        Process.Start("xdotool", "search --onlyvisible --name """ & sWindow & """ key --window %@ " & sKey).WaitForExit()
    End Sub

    ''' <summary>CommonApplicationData (/usr/share under Mono), where Files.xml, Startup.xml and DebugFlags.ini live.</summary>
    Public ReadOnly Property CommonData As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        End Get
    End Property
End Module

''' <summary>
''' UpdateClient also writes Interop.IWshRuntimeLibrary.dll from the server beside the running
''' program, which in a test is the test host: the row holds the interop's own bytes, and a copy
''' that was not there before goes again at the end.
''' </summary>
Public Class InteropServed
    Implements IDisposable
    Public ReadOnly Copy As String = Path.Combine(Application.StartupPath, "Interop.IWshRuntimeLibrary.dll")
    Private ReadOnly bExisted As Boolean = File.Exists(Copy)

    Public Sub New()
        AddProduct("Interop.IWshRuntimeLibrary.dll", #1/1/2026#, "", 0, "w", "Prog", File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Interop.IWshRuntimeLibrary.dll")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not bExisted AndAlso File.Exists(Copy) Then File.Delete(Copy)
    End Sub
End Class
