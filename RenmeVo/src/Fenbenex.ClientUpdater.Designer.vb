Partial Class frmClientUpdater
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lvFiles As System.Windows.Forms.ListView
    Friend WithEvents Pan_Bot As System.Windows.Forms.Panel
    Friend WithEvents pbUpdate As System.Windows.Forms.ProgressBar
    Friend WithEvents btGetFiles As System.Windows.Forms.Button
    Friend WithEvents btClose As System.Windows.Forms.Button
    Friend WithEvents chkValidateGac As System.Windows.Forms.CheckBox
    Friend WithEvents chkDontPrompt As System.Windows.Forms.CheckBox
    Friend WithEvents LblUpdate As System.Windows.Forms.Label
    Friend WithEvents LblCount As System.Windows.Forms.Label
    Friend WithEvents LblStatus As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents lblUpdater As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmClientUpdater))
        Me.lblUpdater = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.lvFiles = New System.Windows.Forms.ListView
        Me.Pan_Bot = New System.Windows.Forms.Panel
        Me.pbUpdate = New System.Windows.Forms.ProgressBar
        Me.btGetFiles = New System.Windows.Forms.Button
        Me.btClose = New System.Windows.Forms.Button
        Me.chkValidateGac = New System.Windows.Forms.CheckBox
        Me.chkDontPrompt = New System.Windows.Forms.CheckBox
        Me.LblUpdate = New System.Windows.Forms.Label
        Me.LblCount = New System.Windows.Forms.Label
        Me.LblStatus = New System.Windows.Forms.Label
        Me.Pan_Bot.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblUpdater
        '
        Me.lblUpdater.Location = New System.Drawing.Point(20, 9)
        Me.lblUpdater.Name = "lblUpdater"
        Me.lblUpdater.Size = New System.Drawing.Size(312, 32)
        Me.lblUpdater.TabIndex = 0
        Me.lblUpdater.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(280, 16)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(40, 20)
        Me.TextBox1.TabIndex = 1
        Me.TextBox1.Text = "TextBox1"
        Me.TextBox1.Visible = False
        '
        'lvFiles
        '
        Me.lvFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.GridLines = True
        Me.lvFiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvFiles.Location = New System.Drawing.Point(0, 0)
        Me.lvFiles.MultiSelect = False
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.ShowGroups = False
        Me.lvFiles.Size = New System.Drawing.Size(840, 429)
        Me.lvFiles.TabIndex = 13
        Me.lvFiles.TabStop = False
        Me.lvFiles.UseCompatibleStateImageBehavior = False
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'Pan_Bot
        '
        Me.Pan_Bot.Controls.Add(Me.LblStatus)
        Me.Pan_Bot.Controls.Add(Me.LblUpdate)
        Me.Pan_Bot.Controls.Add(Me.LblCount)
        Me.Pan_Bot.Controls.Add(Me.chkDontPrompt)
        Me.Pan_Bot.Controls.Add(Me.chkValidateGac)
        Me.Pan_Bot.Controls.Add(Me.btGetFiles)
        Me.Pan_Bot.Controls.Add(Me.btClose)
        Me.Pan_Bot.Controls.Add(Me.pbUpdate)
        Me.Pan_Bot.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Pan_Bot.Location = New System.Drawing.Point(0, 360)
        Me.Pan_Bot.Name = "Pan_Bot"
        Me.Pan_Bot.Size = New System.Drawing.Size(840, 69)
        Me.Pan_Bot.TabIndex = 26
        '
        'pbUpdate
        '
        Me.pbUpdate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbUpdate.Location = New System.Drawing.Point(16, 34)
        Me.pbUpdate.Name = "pbUpdate"
        Me.pbUpdate.Size = New System.Drawing.Size(653, 24)
        Me.pbUpdate.TabIndex = 21
        Me.pbUpdate.Visible = False
        '
        'btGetFiles
        '
        Me.btGetFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btGetFiles.BackColor = System.Drawing.SystemColors.Control
        Me.btGetFiles.Enabled = False
        Me.btGetFiles.Image = CType(resources.GetObject("btGetFiles.Image"), System.Drawing.Image)
        Me.btGetFiles.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btGetFiles.Location = New System.Drawing.Point(692, 34)
        Me.btGetFiles.Name = "btGetFiles"
        Me.btGetFiles.Size = New System.Drawing.Size(64, 23)
        Me.btGetFiles.TabIndex = 3
        Me.btGetFiles.TabStop = False
        Me.btGetFiles.Text = "&Update"
        Me.btGetFiles.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btGetFiles.UseVisualStyleBackColor = False
        '
        'btClose
        '
        Me.btClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btClose.Image = CType(resources.GetObject("btClose.Image"), System.Drawing.Image)
        Me.btClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btClose.Location = New System.Drawing.Point(764, 34)
        Me.btClose.Name = "btClose"
        Me.btClose.Size = New System.Drawing.Size(64, 23)
        Me.btClose.TabIndex = 4
        Me.btClose.TabStop = False
        Me.btClose.Text = "E&xit"
        '
        'chkValidateGac
        '
        Me.chkValidateGac.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkValidateGac.Location = New System.Drawing.Point(705, 9)
        Me.chkValidateGac.Name = "chkValidateGac"
        Me.chkValidateGac.Size = New System.Drawing.Size(132, 17)
        Me.chkValidateGac.TabIndex = 2
        Me.chkValidateGac.Text = "Validate Gac Install"
        '
        'chkDontPrompt
        '
        Me.chkDontPrompt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDontPrompt.Location = New System.Drawing.Point(458, 7)
        Me.chkDontPrompt.Name = "chkDontPrompt"
        Me.chkDontPrompt.Size = New System.Drawing.Size(241, 21)
        Me.chkDontPrompt.TabIndex = 1
        Me.chkDontPrompt.Text = "Do Not Prompt to create Desktop Shortcuts"
        '
        'LblUpdate
        '
        Me.LblUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUpdate.Location = New System.Drawing.Point(348, 33)
        Me.LblUpdate.Name = "LblUpdate"
        Me.LblUpdate.Size = New System.Drawing.Size(306, 24)
        Me.LblUpdate.TabIndex = 29
        Me.LblUpdate.Text = "Do you want to update this workstation ?"
        '
        'LblCount
        '
        Me.LblCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCount.Location = New System.Drawing.Point(12, 33)
        Me.LblCount.Name = "LblCount"
        Me.LblCount.Size = New System.Drawing.Size(330, 24)
        Me.LblCount.TabIndex = 30
        '
        'LblStatus
        '
        Me.LblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblStatus.Location = New System.Drawing.Point(19, 2)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(433, 24)
        Me.LblStatus.TabIndex = 31
        '
        'frmClientUpdater
        '
        Me.AcceptButton = Me.btGetFiles
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btClose
        Me.ClientSize = New System.Drawing.Size(840, 429)
        Me.ControlBox = False
        Me.Controls.Add(Me.lvFiles)
        Me.Controls.Add(Me.Pan_Bot)
        Me.Controls.Add(Me.lblUpdater)
        Me.Controls.Add(Me.TextBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmClientUpdater"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FenbeNex Client Updater"
        Me.Pan_Bot.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
