Imports System.IO
Imports System.Reflection

''' <summary>
''' Replaces and relaunches the RenmeVo updater executable. Run kills any running RenmeVo processes,
''' reads the installed RenmeVo.exe version, loads the database copy and its version, overwrites the
''' local file when the database copy is newer or no local copy exists, then starts the updater with
''' mode and server arguments. Versions are compared as dates rebuilt from each file's FileVersion
''' text by GetGenericFileVersion. All methods log through the one EventLog set up in the
''' constructor, and each step logs its own errors, returning empty text or an error code instead of
''' throwing.
''' </summary>
Public Class clsSilentRenew

#Region "Member Variables"
    ''' <summary>
    ''' Created in the constructor and reached by every method through Logger.
    ''' </summary>
    Private m_oEventLog As EventLog
#End Region

#Region "Constructor."

    Public Sub New()
        Try
            m_oEventLog = New EventLog
            ' Object.ToString gives this class's full type name, which serves as the event source;
            ' creating a source can throw without sufficient rights, which lands in the Catch
            ' below.
            If Not EventLog.SourceExists(ToString) Then
                EventLog.CreateEventSource(ToString, "Application")
            End If
            Logger.Source = ToString()
            Logger.Log = "Application"

            Logger.WriteEntry(ToString() & " @New()")
        Catch objException As Exception
            'Without the rights to make its own source, the log keeps the existing Application source.
            If Logger.Source = "" Then Logger.Source = "Application"
        End Try
    End Sub

#End Region

#Region "Public Function."

    Public Sub Run()
        Dim sLocalUpdaterVersion As String = String.Empty
        Dim sDBUpdaterVersion As String = String.Empty
        Dim byteAttachment() As Byte = Nothing
        Dim oUpdate As Cls_Update = Nothing
        Dim bWriteFlag As Boolean = False

        Try

            '2. Kill RenmeVo.
            Logger.WriteEntry("WCR @Run:: DEBUG - Killing any RenmeVo in memory.")
            ' Runs before the overwrite below so RenmeVo.exe is not held by a running process when
            ' its file is replaced.
            KillUpdater()

            '3. Get the version of currently installed RenmeVo.
            sLocalUpdaterVersion = GetGenericFileVersion(GetFenbenexPath() & "\RenmeVo.exe")
            Logger.WriteEntry("WCR @Run:: DEBUG - Current RenmeVo version: " & sLocalUpdaterVersion)

            '4. Get the version of RenmeVo stored in the FenbeNexFileUpdater table.
            sDBUpdaterVersion = getClientUpdaterDatabaseVersion(byteAttachment)
            Logger.WriteEntry("WCR @Run:: DEBUG - Database RenmeVo version: " & sDBUpdaterVersion)

            '5. Compare versions: Package from SQL Server, if newer.
            '5.1. Package FenbenexCleintUpdater binary from the database.
            '    An empty installed version means no RenmeVo.exe yet, so it is written.
            If sDBUpdaterVersion <> "" AndAlso (sLocalUpdaterVersion = "" OrElse Date.Parse(sDBUpdaterVersion, Globalization.CultureInfo.InvariantCulture) > Date.Parse(sLocalUpdaterVersion, Globalization.CultureInfo.InvariantCulture)) Then
                ' Both versions are invariant-culture date texts, so the Date.Parse comparison
                ' orders them by the build date and time encoded in each file's version.
                oUpdate = New Cls_Update
                ' A nonzero CreateFile result counts as written; the flag is only logged and
                ' changes no later step.
                bWriteFlag = (oUpdate.CreateFile(GetFenbenexPath() & "\RenmeVo.exe", byteAttachment) <> 0)
            End If
            Logger.WriteEntry("WCR @Run:: DEBUG - needed RenmeVo to be updated: " & bWriteFlag.ToString)

            '6. Run FenbenexUpdateClient.exe with arguments.
            Logger.WriteEntry("WCR @Run:: DEBUG - Launching  RenmeVo.")
            '# of arguments = 2. -MS -R<server>
            LaunchUpdater(g_sServer, "S")

        Catch oEx As Exception
            ' Any exception here, including version text that Date.Parse cannot read, ends Run
            ' without launching the updater.
            Logger.WriteEntry("WCR @Run:: Error: " & oEx.Message)
        End Try
    End Sub

#End Region

#Region "Private Function."

#Region "Get File version."

    ''' <summary>
    ''' Returns the version of the stored binary itself, not the stored fileversion column, and
    ''' hands the binary back through the ByRef argument; the result stays empty when the connection
    ''' fails, no row is found or an error is caught.
    ''' </summary>
    Private Function getClientUpdaterDatabaseVersion(ByRef p_byteAttachment() As Byte) As String
        Dim sFinalVersion As String = String.Empty
        Dim sSQL As String = String.Empty
        Dim oDS As DataSet = Nothing
        Dim oSQL As Cls_SQLControl = Nothing
        Dim oUpdate As Cls_Update = Nothing
        Dim bWriteFlag As Boolean = False
        Dim sTempPath As String = String.Empty

        Try
            'See if you can connect to the database.
            oSQL = New Cls_SQLControl
            If oSQL.SetSqlConn(g_sConnectionString) Then
                sSQL = oSQL.BuildSqlStringAttachemnt()
                oDS = oSQL.GetDataSetwConn(sSQL)
                If Not IsNothing(oDS) Then
                    If oDS.Tables.Count > 0 Then
                        If oDS.Tables(0).Rows.Count > 0 Then
                            'Create a temp file with database file attachment. And get his file version!
                            sFinalVersion = oDS.Tables(0).Rows(0)("fileversion").ToString.Trim()
                            p_byteAttachment = CType(oDS.Tables(0).Rows(0)("attachment"), Byte())

                            oUpdate = New Cls_Update
                            ' The temporary copy sits in the same folder as the installed
                            ' RenmeVo.exe.
                            sTempPath = GetFenbenexPath() & "\RenmeVoTemp.exe"
                            bWriteFlag = (oUpdate.CreateFile(sTempPath, p_byteAttachment) <> 0)
                            sFinalVersion = GetGenericFileVersion(sTempPath)
                            ' The temporary copy is removed once its version has been read.
                            My.Computer.FileSystem.DeleteFile(sTempPath)
                            oUpdate = Nothing
                        End If
                    End If
                End If
            End If

        Catch oEx As Exception
            Logger.WriteEntry("WCR @GetClientUpdaterDatabaseVersion:: Error: " & oEx.ToString)
        End Try
        Return sFinalVersion
    End Function

    ''' <summary>
    ''' Expects FileVersion text whose first two characters are dropped, leaving year, then month
    ''' and day as four digits, then hour and minute as four digits, each part separated by dots.
    ''' </summary>
    Private Function GetGenericFileVersion(ByVal p_sFile As String) As String
        Dim oFileVersion As FileVersionInfo = Nothing
        Dim sDate() As String = Nothing
        Dim sFinalVersion As String = String.Empty
        Dim sMid As String = String.Empty

        Try
            ' A missing file throws, is logged, and gives an empty result, which Run treats as
            ' needing a fresh copy.
            If File.Exists(p_sFile) Then
                'Since we share this module between wSysClientUpdater and this project, We need a generic way to get file version.
                oFileVersion = FileVersionInfo.GetVersionInfo(p_sFile)
                sFinalVersion = oFileVersion.FileVersion
                ' Mid counts from 1, so this drops the first two characters.
                sMid = Mid(sFinalVersion, 3)
                sDate = sMid.Split("."c)
                ' Builds month/day/year hour:minute text with seconds fixed at zero; if any part
                ' is too short, Substring throws and the raw FileVersion text is returned instead.
                sMid = sDate(1).Substring(0, 2) & "/" & sDate(1).Substring(2, 2) & "/" & sDate(0) & " " & sDate(2).Substring(0, 2) & ":" & sDate(2).Substring(2, 2) & ":00"
                ' Parsing and reformatting with the invariant culture gives a normalized date text
                ' that Run can parse back the same way.
                sFinalVersion = Date.Parse(sMid, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                Throw New Exception("The file [" & p_sFile & "] does not exist.")
            End If
        Catch oEx As Exception
            Logger.WriteEntry("WCR @GetGenericFileVersion:: Error: " & oEx.Message)
        End Try
        Return sFinalVersion
    End Function

#End Region

    ''' <summary>
    ''' The drive text is joined directly to the folder, with no separator added; on error the
    ''' result is empty.
    ''' </summary>
    Private Function GetFenbenexPath() As String
        Dim sPath As String = String.Empty
        Try
            'Look for the right installation path.
            If Get64Bit() Then
                sPath = GetWinDrive() & "Program Files (x86)\FenbeNex\Client Updater"
            Else
                sPath = GetWinDrive() & "Program Files\FenbeNex\Client Updater"
            End If

        Catch oEx As Exception
            Logger.WriteEntry("WCR @GetFenbenexPath:: Error: " & oEx.Message)
        End Try
        Return sPath
    End Function

    ''' <summary>
    ''' Arguments take the form -M followed by the mode and -R followed by the server, so mode S and
    ''' server X give "-MS -RX"; returns -1 only when an exception is caught, and 0 otherwise, even
    ''' if the file is missing.
    ''' </summary>
    Private Function LaunchUpdater(ByVal sServer As String, ByVal sMode As String) As Integer
        Dim sArguments As String = String.Empty
        Dim sPath As String = String.Empty
        Dim oUpdater As Process = Nothing
        Dim colProcs As Process() = Nothing
        Dim proc As Process = Nothing

        Try
            sArguments = "-M" & sMode & " -R" & sServer
            Logger.WriteEntry("WCR @LaunchUpdater():: DEBUG - Arguments: " & sArguments)
            ' Found relative to the running program's folder, one level up and then in Client
            ' Updater, not through GetFenbenexPath.
            sPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\..\Client Updater\RenmeVo.exe"
            If File.Exists(sPath) Then
                ' Any RenmeVo still running is killed again just before the new start.
                colProcs = Process.GetProcessesByName("RenmeVo")
                For Each proc In colProcs
                    proc.Kill()
                Next
                oUpdater = New Process
                oUpdater.StartInfo.FileName = sPath
                oUpdater.StartInfo.Arguments = sArguments
                oUpdater.Start()
            Else
                Logger.WriteEntry("WCR @LaunchUpdater():: Error - Could not locate the Fenbenex Client Updater binary. Please make sure this service is installed inside the [Program Files|Program Files (x86)]\[Fenbenex] directory.")
            End If
        Catch oEx As Exception
            Logger.WriteEntry("WCR @LaunchUpdater():: Error: " & oEx.Message)
            Return -1
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' A failed Kill ends the loop, so later processes in the list are left running; the error is
    ''' logged under this method's name.
    ''' </summary>
    Public Sub KillUpdater()
        Dim procs() As Process
        Dim proc As Process

        Try
            procs = System.Diagnostics.Process.GetProcessesByName("RenmeVo")
            For Each proc In procs
                proc.Kill()
            Next
        Catch oEx As Exception
            Logger.WriteEntry(System.Reflection.MethodBase.GetCurrentMethod().Name & " - " & oEx.Message)
        End Try
    End Sub

#End Region

#Region "Properties"

    Private ReadOnly Property Logger() As EventLog
        Get
            Return m_oEventLog
        End Get
    End Property

#End Region


End Class
