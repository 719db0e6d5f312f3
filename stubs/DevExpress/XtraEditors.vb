' Stand-in for the DevExpress WinForms suite (DevExpress.XtraEditors: the form, message box and
' editor controls), built on the matching WinForms controls.
Namespace DevExpress.XtraEditors

    ''' <summary>A skinnable form; here a plain Form that shows its Appearance colours, with look-and-feel settings kept only.</summary>
    Public Class XtraForm
        Inherits Form

        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel()
        Public ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject()

        Protected Overrides Sub OnCreateControl()
            Appearance.ApplyTo(Me)
            MyBase.OnCreateControl()
        End Sub
    End Class

    ''' <summary>Message box that asks the user and returns the chosen DialogResult.</summary>
    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The real XtraMessageBox draws its own skinned dialog, while this stub shows the standard
        ''' Windows message box, so the dialog will not follow the application's DevExpress skin.
        ''' </summary>
        Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function

        Public Shared Function Show(ByVal owner As IWin32Window, ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
            If owner Is Nothing Then Return MessageBox.Show(text, caption, buttons, icon)
            Return MessageBox.Show(owner, text, caption, buttons, icon)
        End Function
    End Class

    Public Class SimpleButton
        Inherits Button

        Public Sub New()
            UseVisualStyleBackColor = True
        End Sub
    End Class

    ''' <summary>A label that sizes itself to its text, with an Appearance for its colours.</summary>
    Public Class LabelControl
        Inherits Label

        Public Sub New()
            AutoSize = True
            BackColor = Color.Transparent
        End Sub

        Public ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject()

        Protected Overrides Sub OnCreateControl()
            Appearance.ApplyTo(Me)
            MyBase.OnCreateControl()
        End Sub
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements System.ComponentModel.ISupportInitialize

        Private m_borderStyle As DevExpress.XtraEditors.Controls.BorderStyles

        Public Sub New()
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End Sub

        Public Shadows Property BorderStyle As DevExpress.XtraEditors.Controls.BorderStyles
            Get
                Return m_borderStyle
            End Get
            Set(ByVal value As DevExpress.XtraEditors.Controls.BorderStyles)
                m_borderStyle = value
                MyBase.BorderStyle = DevExpress.XtraEditors.Repository.RepositoryItem.ToWinFormsBorder(value)
            End Set
        End Property

        ''' <summary>The designer brackets the panel's settings with BeginInit and EndInit; nothing waits for them.</summary>
        Private Sub Initialize() Implements System.ComponentModel.ISupportInitialize.BeginInit, System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A captioned group; the caption is the control's Text.</summary>
    Public Class GroupControl
        Inherits GroupBox
        Implements System.ComponentModel.ISupportInitialize

        ''' <summary>The designer brackets the group's settings with BeginInit and EndInit; nothing waits for them.</summary>
        Private Sub Initialize() Implements System.ComponentModel.ISupportInitialize.BeginInit, System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A check box whose caption is Properties.Caption.</summary>
    Public Class CheckEdit
        Inherits CheckBox

        Public Sub New()
            AddHandler Properties.PropertiesChanged, Sub(s, e) Text = Properties.Caption
        End Sub

        Public ReadOnly Property Properties As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
    End Class

    ''' <summary>A set of radio buttons built from Properties.Items, stacked from the top.</summary>
    Public Class RadioGroup
        Inherits Panel

        Private ReadOnly m_buttons As New List(Of RadioButton)
        Private m_selectedIndex As Integer = -1

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            AddHandler Properties.PropertiesChanged, AddressOf OnPropertiesChanged
        End Sub

        Public ReadOnly Property Properties As New DevExpress.XtraEditors.Repository.RepositoryItemRadioGroup()

        Public Property SelectedIndex As Integer
            Get
                Return m_selectedIndex
            End Get
            Set(ByVal value As Integer)
                If value < -1 OrElse value >= Properties.Items.Count Then value = -1
                m_selectedIndex = value
                SyncChecks()
            End Set
        End Property

        Private Sub OnPropertiesChanged(ByVal sender As Object, ByVal e As EventArgs)
            MyBase.BorderStyle = DevExpress.XtraEditors.Repository.RepositoryItem.ToWinFormsBorder(Properties.BorderStyle)
            Properties.Appearance.ApplyTo(Me)
            SuspendLayout()
            For Each rb As RadioButton In m_buttons
                Controls.Remove(rb)
                rb.Dispose()
            Next
            m_buttons.Clear()
            For i As Integer = 0 To Properties.Items.Count - 1
                Dim rb As New RadioButton()
                rb.AutoCheck = False
                rb.BackColor = Color.Transparent
                rb.Text = Properties.Items(i).Description
                rb.Tag = i
                AddHandler rb.Click, Sub(s, args) SelectedIndex = CInt(CType(s, RadioButton).Tag)
                m_buttons.Add(rb)
                Controls.Add(rb)
            Next
            ResumeLayout(False)
            LayoutButtons()
            If m_selectedIndex >= Properties.Items.Count Then m_selectedIndex = -1
            SyncChecks()
        End Sub

        Private Sub SyncChecks()
            For i As Integer = 0 To m_buttons.Count - 1
                m_buttons(i).Checked = (i = m_selectedIndex)
            Next
        End Sub

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            LayoutButtons()
        End Sub

        Private Sub LayoutButtons()
            If m_buttons.Count = 0 Then Return
            Dim area As Rectangle = ClientRectangle
            Dim rowHeight As Integer = Math.Max(area.Height \ m_buttons.Count, 1)
            For i As Integer = 0 To m_buttons.Count - 1
                m_buttons(i).SetBounds(area.Left + 6, area.Top + i * rowHeight, Math.Max(area.Width - 8, 1), rowHeight)
            Next
        End Sub
    End Class

    ''' <summary>Shows the Image held in EditValue, centred.</summary>
    Public Class PictureEdit
        Inherits PictureBox

        Private m_editValue As Object

        Public Sub New()
            SizeMode = PictureBoxSizeMode.CenterImage
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            AddHandler Properties.PropertiesChanged, AddressOf OnPropertiesChanged
        End Sub

        Public ReadOnly Property Properties As New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()

        Public Property EditValue As Object
            Get
                Return m_editValue
            End Get
            Set(ByVal value As Object)
                m_editValue = value
                Image = TryCast(value, Image)
            End Set
        End Property

        Private Sub OnPropertiesChanged(ByVal sender As Object, ByVal e As EventArgs)
            MyBase.BorderStyle = DevExpress.XtraEditors.Repository.RepositoryItem.ToWinFormsBorder(Properties.BorderStyle)
            Properties.Appearance.ApplyTo(Me)
        End Sub
    End Class

    ''' <summary>A progress bar whose range and style come from Properties (applied at EndInit and with each EditValue), showing EditValue.</summary>
    Public Class ProgressBarControl
        Inherits ProgressBar

        Private m_position As Integer

        Public Sub New()
            AddHandler Properties.PropertiesChanged, Sub(s, e) ShowPosition()
        End Sub

        Public ReadOnly Property Properties As New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()

        Public Property EditValue As Object
            Get
                Return m_position
            End Get
            Set(ByVal value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then
                    m_position = Properties.Minimum
                Else
                    m_position = CInt(value)
                End If
                ShowPosition()
            End Set
        End Property

        Private Sub ShowPosition()
            MyBase.Minimum = Math.Min(Properties.Minimum, Properties.Maximum)
            MyBase.Maximum = Properties.Maximum
            MyBase.Step = Properties.Step
            MyBase.Style = If(Properties.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Solid, ProgressBarStyle.Continuous, ProgressBarStyle.Blocks)
            m_position = Math.Max(MyBase.Minimum, Math.Min(MyBase.Maximum, m_position))
            MyBase.Value = m_position
        End Sub
    End Class

    ''' <summary>
    ''' An editable drop-down list (Properties.Items) with the extra buttons of Properties.Buttons
    ''' drawn at its right; clicking one raises ButtonClick. The Combo button is the list's own arrow.
    ''' </summary>
    Public Class ComboBoxEdit
        Inherits UserControl

        Private ReadOnly m_combo As New ComboBox()
        Private ReadOnly m_buttonPanel As New FlowLayoutPanel()

        Public Event ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)

        Public Sub New()
            m_combo.DropDownStyle = ComboBoxStyle.DropDown
            m_combo.Dock = DockStyle.Fill
            m_buttonPanel.Dock = DockStyle.Right
            m_buttonPanel.AutoSize = True
            m_buttonPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink
            m_buttonPanel.WrapContents = False
            m_buttonPanel.Margin = Padding.Empty
            m_buttonPanel.Padding = Padding.Empty
            Controls.Add(m_combo)
            Controls.Add(m_buttonPanel)
            AddHandler m_combo.TextChanged, Sub(s, e) OnTextChanged(EventArgs.Empty)
            AddHandler Properties.PropertiesChanged, Sub(s, e) SyncButtons()
            AddHandler Properties.Items.Changed, Sub(s, e) SyncItems()
        End Sub

        Public ReadOnly Property Properties As New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()

        Public Overrides Property Text As String
            Get
                Return m_combo.Text
            End Get
            Set(ByVal value As String)
                m_combo.Text = value
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return m_combo.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                m_combo.SelectedIndex = value
            End Set
        End Property

        Private Sub SyncItems()
            m_combo.BeginUpdate()
            m_combo.Items.Clear()
            For Each it As Object In Properties.Items
                m_combo.Items.Add(it)
            Next
            m_combo.EndUpdate()
            If Properties.Items.Count = 0 Then m_combo.Text = String.Empty
        End Sub

        ''' <summary>The buttons drawn at the right: all of Properties.Buttons but the Combo arrow.</summary>
        Private Function ExtraButtons() As List(Of DevExpress.XtraEditors.Controls.EditorButton)
            Dim list As New List(Of DevExpress.XtraEditors.Controls.EditorButton)
            For Each eb As DevExpress.XtraEditors.Controls.EditorButton In Properties.Buttons
                If eb.Kind <> DevExpress.XtraEditors.Controls.ButtonPredefines.Combo Then list.Add(eb)
            Next
            Return list
        End Function

        ''' <summary>Keeps one WinForms button per extra button, in order, showing its image, caption or "...".</summary>
        Private Sub SyncButtons()
            Dim extra As List(Of DevExpress.XtraEditors.Controls.EditorButton) = ExtraButtons()
            While m_buttonPanel.Controls.Count > extra.Count
                Dim surplus As Control = m_buttonPanel.Controls(m_buttonPanel.Controls.Count - 1)
                m_buttonPanel.Controls.Remove(surplus)
                surplus.Dispose()
            End While
            While m_buttonPanel.Controls.Count < extra.Count
                Dim nb As New Button()
                nb.Margin = Padding.Empty
                nb.UseVisualStyleBackColor = True
                AddHandler nb.Click, AddressOf OnEditorButtonClick
                m_buttonPanel.Controls.Add(nb)
            End While
            Dim h As Integer = Math.Max(m_combo.Height, 20)
            For i As Integer = 0 To extra.Count - 1
                Dim eb As DevExpress.XtraEditors.Controls.EditorButton = extra(i)
                Dim b As Button = CType(m_buttonPanel.Controls(i), Button)
                b.Enabled = eb.Enabled
                b.Image = Nothing
                b.Text = String.Empty
                If eb.Image IsNot Nothing Then
                    b.Image = FitImage(eb.Image, h - 6)
                    b.Size = New Size(h, h)
                ElseIf eb.Caption.Length > 0 Then
                    b.Text = eb.Caption
                    b.Size = New Size(TextRenderer.MeasureText(eb.Caption, b.Font).Width + 10, h)
                Else
                    b.Text = "..."
                    b.Size = New Size(h, h)
                End If
            Next
        End Sub

        Private Shared Function FitImage(ByVal img As Image, ByVal side As Integer) As Image
            If side <= 0 OrElse (img.Width <= side AndAlso img.Height <= side) Then Return img
            Dim scale As Double = Math.Min(side / img.Width, side / img.Height)
            Dim bmp As New Bitmap(Math.Max(1, CInt(img.Width * scale)), Math.Max(1, CInt(img.Height * scale)))
            Using g As Graphics = Graphics.FromImage(bmp)
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.DrawImage(img, 0, 0, bmp.Width, bmp.Height)
            End Using
            Return bmp
        End Function

        Private Sub OnEditorButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim i As Integer = m_buttonPanel.Controls.IndexOf(CType(sender, Control))
            Dim extra As List(Of DevExpress.XtraEditors.Controls.EditorButton) = ExtraButtons()
            If i >= 0 AndAlso i < extra.Count Then
                RaiseEvent ButtonClick(Me, New DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(extra(i)))
            End If
        End Sub
    End Class

End Namespace
