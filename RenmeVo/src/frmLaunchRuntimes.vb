Imports DevExpress.XtraEditors

Public Class frmLaunchRuntimes
    Private pCls_Shell As Cls_Shell
    Public dsEXE As DataSet
    Private iComplete As Int32 = 0
    Private iCurrentDownloadSize As Int32 = 0
    Public Const CHUNK_SIZE As Int32 = 262144
    Private pStr_EnvUserName As String = System.Environment.UserName
    Private sTargetDir As String = ""
    Public sRelease As String = ""
    Public sContract As String = ""
    Private bRunning As Boolean = False
    Private sRtnErr As String = ""


    ''' <summary>
    ''' Shell with Wait set to True blocks the UI thread until the launched program exits; the
    ''' quotes keep paths with spaces as one command.
    ''' </summary>
    Public Sub LaunchFileType6(ByVal sFileName As String)
        Try
            'a exe
            Shell("""" & sFileName & """", AppWinStyle.NormalFocus, True)
        Catch ex As Exception
            XtraMessageBox.Show(Me, "Error in Shell >" & sFileName & "<" & vbCrLf & vbCrLf & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Hands the file to pCls_Shell with type code 8 and shows the message ProcessFile writes into
    ''' sResult whenever ProcessFile returns False.
    ''' </summary>
    Public Sub LaunchFileType8(ByVal sFileName As String)
        Dim sResult As String = ""

        With pCls_Shell
            If Not .ProcessFile(8, sFileName, sResult) Then
                XtraMessageBox.Show(Me, "<.Shell Run problem>: " & vbCrLf & vbCrLf & sResult, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End With

    End Sub
    ''' <summary>
    ''' Runs sSQL as a scalar query and casts the single value to a byte array. vOk turns False only
    ''' when an exception is caught. When pBol_Conn is False no query runs and the one-element zero
    ''' array is returned with vOk still True. A null column fails the cast and is reported through
    ''' the general handler.
    ''' </summary>
    Public Function GetAttachment(ByVal sSQL As String, ByRef vOk As Boolean) As Byte()
        Dim bImage() As Byte = New Byte(0) {}

        vOk = True
        Try


            ' pBol_Conn and pCls_Cmd come from outside this class; the ten-minute timeout allows
            ' for large attachments.
            If pBol_Conn Then
                pCls_Cmd.CommandTimeout = 600


                pCls_Cmd.CommandText = sSQL
                bImage = CType(pCls_Cmd.ExecuteScalar, Byte())

            End If

        Catch ex As SqlClient.SqlException
            Dim sSqlError As String = "GetAttachment:" & ex.Message & vbCrLf & sSQL & vbCrLf & Err.Number
            MsgBox(sSqlError, MsgBoxStyle.OkOnly)

            vOk = False

        Catch ex As Exception
            MsgBox("GetAttachment:" & ex.Message & vbCrLf & sSQL, MsgBoxStyle.OkOnly)
            vOk = False
        End Try


        Return bImage
    End Function
    ''' <summary>
    ''' Runs on the background worker. For each row of dsEXE it fetches the attachment, writes it
    ''' into the target directory, runs it and waits for it to finish, then moves to the next row.
    ''' Results reach the UI only through ReportProgress: a row index for progress, 2000 for success
    ''' (the form closes) and 3000 for failure (sRtnErr is shown, then the form closes).
    ''' </summary>
    Public Function UpdateFiles() As Boolean
        Dim sSQL As String = ""

        Dim vOk As Boolean = False

        Try
            Dim bytes() As Byte

            Dim Row As DataRow
            Dim Index As Int32 = 0

            ' -1 tells ProgressChanged that no row has been written yet.
            iComplete = -1
            For Each Row In dsEXE.Tables(0).Rows

                bwUpdate.ReportProgress(Index)
                ' Single quotes in the values are doubled so they stay inside the SQL string
                ' literals.
                sSQL = "select attachment from wsproductupdater where itemcode = '" & Row.Item("itemcode").ToString.Replace("'", "''") & "' and (filetype = '" & Row.Item("filetype").ToString.Trim.Replace("'", "''") & "')"

                bytes = GetAttachment(sSQL, vOk)
                If Not vOk Then
                    ' GetAttachment has shown the error: nothing is written or run, the window closes.
                    UpdateFiles = False
                    bwUpdate.ReportProgress(2000)
                    Exit Function
                End If

                '.TargetDir
                sTargetDir = Row.Item("targetdir").ToString.Trim
                SetTargetDir(sTargetDir)
                If Not System.IO.Directory.Exists(sTargetDir) Then
                    System.IO.Directory.CreateDirectory(sTargetDir)
                End If

                ' The file is saved under the itemcode name, while the later Shell call runs the
                ' file named by the item column in the same directory.
                If Not CreateFile(sRtnErr, sTargetDir & "\" & Row.Item("itemcode").ToString.Trim, bytes) Then
                    UpdateFiles = False
                    bwUpdate.ReportProgress(3000)
                    Exit Function
                End If

                iComplete = Index
                bwUpdate.ReportProgress(Index)

                ' Rows whose item ends in .MSI go through msiexec; /qf runs the install with its
                ' full UI. Any other item is run directly.
                If Row.Item("item").ToString.ToUpper.Trim.EndsWith(".MSI") Then
                    Dim sCommand As String = String.Empty
                    sCommand = "msiexec.exe /i """ & sTargetDir & "\" & Row.Item("item").ToString.Trim & """ /qf "
                    ' Wait is True, so installs run one after another on the worker thread.
                    Shell(sCommand, AppWinStyle.NormalFocus, True)
                Else
                    Shell("""" & sTargetDir & "\" & Row.Item("item").ToString.Trim & """", AppWinStyle.NormalFocus, True)
                End If
                ' The key is contract, itemcode and filetype concatenated, and it is paired with
                ' the row's fileversion.
                SetFileDateTime(Row.Item("contract").ToString.Trim & Row.Item("itemcode").ToString.Trim & Row.Item("filetype").ToString.Trim, Row.Item("fileversion"))
                Index = Index + 1
            Next
            UpdateFiles = True
            bwUpdate.ReportProgress(2000)
        Catch ex As Exception
            UpdateFiles = False
            sRtnErr = ex.Message
            bwUpdate.ReportProgress(3000)
        End Try
    End Function
    ''' <summary>
    ''' Builds vTargetDir from a row's stored target. An empty target gives the startup path for
    ''' type "11" and vRoot otherwise. A target starting with two backslashes has that prefix
    ''' replaced by vDrive. A relative target is placed under vRoot. Errors are only printed to the
    ''' debug output.
    ''' </summary>
    Private Sub GetTargetDir(ByVal vFileType As String, ByVal vOriginalTarget As String, ByVal vLocation As String, ByVal vVer As String, ByVal vRoot As String, ByVal vUserName As String, ByVal vDrive As String, ByRef vTargetDir As String)

        Dim iLoc As Int32 = 0
        Try

            ' Compares against the text of DBNull.Value, which is what a null column gives after
            ' ToString.
            If vOriginalTarget = System.DBNull.Value.ToString Then
                'blank tlr locationtype flex only
                If vFileType = "11" Then
                    vTargetDir = Application.StartupPath
                    Debug.Print("sTargetDir>" & vTargetDir & "<")
                Else
                    vTargetDir = vRoot
                End If
            Else
                If Strings.Left(vOriginalTarget, 2) = "\\" Then


                    If Not Mid(vOriginalTarget.Trim, 1, 9) = "\\inetpub" Then
                        If vFileType = "3" Then
                            ' Example: target "\\Apps\Tool", vDrive "D:\", vVer "5" gives
                            ' "D:\Apps\Tool\5\Flex".
                            vTargetDir = vDrive & Strings.Right(vOriginalTarget, vOriginalTarget.Length - 2) & "\" & vVer & "\Flex"
                        Else
                            If vFileType = "1" Or vFileType = "10" Then  ' data or tlr are the types
                                vTargetDir = vDrive & Strings.Right(vOriginalTarget, vOriginalTarget.Length - 2)

                            Else
                                ' Locations "w" and "p" get no version subfolder; other locations
                                ' get "\" and vVer appended.
                                If vLocation = "w" Or vLocation = "p" Then
                                    vTargetDir = vDrive & Strings.Right(vOriginalTarget, vOriginalTarget.Length - 2)
                                Else
                                    vTargetDir = vDrive & Strings.Right(vOriginalTarget, vOriginalTarget.Length - 2) & "\" & vVer
                                End If
                            End If
                        End If
                    Else
                        vTargetDir = vDrive & Strings.Right(vOriginalTarget, vOriginalTarget.Length - 2)
                    End If
                Else
                    ' A non-empty target without a leading backslash is joined to vRoot; anything
                    ' else is used unchanged.
                    If vOriginalTarget <> "" And Mid(vOriginalTarget, 1, 1) <> "\" Then
                        vTargetDir = vRoot & "\" & vOriginalTarget
                    Else
                        vTargetDir = vOriginalTarget
                    End If
                End If
            End If
            ' The search is case-insensitive, but Mid cuts the original string. Example:
            ' "C:\Program Files\X" finds the text at 4, so it becomes "C:\" & "Program Files
            ' (x86)" & "\X", skipping the 13 matched characters.
            If b64Bit Then
                iLoc = InStr(vTargetDir.ToUpper, "PROGRAM FILES", CompareMethod.Text)
                If iLoc <> 0 Then
                    vTargetDir = Mid(vTargetDir, 1, iLoc - 1) & "Program Files (x86)" & Mid(vTargetDir, iLoc + 13, Len(vTargetDir))
                End If
            End If
        Catch ex As Exception
            Debug.Print("Error in GetfileType " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' The result is not used here; UpdateFiles reports success or failure through codes 2000 and
    ''' 3000.
    ''' </summary>
    Private Sub bwUpdate_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwUpdate.DoWork
        UpdateFiles()
    End Sub


    ''' <summary>
    ''' Blocks the user from closing while the worker runs. ProgressChanged clears bRunning before
    ''' calling Me.Close, so that close goes through.
    ''' </summary>
    Private Sub frmLaunchRuntimes_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If bRunning Then
            XtraMessageBox.Show(Me, "Please wait to close this window until the update is finished.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True

        End If
    End Sub

    ''' <summary>
    ''' dsEXE must be assigned before the form loads; the grid shows its first table.
    ''' </summary>
    Private Sub frmLaunchRuntimes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gcFiles.DataSource = dsEXE.Tables(0)

    End Sub

    ''' <summary>
    ''' Only marks the pressed button as installed and disables it, so it cannot be pressed again.
    ''' </summary>
    Private Sub btLaunchEXE_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        Try
            e.Button.Caption = "Installed"
            e.Button.Enabled = False
        Catch ex As Exception
            XtraMessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btLaunchEXE_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim vHitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            ' The vertical coordinate is shifted 18 pixels before the hit test. The row found
            ' there picks the launcher: FileType "6" goes to LaunchFileType6, "8" goes to
            ' LaunchFileType8, and any other type does nothing.
            vHitInfo = gvFiles.CalcHitInfo(e.X, e.Y + 18)

            If gvFiles.GetRowCellValue(vHitInfo.RowHandle, "FileType").ToString.Trim = "6" Then
                LaunchFileType6(gvFiles.GetRowCellValue(vHitInfo.RowHandle, "FileName").ToString.Trim)
            Else
                If gvFiles.GetRowCellValue(vHitInfo.RowHandle, "FileType").ToString.Trim = "8" Then
                    LaunchFileType8(gvFiles.GetRowCellValue(vHitInfo.RowHandle, "FileName").ToString.Trim)
                End If
            End If

        Catch ex As Exception
            XtraMessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and reads iComplete as it is when the handler runs. Values below 1000
    ''' are row indexes: iComplete below zero marks the reported row "Updating", and otherwise its
    ''' status cell is set to iComplete. 1000 completes the last grid row, 2000 closes the form and
    ''' 3000 shows sRtnErr and then closes.
    ''' </summary>
    Private Sub bwUpdate_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bwUpdate.ProgressChanged

        If e.ProgressPercentage = 0 Then
            If iComplete < 0 Then
                gvFiles.SetRowCellValue(e.ProgressPercentage, "icon", ImageList1.Images(3))
                gvFiles.SetRowCellValue(e.ProgressPercentage, "ver", "Updating")
                gvFiles.FocusedRowHandle = e.ProgressPercentage
            Else
                gvFiles.SetRowCellValue(e.ProgressPercentage, "status", iComplete)
                gvFiles.SetRowCellValue(e.ProgressPercentage, "ver", "Complete")
                gvFiles.SetRowCellValue(e.ProgressPercentage, "icon", ImageList1.Images(0))

            End If
        Else
            ' With iComplete below zero, the previous row (index minus one) is finished with
            ' Int32.MaxValue as status and the reported row becomes the focused "Updating" row.
            If e.ProgressPercentage < 1000 Then
                If iComplete < 0 Then
                    gvFiles.SetRowCellValue(e.ProgressPercentage - 1, "ver", "Complete")
                    gvFiles.SetRowCellValue(e.ProgressPercentage - 1, "icon", ImageList1.Images(0))
                    gvFiles.SetRowCellValue(e.ProgressPercentage - 1, "status", Int32.MaxValue)

                    gvFiles.SetRowCellValue(e.ProgressPercentage, "icon", ImageList1.Images(3))
                    gvFiles.SetRowCellValue(e.ProgressPercentage, "ver", "Updating")

                    gvFiles.FocusedRowHandle = e.ProgressPercentage

                Else
                    gvFiles.SetRowCellValue(e.ProgressPercentage, "status", iComplete)

                End If
            Else
                If e.ProgressPercentage = 1000 Then

                    ' RowCount - 1 is the last visible row of the view.
                    gvFiles.SetRowCellValue(gvFiles.RowCount - 1, "ver", "Complete")
                    gvFiles.SetRowCellValue(gvFiles.RowCount - 1, "icon", ImageList1.Images(0))
                    gvFiles.SetRowCellValue(gvFiles.RowCount - 1, "status", Int32.MaxValue)
                Else
                    If e.ProgressPercentage = 2000 Then
                        bRunning = False
                        Me.Close()
                    Else
                        If e.ProgressPercentage = 3000 Then
                            XtraMessageBox.Show(Me, sRtnErr, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            bRunning = False
                            Me.Close()
                        End If
                    End If
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Each status cell gets its own progress bar editor. Its range runs from 0 to that row's
    ''' bytesize, stepped by CHUNK_SIZE.
    ''' </summary>
    Private Sub gvFiles_CustomRowCellEdit(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles gvFiles.CustomRowCellEdit
        If e.Column.FieldName = "status" Then
            Dim riEdit As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
            e.RepositoryItem = riEdit
            riEdit.ShowTitle = True
            riEdit.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder

            ' CInt throws if bytesize is null or not numeric.
            riEdit.Maximum = CInt(gvFiles.GetRowCellValue(e.RowHandle, "bytesize"))
            riEdit.Minimum = 0
            riEdit.Step = CHUNK_SIZE
        End If

    End Sub


    ''' <summary>
    ''' The worker starts only after the form is visible. bRunning is set first, so the closing
    ''' guard is active before any work begins.
    ''' </summary>
    Private Sub frmLaunchRuntimes_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        bRunning = True
        bwUpdate.RunWorkerAsync()
    End Sub
End Class
