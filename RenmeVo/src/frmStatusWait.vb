''' <summary>
''' Form class whose Resize handler has an empty body, so resizing runs no code of its own.
''' </summary>
Public Class frmStatusWait


    Private Sub frmStatusWait_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub


End Class
