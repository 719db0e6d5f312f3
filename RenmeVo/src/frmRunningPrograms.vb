' Shows which executables from the first table of dsFiles are now running and keeps the form open
' until none are left. Load fills the grid once and starts the timer; each tick remembers the
' focused row and refills, so the list follows programs that start or exit. The shut-down button
' ends every process with the focused row's name and refills at once. Each fill builds a new
' dtPrograms; when it comes out empty the form closes itself, and FormClosing blocks any close
' while rows remain.
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraEditors.Repository
Imports System.Diagnostics
Public Class frmRunningPrograms

    ''' <summary>
    ''' The data set that contains the current list of files
    ''' </summary>
    ''' <remarks></remarks>
    Public dsFiles As DataSet
    ''' <summary>
    ''' Table bound to gcFiles, replaced on every fill.
    ''' </summary>
    Dim dtPrograms As DataTable
    ''' <summary>
    ''' Focused row handle kept across refills, since rebinding the grid resets focus.
    ''' </summary>
    Dim iIndex As Integer = 0


    Sub FillPrograms()
        Dim sDescription As String = String.Empty

        BuildProgramTable()

        For Each drRow As DataRow In dsFiles.Tables(0).Rows
            ' Takes the items that end in ".exe" in any case, such as "Setup.EXE"; shorter names
            ' are no programs.
            If drRow("item").ToString.Trim.ToUpper.EndsWith(".EXE") Then
                Dim aProcess() As Process
                ' GetProcessesByName wants the name without extension, so the last four characters
                ' go: "Setup.EXE" becomes "Setup".
                aProcess = Process.GetProcessesByName(Mid(drRow("item").ToString.Trim, 1, Len(drRow("item").ToString.Trim) - 4))

                If aProcess.Length > 0 Then
                    Dim currentProcess As Process
                    Dim drNew As DataRow
                    ' Only the first match gets a row, so several instances of one program show as
                    ' one line.
                    currentProcess = aProcess(0)
                    drNew = dtPrograms.NewRow
                    drNew("Program") = currentProcess.ProcessName
                    ' Programs with no main window have an empty title and are listed by process
                    ' name.
                    If Not String.IsNullOrEmpty(currentProcess.MainWindowTitle.Trim) Then
                        sDescription = currentProcess.MainWindowTitle.Trim
                    Else
                        sDescription = currentProcess.ProcessName
                    End If
                    drNew("Description") = sDescription

                    ' add the row to the table.
                    dtPrograms.Rows.Add(drNew)
                End If

            End If

        Next

        If dtPrograms.Rows.Count = 0 Then
            ' Unbinding before Close drops RowCount to 0, so the FormClosing check lets this close
            ' through.
            gcFiles.DataSource = Nothing
            Me.Close()
        Else
            gcFiles.DataSource = dtPrograms
            ' Rows may have vanished since the tick saved iIndex; then the grid keeps its default
            ' focus.
            If iIndex <= gvFiles.RowCount - 1 Then
                gvFiles.FocusedRowHandle = iIndex
                gvFiles.SelectRow(iIndex)
            End If
        End If


    End Sub


    Sub BuildProgramTable()

        If Not IsNothing(dtPrograms) Then
            dtPrograms.Dispose()
        End If

        dtPrograms = New DataTable
        dtPrograms.Columns.Add("Program")
        dtPrograms.Columns.Add("Description")

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        iIndex = gvFiles.FocusedRowHandle
        FillPrograms()
    End Sub

    Private Sub frmRunningPrograms_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If gvFiles.RowCount > 0 Then
            XtraMessageBox.Show(Me, "Please close all programs to continue.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
        End If

    End Sub

    Private Sub frmRunningPrograms_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        FillPrograms()
        Timer1.Start()
    End Sub

    Private Sub btShutDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btShutDown.Click
        Dim aProcess() As Process
        ' Ends every instance with that name, not only the one shown.
        aProcess = Process.GetProcessesByName(CStr(gvFiles.GetRowCellValue(gvFiles.FocusedRowHandle, "Program")))
        For Each CurrentProcess As Process In aProcess
            CurrentProcess.Kill()
        Next
        ' Kill does not wait for the process to exit, so a program may stay listed until a later
        ' tick.
        FillPrograms()

    End Sub
End Class
