Imports System.Data.SqlClient
Imports Microsoft.Win32

''' <summary>
''' Wraps SQL Server access for the updater: SetSqlConn opens one shared connection and command that
''' GetDataSetwConn and GetAttachment reuse, GetDataSetwDB opens its own connection for each call,
''' and the remaining methods compare server rows with locally recorded attachment dates and write
''' downloaded bytes to disk.
''' </summary>
Class Cls_SQLControl
#Region "Declarations"
    ''' <summary>
    ''' Raised by the update routines once per handled file, with the item name, a zero-based
    ''' running index and a status text of "Completed", "Failed" or "Item Not Selected".
    ''' </summary>
    Public Event ProcessingFile(ByVal vFile As String, ByVal vItemNum As Integer, ByVal Status As String)
    ''' <summary>
    ''' Raised only from GetDeskTopOk, always with True, when the user picks Abort or Yes, so a
    ''' listener can stop later desktop prompts.
    ''' </summary>
    Public Event SetDeskTopNoPrompt(ByVal vValue As Boolean)

    ''' <summary>
    ''' Work list built by dataSetHead and FillDataSetBAK and read row by row in UpdateClientBAK;
    ''' GetDataSet returns this same instance.
    ''' </summary>
    Private dsFiles As DataSet
    Private sAttachDate As String
    ''' <summary>
    ''' pBol_Conn is the only guard the shared-connection methods check, and pCls_Cmd exists only
    ''' after SetSqlConn succeeds, so calling GetDataSetwConn or GetAttachment before that just
    ''' returns their default results.
    ''' </summary>
    Private pCls_Conn As SqlConnection
    Private pCls_Cmd As SqlCommand
    Private pBol_Conn As Boolean = False
    ''' <summary>
    ''' Read from the application config once per instance and paired with FENBENEX_USER to activate
    ''' an application role on integrated-security connections in GetDataSetwDB.
    ''' </summary>
    Private ReadOnly FENBENEX_PASS As String = System.Configuration.ConfigurationManager.AppSettings("AppRolePassword")
    Private Const FENBENEX_USER As String = "wisysapprole"
#End Region
#Region "Properties And Methods"
    ''' <summary>
    ''' The connection starts without a connection string; SetSqlConn sets it the first time it
    ''' opens.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        dsFiles = New DataSet
        pBol_Conn = False
        pCls_Conn = New SqlConnection
    End Sub

    Public ReadOnly Property GetDataSet() As DataSet
        Get
            Return dsFiles
        End Get
    End Property

    ''' <summary>
    ''' Each call opens its own non-pooled connection, fills a fresh DataSet from sSQL and closes
    ''' the connection. On any error the DataSet comes back with no tables, so callers must check
    ''' Tables.Count before reading Tables(0).
    ''' </summary>
    Public Function GetDataSetwDB(ByVal sSQL As String, ByVal vServer As String, ByVal vCatalog As String, ByVal vUser As String, ByVal vPass As String, ByVal vWinAuth As Boolean) As DataSet
        Dim SQLAdapter As New SqlDataAdapter
        Dim DataSet As New DataSet()
        Dim SQLConnection As SqlConnection = Nothing
        Try
            ' With Windows authentication vUser and vPass are ignored; with SQL authentication
            ' they go straight into the connection string.
            If vWinAuth Then
                SQLConnection = New SqlConnection("data source=" & vServer & ";initial catalog=" & vCatalog & ";integrated security=SSPI;POOLING=FALSE")
            Else
                SQLConnection = New SqlConnection("data source=" & vServer & ";initial catalog=" & vCatalog & ";User ID=" & vUser & ";Password=" & vPass & ";POOLING=FALSE")
            End If
            SQLConnection.Open()
            Dim SQLCommand As SqlCommand = SQLConnection.CreateCommand()
            SQLCommand.Connection = SQLConnection
            ' The role is activated before the query runs, so sSQL executes under the role's
            ' permissions for the rest of this connection; SQL-authenticated connections skip this
            ' step.
            If vWinAuth Then
                SQLCommand.CommandText = "exec sp_setapprole '" & FENBENEX_USER & "', '" & FENBENEX_PASS & "'"
                SQLCommand.ExecuteNonQuery()
            End If

            SQLCommand.CommandText = sSQL
            SQLAdapter.SelectCommand = SQLCommand
            SQLAdapter.Fill(DataSet)
            If SQLConnection.State = ConnectionState.Open Then SQLConnection.Close()
        Catch ExSQL As System.Data.SqlClient.SqlException
            ' Only the first 12 characters are compared after upper-casing, so "Login failed for
            ' user 'x'." becomes "LOGIN FAILED" and returns quietly with an empty DataSet instead
            ' of showing a message.
            If UCase(Mid$(ExSQL.Message, 1, 12)) = "LOGIN FAILED" Then
                'ignore
            Else
                MsgBox(ExSQL.Message)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Closing an already closed connection does nothing, so this also covers the error
            ' paths where the Close in the Try was skipped.
            If Not IsNothing(SQLConnection) Then SQLConnection.Close()
        End Try
        Return DataSet
    End Function
    ''' <summary>
    ''' Reuses the command that SetSqlConn bound to the shared connection. When pBol_Conn is False,
    ''' nothing is sent and an empty DataSet with no tables is returned. An error shows the SQL text
    ''' and returns whatever Fill had loaded so far.
    ''' </summary>
    Public Function GetDataSetwConn(ByVal sSQL As String) As DataSet
        Dim SQLAdapter As New SqlDataAdapter
        Dim DataSet As New DataSet()
        If pBol_Conn Then
            Try
                pCls_Cmd.CommandText = sSQL
                SQLAdapter.SelectCommand = pCls_Cmd
                SQLAdapter.Fill(DataSet)
            Catch ExSQL As System.Data.SqlClient.SqlException
                MsgBox("GetDataSetwConn SQL Error:" & sSQL & vbCrLf & ExSQL.Message)
            Catch E As System.Exception
                MsgBox("GetDataSetwConn:" & E.Message)
            Finally
            End Try
        End If
        Return DataSet
    End Function
    ''' <summary>
    ''' Builds the connection string with pooling off and a 360-second connect timeout, hands it
    ''' back through vConnStr even when opening fails, and then delegates to SetSqlConn.
    ''' </summary>
    Public Function SetSqlConnwDB(ByVal vServer As String, ByVal vCatalog As String, ByVal vUser As String, ByVal vPass As String, ByVal vWinAuth As Boolean, ByRef vConnStr As String) As Boolean
        Dim SqlOpenStr As String = ""
        If vWinAuth Then
            SqlOpenStr = ("data source=" & vServer & ";initial catalog=" & vCatalog & ";integrated security=SSPI;POOLING=FALSE;Timeout=360")
        Else
            SqlOpenStr = ("data source=" & vServer & ";initial catalog=" & vCatalog & ";User ID=" & vUser & ";Password=" & vPass & ";POOLING=FALSE;Timeout=360")
        End If
        vConnStr = SqlOpenStr
        Return (SetSqlConn(SqlOpenStr))
    End Function
    ''' <summary>
    ''' Opens the shared connection only once. While pBol_Conn is True, vConnStr is ignored and the
    ''' open connection is kept, so CloseSqlConn must run before switching servers.
    ''' </summary>
    Public Function SetSqlConn(ByVal vConnStr As String) As Boolean
        Try
            If Not pBol_Conn Then
                pCls_Conn.ConnectionString = vConnStr
                pCls_Conn.Open()
                ' The command is bound to the connection once here, and every later shared query
                ' overwrites its CommandText.
                pCls_Cmd = pCls_Conn.CreateCommand
                pCls_Cmd.Connection = pCls_Conn
            End If
            pBol_Conn = True
        Catch ExSQL As System.Data.SqlClient.SqlException
            pBol_Conn = False
            ' Among SQL errors, only login failures produce a message, and only outside silent
            ' mode; other SqlExceptions return False without any message.
            If UCase(Mid(ExSQL.Message, 1, 12)) = "LOGIN FAILED" Then
                If g_UpdaterMode <> UpdateMode.Silent Then MsgBox(ExSQL.Message, MsgBoxStyle.Critical, "FenbeNex Client Renew")
            End If
        Catch ex As System.Exception
            If g_UpdaterMode <> UpdateMode.Silent Then MsgBox(ex.Message)
            pBol_Conn = False
        Finally
            ' Assigning the function name in Finally makes the result equal pBol_Conn after the
            ' attempt on every path.
            SetSqlConn = (pBol_Conn)
        End Try
    End Function
    ''' <summary>
    ''' A normal close clears the flag and returns False. The result stays True only if a non-SQL
    ''' exception is thrown before the flag is cleared, because that Catch leaves pBol_Conn
    ''' unchanged.
    ''' </summary>
    Public Function CloseSqlConn() As Boolean
        Try
            If pBol_Conn Then
                If pCls_Conn.State = ConnectionState.Open Then pCls_Conn.Close()
            End If
            pBol_Conn = False
        Catch ExSQL As System.Data.SqlClient.SqlException
            pBol_Conn = False
        Catch E As System.Exception
        Finally
            CloseSqlConn = (pBol_Conn)
        End Try
    End Function
    ''' <summary>
    ''' Runs sSQL as a scalar query on the shared command and converts the first column of the first
    ''' row to Byte(). The default is a one-byte array, returned unchanged with vOk True when no
    ''' connection is open. If there are no rows the result is Nothing, and a DBNull value fails the
    ''' conversion and is caught, which sets vOk False.
    ''' </summary>
    Public Function GetAttachment(ByVal sSQL As String, ByRef vOk As Boolean) As Byte()
        Dim DBNullVal(0) As Byte
        DBNullVal(0) = 0
        Dim ReturnValue As Byte() = DBNullVal
        vOk = True
        Try
            If pBol_Conn Then
                ' The timeout stays on the shared command, so later GetDataSetwConn queries also
                ' run with 600 seconds.
                pCls_Cmd.CommandTimeout = 600
                pCls_Cmd.CommandText = sSQL
                ReturnValue = pCls_Cmd.ExecuteScalar
            End If
        Catch ExSQL As System.Data.SqlClient.SqlException
            MsgBox("GetAttachment:" & ExSQL.Message & vbCrLf & sSQL & vbCrLf & Err.Number)
            vOk = False
        Catch E As System.Exception
            MsgBox("GetAttachment:" & E.Message & vbCrLf & sSQL & vbCrLf & Err.Number)
            vOk = False
        End Try
        Return ReturnValue
    End Function
    Public Function BuildSqlString() As String
        Dim sSQL As String
        ' Selects the 'w' row of a single fixed item code with the columns FillDataSet reads;
        ' BuildSqlStringAttachemnt differs only by also returning Attachment.
        sSQL = "SELECT itemcode, fileversion, targetdir, register, filetype, Contract FROM wsProductUpdater WHERE filetype = 'w' AND itemcode = 'renmevo.exe'"
        Return (sSQL)
    End Function
    Public Function BuildSqlStringAttachemnt() As String
        Dim sSQL As String
        sSQL = "SELECT itemcode, fileversion, targetdir, register, filetype, Contract, Attachment FROM wsProductUpdater WHERE filetype = 'w' AND itemcode = 'renmevo.exe'"
        Return (sSQL)
    End Function
    ''' <summary>
    ''' Removes the rows of every table but keeps their columns, unlike dataSetHead, which drops and
    ''' rebuilds the tables.
    ''' </summary>
    Public Function dataClear() As Long
        dsFiles.Clear()
        Return (0)
    End Function
    ''' <summary>
    ''' Rebuilds dsFiles as a single table whose column names match those FillDataSetBAK writes; it
    ''' must run before FillDataSetBAK, which adds rows to Tables(0). Returns 0 on success and 1
    ''' after an exception.
    ''' </summary>
    Public Function dataSetHead() As Long
        Try
            dsFiles.Tables.Clear()
            dsFiles.Tables.Add("CreateFiles")
            dsFiles.Tables(0).Columns.Add("itemcode")
            dsFiles.Tables(0).Columns.Add("targetdir")
            dsFiles.Tables(0).Columns.Add("fileversion")
            dsFiles.Tables(0).Columns.Add("register")
            dsFiles.Tables(0).Columns.Add("filetype")
            dsFiles.Tables(0).Columns.Add("Contract")
            Return (0)
        Catch ExSQL As System.Data.SqlClient.SqlException
            MsgBox(ExSQL.Message)
        Catch E As System.Exception
            MsgBox("dataSetHead :" & E.Message)
        End Try
        Return (1)
    End Function
    ''' <summary>
    ''' For each server row, resolves the target folder into sTargetDir and increments vCount when
    ''' the file must be downloaded, using recorded dates from the "Files" table of g_dsRegFiles.
    ''' vCount is added to, not reset. sTargetDir ends as the folder of the last row; with the
    ''' single row from BuildSqlString, that is the folder UpdateClient writes to.
    ''' </summary>
    Public Function FillDataSet(ByRef vDataSet As DataSet, ByRef vCount As Integer, _
                                ByVal vWinDrive As String, ByVal vPath As String, ByVal vESPath As String, ByVal vProgPath As String, ByVal vUserName As String, _
                                ByVal vDeskTopNoPrompt As Boolean, ByRef sTargetDir As String, ByVal vAuto As Integer) As Long
        Dim sAttachDate As String = ""
        Dim MyDrive As String = ""
        Dim dRow As DataRow
        Dim AttachDate As Date
        Dim foundrows() As DataRow
        Dim Missing As Boolean = False
        Dim sFileType As String = ""
        Dim sFileName As String = ""
        Dim bOKForDeskTop As Boolean = False
        Dim bOkForInstall As Boolean = False
        Dim InstallPath As String
        Try

            ' The install base is the first non-empty value of vPath and vESPath, otherwise
            ' vProgPath, even when vProgPath is empty.
            If vPath.Length > 0 Then
                InstallPath = vPath
            Else
                If vESPath.Length > 0 Then
                    InstallPath = vESPath
                Else
                    InstallPath = vProgPath
                End If
            End If
            For Each dRow In vDataSet.Tables(0).Rows()
                bOkForInstall = False
                bOKForDeskTop = False
                sFileType = dRow.Item("filetype").ToString
                sFileName = dRow.Item("itemcode").ToString.Trim
                ' A file with no row in the local list gets the midnight sentinel, which forces a
                ' download below.
                foundrows = g_dsRegFiles.Tables("Files").Select("File = '" & dRow.Item("itemcode").ToString.Trim & "'")
                If foundrows.Length = 0 Then
                    sAttachDate = "#12:00:00 AM#"
                Else
                    sAttachDate = foundrows(0).Item("AttachmentDateTime")
                End If
                Debug.Print(" row(itemcode) =" & dRow.Item("itemcode") & " FileTYpe = " & sFileType & " sAttachDate = " & sAttachDate)
                ' An empty recorded value is treated the same as a missing row.
                If sAttachDate <> "" Then
                    AttachDate = CDate(sAttachDate)
                Else
                    AttachDate = CDate("#12:00:00 AM#")
                End If
                'Always Define Target Dir

                If dRow.Item("targetdir").ToString = System.DBNull.Value.ToString Or dRow.Item("targetdir").ToString.Trim = "" Then
                    ' DBNull's text is empty, so a null or blank targetdir resolves to the install
                    ' base itself.
                    sTargetDir = InstallPath
                ElseIf Left(dRow.Item("targetdir"), 2) = "\\" Then
                    'network path special
                    sTargetDir = vWinDrive & Right(dRow.Item("targetdir"), Len(dRow.Item("targetdir")) - 2)
                ElseIf dRow.Item("targetdir") <> "" And Not Mid(dRow.Item("targetdir"), 1, 1) = "\" Then
                    ' Earlier branches turn "\\Apps" with vWinDrive "C:\" into "C:\Apps". Here
                    ' targetdir is relative, so "Tools" becomes InstallPath & "\Tools", while rows
                    ' of filetype "M" (case-sensitive) go under the user's Start Menu Programs
                    ' folder instead.
                    If sFileType = "M" Then
                        sTargetDir = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\Programs\" & dRow.Item("targetdir").ToString.Trim
                    Else
                        sTargetDir = InstallPath & "\" & dRow.Item("targetdir")
                    End If
                Else
                    ' A targetdir that starts with a single backslash is used unchanged.
                    sTargetDir = dRow.Item("targetdir")
                End If
                sTargetDir = sTargetDir.Trim
                ' Runs after trimming so that the 64-bit folder remapping sees the final path.
                SetTargetDir(sTargetDir)
                Missing = False
                If AttachDate <> CDate("#12:00:00 AM#") Then
                    ' A file counts as present only when the server fileversion equals the
                    ' recorded date exactly and the file exists in the resolved folder. A
                    ' fileversion that CDate cannot parse throws, which ends the loop with the
                    ' count reached so far.
                    If CDate(dRow.Item("fileversion")) = AttachDate And System.IO.File.Exists(sTargetDir & "\" & dRow.Item("itemcode").ToString.Trim) Then
                        Debug.WriteLine("Found " & dRow.Item("itemcode"))
                    Else
                        Debug.WriteLine("Not Found " & dRow.Item("itemcode"))
                        Missing = True
                    End If
                Else
                    '12:00:00 AM indicates to override
                    Missing = True
                End If
                ' Rows are only counted here; unlike FillDataSetBAK, nothing is added to dsFiles.
                If Missing Then vCount += 1
            Next
        Catch ExSQL As System.Data.SqlClient.SqlException
            MsgBox("FillDataSet Sql Error:" & ExSQL.Message)
        Catch E As System.Exception
            MsgBox("FillDataSet Error:" & E.Message)
        End Try
    End Function
    ''' <summary>
    ''' Changes the path in place, and only when g_is64Bit is set. Example: in "C:\Program
    ''' Files\App" the match starts at 4, so the result is "C:\" &amp; "Program Files (x86)" &amp;
    ''' Mid(s, 17) = "C:\Program Files (x86)\App". A path that already contains "(x86)" is left as
    ''' it is, and only the first occurrence is replaced.
    ''' </summary>
    Public Sub SetTargetDir(ByRef sTargetDir As String)
        Dim iFirst As Short
        Dim iSecond As Short
        If g_is64Bit Then
            iFirst = InStr(sTargetDir.ToUpper, "PROGRAM FILES", CompareMethod.Text)
            If iFirst <> 0 Then
                iSecond = InStr(sTargetDir.ToUpper, "PROGRAM FILES (X86)", CompareMethod.Text)
                If iSecond = 0 Then
                    sTargetDir = Mid(sTargetDir, 1, iFirst - 1) & "Program Files (x86)" & Mid(sTargetDir, iFirst + 13, Len(sTargetDir))
                End If
            End If
            iFirst = InStr(sTargetDir.ToUpper, "SYSTEM32", CompareMethod.Text)
            If iFirst <> 0 Then
                iSecond = InStr(sTargetDir.ToUpper, "SYSWOW64", CompareMethod.Text)
                If iSecond = 0 Then
                    ' "C:\Windows\System32" matches at 12, giving "C:\Windows\" & "SysWOW64" & ""
                    ' = "C:\Windows\SysWOW64"; a path that already contains SysWOW64 keeps it.
                    sTargetDir = Mid(sTargetDir, 1, iFirst - 1) & "SysWOW64" & Mid(sTargetDir, iFirst + 8, Len(sTargetDir))
                End If
            End If

        End If


    End Sub
    ''' <summary>
    ''' Reads recorded dates from the registry key vreg instead of g_dsRegFiles and ignores the
    ''' row's targetdir. Every row's target is a fixed folder under g_sWinDrive chosen by g_is64Bit.
    ''' Each missing row is copied into dsFiles, so dataSetHead must have run first.
    ''' </summary>
    Public Function FillDataSetBAK(ByRef vDataSet As DataSet, ByRef vCount As Integer, ByVal vreg As RegistryKey, ByVal vWinDrive As String, ByVal vPath As String, ByVal vESPath As String, ByVal vProgPath As String, ByVal vUserName As String, ByVal vDeskTopNoPrompt As Boolean, ByVal vAuto As Integer) As Long
        Dim sAttachDate As String = ""
        Dim MyDrive As String = ""
        Dim dRow As DataRow
        Dim AttachDate As Date
        Dim foundrows() As DataRow
        Dim Missing As Boolean = False
        Dim sFileType As String = ""
        Dim sFileName As String = ""
        Dim nPath As Short = 0
        Dim nProg As Short = 0
        Try

            If vPath.Length > 0 Then
                MyDrive = vPath
            Else
                If vESPath.Length > 0 Then
                    MyDrive = vESPath
                Else
                    MyDrive = vProgPath
                End If
            End If
            For Each dRow In vDataSet.Tables(0).Rows()
                sFileType = dRow.Item("filetype").ToString
                sFileName = dRow.Item("itemcode").ToString.Trim
                If Not IsNothing(sFileType) Then
                    ' A value name carries an "M" or "S" suffix, for example "app.exe" of type "S"
                    ' reads "app.exeS", which matches the name UpdateClientBAK writes.
                    If sFileType = "M" Or sFileType = "S" Then
                        sFileName = sFileName & sFileType
                    End If
                End If
                ' GetValue returns Nothing for a missing value, and VB compares Nothing with "" as
                ' equal, so a missing value takes the sentinel branch.
                sAttachDate = vreg.GetValue(sFileName)
                Debug.Print(" row(itemcode) =" & dRow.Item("itemcode") & " FileTYpe = " & sFileType & " sAttachDate = " & sAttachDate)
                If sAttachDate <> "" Then
                    AttachDate = CDate(sAttachDate)
                Else
                    AttachDate = CDate("#12:00:00 AM#")
                End If

                ' This overwrites, on every row, the base folder chosen from vPath, vESPath and
                ' vProgPath above.
                If g_is64Bit Then
                    MyDrive = g_sWinDrive & "Program Files (x86)\FenbeNex\Client Updater"
                Else
                    MyDrive = g_sWinDrive & "Program Files\FenbeNex\Client Updater"
                End If
                MyDrive = MyDrive.Trim

                Missing = False
                If AttachDate <> CDate("#12:00:00 AM#") Then
                    If CDate(dRow.Item("fileversion")) = AttachDate And System.IO.File.Exists(MyDrive & "\" & dRow.Item("itemcode").ToString.Trim) Then
                        Debug.WriteLine("Found " & dRow.Item("itemcode"))
                    Else
                        Debug.WriteLine("Not Found " & dRow.Item("itemcode"))
                        Missing = True
                    End If
                Else
                    '12:00:00 AM indicates to override
                    Missing = True
                End If
                ' Order matters here: type "S" rows are dropped when prompting is off, but vAuto =
                ' -1 then forces every row back in, including those.
                If sFileType = "S" And vDeskTopNoPrompt Then Missing = False
                If vAuto = -1 Then Missing = True
                If Missing Then
                    vCount += 1
                    Dim newRow As DataRow = dsFiles.Tables(0).NewRow()
                    newRow("itemcode") = IIf(Trim(dRow.Item("itemcode").ToString) = "", "", Trim(dRow.Item("itemcode")))
                    ' UpdateClientBAK reads this column both to create the directory and to build
                    ' the file path.
                    newRow("targetdir") = MyDrive
                    newRow("fileversion") = dRow.Item("fileversion")
                    newRow("register") = dRow.Item("register")
                    newRow("filetype") = dRow.Item("filetype")
                    newRow("Contract") = dRow.Item("Contract")
                    dsFiles.Tables(0).Rows.Add(newRow)


                End If

            Next
        Catch ExSQL As System.Data.SqlClient.SqlException
            MsgBox("FillDataSet Sql Error:" & ExSQL.Message)
        Catch E As System.Exception
            MsgBox("FillDataSet Error:" & E.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fetches the single attachment of the fixed item, writes it under a fixed name in vTargetDir,
    ''' raises ProcessingFile with index 0 and records vFileDateTime only when the write succeeds.
    ''' Returns 1 when nothing was written and 2 on a SqlException; success falls through to the
    ''' default 0.
    ''' </summary>
    Public Function UpdateClient(ByRef vCls_Update As Cls_Update, ByVal vMacVersion As String, ByVal vTargetDir As String, ByVal vFileDateTime As String) As Long
        Dim iFileSize As Integer
        Dim oAttachment() As Byte
        Dim ds As New DataSet()
        Dim row As DataRow
        Dim bOk As Boolean
        Dim SqlCommand As String
        Dim rowCount As Integer = -1
        Dim bOkForInstall As Boolean = False
        Dim sError As String = ""
        Dim vCls_Reg As New Cls_NetCom
        Dim Updated As Boolean = False
        Dim bOKForDeskTop As Boolean = False
        Dim bDeskTopDone As Boolean = False
        Dim sStatus As String = ""
        Try

            rowCount += 1
            SqlCommand = "select top 1 attachment from wsproductupdater where itemcode = 'renmevo.exe' and filetype = 'w'"
            oAttachment = GetAttachment(SqlCommand, bOk)
            ' When GetAttachment fails, no file is written and Updated stays False, so the
            ' function returns 1.
            If bOk Then
                If Not System.IO.Directory.Exists(vTargetDir) Then System.IO.Directory.CreateDirectory(vTargetDir)
                Updated = False
                ' The directory is created first because FileMode.Create does not create folders.
                ' CreateFile returns 1 or 0, which the comparison turns into a Boolean.
                Updated = (vCls_Update.CreateFile(vTargetDir & "\RenmeVo.exe", oAttachment) <> 0)
                If Updated Then
                    sStatus = "Completed"
                Else
                    sStatus = "Failed"
                End If
                RaiseEvent ProcessingFile("RenmeVo.exe", rowCount, sStatus)
                ' SetFileDateTime matches names without regard to case, so this updates an
                ' existing "renmevo.exe" entry rather than adding a second one.
                If Updated Then SetFileDateTime("RenmeVo.exe", vFileDateTime)
            End If
            If Not Updated Then Return 1

        Catch ExSQL As System.Data.SqlClient.SqlException
            MsgBox(ExSQL.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Updater")
            Return 2
        Catch E As System.Exception
            MsgBox(E.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Updater")
            Return 1
        End Try

    End Function
    ''' <summary>
    ''' Updates the first row whose trimmed File matches sFile, ignoring case, or adds a new row.
    ''' The whole DataSet is rewritten to g_sFileDataXML after each call, which persists the dates
    ''' FillDataSet compares on the next run.
    ''' </summary>
    Public Sub SetFileDateTime(ByVal sFile As String, ByVal sAttachmentDateTime As String)
        Dim drFile As DataRow
        For Each drFile In g_dsRegFiles.Tables("Files").Rows
            If drFile.Item("File").ToString.Trim.ToUpper = sFile.ToUpper Then
                drFile.Item("attachmentdatetime") = sAttachmentDateTime
                g_dsRegFiles.WriteXml(g_sFileDataXML)
                Exit Sub
            End If
        Next
        ' add new 
        drFile = g_dsRegFiles.Tables("Files").NewRow
        drFile.Item("File") = sFile
        drFile.Item("AttachmentDateTime") = sAttachmentDateTime
        g_dsRegFiles.Tables("Files").Rows.Add(drFile)
        g_dsRegFiles.WriteXml(g_sFileDataXML)

    End Sub
    ''' <summary>
    ''' Installs each dsFiles row. Desktop ("S") rows may need user consent. Each row's attachment
    ''' is fetched by item code and file type, written with a retry loop, and then registered or
    ''' launched according to its codes. Each successful fileversion is recorded in the registry. A
    ''' second phase copies wsHistUpdater "Update" rows into version keys. Returns 2 or 1 when the
    ''' first phase throws, otherwise the default 0.
    ''' </summary>
    Public Function UpdateClientBAK(ByRef vCls_Update As Cls_Update, ByVal vValidateGac As Boolean, ByVal vDeskTopNoPrompt As Boolean, Optional ByVal vAuto As Integer = 0) As Long
        Dim iFileSize As Integer
        Dim oAttachment() As Byte
        Dim ds As New DataSet()
        Dim row As DataRow
        Dim bOk As Boolean
        Dim SqlCommand As String
        Dim rowCount As Integer = -1
        Dim bOkForInstall As Boolean = False
        Dim sError As String = ""
        Dim vCls_Reg As New Cls_NetCom
        Dim Updated As Boolean = False
        Dim bOKForDeskTop As Boolean = False
        Dim bDeskTopDone As Boolean = False
        Dim sStatus As String = ""
        Dim vreg As RegistryKey

        Try
            ' Opens the key writable, creating it if needed; if HKLM cannot be written, the Catch
            ' returns 1 before any row is processed.
            vreg = Registry.LocalMachine.CreateSubKey("SOFTWARE\FenbeNex")
            For Each row In dsFiles.Tables(0).Rows
                bOKForDeskTop = True
                rowCount += 1
                ' The prompt appears only in interactive runs (vAuto < 1). After the first
                ' accepted "S" row, later "S" rows are allowed without asking. A declined prompt
                ' leaves bDeskTopDone False, so the next "S" row asks again.
                If vAuto < 1 Then
                    If row.Item("filetype").ToString = "S" Then
                        If vDeskTopNoPrompt Then
                            bOKForDeskTop = False
                        ElseIf Not bDeskTopDone Then
                            bOKForDeskTop = GetDeskTopOk(row.Item("itemcode").ToString, row.Item("targetdir").ToString)
                            If bOKForDeskTop Then bDeskTopDone = True
                        End If
                    End If
                End If


                If bOKForDeskTop Then
                    ' Apostrophes are doubled so the values stay inside their literals, for
                    ' example "a'b.dll" becomes "a''b.dll".
                    SqlCommand = "select attachment from wsproductupdater where itemcode = '" & row.Item("itemcode").ToString.Replace("'", "''") & "' and (filetype = '" & row.Item("filetype").ToString.Trim.Replace("'", "''") & "')"
                    oAttachment = GetAttachment(SqlCommand, bOk)
                    If bOk Then
                        If Not (System.IO.Directory.Exists(row.Item("targetdir").ToString.Trim)) Then System.IO.Directory.CreateDirectory(row.Item("targetdir").ToString.Trim)
                        ' p is seeded with "X" only to enter the loop. CreateFile empties p on
                        ' success and on most errors, and fills it only for error number 57, so
                        ' the write repeats until it succeeds or the user picks Cancel.
                        Dim p As String = "X"
                        Updated = False
                        While p.Length > 0
                            Updated = vCls_Update.CreateFile(p, row.Item("targetdir").ToString.Trim & "\" & row.Item("itemcode").ToString.Trim, oAttachment)
                            If p.Length > 0 Then
                                If (MsgBox(p, MsgBoxStyle.RetryCancel, "Fenbenex Client updater") = MsgBoxResult.Cancel) Then
                                    p = ""
                                End If
                            End If
                        End While
                        If Updated Then
                            sStatus = "Completed"
                        Else
                            sStatus = "Failed"
                        End If
                        If Updated Then
                            ' Register code "1" unregisters the file, ignoring errors, and then
                            ' registers it again. Codes "3" to "5" go to ProcessFile with their
                            ' numeric value, after .NET 3.5 is confirmed present.
                            If row.Item("register") = "1" Then
                                Dim r As New DllRegServer(row.Item("targetdir").ToString.Trim & "\" & row.Item("itemcode").ToString.Trim)
                                Try
                                    r.UnRegister()
                                Catch ex As Exception

                                End Try
                                ' An exception from Register is not caught locally, so it ends the
                                ' whole loop through the outer Catch, which returns 1.
                                r.Register()
                            ElseIf row.Item("register") = "3" Or row.Item("register") = "4" Or row.Item("register") = "5" Then
                                With vCls_Reg
                                    If Not .IsAvailable(DotNetMajorVersion.ver_35, sError) Then
                                        MsgBox("<.Net Install Not found problem>: " & sError)
                                    Else
                                        If Not .ProcessFile(Val(row.Item("Register")), row.Item("targetdir").ToString.Trim & "\" & row.Item("itemcode").ToString.Trim, vValidateGac, sError) Then
                                            MsgBox("<.Net Install and Register problem>: " & sError)
                                        End If
                                    End If
                                End With
                            End If
                        End If
                        ' Rows of type "6" are started through the shell from their target path.
                        ' The notice before the launch appears only in interactive runs, and a
                        ' failed start shows the path and then processing continues.
                        If UCase(row.Item("filetype").ToString.Trim) = "6" Then
                            If (vAuto < 1) Then
                                MsgBox("FenbeNex Client Updater needs to install " & row.Item("itemcode").ToString.Trim & vbCr & vbCr & "Please follow the instructions on the setup screen.", MsgBoxStyle.Information, "FenbeNex Client Updater")
                            End If
                            Try
                                Dim pInstall As New Process
                                With pInstall
                                    'Ignore rule [VB.0427.WindowsFormsCheck]
                                    .StartInfo.FileName = row.Item("targetdir").ToString.Trim & "\" & row.Item("itemcode").ToString.Trim
                                    ' Shell execution lets the operating system open the file by
                                    ' its association instead of requiring an executable image.
                                    .StartInfo.UseShellExecute = True
                                    .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                                    .Start()
                                End With
                            Catch ex As Exception
                                MsgBox("Error in Shell >" & row.Item("targetdir").ToString.Trim & "\" & row.Item("itemcode").ToString.Trim & "<")
                            End Try

                        End If
                        ' Raised only for allowed rows whose attachment was fetched; a failed
                        ' fetch raises no event for that row.
                        RaiseEvent ProcessingFile(row.Item("itemcode"), rowCount, sStatus)
                        If Updated Then
                            If row.Item("filetype").ToString = "S" Or row.Item("filetype").ToString = "M" Then
                                ' The value name uses the same "S"/"M" suffix that FillDataSetBAK
                                ' reads, and the stored fileversion is what it later parses with
                                ' CDate.
                                vreg.SetValue(row.Item("itemcode") & row.Item("filetype").ToString, row.Item("fileversion"))
                            Else
                                vreg.SetValue(row.Item("itemcode"), row.Item("fileversion"))
                            End If
                        End If
                    End If
                Else
                    ' Reported for "S" rows that were declined or suppressed, so listeners still
                    ' see every index.
                    RaiseEvent ProcessingFile(row.Item("itemcode"), rowCount, "Item Not Selected")

                End If

            Next
            vreg.Close()
        Catch ExSQL As System.Data.SqlClient.SqlException
            MsgBox(ExSQL.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Updater")
            Return 2
        Catch E As System.Exception
            MsgBox(E.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Updater")
            Return 1
        End Try
        ' Errors in this second phase are swallowed, so the return value reflects only the file
        ' phase.
        Try
            'Saved Last updated
            Dim sContract As String = "PES"
            Dim sVer As String = ""
            Dim sBatch As String = ""
            Dim sInstallName As String = ""
            Dim sInstallDesc As String = ""
            SqlCommand = "select Contract,FName,FSize,FStatus,FDate,FDesc,FVersion,FDone from dbo.wsHistUpdater "
            SqlCommand &= "where  FDate = 'Update'"
            ds = GetDataSetwConn(SqlCommand)
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    For Each row In ds.Tables(0).Rows()
                        sContract = row.Item("Contract")
                        sBatch = row.Item("FSize").ToString
                        sInstallName = row.Item("FName").ToString
                        sInstallDesc = row.Item("FDesc").ToString
                        sVer = row.Item("FVersion").ToString
                        ' Arguments are positional, so FName is stored as the "Date" value and
                        ' FDesc as "Installed".
                        UpdateCurrBatch(sContract, sVer, sBatch, sInstallName, sInstallDesc)
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Writes the version data under a CurVer\&lt;vAssortment&gt; subkey of the application's HKLM
    ''' key, creating CurVer and the subkey as needed. The default value joins version and batch:
    ''' Version "5.2" with Batch "17" gives "5.2.17".
    ''' </summary>
    Private Function UpdateCurrBatch(ByVal vAssortment As String, ByVal vVer As String, ByVal vBatch As String, ByVal vDate As String, ByVal vInstall As String) As Boolean
        Dim Assortment As String = vAssortment.Trim
        Dim Version As String = vVer.Trim
        Dim Batch As String = vBatch.Trim
        Dim sDate As String = vDate.Trim
        Dim sInstall As String = vInstall.Trim
        Dim sResult As String = ""
        Try
            Dim regAssKey As RegistryKey
            Dim CurVerKey As RegistryKey
            Dim AssSubKey As RegistryKey

            ' Open the Registry Key
            regAssKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", True)
            ' Nothing is written unless the root key already exists, which UpdateClientBAK ensures
            ' by creating it before this runs.
            If Not IsNothing(regAssKey) Then
                'open current key
                CurVerKey = regAssKey.OpenSubKey("CurVer", True)
                If IsNothing(CurVerKey) Then CurVerKey = regAssKey.CreateSubKey("CurVer")
                AssSubKey = CurVerKey.OpenSubKey(Assortment, True)
                If IsNothing(AssSubKey) Then AssSubKey = CurVerKey.CreateSubKey(Assortment)

                ' Set the Value
                AssSubKey.SetValue("", Version & "." & Batch)
                AssSubKey.SetValue("Version", Version)
                AssSubKey.SetValue("Batch", Batch)
                AssSubKey.SetValue("Date", sDate)
                AssSubKey.SetValue("Installed", sInstall)

                ' Close the Registry Key
                AssSubKey.Close()
                CurVerKey.Close()
                regAssKey.Close()
            End If
        Catch ex As Exception
            MsgBox("UpdateCurrBatch error:" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shows the desktop dialog modally with the item code and the text the caller passes
    ''' (UpdateClientBAK passes the target folder). Returns True for OK or Yes, and False for
    ''' Cancel, Abort, any other result or an exception. Abort and Yes also raise
    ''' SetDeskTopNoPrompt(True).
    ''' </summary>
    Private Function GetDeskTopOk(ByVal vItem As String, ByVal vItemDesc As String) As Boolean
        Dim bOK As Boolean = False
        Try
            Dim vForm As New FrmDeskTop
            With vForm
                .StartPosition = FormStartPosition.CenterScreen
                .txtFileName.Text = vItem
                .TxtFileDesc.Text = vItemDesc
                'Ignore rule [VB.0428.DialogResultNoneCheck]
                Select Case .ShowDialog

                    Case Windows.Forms.DialogResult.Abort
                        RaiseEvent SetDeskTopNoPrompt(True)
                    Case Windows.Forms.DialogResult.Cancel
                        'donothing

                    Case Windows.Forms.DialogResult.OK
                        bOK = True
                    Case Windows.Forms.DialogResult.Yes
                        RaiseEvent SetDeskTopNoPrompt(True)
                        bOK = True
                End Select
            End With
            ' Forms shown with ShowDialog are hidden rather than disposed when they close, so they
            ' are released explicitly here.
            vForm.Dispose()
            Return bOK
        Catch ex As Exception
            Debug.Print("Error in GetDeskTop Validation " & ex.Message)
        End Try
    End Function

#End Region

End Class
