Partial Class frmVersions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents lvVersions As System.Windows.Forms.ListView

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVersions))
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.btOK = New System.Windows.Forms.Button
        Me.lvVersions = New System.Windows.Forms.ListView
        Me.SuspendLayout()
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Version"
        Me.ColumnHeader1.Width = 240
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(160, 176)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(75, 23)
        Me.btOK.TabIndex = 3
        Me.btOK.Text = "OK"
        '
        'lvVersions
        '
        Me.lvVersions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvVersions.FullRowSelect = True
        Me.lvVersions.GridLines = True
        Me.lvVersions.Location = New System.Drawing.Point(0, 0)
        Me.lvVersions.Name = "lvVersions"
        Me.lvVersions.Size = New System.Drawing.Size(244, 168)
        Me.lvVersions.TabIndex = 2
        Me.lvVersions.UseCompatibleStateImageBehavior = False
        Me.lvVersions.View = System.Windows.Forms.View.Details
        '
        'frmVersions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(244, 203)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.lvVersions)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVersions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Version for Install"
        Me.ResumeLayout(False)

    End Sub

End Class
