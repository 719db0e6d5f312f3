' Lets the user pick ES or Progression in a modal dialog. LoadVersions sets the starting state,
' waits on ShowDialog, then reads sVersion, which the OK and Cancel handlers set. OK also saves
' the don't-ask choice to the registry and to sVersionDontAsk.
Imports Microsoft.Win32

Public Class frmMacolaVersion

    Private sVersion As String

    ''' <summary>
    ''' viVer goes in as the preselection and comes back as 1 for Progression or 0 for ES; any other
    ''' result leaves it unchanged.
    ''' </summary>
    Public Function LoadVersions(ByRef viVer As Integer)


        If viVer = 1 Then
            rgVersion.SelectedIndex = 1
        ElseIf viVer = 0 Then
            rgVersion.SelectedIndex = 0

        End If

        If sVersionDontAsk = "True" Then
            chkDontAsk.Checked = True

        ElseIf sVersionDontAsk = "False" Then
        End If

        ShowDialog()

        If sVersion = "Progression" Then
            viVer = 1
        ElseIf sVersion = "ES" Then
            viVer = 0
        Else

        End If

        ' Cancel makes this "Can".
        Return sVersion

    End Function

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        If rgVersion.SelectedIndex < 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Please Select a Version.", "Select Version", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' This uses the item's Value, not its caption.
        sVersion = rgVersion.Properties.Items(rgVersion.SelectedIndex).Value.ToString
        If sVersion = "ES" Then
            iVerNum = 0
        ElseIf sVersion = "Progression" Then
            iVerNum = 1
        End If

        Dim oReg As RegistryKey
        oReg = Registry.LocalMachine.CreateSubKey("SOFTWARE\FenbeNex")
        ' Boolean.ToString writes "True" or "False", the strings that LoadVersions compares.
        oReg.SetValue("DontAskForVersion", chkDontAsk.Checked.ToString)
        oReg.Close()

        sVersionDontAsk = chkDontAsk.Checked.ToString


        Me.Close()
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        sVersion = "Can"
        Me.Close()
    End Sub
End Class
