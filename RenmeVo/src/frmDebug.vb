' Loads debug flag settings into a tree list, lets the user edit them, and writes them back.
' LoadFlags runs on form load. It reads the flag table through DebugFlags, builds the file and
' reads again if nothing was found, then binds the table to the tree. Any change in the tree's
' state shows the save button. Saving hands the bound table back to the same DebugFlags instance
' and then closes the form. The code treats a return of 0 from each DebugFlags call as success,
' with any detail text in its string argument.
Imports Fenbenex.AllSystem
Public Class frmDebug
    ''' <summary>
    ''' Created in LoadFlags and reused by SaveFlags, so saving depends on loading having got past
    ''' the constructor.
    ''' </summary>
    Private m_oDebugFlags As DebugFlags = Nothing
    Private m_dtReturnData As DataTable = Nothing

    Private Sub LoadFlags()
        Dim lngReturn As Integer = 0
        Dim strReturn As String = String.Empty
        Dim blnFound As Boolean = False

        Try
            m_oDebugFlags = New DebugFlags()

            ' The found flag, the table and the message come back through the arguments; the
            ' return value only says whether the read itself worked.
            lngReturn = m_oDebugFlags.ReturnFileDataTable(blnFound, m_dtReturnData, strReturn)

            If lngReturn = 0 Then
                If Not blnFound Then
                    ' The read worked but nothing was found, so the file is built and read again.
                    ' For example, read returns 0 with blnFound False, build returns 0, and the
                    ' second read can then set blnFound.
                    lngReturn = m_oDebugFlags.BuildDebugOptionFile(strReturn)

                    If lngReturn = 0 Then
                        lngReturn = m_oDebugFlags.ReturnFileDataTable(blnFound, m_dtReturnData, strReturn)
                    Else
                        Throw New Exception("Unable to create debug flags INI file." + ControlChars.NewLine + strReturn)
                    End If
                End If
            End If

            ' Catches both a failed first read and a failed reread.
            If lngReturn <> 0 Then
                Throw New Exception("Unable to read debug flags INI file." + ControlChars.NewLine + strReturn)
            End If

            ' Reached when the read succeeds but the flag is still not found, including after a
            ' build.
            If Not blnFound Then
                Throw New Exception("Unable to find the debug flags INI file." + ControlChars.NewLine + strReturn)
            End If

            ' Parent holds the RecordID of each row's parent node, which gives the tree its
            ' hierarchy.
            TreeList1.ParentFieldName = "Parent"
            TreeList1.KeyFieldName = "RecordID"
            TreeList1.DataSource = m_dtReturnData
            TreeList1.ExpandAll()
        Catch ex As Exception
            ' Errors are shown here rather than rethrown, so the form stays open with the tree
            ' unbound.
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, System.Reflection.MethodBase.GetCurrentMethod().Name + " - " + ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub SaveFlags()
        Dim lngReturn As Integer = 0
        Dim strReturn As String = String.Empty

        Try
            ' A nonzero result is shown as a warning with its code, not as an error.
            lngReturn = m_oDebugFlags.SaveSettings(TreeList1.DataSource, strReturn)

            If lngReturn = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Success" + ControlChars.NewLine + strReturn, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Result (" & lngReturn & ")" + ControlChars.NewLine + strReturn, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub frmDebug_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' LoadFlags catches its own exceptions, so this FileNotFoundException handler only
            ' sees one that escapes it, such as a referenced assembly failing to load.
            Me.LoadFlags()
        Catch ex As System.IO.FileNotFoundException
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "This option is not yet available. Please update first and then retry." & ControlChars.NewLine & ControlChars.NewLine & "Show technical details?", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Missing from Global Assembly Cache (GAC): " & ControlChars.NewLine & ex.Message, "Technical Details", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub TreeList1_StateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeList1.StateChanged
        Try
            ' Fires on any state change of the tree, not only on edits.
            btnSave.Visible = True
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            Me.SaveFlags()
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs whether or not saving succeeded, so the form closes once the result message is
            ' dismissed.
            btnClose_Click(sender, e)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
