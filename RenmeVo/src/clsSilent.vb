Imports System.Runtime.InteropServices

Public Class clsSilent

#Region "Variables"
    ''' <summary>
    ''' Event log handle set in the constructor and reached only through the Logger property; every
    ''' progress or error message in Run and UpdateClient goes here as well as into m_sErrorBuffer.
    ''' </summary>
    Private m_oEventLog As System.Diagnostics.EventLog
    ''' <summary>
    ''' Set to "Completed" or "Failed" after each file write in UpdateClient, so it only reflects
    ''' the most recent file.
    ''' </summary>
    Private m_sStatus As String = String.Empty
    ''' <summary>
    ''' Forced to False at the start of Run before either connection attempt, so both connections
    ''' use the explicit credentials.
    ''' </summary>
    Private m_bWinAuth As Boolean = False
    ''' <summary>
    ''' Run log text built up during Run and UpdateClient; in Run's Finally it is written to the log
    ''' file when the exit code is nonzero and otherwise discarded.
    ''' </summary>
    Private m_sErrorBuffer As String = String.Empty
#End Region

    ''' <summary>
    ''' Prepares the event log. It uses the object's own type name as the event source, registering
    ''' that source under Application the first time it is seen. Every failure is swallowed, so
    ''' construction never throws.
    ''' </summary>
    Public Sub New()
        Try
            'Instantiate New Event Log
            m_sErrorBuffer = String.Empty

            m_oEventLog = New System.Diagnostics.EventLog
            ' With no ToString override, Me.ToString gives the type's full name, and that name is
            ' the source the code tries to find or register.
            Dim sSource As String = Me.ToString
            Try
                ' SourceExists searches every event log and can itself throw without sufficient
                ' rights, which is why it sits inside the inner Try along with the create call.
                If Not System.Diagnostics.EventLog.SourceExists(Me.ToString) Then
                    System.Diagnostics.EventLog.CreateEventSource(Me.ToString, "Application")
                End If
            Catch ex As Exception
                ' Making a source needs administrator rights; without them the entries go under
                ' the Application log's own source.
                sSource = "Application"
            End Try

            'Define Event Log's Source and Log hives
            Logger.Source = sSource
            Logger.Log = "Application"

            ' One entry per construction marks the start of a run in the Application log.
            Logger.WriteEntry(Me.ToString & " @New()")
        Catch ex As Exception
            'well, we attempted to create an event log
        End Try
    End Sub


    ''' <summary>
    ''' Runs one silent update pass: detect the licensed Macola flavour, load local file state,
    ''' query the server for the file list, and install it through UpdateClient if the server flag
    ''' allows. Every failure path sets iReturnCode and leaves through Exit Sub, and the Finally
    ''' below still runs to decide whether the log file is kept.
    ''' </summary>
    Public Sub Run()
        Dim sConn As String = ""
        Dim sErr As String = ""
        Dim bHasConn As Boolean = False
        Dim dsCurrentUpdate As DataSet
        Dim iFileCounter As Integer
        Dim sAttachmentSQL As String = ""
        Dim sMacolaPath As String = ""
        Dim sMacolaProPath As String = ""
        Dim sWinDrive As String = ""
        Dim sFenbenexPath As String = ""
        Dim sWinStartPath As String = ""
        ' Reads the name of the Windows account running the process; FillDataSet receives it along
        ' with the resolved paths.
        Dim sUserID As String = System.Environment.UserName
        Dim sExclusionSQL As String = String.Empty
        Dim iReturnCode As Short = 0
        Dim bESIsOK As Boolean = False
        Dim bProgressionIsOK As Boolean = False
        Dim sResults As String = String.Empty
        Dim sMessage As String = String.Empty
        Try
            ' Fixes number and date formatting and parsing to en-US for the rest of this thread,
            ' so later strings do not depend on the workstation's regional settings.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim iLicense As Integer = -1
            Dim sErrorBuffer As String = String.Empty
            Dim bHasLic As Boolean = False

            m_bWinAuth = False
            ' The first connection exists only to read the license type; if it fails, iLicense
            ' stays -1 and the run stops below with whatever message sErrorBuffer holds.
            bHasConn = SetSqlConnwDB(g_sServer, g_sMSLLOCKDB, "<sql-user>", "<sql-password>", m_bWinAuth, sConn, sErrorBuffer)
            If (bHasConn) Then iLicense = GetLicenseType(sErrorBuffer)
            If (iLicense = -1) Then
                sMessage = "Error: Unable to find License Type. " & sErrorBuffer
                Logger.WriteEntry(sMessage)
                m_sErrorBuffer &= sMessage & vbCrLf
                iReturnCode = 1
                Exit Sub
            End If
            ' Only 0 (ES) and 1 (Progression) are handled; any other value leaves bHasLic False
            ' and g_sMacVersion unchanged, so the error message below shows the raw number.
            Select Case iLicense
                Case 0
                    bESIsOK = False
                    ' Fills sFenbenexPath, the Macola path and sWinDrive for the ES client; a
                    ' False result means the matching client was not found.
                    bESIsOK = GetESInfo(sFenbenexPath, sMacolaPath, sWinDrive, sErrorBuffer)
                    bHasLic = bESIsOK
                    g_sMacVersion = "ES"
                Case 1
                    bProgressionIsOK = False
                    bProgressionIsOK = GetProgressionInfo(sFenbenexPath, sMacolaProPath, sWinDrive, sErrorBuffer)
                    bHasLic = bProgressionIsOK
                    g_sMacVersion = "Progression"
            End Select
            If (Not bHasLic) Then
                sMessage = "Error: According to server records your contract is for Macola " & g_sMacVersion & " (" & iLicense & ") but a matching Macola client is either missing or corrupted." & vbCrLf &
                    "Please adjust your contract records or install the right Macola client and then retry Fenbenex Client Updater." & vbCrLf & sErrorBuffer
                Logger.WriteEntry(sMessage)
                m_sErrorBuffer &= sMessage & vbCrLf
                iReturnCode = 1
                Exit Sub
            End If

            ' Replaces whatever drive value the license check produced, so the drive passed to
            ' FillDataSet always comes from GetWinDrive.
            sWinDrive = GetWinDrive()


            InitializeFileSettings()
            Dim sAppDataPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)

            ' The state directory lives under the machine-wide application data folder, so every
            ' user on the workstation shares one Files.xml.
            g_sAppDataDir = sAppDataPath + "\Fenbenex\Updater"
            g_sFileDataXML = g_sAppDataDir & "\Files.xml"

            If (Not IO.Directory.Exists(g_sAppDataDir)) Then
                IO.Directory.CreateDirectory(g_sAppDataDir)
            End If

            ' On a first run there is no file yet, so the current contents of dsFiles are written
            ' out first; this makes the ReadXml call below always find a file to load.
            If (Not IO.File.Exists(g_sFileDataXML)) Then dsFiles.WriteXml(g_sFileDataXML)
            dsFiles.ReadXml(g_sFileDataXML)

            ' Connects again with the same server, database and credentials; on failure the
            ' message comes back in sResults.
            bHasConn = SetSqlConnwDB(g_sServer, g_sMSLLOCKDB, "<sql-user>", "<sql-password>", m_bWinAuth, sConn, sResults)
            If (Not bHasConn) Then
                sMessage = "Error: " & sResults
                Logger.WriteEntry(sMessage)
                ' Plain assignment rather than append, so on this path the saved log contains only
                ' this error.
                m_sErrorBuffer = sMessage & vbCrLf
                iReturnCode = 1
                Exit Sub
            End If

            sMessage = "Macola product: " & g_sMacVersion & vbCrLf &
                   "Macola Path: " & sMacolaPath & " " & sMacolaProPath
            Logger.WriteEntry(sMessage)
            ' Also a plain assignment, so the buffer starts afresh here and earlier text is
            ' dropped.
            m_sErrorBuffer = sMessage & vbCrLf

            ' The returned code is only logged; it is not tested before the clause is used, and
            ' iReturnCode is set again by FillDataSet below.
            iReturnCode = DetermineExclusionClientRenew(sConn, sExclusionSQL, sResults)
            sMessage = "[DEBUG] Determine Exclusion for BrinoVex: (" & iReturnCode & ")" & vbCrLf &
               "SQL: " & sExclusionSQL & vbCrLf &
               "Error: " & sResults
            Logger.WriteEntry(sMessage)
            m_sErrorBuffer &= sMessage & vbCrLf

            ' The filter passed in starts with a comparison that leaves out RenmeVo.exe, followed
            ' by whatever clause DetermineExclusionClientRenew put into sExclusionSQL.
            sAttachmentSQL = BuildSqlString(g_sMacVersion, " <> 'RenmeVo.exe' " & sExclusionSQL)
            dsCurrentUpdate = GetDataSetwConn(sAttachmentSQL)

            ' A dataset with no tables stops the run as a failure; a Nothing result would instead
            ' raise on this line and end in the Catch below with code 1.
            If dsCurrentUpdate.Tables.Count = 0 Then
                sMessage = "Error: Update DataSet is empty."
                Logger.WriteEntry(sMessage)
                m_sErrorBuffer &= sMessage & vbCrLf
                iReturnCode = 1
                Exit Sub
            End If

            dataSetHead()

            iFileCounter = 0
            ' A nonzero return stops the run before anything is written to the workstation, and
            ' because iReturnCode stays nonzero the Finally keeps the log file.
            iReturnCode = FillDataSet(dsCurrentUpdate, iFileCounter, sWinDrive, sWinStartPath, sMacolaPath, sMacolaProPath, sUserID, True, 0, sResults)
            If (iReturnCode <> 0) Then
                sMessage = "Error: " & sResults
                Logger.WriteEntry(sMessage)
                m_sErrorBuffer &= sMessage & vbCrLf
                Exit Sub
            End If
            ' Counts the rows of dsCreateFiles, the table UpdateClient walks, rather than trusting
            ' the counter passed to FillDataSet.
            iFileCounter = dsCreateFiles.Tables(0).Rows.Count
            sMessage = "Processing files: " & iFileCounter
            Logger.WriteEntry(sMessage)
            m_sErrorBuffer &= sMessage & vbCrLf

            'GET A MASTER ON SILENT UPDATES
            'If TABLE IS EMPTY => NO SILENT UPDATES
            'If TABLE CONTAINS 1 ROW AND FROM THAT ROW
            'CONTRACT='AUTO' AND VERSION=NULL
            'SELECT * FROM [msllockdb].[dbo].[wsCompaniesUpdater] WHERE UPPER(Contract) LIKE 'AUTO' AND Version is NULL
            'CHECK SILENT UPDATES BOOLEAN VALUE
            'UPDATE [msllockdb].[dbo].[wsCompaniesUpdater] SET Selected=1 or SET Selected=0 WHERE Contract='AUTO' AND Version is NULL
            Dim iOK As Integer = isOkToUpdate()
            ' isOkToUpdate returns 1 only when the flag row's Selected is true; both 0 (no row,
            ' NULL or false) and -1 (query error) take the Else branch. That branch leaves
            ' iReturnCode at FillDataSet's 0, so the log file is purged.
            If (iOK > 0) Then
                ' vAuto = 1 bypasses UpdateClient's filetype "S" prompt check, so every row in
                ' dsCreateFiles is processed; the run log is passed ByRef so UpdateClient keeps
                ' appending to it.
                iReturnCode = UpdateClient(False, False, m_sErrorBuffer, 1)
            Else
                sMessage = "Client Updater detected silent updates are disabled at database [msllockdb].[dbo].[wsCompaniesUpdater] level." & vbCrLf &
                           "Make sure there is only one record with CONTRACT=AUTO/VERSION=NULL and create it using: " & vbCrLf &
                           "INSERT INTO [msllockdb].[dbo].[wsCompaniesUpdater] (Contract, Version, CompanyDB, Selected) VALUES ('AUTO', NULL, NULL, 1)"
                Logger.WriteEntry(sMessage)
                m_sErrorBuffer &= sMessage & vbCrLf
            End If

            sMessage = "Client Updater finished." & vbCrLf &
                       "Exit code: [" & iReturnCode & "]"
            Logger.WriteEntry(sMessage)
            m_sErrorBuffer &= sMessage & vbCrLf

        Catch ex As Exception
            ' Any unhandled error in the steps above ends the run with code 1, so the Finally
            ' writes the accumulated log.
            sErr = ex.Message
            Logger.WriteEntry("Error: " & sErr)
            m_sErrorBuffer &= sErr & vbCrLf
            iReturnCode = 1
            Exit Sub
        Finally
            ' Also runs after each Exit Sub. A nonzero code saves the whole buffer next to the
            ' executable, and zero deletes any earlier file, so a file left there marks a failed
            ' last run. The file name is appended to StartupPath directly, so
            ' g_sAutoUpdaterLogFilename must carry its own leading separator.
            If (iReturnCode <> 0) Then
                WriteAutoUpdaterLog(Application.StartupPath & g_sAutoUpdaterLogFilename, m_sErrorBuffer)
            Else
                PurgeAutoUpdaterLog(Application.StartupPath & g_sAutoUpdaterLogFilename)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the file rather than appending, so only the latest failed run is kept; any I/O
    ''' error is swallowed so logging cannot change Run's outcome.
    ''' </summary>
    Private Sub WriteAutoUpdaterLog(ByVal sOutputFile As String, ByVal sBuffer As String)
        Dim oStream As IO.StreamWriter = Nothing
        Try

            If (IO.File.Exists(sOutputFile)) Then IO.File.Delete(sOutputFile)
            oStream = IO.File.CreateText(sOutputFile)
            oStream.WriteLine(sBuffer)
            oStream.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Deleting a file that is absent or locked is silently ignored.
    ''' </summary>
    Private Sub PurgeAutoUpdaterLog(ByVal sOutputFile As String)
        Try
            If (IO.File.Exists(sOutputFile)) Then IO.File.Delete(sOutputFile)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Processes the rows in dsCreateFiles in phases. First each file is written to disk, while
    ''' DLLs and fonts are queued and other files are stamped at once. Then the queued DLLs are
    ''' registered and the fonts installed, a helper interop DLL is refreshed beside the executable,
    ''' and the rows of dsShortcuts are processed. Each item's SetFileDateTime stamp is recorded
    ''' only after its own step succeeds. The function-name variable starts at 0, so a pass that
    ''' raises no exception returns 0.
    ''' </summary>
    Private Function UpdateClient(ByVal vValidateGac As Boolean, ByVal vDeskTopNoPrompt As Boolean, ByRef vErrorBuffer As String, Optional vAuto As Integer = 0) As Long
        '======================================================
        '  FUNCTION:   UpdateClient
        '  PARAMETERS: vValidateGac: Boolean, vDeskTopNoPrompt: Boolean,
        '              vErrorBuffer: String, vAuto: Integer
        '
        '  PURPOSE:    Writes the client updates to the workstation,
        '              registers DLL's, installs fonts and creates shortcuts.
        '
        '  RETURNS:    0 - Success
        '              1 - Failure
        '              2 - SQL failure
        '=======================================================
        Dim abFileAttachment() As [Byte] = Nothing
        Dim drGac As DataRow
        Dim drFont As DataRow
        Dim drShort As DataRow
        Dim iMainCount As Integer = -1
        Dim sTargetDir As String = ""
        Dim sResultMsg As String = "X"
        Dim sAttachmentSQL As String = ""
        Dim sStartupPath As String = ""
        Dim sMessage As String = ""
        Dim iCounter As Integer = 0
        Dim bGot As Boolean = False
        Dim clsNetCom As New Cls_NetCom
        Dim bExecNow As Boolean = False
        Dim bRtnVal As Boolean = False
        Dim bShortcutCreated As Boolean = False
        Dim sErrorBuffer As String = String.Empty

        Try
            ' Clears or creates dsRegisterDLL, dsFonts and the other work tables before the first
            ' loop adds rows to them.
            Call InitializeStorageDatasets()
            iCounter = 1
            ' ** Setup.
            For Each drCreateFiles As DataRow In dsCreateFiles.Tables(0).Rows
                sMessage = "Processing file [" & iCounter & "] of [" & dsCreateFiles.Tables(0).Rows.Count & "]"
                Logger.WriteEntry(sMessage)
                vErrorBuffer &= sMessage & vbCrLf

                bExecNow = True

                ' Starts at -1 so the first row is item 0; this zero-based index appears only in
                ' the "not selected" message, while iCounter is one-based.
                iMainCount += 1

                ' Only interactive calls (vAuto below 1) can skip desktop shortcut rows. For
                ' example, vAuto = 0 with vDeskTopNoPrompt = True and filetype "S" leaves bExecNow
                ' False, and the row is only logged as not selected.
                If (vAuto < 1) Then
                    If (drCreateFiles("filetype").ToString = "S") Then
                        If (vDeskTopNoPrompt) Then
                            bExecNow = False
                        Else
                            bExecNow = True
                        End If
                    End If
                End If

                If (bExecNow) Then
                    Dim sReadSQL As String = ""

                    ' ** Get the attachment from sqlservr.
                    If (g_sMacVersion = "ES") Then
                        ' Single quotes in the row values are doubled so they stay inside the SQL
                        ' literals; the release filter picks the ES or Progression copy of the
                        ' attachment.
                        sReadSQL = "select attachment from wsproductupdater where itemcode = '" & drCreateFiles("itemcode").ToString.Replace("'", "''") & "' and (filetype = '" & drCreateFiles("filetype").ToString.Trim.Replace("'", "''") & "') and release = 'ES'"
                    Else
                        sReadSQL = "select attachment from wsproductupdater where itemcode = '" & drCreateFiles("itemcode").ToString.Replace("'", "''") & "' and (filetype = '" & drCreateFiles("filetype").ToString.Trim.Replace("'", "''") & "') and release = 'Prog'"
                    End If
                    abFileAttachment = GetAttachment(sReadSQL, bGot, sErrorBuffer)

                    ' IsArray of a Nothing byte array is False, so this debug line records whether
                    ' any bytes came back.
                    sMessage = "DEBUG: file [" & iCounter & "] item [" & drCreateFiles("itemcode") & "] has attachment [" & IsArray(abFileAttachment).ToString & "]."
                    Logger.WriteEntry(sMessage)
                    vErrorBuffer &= sMessage & vbCrLf

                    ' ** Got the record. Now create the file.
                    If IsArray(abFileAttachment) Then
                        ' Bytes may come back with bGot False; in that case nothing is written and
                        ' only the error text is logged.
                        If bGot Then
                            sTargetDir = drCreateFiles("targetdir").ToString.Trim
                            Call SetTargetDir(sTargetDir)

                            ' ** Create the needed directory to TargetDir.
                            If Not System.IO.Directory.Exists(sTargetDir) Then
                                System.IO.Directory.CreateDirectory(sTargetDir)
                            End If

                            ' ** Initailize for creating the file/directory.
                            sResultMsg = "X"
                            ' Runs CreateFile exactly once: any message left in sResultMsg is
                            ' logged and cleared, so the loop test fails on the next check.
                            Do While Not sResultMsg.Length = 0
                                ' ** Create the file into the targetdir from Macola, and startup the next command.
                                bRtnVal = CreateFile(sResultMsg, sTargetDir & "\" & drCreateFiles("itemcode").ToString.Trim, abFileAttachment)
                                If sResultMsg.Length > 0 Then
                                    sMessage = "Files - CreateFile: " & sResultMsg
                                    Logger.WriteEntry(sMessage)
                                    vErrorBuffer &= sMessage & vbCrLf
                                    sResultMsg = ""
                                End If
                            Loop

                            If bRtnVal Then
                                m_sStatus = "Completed"
                            Else
                                m_sStatus = "Failed"
                            End If

                            ' A failed write skips both queuing and stamping, so the item's
                            ' recorded version stays as it was.
                            If bRtnVal Then
                                ' ** Create 'dsRegisterDLL' DataSet.
                                If (drCreateFiles("register") = "1") Or (drCreateFiles("register") = "3") Or (drCreateFiles("register") = "4") Or (drCreateFiles("register") = "5") Then
                                    drGac = dsRegisterDLL.Tables(0).NewRow
                                    drGac("FileName") = sTargetDir + "\" + drCreateFiles("itemcode").ToString '-- Contains full path of DLL '
                                    drGac("Register") = drCreateFiles("Register")
                                    drGac("item") = drCreateFiles("itemcode").ToString.Trim
                                    drGac("filelocation") = drCreateFiles("filetype").ToString.Trim
                                    drGac("attachmentdatetime") = drCreateFiles("fileversion")
                                    drGac("contract") = drCreateFiles("contract")
                                    dsRegisterDLL.Tables(0).Rows.Add(drGac)
                                ElseIf (drCreateFiles("filetype").ToString.Trim = "f") Then
                                    'This will contain full path and file type '--> .ttf, .otf or .ttc 
                                    drFont = dsFonts.Tables(0).NewRow
                                    drFont("FileName") = sTargetDir + "\" + drCreateFiles("itemcode").ToString
                                    ' Uses the length of the item column to cut a four-character
                                    ' extension off itemcode; for "Arial.ttf" (9 characters) Mid
                                    ' takes 5 and gives "Arial". A name shorter than four
                                    ' characters makes the length negative, and the exception from
                                    ' Mid ends the whole pass with code 1.
                                    drFont("Name") = Mid(drCreateFiles("itemcode"), 1, Len(drCreateFiles("item")) - 4)
                                    drFont("item") = drCreateFiles("itemcode").ToString
                                    drFont("filelocation") = drCreateFiles("filetype").ToString.Trim
                                    drFont("attachmentdatetime") = drCreateFiles("fileversion")
                                    drFont("contract") = drCreateFiles("contract")
                                    dsFonts.Tables(0).Rows.Add(drFont)
                                Else
                                    ' Start menu ("S") and "M" rows get their shortcut right away.
                                    ' A failed shortcut is logged but does not stop the stamp
                                    ' below.
                                    If (drCreateFiles("filetype").ToString = "S") Or (drCreateFiles("filetype").ToString = "M") Then
                                        'Create Shortcut Now
                                        bShortcutCreated = CreateShortCut(drCreateFiles("itemcode").ToString.Trim, sTargetDir & "\" & drCreateFiles("itemcode").ToString.Trim, sErrorBuffer)
                                        If (Not bShortcutCreated) Then
                                            Logger.WriteEntry(sErrorBuffer)
                                            vErrorBuffer &= sErrorBuffer & vbCrLf
                                        End If
                                    End If

                                    ' The stamp key is contract, item and filetype run together
                                    ' with no separator; contract "C1", item "a.exe" and type "w"
                                    ' give "C1a.exe"+"w" = "C1a.exew".
                                    SetFileDateTime(drCreateFiles("contract").ToString.Trim & drCreateFiles("itemcode").ToString.Trim & drCreateFiles("filetype").ToString.Trim, drCreateFiles("fileversion").ToString.Trim)
                                End If
                            End If
                        Else
                            Logger.WriteEntry(sErrorBuffer)
                            vErrorBuffer &= sErrorBuffer & vbCrLf
                        End If
                    End If
                Else
                    sMessage = "Event: item [" & iMainCount & "] not selected: " & drCreateFiles("itemcode").ToString
                    Logger.WriteEntry(sMessage)
                    vErrorBuffer &= sMessage & vbCrLf
                End If

                iCounter += 1
            Next

            sMessage = "Processing files: completed."
            Logger.WriteEntry(sMessage)
            vErrorBuffer &= sMessage & vbCrLf

            '
            'Now proceed to process the updates
            '
            iCounter = 1
            For Each drRegisterDLL As DataRow In dsRegisterDLL.Tables(0).Rows
                sMessage = "Registering DLL [" & iCounter & "] of [" & dsRegisterDLL.Tables(0).Rows.Count & "]: " & drRegisterDLL("item").ToString.Trim
                Logger.WriteEntry(sMessage)
                vErrorBuffer &= sMessage & vbCrLf

                ' Code 1 rows use DllRegServer: unregister first and ignore its failure (for
                ' example when the DLL was never registered), then register. An exception from
                ' Register ends the whole pass through the outer Catch with code 1.
                If (drRegisterDLL("register") = "1") Then
                    'Register VB6 DLL's
                    Dim oRegSrv6DLL As DllRegServer = New DllRegServer(drRegisterDLL("filename").ToString.Trim)
                    Try
                        oRegSrv6DLL.UnRegister()
                    Catch ex As Exception
                        'Nothing needs to be done here
                    End Try
                    oRegSrv6DLL.Register()
                    SetFileDateTime(drRegisterDLL("contract").ToString.Trim & drRegisterDLL("item").ToString.Trim & drRegisterDLL("filelocation").ToString.Trim, drRegisterDLL("attachmentdatetime").ToString.Trim)

                ElseIf (drRegisterDLL("register") = "3") Or (drRegisterDLL("register") = "4") Or (drRegisterDLL("register") = "5") Then
                    With clsNetCom
                        ' Chooses the FenbeNex Bin folder for 32-bit programs on a 64-bit system,
                        ' and the plain Program Files folder otherwise.
                        If b64Bit Then
                            .FenbeNexNetFolder = "Program Files (x86)\FenbeNex\Bin"
                        Else
                            .FenbeNexNetFolder = "Program Files\FenbeNex\Bin"
                        End If

                        ' Checked for every row; a missing runtime only logs the problem and
                        ' leaves the row unstamped, so it is retried on a later run.
                        If (.IsAvailable(3, sResultMsg) = False) Then
                            sMessage = "<.Net Install Not found problem>: " & sResultMsg
                            Logger.WriteEntry(sMessage)
                            vErrorBuffer &= sMessage & vbCrLf
                        Else
                            ' The register code (3, 4 or 5) is passed on as a number to choose how
                            ' ProcessFile handles the assembly; only success records the date
                            ' stamp.
                            If .ProcessFile(Val(drRegisterDLL("Register")), drRegisterDLL("filename").ToString.Trim, vValidateGac, sResultMsg) = False Then
                                sMessage = "<.Net Install and Register problem>: " & sResultMsg
                                Logger.WriteEntry(sMessage)
                                vErrorBuffer &= sMessage & vbCrLf
                            Else
                                SetFileDateTime(drRegisterDLL("contract").ToString.Trim & drRegisterDLL("item").ToString.Trim & drRegisterDLL("filelocation").ToString.Trim, drRegisterDLL("attachmentdatetime").ToString.Trim)
                            End If
                        End If
                    End With
                End If
                iCounter += 1
            Next

            iCounter = 1
            For Each drFont In dsFonts.Tables(0).Rows
                sMessage = "Updating font [" & iCounter & "] of [" & dsFonts.Tables(0).Rows.Count & "]: " & drFont("FileName").ToString.Trim
                Logger.WriteEntry(sMessage)
                vErrorBuffer &= sMessage & vbCrLf

                ' Installs each font queued in the first loop; the stamp is recorded
                ' unconditionally after the call, since InstallFont's result is not checked.
                FontHelper.InstallFont(drFont("FileName").ToString.Trim, drFont("Name").ToString.Trim)
                SetFileDateTime(drFont("contract").ToString.Trim & drFont("item").ToString.Trim & drFont("filelocation").ToString.Trim, drFont("attachmentdatetime").ToString.Trim)
                iCounter += 1
            Next

            '-- Download Interop.IWshRuntimeLibrary.dll to the workstation in case the version from the server is newer. '
            sAttachmentSQL = "select attachment from wsproductupdater where itemcode = 'Interop.IWshRuntimeLibrary.dll' and filetype = 'w'"
            abFileAttachment = GetAttachment(sAttachmentSQL, bGot, sErrorBuffer)
            If bGot = False Then
                Logger.WriteEntry(sErrorBuffer)
                vErrorBuffer &= sErrorBuffer & vbCrLf
            End If
            sStartupPath = Application.StartupPath
            ' A failed download writes nothing.
            sResultMsg = If(bGot, "X", "")
            Do While Not sResultMsg.Length = 0
                '-- Create the file into the targetdir from Macola, and startup the next command '
                bRtnVal = CreateFile(sResultMsg, sStartupPath & "\Interop.IWshRuntimeLibrary.dll", abFileAttachment)
                If sResultMsg.Length > 0 Then
                    sMessage = "Fonts - CreateFile: " & sResultMsg
                    Logger.WriteEntry(sMessage)
                    vErrorBuffer &= sMessage & vbCrLf
                    sResultMsg = ""
                End If
            Loop

            iCounter = 1
            ' Works on dsShortcuts rows; this method adds none itself, so the table must already
            ' be filled before UpdateClient runs.
            For Each drShort In dsShortcuts.Tables(0).Rows
                Dim sStartMenuDir As String = ""
                Dim sLnkTargetDir As String = ""

                sStartMenuDir = GetCommonStartMenuFolder()
                sLnkTargetDir = drShort("targetdir").ToString.Trim
                ' A target without a drive (":\") is treated as relative to the common Start Menu
                ' folder and joined with no separator. For example, "\Fenbenex" becomes the Start
                ' Menu path followed by "\Fenbenex", so relative values need their own leading
                ' backslash.
                If (Not sLnkTargetDir.Contains(":\")) Then sLnkTargetDir = sStartMenuDir & drShort("targetdir").ToString.Trim

                ' Like the interop query, this lookup has no release filter.
                sAttachmentSQL = "select attachment from wsproductupdater where itemcode = '" & drShort("itemcode").ToString.Replace("'", "''") & "' and (filetype = '" & drShort("filetype").ToString.Trim.Replace("'", "''") & "')"
                abFileAttachment = GetAttachment(sAttachmentSQL, bGot, sErrorBuffer)
                If bGot = False Then
                    Logger.WriteEntry(sErrorBuffer)
                    vErrorBuffer &= sErrorBuffer & vbCrLf
                End If

                sMessage = "Updating shortcuts [" & iCounter & "] of [" & dsShortcuts.Tables(0).Rows.Count & "]" & vbCrLf &
                           "Base directory: " & sStartMenuDir & vbCrLf & "Target directory: " & sLnkTargetDir
                Logger.WriteEntry(sMessage)
                vErrorBuffer &= sMessage & vbCrLf
                ' An empty target skips both the file write and the shortcut for this row.
                If (Not String.IsNullOrEmpty(sLnkTargetDir)) Then
                    SetTargetDir(sLnkTargetDir)

                    'Create the target directory
                    If Not System.IO.Directory.Exists(sLnkTargetDir) Then
                        System.IO.Directory.CreateDirectory(sLnkTargetDir)
                    End If

                    ' A failed download writes nothing.
                    sResultMsg = If(bGot, "X", "")
                    ' When the download failed the file is not rewritten, but CreateShortCut below
                    ' still runs against whatever is already at that path.
                    Do While Not sResultMsg.Length = 0
                        '-- Create the file into the targetdir from Macola, and startup the next command '
                        bRtnVal = CreateFile(sResultMsg, sLnkTargetDir & "\" & drShort("itemcode").ToString.Trim, abFileAttachment)
                        If sResultMsg.Length > 0 Then
                            sMessage = "Error: " & sResultMsg
                            Logger.WriteEntry(sMessage)
                            vErrorBuffer &= sMessage & vbCrLf
                            sResultMsg = ""
                        End If
                    Loop

                    bShortcutCreated = CreateShortCut(drShort("itemcode").ToString.Trim, sLnkTargetDir & "\" & drShort("itemcode").ToString.Trim, sErrorBuffer)
                    If (Not bShortcutCreated) Then
                        Logger.WriteEntry(sErrorBuffer)
                        vErrorBuffer &= sErrorBuffer & vbCrLf
                    End If

                End If
                iCounter += 1
            Next

            sMessage = "Finished updating Workstation"
            Logger.WriteEntry(sMessage)
            vErrorBuffer &= sMessage & vbCrLf
        Catch oEx As System.Data.SqlClient.SqlException
            Logger.WriteEntry(oEx.Message)
            vErrorBuffer &= oEx.Message & vbCrLf
            UpdateClient = 2
        Catch ex As Exception
            sMessage = "Error: " & ex.Message
            Logger.WriteEntry(sMessage)
            vErrorBuffer &= sMessage & vbCrLf
            UpdateClient = 1
        End Try
        Return UpdateClient
    End Function

    ''' <summary>
    ''' Reads the server-wide silent update flag from the single AUTO contract row. It returns 1
    ''' only when the first row's Selected is true, 0 for no row, NULL or false, and -1 when the
    ''' query fails. Only the first returned row is read.
    ''' </summary>
    Private Function isOkToUpdate() As Integer
        Dim sSQL As String = String.Empty
        Dim oDs As DataSet = Nothing
        Dim iRet = 0

        Try
            ' UPPER with a LIKE pattern that has no wildcard works as a case-insensitive equality
            ' test, so "auto" and "Auto" also match.
            sSQL = "SELECT Selected FROM [wsCompaniesUpdater] WHERE UPPER(Contract) LIKE 'AUTO' AND Version is NULL"

            oDs = GetDataSetwConn(sSQL)
            If (oDs IsNot Nothing) Then
                If (oDs.Tables.Count > 0) Then
                    If (oDs.Tables(0).Rows.Count > 0) Then
                        If (Not IsDBNull(oDs.Tables(0).Rows(0)(0))) Then
                            ' Compares the column value with True through late binding, so a bit
                            ' column converts directly; other types depend on VB's runtime
                            ' conversion.
                            If (oDs.Tables(0).Rows(0)(0) = True) Then iRet = 1
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Logger.WriteEntry("Error: " & ex.Message & vbCrLf & _
                              "clsSilent::isOkToUpdate()")
            ' The caller treats -1 the same as 0, so a query error simply means the silent update
            ' is skipped.
            iRet = -1
        End Try
        Return iRet
    End Function

#Region "Properties"
    ''' <summary>
    ''' Returns the EventLog created in New; every entry uses the source and log set there.
    ''' </summary>
    Private ReadOnly Property Logger() As System.Diagnostics.EventLog
        Get
            Return m_oEventLog
        End Get
    End Property
#End Region

#Region "Sys commands"
    ''' <summary>
    ''' Returns the shared Start Menu path, or an empty string when the shell call reports failure
    ''' or throws. UpdateClient then uses such an empty result as an empty prefix.
    ''' </summary>
    Public Function GetCommonStartMenuFolder() As String
        Dim sRet As String = String.Empty
        Try
            ' The 300-character buffer is larger than the MAX_PATH (260) size the shell call
            ' requires for its output.
            Dim sb As New System.Text.StringBuilder(300)
            ' Any nonzero HRESULT, including S_FALSE, counts as failure here; only 0 (S_OK) reads
            ' the buffer.
            If SHGetFolderPath(IntPtr.Zero, &H16, System.IntPtr.Zero, 0, sb) <> 0 Then
                sRet = ""
            Else
                sRet = sb.ToString()
            End If
        Catch ex As Exception
            Logger.WriteEntry("Error: " & ex.Message)
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' With DllImport's default Ansi charset and no exact spelling, the runtime binds to the A
    ''' entry point, and the StringBuilder is marshalled as the output buffer the shell fills.
    ''' </summary>
    <DllImport("shell32.dll")> _
    Private Shared Function SHGetFolderPath(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByVal hToken As IntPtr, ByVal dwFlags As Integer, ByVal pszPath As System.Text.StringBuilder) As Integer
    End Function
#End Region

End Class
