<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMacolaVersion
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rgVersion = New DevExpress.XtraEditors.RadioGroup
        Me.btOK = New DevExpress.XtraEditors.SimpleButton
        Me.btCancel = New DevExpress.XtraEditors.SimpleButton
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.chkDontAsk = New DevExpress.XtraEditors.CheckEdit
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel
        CType(Me.rgVersion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.chkDontAsk.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rgVersion
        '
        Me.rgVersion.Dock = System.Windows.Forms.DockStyle.Top
        Me.rgVersion.Location = New System.Drawing.Point(2, 22)
        Me.rgVersion.Name = "rgVersion"
        Me.rgVersion.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.rgVersion.Properties.Appearance.Options.UseBackColor = True
        Me.rgVersion.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.rgVersion.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("ES", "Macola ES"), New DevExpress.XtraEditors.Controls.RadioGroupItem("Progression", "Progression")})
        Me.rgVersion.Size = New System.Drawing.Size(200, 63)
        Me.rgVersion.TabIndex = 0
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(28, 144)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(90, 26)
        Me.btOK.TabIndex = 12
        Me.btOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(124, 144)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(90, 26)
        Me.btCancel.TabIndex = 11
        Me.btCancel.Text = "Cancel"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.rgVersion)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(10, 10)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(204, 94)
        Me.GroupControl1.TabIndex = 13
        Me.GroupControl1.Text = "Versions"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupControl1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(10)
        Me.Panel1.Size = New System.Drawing.Size(224, 114)
        Me.Panel1.TabIndex = 14
        '
        'chkDontAsk
        '
        Me.chkDontAsk.Location = New System.Drawing.Point(8, 110)
        Me.chkDontAsk.Name = "chkDontAsk"
        Me.chkDontAsk.Properties.Caption = "Don't Ask Me Again"
        Me.chkDontAsk.Size = New System.Drawing.Size(137, 19)
        Me.chkDontAsk.TabIndex = 15
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.DarkGray
        Me.Panel2.Location = New System.Drawing.Point(8, 134)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(204, 1)
        Me.Panel2.TabIndex = 16
        '
        'DefaultLookAndFeel1
        '
        Me.DefaultLookAndFeel1.LookAndFeel.SkinName = "Office 2010 Blue"
        '
        'frmMacolaVersion
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(224, 180)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.chkDontAsk)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.btCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.LookAndFeel.SkinName = "FenbeNexBlue"
        Me.Name = "frmMacolaVersion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Version for Install"
        CType(Me.rgVersion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.chkDontAsk.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rgVersion As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents btOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkDontAsk As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents DefaultLookAndFeel1 As DevExpress.LookAndFeel.DefaultLookAndFeel
End Class
