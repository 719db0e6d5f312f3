''' <summary>
''' Two-button dialog whose result also carries the "don't ask" checkbox: OK returns Yes when
''' checked, else OK; Cancel returns Abort when checked, else Cancel, so callers can tell whether to
''' stop asking.
''' </summary>
Public Class FrmDeskTop
    Public pStr_Title As String


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        If Me.chkDontAsk.Checked Then
            DialogResult = System.Windows.Forms.DialogResult.Yes
        Else
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
        Me.Close()
    End Sub


    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click

        If Me.chkDontAsk.Checked Then
            DialogResult = System.Windows.Forms.DialogResult.Abort
        Else
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        Me.Close()
    End Sub
End Class
