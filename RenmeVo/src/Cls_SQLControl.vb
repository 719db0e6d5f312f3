Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Holds one open connection and one command, shared by GetDataSetwConn and GetAttachment. A run
''' goes SetSqlConn, then GetDataSetwConn with the text from BuildSqlString, then dataSetHead, then
''' FillDataSet, then UpdateClient. FillDataSet copies the rows that need work into dsFiles, and
''' UpdateClient then writes each of those files and records its version in the registry. The two
''' events tell the host form about per-file progress and about the desktop-prompt choice.
''' </summary>
Friend Class Cls_SQLControl
    ''' <summary>
    ''' Created in New. Its first table is the one FillDataSet adds rows to and UpdateClient reads,
    ''' so dataSetHead must run before FillDataSet or Tables(0) does not exist.
    ''' </summary>
    Private dsFiles As DataSet
    Private sAttachDate As String
    ' sql connection - connected
    Private pCls_Conn As SqlConnection
    ''' <summary>
    ''' Created by SetSqlConn and reused by every later query. Each caller sets CommandText first,
    ''' and the 600-second timeout set in GetAttachment stays on the command for the queries that
    ''' follow.
    ''' </summary>
    Private pCls_Cmd As SqlCommand
    ''' <summary>
    ''' True once SetSqlConn has opened the connection. GetDataSetwConn and GetAttachment do nothing
    ''' while it is False and return their default results.
    ''' </summary>
    Private pBol_Conn As Boolean

    ''' <summary>
    ''' Raised from UpdateClient with the zero-based row index and "Completed", "Failed" or "Item
    ''' Not Selected". It is not raised for a row whose attachment read failed.
    ''' </summary>
    Public Event ProcessingFile(ByVal vFile As String, ByVal vItemNum As Integer, ByVal Status As String)
    ''' <summary>
    ''' Raised with True when the user picks Abort or Yes in the desktop dialog, so the host can
    ''' store the no-prompt choice.
    ''' </summary>
    Public Event SetDeskTopNoPrompt(ByVal vValue As Boolean)

    Public ReadOnly Property GetDataSet() As DataSet
        Get
            Return dsFiles
        End Get
    End Property

    ''' <summary>
    ''' Opens a separate connection for this one query instead of using the shared one, with either
    ''' a Windows login or a SQL login. The connection is closed in Finally. On any error the
    ''' still-empty DataSet is returned rather than Nothing.
    ''' </summary>
    Public Function GetDataSetwDB(ByVal sSQL As String, ByVal vServer As String, ByVal vCatalog As String, _
        ByVal vUser As String, ByVal vPass As String, ByVal vWinAuth As Boolean) As DataSet

        Dim pCls_DAdapter As New SqlDataAdapter()
        Dim pDSet As New DataSet
        Dim pCls_Conn1 As SqlConnection = Nothing
        Try
            If vWinAuth Then
                pCls_Conn1 = New SqlConnection("data source=" & vServer & _
                                                          ";initial catalog=" & vCatalog & _
                                                          ";integrated security=SSPI;POOLING=FALSE")
            Else
                pCls_Conn1 = New SqlConnection("data source=" & vServer & _
                                                          ";initial catalog=" & vCatalog & _
                                                          ";User ID=" & vUser & _
                                                          ";Password=" & vPass & _
                                                          ";POOLING=FALSE")
            End If
            pCls_Conn1.Open()
            Dim pCls_Cmd As SqlCommand = pCls_Conn1.CreateCommand()
            pCls_Cmd.Connection = pCls_Conn1
            ' The application role is activated only for Windows logins here. A failure at this
            ' point goes to the Catch blocks and the query is not run.
            If vWinAuth Then
                pCls_Cmd.CommandText = "exec sp_setapprole '" & FENBENEX_USER & "', '" & FENBENEX_PASS & "'"
                pCls_Cmd.ExecuteNonQuery()
            End If

            pCls_Cmd.CommandText = sSQL
            pCls_DAdapter.SelectCommand = pCls_Cmd
            pCls_DAdapter.Fill(pDSet)

        Catch exp As SqlException
            ' The first 12 characters are upper-cased and compared, so any error whose message
            ' begins with "Login failed" is shown to nobody, and the caller gets an empty set.
            If UCase(Mid(exp.Message, 1, 12)) = "LOGIN FAILED" Then
            Else
                MsgBox(exp.Message)
            End If
        Catch exc As Exception
            MsgBox(exc.Message)
        Finally
            If Not IsNothing(pCls_Conn1) AndAlso pCls_Conn1.State = ConnectionState.Open Then pCls_Conn1.Close()
        End Try
        ' Callers can detect failure only by Tables.Count being 0.
        Return pDSet

    End Function

    ''' <summary>
    ''' Runs the query on the shared command. When not connected, or on error, it returns a new
    ''' DataSet with no tables, so the result is never Nothing.
    ''' </summary>
    Public Function GetDataSetwConn(ByVal sSQL As String) As DataSet

        Dim pCls_DAdapter As New SqlDataAdapter()
        Dim pDSet As New DataSet
        If pBol_Conn Then
            Try
                pCls_Cmd.CommandText = sSQL
                pCls_DAdapter.SelectCommand = pCls_Cmd
                pCls_DAdapter.Fill(pDSet)
            Catch exp As SqlException
                MsgBox("GetDataSetwConn SQL Error:" & sSQL & vbCrLf & exp.Message)
            Catch exc As Exception
                MsgBox("GetDataSetwConn:" & exc.Message)
            Finally
            End Try
        End If
        Return pDSet

    End Function


    ' Sql connection functions
    Public Function SetSqlConnwDB(ByVal vServer As String, ByVal vCatalog As String, _
            ByVal vUser As String, ByVal vPass As String, ByVal vWinAuth As Boolean, ByRef vConnStr As String) As Boolean
        ' Builds a string with pooling off and a 360-second Timeout, hands it back through
        ' vConnStr, and then lets SetSqlConn open it, so the result means the same as
        ' SetSqlConn's.
        Dim pcSqlConnectionString As String = ""

        If vWinAuth Then
            pcSqlConnectionString = "data source=" & vServer & _
                                                    ";initial catalog=" & vCatalog & _
                                                    ";integrated security=SSPI;POOLING=FALSE;Timeout=360"
        Else
            pcSqlConnectionString = "data source=" & vServer & _
                                                    ";initial catalog=" & vCatalog & _
                                                    ";User ID=" & vUser & _
                                                    ";Password=" & vPass & _
                                                    ";POOLING=FALSE;Timeout=360"
        End If
        vConnStr = pcSqlConnectionString
        Return SetSqlConn(pcSqlConnectionString)

    End Function

    ''' <summary>
    ''' Returns True when a connection is open after the call. On SQL login failure it returns False
    ''' with no message.
    ''' </summary>
    Public Function SetSqlConn(ByVal vConnStr As String) As Boolean

        Try
            ' Once connected, a later call ignores the new string and still returns True;
            ' CloseSqlConn must run first to switch servers.
            If pBol_Conn = False Then
                pCls_Conn.ConnectionString = vConnStr
                pCls_Conn.Open()
                pCls_Cmd = pCls_Conn.CreateCommand
                pCls_Cmd.Connection = pCls_Conn
                ' A failed application-role call is swallowed, so the connection still counts as
                ' open under the plain login.
                Try
                    pCls_Cmd.CommandText = "exec sp_setapprole '" & FENBENEX_USER & "', '" & FENBENEX_PASS & "'"
                    pCls_Cmd.ExecuteNonQuery()
                Catch exp As Exception
                End Try
            End If
            pBol_Conn = True
        Catch exp As SqlException
            pBol_Conn = False
            If UCase(Mid(exp.Message, 1, 12)) = "LOGIN FAILED" Then
            Else
                MsgBox("SetSqlConn:SetApprole " & exp.Message)
            End If

        Catch exc As Exception
            MsgBox(exc.Message)
            pBol_Conn = False
        Finally
            SetSqlConn = pBol_Conn

        End Try
        ' return value
    End Function

    ''' <summary>
    ''' A normal close leaves pBol_Conn False, which lets SetSqlConn reuse the same connection
    ''' object with a new string.
    ''' </summary>
    Public Function CloseSqlConn() As Boolean
        Try

            If pBol_Conn Then
                If pCls_Conn.State = ConnectionState.Open Then pCls_Conn.Close()
            End If
            pBol_Conn = False
        Catch exp As SqlException
            pBol_Conn = False
        Catch exc As Exception
        Finally
            CloseSqlConn = pBol_Conn
        End Try
        ' return value
    End Function

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row. When not connected, vOk stays True
    ''' and the initial one-byte array {0} comes back. A NULL attachment cannot be converted to
    ''' Byte() and lands in the Catch, which sets vOk False.
    ''' </summary>
    Public Function GetAttachment(ByVal sSQL As String, ByRef vOk As Boolean) As Byte()
        'retrieves attachment; note that you have to use Command.CommandText=sSQL and
        'sqlItem=Command.ExecuteScalar for the attachment to be properly retrieved !!
        Dim pArrByte As Byte() = {0}

        vOk = True
        Try
            If pBol_Conn Then
                ' 600 seconds is 10 minutes, which allows for large attachments. The setting stays
                ' on the shared command afterwards.
                pCls_Cmd.CommandTimeout = 600  '10 min
                pCls_Cmd.CommandText = sSQL
                pArrByte = pCls_Cmd.ExecuteScalar()
            End If
        Catch exp As SqlException
            MsgBox("GetAttachment:" & exp.Message & vbCrLf & sSQL & vbCrLf & Err.Number)
            vOk = False
        Catch exc As Exception
            MsgBox("GetAttachment:" & exc.Message & vbCrLf & sSQL & vbCrLf & Err.Number)
            vOk = False
        End Try

        ' return value - wind up trash if not ok
        Return pArrByte

    End Function

    ''' <summary>
    ''' Selects file types w, 6, S and M. "ES" or "Progression" adds a release filter, and any other
    ''' version adds nothing. vExclude is appended after "and itemcode" as it stands, so it must be
    ''' a complete tail such as "not in ('a.dll')". For example, BuildSqlString("ES") ends "and
    ''' release = 'ES'  order by register, itemcode".
    ''' </summary>
    Public Function BuildSqlString(ByVal vVersion As String, Optional ByVal vExclude As String = "") As String
        Dim vReturn As String
        vReturn = "select itemcode,datalength(attachment)as size,fileversion,targetdir,register,filetype,Contract " & _
                "from wsproductupdater where (filetype = 'w' or filetype = '6' or filetype = 'S' or filetype = 'M') "

        If vVersion.Length > 0 Then
            If vVersion = "ES" Then
                vReturn = vReturn & "and release = 'ES' "
            ElseIf vVersion = "Progression" Then
                vReturn = vReturn & "and release = 'Prog' "
            End If
        End If
        If vExclude.Length > 0 Then
            vReturn = vReturn & "and itemcode " & vExclude
        End If
        vReturn = vReturn & " order by register, itemcode"

        Return vReturn

    End Function

    ''' <summary>
    ''' Clears the rows of every table but keeps the table schemas, unlike dataSetHead.
    ''' </summary>
    Public Function dataClear() As Int64
        dsFiles.Clear()

        Return 0
    End Function

    ''' <summary>
    ''' Rebuilds CreateFiles as the only table, so index 0 in FillDataSet and UpdateClient means
    ''' this table. Columns added without a type are String. Returns 0 on success and 1 on any
    ''' error.
    ''' </summary>
    Public Function dataSetHead() As Int64
        Try
            dsFiles.Tables.Clear()
            dsFiles.Tables.Add("CreateFiles")
            dsFiles.Tables(0).Columns.Add("icon", GetType(Image))
            dsFiles.Tables(0).Columns.Add("itemcode")
            dsFiles.Tables(0).Columns.Add("size")
            dsFiles.Tables(0).Columns.Add("targetdir")
            dsFiles.Tables(0).Columns.Add("fileversion")
            dsFiles.Tables(0).Columns.Add("register")
            dsFiles.Tables(0).Columns.Add("filetype")
            dsFiles.Tables(0).Columns.Add("Contract")
            Return 0

        Catch sqlexp As SqlException
            MsgBox(sqlexp.Message)
        Catch exp As Exception
            MsgBox("dataSetHead :" & exp.Message)
        End Try

        Return 1
    End Function

    ''' <summary>
    ''' For each query row it looks up the last version stored in vreg, works out the target folder
    ''' and decides whether the file must be written. When it must, a row is added to dsFiles.
    ''' vCount is increased and never reset, so the caller must pass 0. The result is never
    ''' assigned, so it is 0. An error shows a message and keeps the rows already added.
    ''' </summary>
    Public Function FillDataSet(ByRef vDataSet As DataSet, ByRef vCount As Integer, _
            ByVal vreg As RegistryKey, _
            ByVal vWinDrive As String, _
            ByVal vPath As String, _
            ByVal vESPath As String, _
            ByVal vProgPath As String, _
            ByVal vUserName As String, _
            ByVal vDeskTopNoPrompt As Boolean, _
            ByVal vAuto As Integer) As Int64

        Dim sAttachDate As String = ""
        Dim sTargetDir As String = ""
        Dim dr As DataRow
        Dim fsize As Integer
        Dim skb As String
        Dim vDisplay As Boolean = False
        Dim vftype As String = ""
        Dim vAttachLoc As String = ""
        Try
            ' Folder priority is vPath, then vESPath, then vProgPath. For example, "" and "D:\ES"
            ' gives "D:\ES".
            If vPath.Length > 0 Then
                vAttachLoc = vPath
            ElseIf vESPath.Length > 0 Then
                vAttachLoc = vESPath
            Else
                vAttachLoc = vProgPath
            End If
            For Each dr In vDataSet.Tables(0).Rows
                Dim sItemCode As String
                vftype = dr("filetype").ToString
                sItemCode = dr("itemcode").ToString.Trim
                If Not IsNothing(vftype) Then
                    If vftype = "M" Or vftype = "S" Then
                        sItemCode = sItemCode & vftype
                    End If
                End If
                ' A missing registry value gives Nothing, which VB compares as equal to "", so the
                ' item falls to the sentinel branch below.
                sAttachDate = vreg.GetValue(sItemCode) 'dr("fileversion")
                Debug.Print(" row(itemcode) =" & dr("itemcode") & " FileTYpe = " & vftype & " sAttachDate = " & sAttachDate)
                Dim vDate As DateTime
                ' The stored text is converted to a date implicitly. Text that does not convert
                ' throws, and the loop ends in the Catch.
                If sAttachDate <> "" Then
                    vDate = sAttachDate
                Else
                    vDate = "#12:00:00 AM#"
                End If
                ' DBNull.Value.ToString is "", so both tests catch a blank folder. Blank S items
                ' go to the user's Desktop under the Windows drive, and other blank items go to
                ' the attach folder.
                If dr("targetdir").ToString = System.DBNull.Value.ToString _
                        Or dr("targetdir").ToString.Trim = "" Then
                    If vftype = "S" Then
                        sTargetDir = vWinDrive & "Documents and Settings\" & vUserName & "\Desktop"
                    Else
                        sTargetDir = vAttachLoc
                    End If
                ElseIf Left(dr("targetdir"), 2) = "\\" Then
                    sTargetDir = vWinDrive & Right(dr("targetdir"), Len(dr("targetdir")) - 2)

                ElseIf dr("targetdir") <> "" _
                    And Mid(dr("targetdir"), 1, 1) <> "\" Then
                    If vftype = "M" Then
                        sTargetDir = vWinDrive & "Documents and Settings\" & vUserName & _
                        "\Start Menu\Programs\" & dr("targetdir").ToString.Trim
                    Else
                        sTargetDir = vAttachLoc & "\" & dr("targetdir")
                    End If
                Else
                    sTargetDir = dr("targetdir")
                End If

                ' Trimmed because later paths are built as folder & "\" & itemcode.
                sTargetDir = sTargetDir.Trim

                vDisplay = False

                ' With a stored version, the file is skipped only when the database fileversion
                ' equals it and the file exists in the target folder. A deleted file is therefore
                ' offered again even when its version matches.
                If vDate <> CDate("#12:00:00 AM#") Then
                    '   chk for file ver
                    If CDate(dr("fileversion")) = vDate And _
                              File.Exists(sTargetDir & "\" & dr("itemcode").ToString.Trim) Then
                        Debug.WriteLine("Found " & dr("itemcode"))
                    Else
                        Debug.WriteLine("Not Found " & dr("itemcode"))
                        vDisplay = True
                    End If
                Else
                    vDisplay = True
                End If
                ' Desktop items are dropped when the no-prompt flag is set. vAuto = -1 is checked
                ' afterwards, so it forces every row, desktop items included.
                If vftype = "S" And vDeskTopNoPrompt Then
                    vDisplay = False
                End If
                If vAuto = -1 Then
                    vDisplay = True
                End If
                If vDisplay Then
                    vCount = vCount + 1
                    Dim NewRow As DataRow = dsFiles.Tables(0).NewRow()
                    NewRow("itemcode") = IIf(Trim(dr("itemcode").ToString) = "", "", Trim(dr("itemcode")))
                    ' A NULL size cannot convert to Integer and ends the loop in the Catch. Units
                    ' are decimal: 999 gives "999 B", 1500 gives "1.5 KB", and 2345678 gives "2.35
                    ' MB".
                    fsize = dr("size")

                    If fsize < 1000 Then
                        skb = fsize & " B"
                    ElseIf fsize >= 1000 And fsize < 1000000 Then
                        skb = Math.Round(fsize / 1000, 2).ToString & " KB"
                    Else
                        skb = Math.Round(fsize / 1000000, 2).ToString & " MB"
                    End If
                    NewRow("size") = skb
                    NewRow("targetdir") = sTargetDir
                    NewRow("fileversion") = dr("fileversion")
                    NewRow("register") = dr("register")
                    NewRow("filetype") = dr("filetype")
                    NewRow("Contract") = dr("Contract")
                    dsFiles.Tables(0).Rows.Add(NewRow)
                End If
            Next

        Catch sqlexp As SqlException
            MsgBox("FillDataSet Sql Error:" & sqlexp.Message)
        Catch exc As Exception
            MsgBox("FillDataSet Error:" & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works through the rows FillDataSet left in dsFiles. For each row it fetches the attachment,
    ''' writes it, registers it when asked, launches type 6 installers, and stores fileversion in
    ''' the registry. It returns 2 on a SqlException and 1 on any other loop error. After a full
    ''' loop, the history rows are copied to the registry with errors ignored, and it returns 0.
    ''' </summary>
    Public Function UpdateClient(ByRef vCls_Update As Cls_Update, _
            ByVal vValidateGac As Boolean, _
            ByVal vDeskTopNoPrompt As Boolean, Optional ByVal vAuto As Integer = 0) As Int64

        Dim pDSet As New DataSet
        Dim btbuffer() As Byte
        Dim bOk As Boolean
        ' Starts at -1, so the first row reports index 0.
        Dim iCountKeeper As Integer = -1
        Dim sSqlString As String = ""
        Dim vNetStatus As String = ""
        Dim pCls_netCom As New Cls_NetCom
        Dim vDeskTopOk As Boolean = False
        Dim vOk2UpdateFile As Boolean = False
        Dim vStatus As String = ""
        Try
            Dim vReg As Microsoft.Win32.RegistryKey
            ' Opened writable. When the key is absent, the first successful write fails at
            ' SetValue and the method returns 1.
            vReg = Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", True)

            For Each dr As DataRow In dsFiles.Tables(0).Rows
                vOk2UpdateFile = True
                iCountKeeper = iCountKeeper + 1
                ' Only interactive runs (vAuto below 1) ask about desktop items. Once the user
                ' accepts one, vDeskTopOk stays True and later S items go without asking. After a
                ' Cancel the next S item asks again.
                If vAuto < 1 Then
                    If dr("filetype").ToString = "S" Then
                        If vDeskTopNoPrompt Then
                            vOk2UpdateFile = False
                        Else
                            If vDeskTopOk = False Then
                                vOk2UpdateFile = GetDeskTopOk(dr("itemcode").ToString, dr("targetdir").ToString)
                                If vOk2UpdateFile = True Then
                                    vDeskTopOk = True
                                End If
                            End If
                        End If
                    End If
                End If

                If vOk2UpdateFile Then
                    ' Quotes in the item code and file type are doubled so that they stay inside
                    ' the string literals.
                    sSqlString = "select attachment from wsproductupdater where itemcode = '" & _
                                 dr("itemcode").ToString.Replace("'", "''") & _
                                "' and (filetype = '" & _
                                dr("filetype").ToString.Trim.Replace("'", "''") & _
                                "')"
                    btbuffer = Me.GetAttachment(sSqlString, bOk)

                    If bOk Then
                        If Directory.Exists(dr("targetdir").ToString.Trim) = False Then
                            Directory.CreateDirectory(dr("targetdir").ToString.Trim)
                        End If
                        ' "X" only starts the loop, which repeats while CreateFile leaves text in
                        ' vexcept. Retry calls CreateFile again, and Cancel clears vexcept to
                        ' stop. The loop relies on CreateFile writing its message back through
                        ' vexcept.
                        Dim vexcept = "X"
                        Dim vOk = False
                        Do While vexcept.Length > 0
                            vOk = vCls_Update.CreateFile(vexcept, dr("targetdir").ToString.Trim & "\" & dr("itemcode").ToString.Trim, btbuffer)
                            If vexcept.Length > 0 Then
                                If MsgBox(vexcept, MsgBoxStyle.RetryCancel, "Fenbenex Client updater") = MsgBoxResult.Cancel Then
                                    vexcept = ""
                                End If
                            End If
                        Loop

                        If vOk Then
                            vStatus = "Completed"
                        Else
                            vStatus = "Failed"
                        End If
                        If vOk Then
                            ' Register code "1" unregisters (errors ignored) and then registers
                            ' the file. Codes "3", "4" and "5" go to Cls_NetCom by their numeric
                            ' value once IsAvailable succeeds. Problems are shown as messages and
                            ' the loop goes on.
                            If dr("register") = "1" Then
                                Dim pDllReg As New DllRegServer(dr("targetdir").ToString.Trim & "\" & dr("itemcode").ToString.Trim)
                                Try
                                    pDllReg.UnRegister()
                                Catch exc As Exception

                                End Try

                                pDllReg.Register()

                            ElseIf dr("register") = "3" _
                                    Or dr("register") = "4" _
                                    Or dr("register") = "5" Then

                                ' Replacement for register

                                With pCls_netCom
                                    If Not .IsAvailable(3, vNetStatus) Then
                                        MsgBox("<.Net Install Not found problem>: " & vNetStatus)
                                    Else
                                        If Not .ProcessFile(Val(dr("Register")), dr("targetdir").ToString.Trim & "\" & dr("itemcode").ToString.Trim, vValidateGac, vNetStatus) Then
                                            MsgBox("<.Net Install and Register problem>: " & vNetStatus)
                                        End If
                                    End If
                                End With

                            End If
                        End If

                        ' The explanatory message is skipped for automatic runs. The file is
                        ' started through the shell, and a failed start is reported without
                        ' stopping the loop.
                        If UCase(dr("filetype").ToString.Trim) = "6" Then
                            If vAuto < 1 Then
                                MsgBox("FenbeNex Client Updater needs to install " & dr("itemcode").ToString.Trim & vbCr & vbCr & _
                                       "Please follow the instructions on the setup screen.", _
                                       MsgBoxStyle.Information, _
                                       "FenbeNex Client Updater")
                            End If
                            Try
                                Dim pProcess As New Process()
                                With pProcess
                                    .StartInfo.FileName = dr("targetdir").ToString.Trim & "\" & dr("itemcode").ToString.Trim
                                    .StartInfo.UseShellExecute = True
                                    .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                                    .Start()
                                End With
                            Catch exp As Exception
                                MsgBox("Error in Shell >" & dr("targetdir").ToString.Trim & _
                                       "\" & dr("itemcode").ToString.Trim & "<")
                            End Try
                        End If
                        ' Sent after the write with "Completed" or "Failed", so the host can show
                        ' each file as it is done.
                        RaiseEvent ProcessingFile(dr("itemcode"), iCountKeeper, vStatus)
                        If vOk Then
                            ' S and M items are keyed with the type appended, matching
                            ' FillDataSet's lookup. The stored fileversion is what the next run
                            ' compares against.
                            If dr("filetype").ToString = "S" _
                                Or dr("filetype").ToString = "M" Then
                                vReg.SetValue(dr("itemcode") & dr("filetype").ToString, dr("fileversion"))
                            Else
                                vReg.SetValue(dr("itemcode"), dr("fileversion"))
                            End If
                        End If
                    End If
                Else
                    ' Rows the user declined, or desktop items under no-prompt, are reported and
                    ' not written.
                    RaiseEvent ProcessingFile(dr("itemcode"), iCountKeeper, "Item Not Selected")
                End If
            Next
            ' The key is closed only when the loop finishes without error.
            If Not IsNothing(vReg) Then vReg.Close()

        Catch exp As SqlException
            MsgBox(exp.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Updater")
            Return (2)
        Catch exc As Exception
            ' match vbabort for vb6
            ' error in processing
            MsgBox(exc.Message, MsgBoxStyle.Exclamation, "FenbeNex Client Updater")
            Return (1)
        End Try
        Try

            Dim sContract As String = ""
            Dim vFSize As String = ""
            Dim vFName As String = ""
            Dim vFDesc As String = ""
            Dim vFileVer As String = ""

            ' Only history rows whose FDate is 'Update' are copied. FSize is passed as the batch,
            ' FName as the date and FDesc as the installed text. A DBNull Contract throws, and the
            ' silent Catch skips the remaining rows.
            sSqlString = "select Contract,FName,FSize,FStatus,FDate,FDesc,FVersion,FDone from dbo.wsHistUpdater "
            sSqlString += "where  FDate = 'Update'"
            pDSet = GetDataSetwConn(sSqlString)
            If pDSet.Tables.Count > 0 Then
                If pDSet.Tables(0).Rows.Count > 0 Then
                    For Each dr As DataRow In pDSet.Tables(0).Rows
                        sContract = dr("Contract")
                        vFSize = dr("FSize").ToString()
                        vFName = dr("FName").ToString()
                        vFDesc = dr("FDesc").ToString()
                        vFileVer = dr("FVersion").ToString()
                        UpdateCurrBatch(sContract, vFileVer, vFSize, vFName, vFDesc)
                    Next
                End If
            End If
        Catch exp As Exception

        End Try
        Return 0

    End Function
    ''' <summary>
    ''' Writes CurVer\&lt;trimmed contract&gt; under the base key, creating missing subkeys. The
    ''' default value joins version and batch, so "5" and "12" give "5.12". It returns True only
    ''' when the base key exists and every write succeeds; otherwise it returns False and writes
    ''' nothing if the base key is missing.
    ''' </summary>
    Private Function UpdateCurrBatch(ByVal vAssortment As String, ByVal vVer As String, ByVal vBatch As String, ByVal vDate As String, ByVal vInstall As String) As Boolean
        Dim vpReg As Microsoft.Win32.RegistryKey
        Dim vReg As Microsoft.Win32.RegistryKey
        Dim vBReg As Microsoft.Win32.RegistryKey
        Dim vAssortmentKey As String = vAssortment.Trim
        Dim vVer1 As String = vVer.Trim
        Dim vBatch1 As String = vBatch.Trim
        Dim vDate1 As String = vDate.Trim
        Dim vInstall1 As String = vInstall.Trim
        Try
            vReg = Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", True)
            If Not IsNothing(vReg) Then
                vpReg = vReg.OpenSubKey("CurVer", True)

                If IsNothing(vpReg) Then
                    vpReg = vReg.CreateSubKey("CurVer")
                End If
                vBReg = vpReg.OpenSubKey(vAssortmentKey, True)
                If IsNothing(vBReg) Then
                    vBReg = vpReg.CreateSubKey(vAssortmentKey)
                End If

                vBReg.SetValue("", vVer1 & "." & vBatch1)
                vBReg.SetValue("Version", vVer1)
                vBReg.SetValue("Batch", vBatch1)
                vBReg.SetValue("Date", vDate1)
                vBReg.SetValue("Installed", vInstall1)
                vBReg.Close()
                vpReg.Close()
                vReg.Close()
                UpdateCurrBatch = True
            End If
        Catch exc As Exception
            MsgBox("UpdateCurrBatch error:" & exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Shows the desktop dialog modally, with the target folder as the description. OK returns
    ''' True. Yes returns True and raises the no-prompt event. Abort returns False and raises the
    ''' event. Cancel, any other result, or an error returns False.
    ''' </summary>
    Private Function GetDeskTopOk(ByVal vItem As String, ByVal vItemDesc As String) As Boolean
        Dim bDeskTopOk As Boolean = False
        Try
            Dim pFrmDeskTop As New FrmDeskTop
            With pFrmDeskTop
                .StartPosition = FormStartPosition.CenterScreen
                .txtFileName.Text = vItem
                .TxtFileDesc.Text = vItemDesc
                Select Case .ShowDialog()
                    Case System.Windows.Forms.DialogResult.Abort
                        RaiseEvent SetDeskTopNoPrompt(True)
                    Case System.Windows.Forms.DialogResult.Cancel
                    Case System.Windows.Forms.DialogResult.OK
                        bDeskTopOk = True
                    Case System.Windows.Forms.DialogResult.Yes
                        RaiseEvent SetDeskTopNoPrompt(True)
                        bDeskTopOk = True
                End Select
            End With
            Return bDeskTopOk
        Catch eXc As Exception
            Debug.Print("Error in GetDeskTop Validation " & eXc.Message)
        End Try

    End Function
    ''' <summary>
    ''' The connection is created but not opened, and the shared command does not exist until
    ''' SetSqlConn runs.
    ''' </summary>
    Public Sub New()
        pBol_Conn = False
        dsFiles = New DataSet
        pCls_Conn = New SqlConnection
    End Sub

    ''' <summary>
    ''' Read from the application's configuration when the instance is created, and used with
    ''' FENBENEX_USER for sp_setapprole. It is Nothing when the key is absent.
    ''' </summary>
    Private ReadOnly FENBENEX_PASS As String = System.Configuration.ConfigurationManager.AppSettings("FenbeNexAppRolePass")
    Private Const FENBENEX_USER = "wisysapprole"

End Class
