Imports System.Windows.Forms

Public Class frmVersions
    Dim sVersion As String
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' Blocks until the dialog closes; returns Nothing if it is closed other than by OK or a
    ''' double-click.
    ''' </summary>
    Public Function LoadVersions(ByVal vSelect As String) As String
        Dim item As New ListViewItem("ES")
        lvVersions.Items.Add(item)
        item = New ListViewItem("Progression")
        lvVersions.Items.Add(item)
        lvVersions.MultiSelect = False
        Try
            ' Any value other than "ES", including Nothing, selects Progression; indices 0 and 1
            ' follow the Add order above.
            If vSelect = "ES" Then
                lvVersions.Items.Item(0).Selected = True
            Else 'assume progression.
                lvVersions.Items.Item(1).Selected = True
            End If
        Catch ex As Exception
        End Try
        Me.ShowDialog()
        Return sVersion


    End Function

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        ' The returned value is the row text, "ES" or "Progression": the row last clicked, else the
        ' row that LoadVersions selected (selecting in code focuses no row).
        sVersion = If(lvVersions.FocusedItem, lvVersions.SelectedItems(0)).Text
        Me.Close()
    End Sub

    Private Sub lvVersions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvVersions.DoubleClick
        sVersion = lvVersions.FocusedItem.Text
        Me.Close()
    End Sub

    Private Sub frmVersions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
