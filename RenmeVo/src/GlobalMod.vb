' Shared state and helpers for a client updater that compares files stored in a SQL Server table
' with what is on the workstation. The files are sorted into three lists: downloads, runtimes and
' shortcuts. SetSqlConnwDB and SetSqlConn open one global connection and command. GetDataSetwConn,
' GetLicenseType and GetAttachment use that connection and do nothing while pBol_Conn is False.
' dataSetHead and InitializeFileSettings must run before FillDataSet, which reads dsFiles for
' recorded attachment times and appends rows to dsCreateFiles, dsRuntimes and dsShortcuts.
' SetFileDateTime records new times and rewrites the XML file at g_sFileDataXML, while other
' helpers rewrite 64-bit paths and read or write registry settings under HKLM.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.IO

Module GlobalMod

    ''' <summary>
    ''' Holds one table, "Files", mapping a key built from contract, item code and file type to the
    ''' last attachment time. It is built by InitializeFileSettings, read by FillDataSet and updated
    ''' by SetFileDateTime.
    ''' </summary>
    Public dsFiles As DataSet
    ''' <summary>
    ''' Registry path read by GetESInfo. It starts empty here, so it must be assigned before
    ''' GetESInfo runs or the open fails.
    ''' </summary>
    Public CEXACTINFOLM As String = ""
    Public CEXACTINFOCU As String = ""
    ''' <summary>
    ''' First registry path tried by GetProgressionInfo; CPROGMAIN is the fallback when this key
    ''' cannot be opened.
    ''' </summary>
    Public CPROGWFE As String = ""
    Public CPROGMAIN As String = ""
    ''' <summary>
    ''' Single shared connection and command, created once by SetSqlConn and reused by every query
    ''' helper in this module.
    ''' </summary>
    Public pCls_Conn As SqlConnection
    Public pCls_Cmd As SqlCommand
    Public iVerNum As Integer

    ''' <summary>
    ''' These three sets share one schema built by dataSetHead. FillDataSet routes each server row
    ''' to at most one of them.
    ''' </summary>
    Public dsCreateFiles As DataSet
    Public dsRuntimes As DataSet
    Public dsShortcuts As DataSet

    Public Const CEXACTCONN As String = "Connection"
    Public Const CEXACTSERVER As String = "Server"
    Public Const CEXACTPATHS As String = "Paths"
    Public Const CEXACTROOT As String = "Root"
    Public Const __STR_APP_TITLE As String = "FenbeNex Client Updater"
    Public Const CPROGPATH As String = "Path"
    Public Const CPROGLANG As String = "[ENGLISH]"
    Public Const CPROGCFG As String = "Macsql.cfg"

    ' FenbeNex login & password for connecting to SQL server. Provides entry even if FenbeNex database is not present.
    Public Const g_sFenbeNexUser As String = "wisysuser"
    ''' <summary>
    ''' Read once from the application's appSettings when the module is first used. It is Nothing if
    ''' the key is absent.
    ''' </summary>
    Public ReadOnly g_sFenbeNexPass As String = System.Configuration.ConfigurationManager.AppSettings("FenbeNexPass")

    'Initialize the storage datasets as they are being used in the Sql procedures
    Public dsRegisterDLL As New DataSet
    Public dsFonts As New DataSet
    Public dsEXE As New DataSet

    Public g_sFileDataXML As String = "" 'Name of the xml file that contains past information
    Public g_sAppDataDir As String = ""  'ApplicationData Directory

    ''' <summary>
    ''' Set only by SetSqlConn. While False, GetDataSetwConn returns an empty DataSet and
    ''' GetAttachment returns its one-byte default.
    ''' </summary>
    Public pBol_Conn As Boolean = False
    Public g_sMacVersion As String = ""
    Public g_sWinDrive As String = ""
    Public g_sServer As String = ""
    Public g_sDB As String = ""
    Public g_sUser As String = ""
    Public g_sPass As String = ""
    Public sVersionDontAsk As String = "False"
    ''' <summary>
    ''' When True, SetTargetDir and CreateShortCut move Program Files paths to "Program Files (x86)"
    ''' and System32 paths to SysWOW64.
    ''' </summary>
    Public b64Bit As Boolean = False
    ''' <summary>
    ''' Catalog used by SetSqlConnwDB. CheckForFenbeNexDB overwrites it with whichever of its two
    ''' catalogs opens first.
    ''' </summary>
    Public g_sMSLLOCKDB As String = "FenbeNex"

    'To determine if user ran updater or renewal as an administrator
    Public g_isElevated As Boolean = False
    ''' <summary>
    ''' Relative fragment that starts with "\..\", so a caller can append it to a directory to point
    ''' one level up.
    ''' </summary>
    Public g_sAutoUpdaterLogFilename As String = "\..\AutoUpdater.log"

    ''' <summary>
    ''' Takes the shortcut file at sShortcutCreate and moves it into a Temp folder under Program
    ''' Files. It reads the target and working directory from that copy, then writes a new shortcut
    ''' back at the original path with those two paths adjusted for b64Bit. Returns True on success.
    ''' On failure it returns False with the method name prefixed to the message.
    ''' </summary>
    Function CreateShortCut(ByVal sFileName As String, ByVal sShortcutCreate As String, ByRef sErrorMsg As String) As Boolean
        Dim b As Short
        Dim c As Short
        Dim sLinkTarget As String = ""
        Dim sLinkWorkDir As String = ""

        Dim sTargetPath As String = ""
        Dim sWorkingDirectory As String = ""

        Try
            If b64Bit Then
                sTargetPath = g_sWinDrive & "Program Files (x86)\Fenbenex\Temp\" & sFileName
                sWorkingDirectory = g_sWinDrive & "Program Files (x86)\Fenbenex\Temp"
            Else
                sTargetPath = g_sWinDrive & "Program Files\Fenbenex\Temp\" & sFileName
                sWorkingDirectory = g_sWinDrive & "Program Files\Fenbenex\Temp"
            End If

            ' The copy overwrites any earlier file of the same name. The original is deleted so
            ' that Save below writes a fresh shortcut at its path.
            If Not Directory.Exists(sWorkingDirectory) Then Directory.CreateDirectory(sWorkingDirectory)
            File.Copy(sShortcutCreate, sTargetPath, True)
            File.Delete(sShortcutCreate)
            Dim oCopiedShortcut As IWshRuntimeLibrary.IWshShortcut
            ' The copy is only read; it supplies the target and working directory carried over
            ' into the new shortcut.
            oCopiedShortcut = New IWshRuntimeLibrary.WshShellClass().CreateShortcut(sTargetPath)
            Dim oShortcut As IWshRuntimeLibrary.IWshShortcut
            oShortcut = New IWshRuntimeLibrary.WshShellClass().CreateShortcut(sShortcutCreate)

            sLinkTarget = oCopiedShortcut.TargetPath
            sLinkWorkDir = oCopiedShortcut.WorkingDirectory
            oShortcut.TargetPath = ""
            oShortcut.WorkingDirectory = ""

            ' On 64-bit, a plain "Program Files" becomes "Program Files (x86)". 13 is the length
            ' of "PROGRAM FILES": for "C:\Program Files\App\a.exe", b=4, so the result is "C:\" &
            ' "Program Files (x86)" & "\App\a.exe". Paths already containing the x86 form are left
            ' alone.
            If b64Bit Then
                b = InStr(sLinkTarget.ToUpper, "PROGRAM FILES", CompareMethod.Text)
                If b <> 0 Then
                    c = InStr(sLinkTarget.ToUpper, "PROGRAM FILES (X86)", CompareMethod.Text)
                    If c = 0 Then
                        sLinkTarget = Mid(sLinkTarget, 1, b - 1) & "Program Files (x86)" & Mid(sLinkTarget, b + 13, Len(sLinkTarget))
                    End If
                End If
                b = InStr(sLinkWorkDir.ToUpper, "PROGRAM FILES", CompareMethod.Text)
                If b <> 0 Then
                    c = InStr(sLinkWorkDir.ToUpper, "PROGRAM FILES (X86)", CompareMethod.Text)
                    If c = 0 Then
                        sLinkWorkDir = Mid(sLinkWorkDir, 1, b - 1) & "Program Files (x86)" & Mid(sLinkWorkDir, b + 13, Len(sLinkWorkDir))
                    End If
                End If
            Else
                ' On 32-bit the reverse applies. 19 is the length of "PROGRAM FILES (X86)", so
                ' "C:\Program Files (x86)\App" becomes "C:\Program Files\App".
                b = InStr(sLinkTarget.ToUpper, "PROGRAM FILES", CompareMethod.Text)
                If b <> 0 Then
                    c = InStr(sLinkTarget.ToUpper, "PROGRAM FILES (X86)", CompareMethod.Text)
                    If c <> 0 Then
                        sLinkTarget = Mid(sLinkTarget, 1, b - 1) & "Program Files" & Mid(sLinkTarget, b + 19, Len(sLinkTarget))
                    End If
                End If
                b = InStr(sLinkWorkDir.ToUpper, "PROGRAM FILES", CompareMethod.Text)
                If b <> 0 Then
                    c = InStr(sLinkWorkDir.ToUpper, "PROGRAM FILES (X86)", CompareMethod.Text)
                    If c <> 0 Then
                        sLinkWorkDir = Mid(sLinkWorkDir, 1, b - 1) & "Program Files" & Mid(sLinkWorkDir, b + 19, Len(sLinkWorkDir))
                    End If
                End If

            End If
            oShortcut.TargetPath = sLinkTarget
            oShortcut.WorkingDirectory = sLinkWorkDir
            oShortcut.Save()
            oCopiedShortcut = Nothing
            CreateShortCut = True
        Catch ex As Exception
            sErrorMsg = System.Reflection.MethodBase.GetCurrentMethod().Name & " - " & ex.Message
            CreateShortCut = False
        End Try
    End Function

    ''' <summary>
    ''' Returns the first three characters of the system directory, e.g. "C:\" for
    ''' "C:\Windows\System32".
    ''' </summary>
    Function GetWinDrive() As String
        Dim source As String
        source = System.Environment.SystemDirectory
        GetWinDrive = Mid(source, 1, 3)
    End Function

    ''' <summary>
    ''' Writes the byte array to sTargetDir, creating or overwriting the file. Returns True on
    ''' success and False with vMsg set on failure.
    ''' </summary>
    Function CreateFile(ByRef vMsg As String, ByVal sTargetDir As String, ByVal sAttachment() As Byte) As Boolean
        Dim iPosition As Integer = 0
        Dim mst As IO.FileStream = Nothing
        Try
            vMsg = String.Empty
            mst = New IO.FileStream(sTargetDir, IO.FileMode.Create, IO.FileAccess.Write) 'Give your file a name and location
            mst.Write(sAttachment, 0, sAttachment.Length)
            mst.Flush()
            mst.Close()
        Catch ex As Exception
            ' A file that is held open as a mapped section, as a running executable can be, is
            ' reported as success, and the bytes are not written.
            If ex.Message.Trim = "The requested operation cannot be performed on a file with a user-mapped section open." Then
                CreateFile = True
                Exit Function
            End If
            ' Error number 57 gets a short message; any other error gets the target path and the
            ' full exception text.
            If Err.Number = 57 Then
                vMsg = "Cannot Copy File:" & vbCr & ex.Message
                CreateFile = False
                Exit Function
            Else
                vMsg = "Error (" & Err.Number & ") in CreateFile for target: " & sTargetDir & vbCrLf & ex.ToString
                CreateFile = False
                Exit Function
            End If
        Finally
            ' Closing again in Finally covers the case where Write throws after the stream was
            ' opened.
            If Not IsNothing(mst) Then mst.Close()
        End Try
        CreateFile = True
    End Function

    ''' <summary>
    ''' Adjusts a path in place for 64-bit Windows; on 32-bit it is returned unchanged. The Program
    ''' Files step works as in CreateShortCut. For System32, 8 is the length of "SYSTEM32", so
    ''' "C:\Windows\System32\x.dll" becomes "C:\Windows\SysWOW64\x.dll"; a path already containing
    ''' SysWOW64 is not changed.
    ''' </summary>
    Sub SetTargetDir(ByRef sTargetDir As String)
        Dim b As Short
        Dim c As Short
        Dim iLenTarget As Short
        If b64Bit = True Then
            b = InStr(sTargetDir.ToUpper, "PROGRAM FILES", CompareMethod.Text)
            If b <> 0 Then
                c = InStr(sTargetDir.ToUpper, "PROGRAM FILES (X86)", CompareMethod.Text)
                If c = 0 Then
                    sTargetDir = Mid(sTargetDir, 1, b - 1) & "Program Files (x86)" & Mid(sTargetDir, b + 13, Len(sTargetDir))
                End If
            End If
            b = InStr(sTargetDir.ToUpper, "SYSTEM32", CompareMethod.Text)
            If b <> 0 Then
                c = InStr(sTargetDir.ToUpper, "SYSWOW64", CompareMethod.Text)
                If c = 0 Then
                    sTargetDir = Mid(sTargetDir, 1, b - 1) & "SysWOW64" & Mid(sTargetDir, b + 8, Len(sTargetDir))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks the rows from a BuildSqlString query and decides, per row, the local folder and
    ''' whether the file belongs in the download, runtime or shortcut list. vCount is raised once
    ''' per download row. Returns 0 on success. On any exception it returns -1, and sRtnErr carries
    ''' the last iPosition stage reached. dataSetHead and InitializeFileSettings must have run
    ''' first, or the table lookups fail.
    ''' </summary>
    Function FillDataSet(ByRef vDataSet As DataSet, ByRef vCount As Integer, _
                        ByVal vWinDrive As String, ByVal vPath As String, _
                        ByVal vESPath As String, ByVal vProgPath As String, _
                        ByVal vUserName As String, ByVal vDeskTopNoPrompt As Boolean, _
                        ByVal vAuto As Integer, ByRef sRtnErr As String) As Long
        FillDataSet = 0
        Dim pNewRow As DataRow
        Dim vRow As DataRow
        Dim pAttachmentDateTime As Date
        Dim DTRow() As DataRow
        Dim AttachmentDateTime As String
        Dim iSize As Integer

        AttachmentDateTime = ""
        Dim sDirPath As String = ""
        Dim sMacPath As String = ""
        Dim bLoopNext As Boolean = False

        Dim pFileType As String = ""
        Dim pItemCode As String = ""
        Dim bDoShortCut As Boolean = False
        Dim bDoRunTime As Boolean = False
        Dim sSize As String = ""
        Dim iPosition As Short = 0

        Try
            FillDataSet = 0
            ' Base folder precedence: vPath, then vESPath, then vProgPath. An empty string counts
            ' as not set.
            If vPath.Length > 0 Then
                sDirPath = vPath

            ElseIf vESPath.Length > 0 Then
                sDirPath = vESPath

            Else
                sDirPath = vProgPath
            End If

            For Each vRow In vDataSet.Tables(0).Rows
                bDoRunTime = False : bDoShortCut = False
                pFileType = vRow("filetype").ToString
                pItemCode = vRow("itemcode").ToString.Trim
                If Not IsNothing(pFileType) Then
                    If pFileType = "M" Or pFileType = "S" Then
                        pItemCode = pItemCode & pFileType
                    End If
                End If
                iPosition = 0
                ' The lookup key is contract, item code and file type joined with no separator. It
                ' must match the key SetFileDateTime stores. A quote inside either value would
                ' break the filter expression.
                DTRow = dsFiles.Tables("Files").Select("File = '" & vRow("contract").ToString.Trim & vRow("itemcode").ToString.Trim & pFileType & "'")
                iPosition = 1
                If DTRow.Length = 0 Then
                    AttachmentDateTime = "#12:00:00 AM#"
                Else
                    AttachmentDateTime = DTRow(0)("AttachmentDateTime")
                End If
                iPosition = 2
                If Not AttachmentDateTime = "" Then
                    pAttachmentDateTime = ConvertDateTime(AttachmentDateTime)
                Else
                    pAttachmentDateTime = "#12:00:00 AM#"
                End If
                iPosition = 3
                ' Target folder rules. Empty means the Desktop for "S" rows, or the base folder
                ' otherwise. A leading "\\" is replaced by the Windows drive, so "\\App\Bin"
                ' becomes "C:\App\Bin". A name without a leading "\" is relative: under Start
                ' Menu\Programs for "M" rows, or under the base folder otherwise. A single leading
                ' "\" is used as given.
                If vRow("targetdir").ToString = DBNull.Value.ToString Or vRow("targetdir").ToString.Trim = "" Then
                    iPosition = 4
                    If pFileType = "S" Then
                        sMacPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                    Else
                        sMacPath = sDirPath
                    End If
                Else
                    If Left(vRow("targetdir"), 2) = "\\" Then
                        iPosition = 5
                        sMacPath = vWinDrive & Right(vRow("targetdir"), Len(vRow("targetdir")) - 2)
                    ElseIf vRow("targetdir") <> "" And Not Mid(vRow("targetdir"), 1, 1) = "\" Then
                        iPosition = 6
                        If pFileType = "M" Then
                            sMacPath = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\Programs\" & vRow("targetdir").ToString.Trim
                        Else
                            sMacPath = sDirPath & "\" & vRow("targetdir")
                        End If
                    Else
                        iPosition = 7
                        sMacPath = vRow("targetdir")
                    End If
                End If
                iPosition = 8
                sMacPath = sMacPath.Trim
                'Begin Windows 7 64 bit fix
                SetTargetDir(sMacPath)
                'End Windows 7 64 bit fix
                iPosition = 9
                bLoopNext = False
                ' A file is skipped only when it has a recorded time, that time equals the row's
                ' fileversion, and the file exists in the target folder; otherwise it is marked
                ' for download.
                If pAttachmentDateTime <> "#12:00:00 AM#" Then
                    iPosition = 10
                    If ConvertDateTime(vRow("fileversion")) = pAttachmentDateTime And System.IO.File.Exists(sMacPath & "\" & vRow("itemcode").ToString.Trim) Then
                    Else
                        bLoopNext = True
                    End If
                Else
                    iPosition = 11
                    bLoopNext = True
                End If
                iPosition = 12
                ' For font rows and the one named DLL, only presence matters: the file is
                ' downloaded exactly when it is missing, whatever the times say.
                If pFileType.Trim.ToUpper = "F" Or vRow("itemcode").ToString.Trim.ToUpper = "U25IDAUTOMATION.DLL" Then
                    iPosition = 13
                    If System.IO.File.Exists(sMacPath & "\" & vRow("itemcode").ToString.Trim) Then
                        bLoopNext = False
                    Else
                        bLoopNext = True
                    End If
                End If
                iPosition = 14
                If pFileType = "S" And vDeskTopNoPrompt Then
                    bLoopNext = False
                End If
                ' vAuto = -1 forces every row to download. Shortcut rows are still routed to the
                ' shortcut list by the check below.
                If vAuto = -1 Then bLoopNext = True
                ' The comparison is case-sensitive, so only a lowercase "r" row that needs
                ' downloading goes to the runtime list instead of the download list.
                If pFileType = "r" And bLoopNext Then
                    bLoopNext = False
                    bDoRunTime = True
                End If
                ' "S" and "M" rows always go to the shortcut list, whatever was decided above.
                If pFileType = "S" Or pFileType = "M" Then
                    bLoopNext = False
                    bDoShortCut = True
                End If
                iPosition = 15
                If bLoopNext Then
                    iPosition = 16
                    vCount = vCount + 1
                    pNewRow = dsCreateFiles.Tables(0).NewRow()
                    pNewRow("itemcode") = IIf(Trim(vRow("itemcode").ToString) = "", "", Trim(vRow("itemcode")))
                    Debug.Print(vRow("size").ToString)
                    iSize = vRow("size")
                    ' Sizes use decimal units, rounded to two places: 999 gives "999 B", 1500
                    ' gives "1.5 KB" and 2500000 gives "2.5 MB".
                    If iSize < 1000 Then
                        sSize = iSize & " B"
                    ElseIf iSize >= 1000 And iSize < 1000000 Then
                        sSize = Math.Round(iSize / 1000, 2).ToString & " KB"
                    Else
                        sSize = Math.Round(iSize / 1000000, 2).ToString & " MB"
                    End If
                    pNewRow("size") = sSize
                    pNewRow("targetdir") = sMacPath
                    pNewRow("fileversion") = vRow("fileversion")
                    pNewRow("register") = vRow("register")
                    pNewRow("filetype") = vRow("filetype")
                    pNewRow("Contract") = vRow("Contract")
                    pNewRow("item") = IIf(Trim(vRow("itemcode").ToString) = "", "", Trim(vRow("itemcode")))
                    dsCreateFiles.Tables(0).Rows.Add(pNewRow)
                ElseIf bDoRunTime Then
                    iPosition = 17
                    pNewRow = dsRuntimes.Tables(0).NewRow()
                    pNewRow("itemcode") = IIf(Trim(vRow("itemcode").ToString) = "", "", Trim(vRow("itemcode")))
                    Debug.Print(vRow("size").ToString)
                    iSize = vRow("size")
                    If iSize < 1000 Then
                        sSize = iSize & " B"
                    ElseIf iSize >= 1000 And iSize < 1000000 Then
                        sSize = Math.Round(iSize / 1000, 2).ToString & " KB"
                    Else
                        sSize = Math.Round(iSize / 1000000, 2).ToString & " MB"
                    End If
                    pNewRow("size") = sSize
                    pNewRow("targetdir") = sMacPath
                    pNewRow("fileversion") = vRow("fileversion")
                    pNewRow("register") = vRow("register")
                    pNewRow("filetype") = vRow("filetype")
                    pNewRow("Contract") = vRow("Contract")
                    pNewRow("item") = IIf(Trim(vRow("itemcode").ToString) = "", "", Trim(vRow("itemcode")))
                    dsRuntimes.Tables(0).Rows.Add(pNewRow)
                ElseIf bDoShortCut Then
                    iPosition = 18
                    pNewRow = dsShortcuts.Tables(0).NewRow()
                    pNewRow("itemcode") = IIf(Trim(vRow("itemcode").ToString) = "", "", Trim(vRow("itemcode")))
                    Debug.Print(vRow("size").ToString)
                    iSize = vRow("size")
                    If iSize < 1000 Then
                        sSize = iSize & " B"
                    ElseIf iSize >= 1000 And iSize < 1000000 Then
                        sSize = Math.Round(iSize / 1000, 2).ToString & " KB"
                    Else
                        sSize = Math.Round(iSize / 1000000, 2).ToString & " MB"
                    End If
                    pNewRow("size") = sSize
                    pNewRow("targetdir") = sMacPath
                    pNewRow("fileversion") = vRow("fileversion")
                    pNewRow("register") = vRow("register")
                    pNewRow("filetype") = vRow("filetype")
                    pNewRow("Contract") = vRow("Contract")
                    pNewRow("item") = IIf(Trim(vRow("itemcode").ToString) = "", "", Trim(vRow("itemcode")))
                    dsShortcuts.Tables(0).Rows.Add(pNewRow)
                End If
            Next
        Catch myErr As SqlException
            sRtnErr = "FillDataSet Sql Error: Error Point " & iPosition & ": " & myErr.Message
            Return -1
        Catch ex As Exception
            sRtnErr = "FillDataSet Error " & iPosition & ": " & ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Parses with the current culture first. If that throws, it retries with the day-first en-GB
    ''' culture, so a value whose first field is above 12 can still parse on a month-first machine.
    ''' If both fail, the second exception reaches the caller.
    ''' </summary>
    Function ConvertDateTime(ByVal sDateTime As Object) As Date
        Try
            ConvertDateTime = DateTime.Parse(sDateTime)
            Exit Function
        Catch ex As Exception
            'if the code gets here it did not convert to date time due to culture issues
            ConvertDateTime = DateTime.Parse(sDateTime, New System.Globalization.CultureInfo("en-GB", False))
        End Try
    End Function

    ''' <summary>
    ''' Builds the query for stored files of the six listed types that have non-empty attachments,
    ''' ordered by register then itemcode. vVersion "ES" selects ES releases; any other non-empty
    ''' value selects Prog; an empty value adds no release filter.
    ''' </summary>
    Function BuildSqlString(ByVal vVersion As String, Optional ByVal vExclude As String = "") As String
        BuildSqlString = "SELECT itemcode, datalength(attachment) as size, fileversion, targetdir, register, filetype, Contract " & _
                "FROM wsProductUpdater " & _
                "WHERE (filetype = 'w' or filetype = '6' OR filetype = 'S' OR filetype = 'M' OR filetype = 'f' OR filetype = 'r') " & _
                "AND attachment is not null AND datalength(attachment) <> 0 "

        ' Add Version--> release condition if one is to be checked 
        If vVersion.Length > 0 Then
            If vVersion = "ES" Then
                BuildSqlString = BuildSqlString & "and release = 'ES' "
            Else
                BuildSqlString = BuildSqlString & "and release = 'Prog' "
            End If
        End If
        ' Add Client Exclusion Condition... V2.3.0 item code addition
        If vExclude.Length > 0 Then
            ' vExclude is appended right after "and itemcode ", so it must begin with the
            ' comparison itself.
            BuildSqlString = BuildSqlString & "and itemcode " & vExclude
        End If
        BuildSqlString = BuildSqlString & " order by register, itemcode"
    End Function

    ' Determine if the client is ELITE, ELITE-OEM, PROFESSIONAL or STANDARD and IT Support. Determination will have been done
    '   by the Auto Updater in the VBspecial program, but there is currently no way to relay this information to the client
    '   updater so we will determine it here.
    Function GetLicenseType(ByRef sErrorMessage As String) As Integer
        Dim sSQL As String = String.Empty
        Dim pDataSet As DataSet = Nothing
        ' -1 is the result when no row is found, when the query fails, or when the connection is
        ' closed, since GetDataSetwConn then returns an empty set.
        GetLicenseType = -1
        Try
            sSQL = "SELECT TOP 1 LicenseType FROM FenbenexLicense WHERE ItemCode NOT LIKE 'PES-SL' AND ItemCode NOT LIKE 'PES-WMS-DL' "
            pDataSet = GetDataSetwConn(sSQL)
            If pDataSet IsNot Nothing Then
                If pDataSet.Tables.Count > 0 Then
                    If pDataSet.Tables(0).Rows.Count > 0 Then
                        GetLicenseType = CInt(pDataSet.Tables(0).Rows(0)("LicenseType"))
                    End If
                End If
            End If
        Catch ex As Exception
            sErrorMessage = ex.Message
            GetLicenseType = -1
        End Try
    End Function

    ' Determine if the client updater should exclude ItemCode = ('BrinoVex.exe') from the update query
    Function DetermineExclusionClientRenew(ByVal p_sConnectionString As String, ByRef p_sRtnExcludeSQL As String, ByRef p_sRtnErrorMessage As String) As Integer

        Dim sDBVersion As String = String.Empty
        Dim sLocalVersion As String = String.Empty
        Dim pVersionDateTime As DateTime
        Dim iResult As Integer = 0
        Dim iError As Integer = 0

        ' Initialize variables
        DetermineExclusionClientRenew = 0
        p_sRtnExcludeSQL = String.Empty
        iResult = 0
        iError = 0

        Try

            ' Get the Client version
            iResult = GetGenericFileVersion(System.Reflection.Assembly.GetEntryAssembly.Location.ToUpper.Replace("\RENMEVO.EXE", "") & "\BrinoVex.exe", sLocalVersion, p_sRtnErrorMessage)

            ' Get the version in the database
            iResult = GetClientRenewDatabaseVersion(p_sConnectionString, sDBVersion, p_sRtnErrorMessage)

            ' Build the SQL Exclude Query (if necessary)
            If iResult = 0 And iError = 0 Then
                ' Both versions are date-time strings produced by GetGenericFileVersion. The
                ' exclusion clause is returned only when the local copy is as new as or newer than
                ' the database copy. If no database row exists, sDBVersion stays empty, Parse
                ' throws and the result is -1.
                If DateTime.Parse(sLocalVersion) >= DateTime.Parse(sDBVersion) Then
                    p_sRtnExcludeSQL = " AND ItemCode <> 'BrinoVex.exe' "
                End If
            End If

        Catch ex As Exception
            p_sRtnErrorMessage = ex.Message
            DetermineExclusionClientRenew = -1
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored executable row through its own connection and writes the attachment to a
    ''' temp file beside the running program. It reads that file's version through
    ''' GetGenericFileVersion and deletes the file. The fileversion column is read first, but the
    ''' file's version then overwrites it. Returns 0 with an empty version when no row exists, the
    ''' GetGenericFileVersion result otherwise, and -1 on an exception.
    ''' </summary>
    Private Function GetClientRenewDatabaseVersion(ByVal p_sConnectionString As String, ByRef p_sRtnVersion As String, ByRef p_sRtnErrorMessage As String) As Integer
        Dim iResult As Integer = 0
        Dim iError As Integer = 0
        Dim bProceed As Boolean = False
        Dim pAttachment As Byte()
        Dim pDataSet As DataSet
        Dim pCls_SQL As Cls_SQLControl = Nothing
        Dim pCls_Update As Cls_Update = Nothing
        Dim sSQL As String = String.Empty
        Dim sTempFile As String = String.Empty
        Dim bCreateTempFile As Boolean = False
        Dim iFileVersionResult As Integer = 0
        Dim sDBVersion As String = String.Empty
        Const sTempFileName As String = "RenmeVoTemp.exe"

        ' Initialize variables
        GetClientRenewDatabaseVersion = 0
        sSQL = String.Empty
        pDataSet = Nothing
        pCls_Update = Nothing
        bCreateTempFile = False
        iFileVersionResult = 0
        pAttachment = Nothing
        p_sRtnVersion = String.Empty

        Try

            ' First, make SQL connection and select all the fields for BrinoVex.exe
            pCls_SQL = New Cls_SQLControl
            If pCls_SQL.SetSqlConn(p_sConnectionString) Then
                sSQL = "SELECT itemcode, fileversion, targetdir, register, filetype, Contract, Attachment " & _
                       "FROM wsProductUpdater WHERE filetype = 'w' AND itemcode = 'BrinoVex.exe'"
                pDataSet = pCls_SQL.GetDataSetwConn(sSQL)
                If Not IsNothing(pDataSet) Then
                    If pDataSet.Tables.Count > 0 Then
                        If pDataSet.Tables(0).Rows.Count > 0 Then
                            p_sRtnVersion = pDataSet.Tables(0).Rows(0)("fileversion").ToString.Trim
                            pAttachment = CType(pDataSet.Tables(0).Rows(0)("attachment"), Byte())

                            ' Create a temp file to hold the exe so we can get the version
                            pCls_Update = New Cls_Update
                            sTempFile = System.Reflection.Assembly.GetEntryAssembly.Location.ToUpper.Replace("\RENMEVO.EXE", "") & "\RenmeVoTemp.exe"
                            bCreateTempFile = pCls_Update.CreateFile(sTempFile, pAttachment)
                            iResult = GetGenericFileVersion(sTempFile, p_sRtnVersion, p_sRtnErrorMessage)
                            GetClientRenewDatabaseVersion = iResult

                            ' Delete the temp file
                            My.Computer.FileSystem.DeleteFile(sTempFile)

                            ' Delete local object
                            pCls_Update = Nothing
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            p_sRtnVersion = String.Empty
            p_sRtnErrorMessage = ex.Message
            GetClientRenewDatabaseVersion = -1
        End Try
    End Function

    'Gets a Generic File Version
    Private Function GetGenericFileVersion(ByVal p_sFile As String, ByRef p_sRtnVersion As String, ByRef p_sRtnErrorMessage As String) As Integer
        Dim vFileVer As FileVersionInfo = Nothing
        GetGenericFileVersion = 0
        Dim sSplit As String = String.Empty
        Dim sArray As String() = Nothing
        Dim sProcessing As String = String.Empty

        Try
            If System.IO.File.Exists(p_sFile) Then
                vFileVer = FileVersionInfo.GetVersionInfo(p_sFile)
                p_sRtnVersion = vFileVer.FileVersion
                'Removes the first two digits (i.e. 3.)
                sProcessing = Mid(p_sRtnVersion, 3)
                sArray = sProcessing.Split(".")
                sProcessing = sArray(1).Substring(0, 2) & "/" & sArray(1).Substring(2, 2) & "/" & sArray(0) & " " & sArray(2).Substring(0, 2) & ":" & sArray(2).Substring(2, 2) & ":00"
                ' The string is month first, so it is parsed with the invariant culture, which is
                ' month first too; the result is written in the workstation's date settings.
                p_sRtnVersion = DateTime.Parse(sProcessing, Globalization.CultureInfo.InvariantCulture).ToString
            Else
                'The file was not found
                Throw New Exception("The file [" & p_sFile & "] does not exist.")
            End If
        Catch ex As Exception
            p_sRtnVersion = String.Empty
            p_sRtnErrorMessage = ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Runs sSQL on the shared command. When not connected, or after a failure that is reported in
    ''' a message box, it returns an empty DataSet, never Nothing.
    ''' </summary>
    Function GetDataSetwConn(ByVal sSQL As String) As DataSet
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        If pBol_Conn = True Then
            Try
                pCls_Cmd.CommandText = sSQL
                da.SelectCommand = pCls_Cmd
                da.Fill(ds)
            Catch myErr As SqlException
                MsgBox("GetDataSetwConn SQL Error:" & sSQL & vbCrLf & myErr.Message)
            Catch ex As Exception
                MsgBox("GetDataSetwConn:" & ex.Message)
            Finally
            End Try
        End If
        Return ds
    End Function

    ' February 20, 2014 - Post 2.6 changes - This function can now create and modify the CurVer key
    Function UpdateCurrBatch(ByVal vAssortment As String, ByVal vVer As String, _
                            ByVal vBatch As String, ByVal vDate As String, ByVal vInstall As String) As Boolean

        ' Writes version, batch, date and install values for one assortment under the CurVer
        ' subkey, creating the subkeys when they are missing. Returns True only after all writes
        ' finish. A missing parent key, or any error after its message box, leaves the result
        ' False.
        Dim hkCurVer, hkFenbeNex, hkSub As Microsoft.Win32.RegistryKey

        ' Writing under HKLM needs the process to run elevated; otherwise the writable open throws
        ' and the error is shown.
        Const cHK_CurVer As String = "CurVer"

        Dim sAssortment As String = vAssortment.Trim
        Dim sVer As String = vVer.Trim
        Dim sBatch As String = vBatch.Trim
        Dim sDate As String = vDate.Trim
        Dim sInstall As String = vInstall.Trim

        Try
            ' Open HKLM\SOFTWARE\FenbeNex key...
            hkFenbeNex = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", True)

            If Not IsNothing(hkFenbeNex) Then

                ' Also open the CurVer sub key...
                hkCurVer = hkFenbeNex.OpenSubKey(cHK_CurVer, True)

                ' CurVer key does not exist, so we must create it
                If IsNothing(hkCurVer) Then
                    hkCurVer = hkFenbeNex.CreateSubKey(cHK_CurVer)
                End If

                ' Now see if the sub key exists under CurVer for this assortment. If this key is not present we will be
                '   adding an entry for this Assortment to the CurVer key in the registry
                hkSub = hkCurVer.OpenSubKey(sAssortment, True)
                If hkSub Is Nothing Then
                    hkSub = hkCurVer.CreateSubKey(sAssortment)
                End If

                ' The unnamed default value holds version and batch joined by a dot: "3.0" and
                ' "12" give "3.0.12". Nothing is written when SOFTWARE\FenbeNex is missing.
                hkSub.SetValue("", sVer & "." & sBatch)
                hkSub.SetValue("Version", sVer)
                hkSub.SetValue("Batch", sBatch)
                hkSub.SetValue("Date", sDate)
                hkSub.SetValue("Installed", sInstall) 'V2.0.0

                hkSub.Close()
                hkCurVer.Close()
                hkFenbeNex.Close()
                UpdateCurrBatch = True
            End If

        Catch ex As Exception
            MsgBox("UpdateCurrBatch error:" & ex.Message)
        End Try

    End Function

    'Sets the Sql Connection String and calls SetSqlConn
    Function SetSqlConnwDB(ByVal vServer As String, ByVal vCatalog As String, _
                            ByVal vUser As String, ByVal vPass As String, _
                            ByVal vWinAuth As Boolean, ByRef vConnStr As String, _
                            ByRef sRtnErr As String) As Boolean

        ' vCatalog and vWinAuth do not enter the connection string. The catalog comes from
        ' g_sMSLLOCKDB, which CheckForFenbeNexDB sets first. The string uses SQL authentication
        ' with pooling off and a 360-second timeout.
        Dim vConn As String = ""
        Try
            'Inserted February 12, 2014 to test V3.0.0 Updater
            CheckForFenbeNexDB(vServer, vUser, vPass)

            vConn = "data source=" & vServer & _
                ";initial catalog=" & GlobalMod.g_sMSLLOCKDB & _
                ";User ID=" & vUser & ";Password=" & vPass & _
                ";POOLING=FALSE;Timeout=360"

            vConnStr = vConn
            ' vConnStr is handed back before the open is tried, so a caller receives it even when
            ' the connection fails.
            Return SetSqlConn(vConn, sRtnErr)
        Catch ex As Exception
            sRtnErr = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tries to open one catalog and then the other, recording the one that opens in g_sMSLLOCKDB.
    ''' The test connections are closed straight away and are separate from the shared one.
    ''' </summary>
    Private Function CheckForFenbeNexDB(ByVal vServer As String, ByVal vUser As String, ByVal vPass As String)
        Dim s_SQL As String = ""
        Dim cmb_databases As SqlConnection
        s_SQL = "data source=" & vServer & ";initial catalog=FenbeNex;User ID=" & vUser & ";Password=" & vPass & ";POOLING=FALSE;Timeout=360"
        'Validate if Fenbenex Database exists on server else will default back to MSLLOCKDB
        cmb_databases = New SqlConnection
        cmb_databases.ConnectionString = s_SQL
        Try
            ' FenbeNex is preferred and MSLLOCKDB is the fallback. If the fallback also fails to
            ' open, the exception reaches SetSqlConnwDB, which returns False.
            cmb_databases.Open()
            g_sMSLLOCKDB = "FenbeNex"
            cmb_databases.Close()
        Catch ex As Exception
            s_SQL = "data source=" & vServer & ";initial catalog=MSLLOCKDB;User ID=" & vUser & ";Password=" & vPass & ";POOLING=FALSE;Timeout=360"
            cmb_databases = New SqlConnection
            cmb_databases.ConnectionString = s_SQL
            cmb_databases.Open()
            g_sMSLLOCKDB = "MSLLOCKDB"
            cmb_databases.Close()
        End Try
    End Function

    ''' <summary>
    ''' Opens the shared connection only if it is not already open. Once pBol_Conn is True, later
    ''' calls return True and ignore vConnStr. The Finally block makes the return value always equal
    ''' pBol_Conn.
    ''' </summary>
    Function SetSqlConn(ByVal vConnStr As String, ByRef sRtnErr As String) As Boolean
        Try
            ' Attempt to open the connection
            Try
                If pBol_Conn = False Then
                    If IsNothing(pCls_Conn) Then
                        pCls_Conn = New SqlConnection
                    End If
                    pCls_Conn.ConnectionString = vConnStr
                    pCls_Conn.Open()
                    pCls_Cmd = pCls_Conn.CreateCommand
                    pCls_Cmd.Connection = pCls_Conn
                End If
                pBol_Conn = True
            Catch myErr As SqlException
                pBol_Conn = False
                ' Messages starting with the 12 characters "LOGIN FAILED" get a prefix so login
                ' failures are easy to spot in the caller's error text.
                If UCase(Mid(myErr.Message, 1, 12)) = "LOGIN FAILED" Then
                    sRtnErr = "SetSqlConn:SetApprole " & myErr.Message
                Else
                    sRtnErr = myErr.Message
                End If
            Catch ex As Exception
                sRtnErr = ex.Message
                pBol_Conn = False
            End Try
        Finally
            SetSqlConn = pBol_Conn
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the three result sets that FillDataSet fills, each with one table of the same nine
    ''' columns. The first column holds an image and the rest are strings. Returns 0 on success and
    ''' 1 after a reported error.
    ''' </summary>
    Function dataSetHead() As Long
        Try
            If Not IsNothing(dsCreateFiles) Then
                dsCreateFiles.Dispose()
            End If
            dsCreateFiles = New DataSet
            dsCreateFiles.Tables.Add("CreateFiles")
            dsCreateFiles.Tables(0).Columns.Add("icon", GetType(System.Drawing.Image))
            dsCreateFiles.Tables(0).Columns.Add("itemcode")
            dsCreateFiles.Tables(0).Columns.Add("size")
            dsCreateFiles.Tables(0).Columns.Add("targetdir")
            dsCreateFiles.Tables(0).Columns.Add("fileversion")
            dsCreateFiles.Tables(0).Columns.Add("register")
            dsCreateFiles.Tables(0).Columns.Add("filetype")
            dsCreateFiles.Tables(0).Columns.Add("Contract")
            dsCreateFiles.Tables(0).Columns.Add("item")

            If Not IsNothing(dsRuntimes) Then
                dsRuntimes.Dispose()
            End If
            dsRuntimes = New DataSet
            dsRuntimes.Tables.Add("Runtimes")
            dsRuntimes.Tables(0).Columns.Add("icon", GetType(System.Drawing.Image))
            dsRuntimes.Tables(0).Columns.Add("itemcode")
            dsRuntimes.Tables(0).Columns.Add("size")
            dsRuntimes.Tables(0).Columns.Add("targetdir")
            dsRuntimes.Tables(0).Columns.Add("fileversion")
            dsRuntimes.Tables(0).Columns.Add("register")
            dsRuntimes.Tables(0).Columns.Add("filetype")
            dsRuntimes.Tables(0).Columns.Add("Contract")
            dsRuntimes.Tables(0).Columns.Add("item")

            If Not IsNothing(dsShortcuts) Then
                dsShortcuts.Dispose()
            End If
            dsShortcuts = New DataSet
            dsShortcuts.Tables.Add("Shortcuts")
            dsShortcuts.Tables(0).Columns.Add("icon", GetType(System.Drawing.Image))
            dsShortcuts.Tables(0).Columns.Add("itemcode")
            dsShortcuts.Tables(0).Columns.Add("size")
            dsShortcuts.Tables(0).Columns.Add("targetdir")
            dsShortcuts.Tables(0).Columns.Add("fileversion")
            dsShortcuts.Tables(0).Columns.Add("register")
            dsShortcuts.Tables(0).Columns.Add("filetype")
            dsShortcuts.Tables(0).Columns.Add("Contract")
            dsShortcuts.Tables(0).Columns.Add("item")
            dataSetHead = 0
            Exit Function
        Catch myErr As SqlException
            MsgBox(myErr.Message)
        Catch ex As Exception
            MsgBox("dataSetHead :" & ex.Message)
        End Try
        dataSetHead = 1
    End Function

    ''' <summary>
    ''' Returns the first column of the first row from sSQL as bytes, with a 600-second command
    ''' timeout. When not connected it returns a one-byte array {0} and vOk stays True. On an error,
    ''' vOk is False, sErrorMsg is set, and the same one-byte default is returned.
    ''' </summary>
    Function GetAttachment(ByVal sSQL As String, ByRef vOk As Boolean, ByRef sErrorMsg As String) As Byte()
        Dim vb As Byte() = New Byte(0) {}
        vb(0) = 0
        GetAttachment = vb
        vOk = True
        Try
            If pBol_Conn = True Then
                pCls_Cmd.CommandTimeout = 600
                pCls_Cmd.CommandText = sSQL
                vb = pCls_Cmd.ExecuteScalar()
                Return vb
            End If
        Catch myErr As SqlException
            sErrorMsg = "GetAttachment: " & myErr.Message & vbCrLf & sSQL & vbCrLf & Err.Number
            vOk = False
        Catch ex As Exception
            sErrorMsg = "GetAttachment: " & ex.Message & vbCrLf & sSQL & vbCrLf & Err.Number
            vOk = False
        End Try
    End Function

    ''' <summary>
    ''' Returns the UpdaterServer value from the vendor key, or Nothing when the key or value cannot
    ''' be read. Every exception is swallowed.
    ''' </summary>
    Function GetServerFromFenbenexRegistry() As String

        Dim hklm As Microsoft.Win32.RegistryKey = Nothing
        Dim sServerName As String = Nothing
        Dim hkSoftware As Microsoft.Win32.RegistryKey

        Try

            ' This is the case for windows 7
            Try
                ' The key is only read, so it is opened read-only, which needs no rights to HKLM.
                hklm = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", False)
            Catch ex As Exception
                hklm = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                hkSoftware = hklm.CreateSubKey("FenbeNex")
            End Try

            Try
                ' Returns Nothing when the key cannot be opened or the UpdaterServer value is
                ' absent.
                sServerName = hklm.GetValue("UpdaterServer")
            Catch ex As Exception

            End Try

        Catch ex As Exception
        End Try

        Return sServerName

    End Function

    ''' <summary>
    ''' Fills the server, root path and drive from the registry. The server comes from
    ''' GetServerFromFenbenexRegistry, the path from the "Root" value under CEXACTINFOLM plus
    ''' "Paths", and the drive is the path's first three characters. Returns True only when all
    ''' three are set; otherwise vErrorMsg lists what was found.
    ''' </summary>
    Function GetESInfo(ByRef vESServer As String, ByRef vESPath As String, _
                        ByRef vESDrive As String, _
                        Optional ByRef vErrorMsg As String = "") As Boolean
        Dim hklm As Microsoft.Win32.RegistryKey
        Dim sAry As String()

        Try
            hklm = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CEXACTINFOLM, False)
            If IsNothing(hklm) Then
                vErrorMsg = "Failed to open key: [" & CEXACTINFOLM & "]"
                Return False
            Else
                vESServer = GetServerFromFenbenexRegistry()

                If IsNothing(vESServer) Then
                Else
                    ' Spaces stand for the instance separator: "SQL1 INST" becomes "SQL1\INST".
                    vESServer = vESServer.Trim.Replace(" ", "\")
                End If

                hklm = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CEXACTINFOLM & CEXACTPATHS)
                vESPath = hklm.GetValue(CEXACTROOT)
                If Not IsNothing(vESPath) Then vESDrive = Mid(vESPath, 1, 3)
                If Not IsNothing(vESServer) And Not IsNothing(vESPath) And Not IsNothing(vESDrive) Then
                    vErrorMsg = String.Empty
                    Return True
                Else
                    vErrorMsg = vErrorMsg & "Server: [" & vESServer & "] Path: [" & vESPath & "] Drive: [" & vESDrive & "]"
                    Return False
                End If
            End If

        Catch ex As Exception
            vErrorMsg = ex.ToString
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Reads the install path from the first registry key that opens. It then reads the config file
    ''' in that folder and takes the first "SERVER=" value after the "[ENGLISH]" marker. The drive
    ''' is the path's first three characters. Any exception, such as a missing Path value or config
    ''' file, returns False with the exception text.
    ''' </summary>
    Function GetProgressionInfo(ByRef vProgServer As String, ByRef vProgPath As String, _
                        ByRef vProgDrive As String, _
                        Optional ByRef vErrorMsg As String = "") As Boolean

        Dim hklm As Microsoft.Win32.RegistryKey
        Dim iPos As Integer = 0
        Dim iPos2 As Integer = 0
        Dim reader As System.IO.StreamReader
        Dim sCFG As String
        Dim sDrive As String

        Try
            sDrive = System.Environment.SystemDirectory
            iPos2 = InStr(1, UCase(sDrive), "\S", CompareMethod.Binary)
            sDrive = Mid(sDrive, 1, iPos2 - 1)
            iPos2 = 0 : iPos = 0
            hklm = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CPROGWFE)
            If IsNothing(hklm) Then hklm = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CPROGMAIN)
            If IsNothing(hklm) Then
                vErrorMsg = "Failed to open key: [" & CPROGWFE & "] & [" & CPROGMAIN & "]"
                Return False
            Else
                vProgPath = hklm.GetValue(CPROGPATH).ToString
                vProgDrive = Mid(vProgPath, 1, 3)
                reader = New System.IO.StreamReader(vProgPath & "\" & CPROGCFG)
                sCFG = reader.ReadToEnd
                reader.Close()

                ' The section search is case-sensitive and the key search is not. When the marker
                ' is absent, iPos is 0 and the key search starts at the beginning of the file.
                iPos = InStr(1, sCFG, CPROGLANG, CompareMethod.Binary)
                iPos = InStr(iPos + 1, UCase(sCFG), "SERVER=", CompareMethod.Binary)
                iPos2 = InStr(iPos + 1, Replace(sCFG, Chr(10), Chr(13)), Chr(13), CompareMethod.Binary)
                If iPos2 = 0 Then iPos2 = Len(sCFG) + 1
                ' 7 is the length of "SERVER=". For "[ENGLISH]\r\nServer=SQL1\r\n" the result is
                ' "SQL1"; the value ends at the first CR or LF, or at the end of the file.
                vProgServer = Mid(sCFG, iPos + 7, iPos2 - iPos - 7)

                If Not IsNothing(vProgServer) And Not IsNothing(vProgPath) And Not IsNothing(vProgDrive) Then
                    vErrorMsg = String.Empty
                    Return True
                Else
                    vErrorMsg = vErrorMsg & "Server: [" & vProgServer & "] Path: [" & vProgPath & "] Drive: [" & vProgDrive & "]"
                    Return False
                End If
            End If
        Catch ex As Exception
            vErrorMsg = ex.ToString
            Return False
        End Try
    End Function

    'Initialize the storage datasets as they are being used in the Sql procedures
    Sub InitializeStorageDatasets()

        If dsRegisterDLL.Tables.Count > 0 Then
            dsRegisterDLL.Dispose()
            dsRegisterDLL = New DataSet
        End If
        With dsRegisterDLL.Tables.Add("DLLsToRegister").Columns
            .Add("FileName")
            .Add("Register")
            .Add("item")
            .Add("itemcode")
            .Add("FileLocation")
            .Add("attachmentdatetime")
            .Add("contract")
        End With

        If dsFonts.Tables.Count > 0 Then
            dsFonts.Dispose()
            dsFonts = New DataSet
        End If
        With dsFonts.Tables.Add("Fonts").Columns
            .Add("FileName")
            .Add("Name")
            .Add("item")
            .Add("itemcode")
            .Add("FileLocation")
            .Add("attachmentdatetime")
            .Add("contract")
        End With

        If dsEXE.Tables.Count > 0 Then
            dsEXE.Dispose()
            dsEXE = New DataSet
        End If
        With dsEXE.Tables.Add("EXE").Columns
            .Add("FileName")
            .Add("item")
            .Add("itemcode")
            .Add("description")
            .Add("FileType") 'New column
        End With

    End Sub

    'Initialized the dataset which stores the current file settings
    Sub InitializeFileSettings()
        ' Replaces any earlier set, so the recorded times start empty until the caller loads them
        ' again.
        If Not IsNothing(dsFiles) Then
            dsFiles.Dispose()
        End If
        dsFiles = New DataSet
        dsFiles.Tables.Add("Files")
        With dsFiles.Tables("Files")
            .Columns.Add("File")
            .Columns.Add("AttachmentDateTime")
        End With
    End Sub

    ''' <summary>
    ''' Writes an integer "Version" value into the vendor key. Every failure is swallowed, including
    ''' a missing key or no write access.
    ''' </summary>
    Sub SetVerKey(ByVal vvalue As Integer)
        Dim hklm As Microsoft.Win32.RegistryKey
        Try
            hklm = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", True)
            hklm.SetValue("Version", vvalue)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Updates or appends the recorded attachment time for sFile. The match ignores case, and
    ''' surrounding spaces are trimmed on the stored side only. The whole set is written to
    ''' g_sFileDataXML on each call, so every update is persisted at once.
    ''' </summary>
    Sub SetFileDateTime(ByVal sFile As String, ByVal sAttachmentDateTime As String)
        Dim dr As DataRow
        For Each dr In dsFiles.Tables("Files").Rows
            If dr("File").ToString.Trim.ToUpper = sFile.ToUpper Then
                dr("attachmentdatetime") = sAttachmentDateTime
                dsFiles.WriteXml(g_sFileDataXML)
                Exit Sub
            End If
        Next
        dr = dsFiles.Tables("Files").NewRow()
        dr("File") = sFile
        dr("AttachmentDateTime") = sAttachmentDateTime
        dsFiles.Tables("Files").Rows.Add(dr)
        dsFiles.WriteXml(g_sFileDataXML)
    End Sub

End Module
