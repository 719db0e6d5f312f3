<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Every test class belongs here, so that the stand-in stops when the last test ends.</summary>
<CollectionDefinition("Workstation")>
Public Class Workstation
    Implements ICollectionFixture(Of Workstation), IDisposable

    ''' <summary>Waits for the display: Xvfb may still be starting when the first test runs.</summary>
    Public Sub New()
        For iTry As Integer = 1 To 60
            Using p = Process.Start(New ProcessStartInfo("xdotool", "getdisplaygeometry") With {.UseShellExecute = False, .RedirectStandardError = True})
                p.WaitForExit()
                If p.ExitCode = 0 Then Exit For
            End Using
            Threading.Thread.Sleep(500)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If sqlServer IsNot Nothing AndAlso Not sqlServer.HasExited Then sqlServer.Kill()
    End Sub
End Class

''' <summary>
''' What the tests share: the SQL Server stand-in (started once, on its own port and data folder),
''' a workstation folder that stands for the system drive, the programs' start as a process, and an
''' answerer for the message boxes and dialogs that the code under test shows.
''' </summary>
Public Module TestEnv
    Public ReadOnly RepoRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Public Const SqlPort As Integer = 14339
    Public ReadOnly Server As String = "localhost," & SqlPort
    Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "updater-tests-data")
    Friend sqlServer As Process

    ''' <summary>Starts the stand-in on first use, with an empty FenbeNex database.</summary>
    Public Sub StartSqlServer()
        If sqlServer IsNot Nothing Then Return
        If Directory.Exists(DataDir) Then Directory.Delete(DataDir, True)
        sqlServer = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(RepoRoot, "stubs", "SqlServer", "bin", "Debug", "net48", "SqlServer.exe") & """ -port " & SqlPort & " -data """ & DataDir & """") With {.UseShellExecute = False, .RedirectStandardError = False})
        Dim until As Date = Now.AddSeconds(20)
        Do
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", SqlPort)
                End Using
                Exit Do
            Catch ex As Exception
                If Now > until Then Throw
                Threading.Thread.Sleep(200)
            End Try
        Loop
    End Sub

    ''' <summary>Runs SQL with parameters against the stand-in's FenbeNex file, as the README's sqlite3 shell does.</summary>
    Public Sub Sqlite(sql As String, ParamArray values() As Object)
        StartSqlServer()
        Using c As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(DataDir, "FenbeNex.db"))
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = sql
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub AddProduct(itemcode As String, fileversion As Date, targetdir As String, register As Integer, filetype As String, release As String, attachment As Byte())
        Sqlite("insert into wsProductUpdater(itemcode, fileversion, targetdir, register, filetype, Contract, release, attachment) values(@p0, @p1, @p2, @p3, @p4, 'PES', @p5, @p6)",
               itemcode, fileversion.ToString("yyyy-MM-dd HH:mm:ss"), targetdir, register, filetype, release, attachment)
    End Sub

    Public Sub ClearProducts()
        Sqlite("delete from wsProductUpdater")
    End Sub

    ''' <summary>A fresh folder made the working folder: it stands for the system drive, as the programs' drive is "" here.</summary>
    Public Function NewDrive() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "updater-drive-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        Environment.CurrentDirectory = sDir
        Return sDir
    End Function

    ''' <summary>RenmeVo's module state as a new process has it, connected to the stand-in.</summary>
    Public Sub ResetRenmeVo()
        StartSqlServer()
        RenmeVo.GlobalMod.pBol_Conn = False
        RenmeVo.GlobalMod.pCls_Conn = Nothing
        RenmeVo.GlobalMod.g_sMSLLOCKDB = "FenbeNex"
        RenmeVo.GlobalMod.g_sServer = Server
        RenmeVo.GlobalMod.g_sUser = "wisysuser"
        RenmeVo.GlobalMod.g_sPass = "x"
        RenmeVo.GlobalMod.g_sWinDrive = ""
        RenmeVo.GlobalMod.g_sMacVersion = ""
    End Sub

    ''' <summary>Starts a built program (RenmeVo or BrinoVex) as its users start it, from the working folder.</summary>
    Public Function StartProgram(sExe As String, sArgs As String, Optional sUser As String = Nothing) As Process
        Dim si As New ProcessStartInfo(If(sUser Is Nothing, "mono", "setpriv"), "") With {.UseShellExecute = False, .WorkingDirectory = Environment.CurrentDirectory}
        si.Arguments = If(sUser Is Nothing, "", "--reuid=" & sUser & " --regid=" & sUser & " --clear-groups mono ") & """" & sExe & """ " & sArgs
        Return Process.Start(si)
    End Function

    Public Function BuiltExe(sProgram As String) As String
        Return Path.Combine(RepoRoot, sProgram, "src", "bin", "Debug", "net48", sProgram & ".exe")
    End Function

    ''' <summary>The names of the windows on the display (xdotool), to see what a started program shows.</summary>
    Public Function WindowNames() As List(Of String)
        Dim si As New ProcessStartInfo("xdotool", "search --onlyvisible --name .") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim names As New List(Of String)
        Using p = Process.Start(si)
            For Each sId In p.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim sn As New ProcessStartInfo("xdotool", "getwindowname " & sId) With {.UseShellExecute = False, .RedirectStandardOutput = True}
                Using q = Process.Start(sn)
                    names.Add(q.StandardOutput.ReadToEnd().Trim())
                End Using
            Next
        End Using
        Return names
    End Function

    ''' <summary>Waits until the condition holds, pumping this thread's window messages.</summary>
    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 20) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        While Not condition()
            If Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Return True
    End Function
End Module

''' <summary>
''' Answers the message boxes (Mono's MessageBox is a form of its own) and the dialogs that the code
''' under test opens on any thread, keeping the messages' texts. A dialog is handed to the handler
''' given for its type name; a message box gets the answer.
''' </summary>
Public Class Dialogs
    Implements IDisposable
    Public ReadOnly Texts As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Public ReadOnly Handlers As New Dictionary(Of String, Action(Of Form))
    Private ReadOnly seen As New HashSet(Of Form)
    Private ReadOnly watcher As Threading.Timer

    Public Sub New(Optional answer As DialogResult = DialogResult.OK)
        Me.Answer = answer
        watcher = New Threading.Timer(AddressOf Look, Nothing, 200, 200)
    End Sub

    Private Sub Look(state As Object)
        Dim forms As Form()
        Try
            SyncLock seen
                forms = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not seen.Contains(f)).ToArray()
            End SyncLock
        Catch ex As InvalidOperationException
            Return ' the list changed while it was read; the next look sees it
        End Try
        For Each f In forms
            Dim sType As String = f.GetType().Name
            If sType = "MessageBoxForm" Then
                SyncLock seen
                    seen.Add(f)
                    Texts.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                End SyncLock
                f.BeginInvoke(Sub() f.DialogResult = Answer)
            ElseIf Handlers.ContainsKey(sType) Then
                SyncLock seen
                    seen.Add(f)
                End SyncLock
                f.BeginInvoke(Sub() Handlers(sType)(f))
            End If
        Next
    End Sub

    Public Function AllText() As String
        SyncLock seen
            Return String.Join(vbLf, Texts)
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        watcher.Dispose()
    End Sub
End Class
