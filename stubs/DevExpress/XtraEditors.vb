' Stand-in for the DevExpress WinForms suite (DevExpress.XtraEditors: the form, message box and
' editor controls), built on the matching WinForms controls.
Namespace DevExpress.XtraEditors

    ''' <summary>A skinnable form; here a plain Form with look-and-feel settings that are kept only.</summary>
    Public Class XtraForm
        Inherits Form

        Private ReadOnly m_lookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel()
        Private ReadOnly m_appearance As New DevExpress.Utils.AppearanceObject()

        Public Sub New()
            AddHandler m_appearance.Changed, Sub(s, e) m_appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property LookAndFeel As DevExpress.LookAndFeel.UserLookAndFeel
            Get
                Return m_lookAndFeel
            End Get
        End Property

        Public ReadOnly Property Appearance As DevExpress.Utils.AppearanceObject
            Get
                Return m_appearance
            End Get
        End Property
    End Class

    ''' <summary>Message box that asks the user and returns the chosen DialogResult.</summary>
    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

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

    ''' <summary>A label that sizes itself to its text, with an Appearance for its colours and font.</summary>
    Public Class LabelControl
        Inherits Label

        Private ReadOnly m_appearance As New DevExpress.Utils.AppearanceObject()

        Public Sub New()
            AutoSize = True
            BackColor = Color.Transparent
            AddHandler m_appearance.Changed, Sub(s, e) m_appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property Appearance As DevExpress.Utils.AppearanceObject
            Get
                Return m_appearance
            End Get
        End Property
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements System.ComponentModel.ISupportInitialize

        Private m_borderStyle As DevExpress.XtraEditors.Controls.BorderStyles = DevExpress.XtraEditors.Controls.BorderStyles.Default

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

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A captioned group; the caption is the control's Text.</summary>
    Public Class GroupControl
        Inherits GroupBox
        Implements System.ComponentModel.ISupportInitialize

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A check box whose caption is Properties.Caption.</summary>
    Public Class CheckEdit
        Inherits CheckBox

        Private ReadOnly m_properties As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()

        Public Sub New()
            AddHandler m_properties.PropertiesChanged, AddressOf OnPropertiesChanged
        End Sub

        Public ReadOnly Property Properties As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
            Get
                Return m_properties
            End Get
        End Property

        Private Sub OnPropertiesChanged(ByVal sender As Object, ByVal e As EventArgs)
            Text = m_properties.Caption
            AutoCheck = Not m_properties.ReadOnly
            m_properties.Appearance.ApplyTo(Me)
        End Sub
    End Class

    ''' <summary>A set of radio buttons built from Properties.Items, stacked from the top.</summary>
    Public Class RadioGroup
        Inherits Panel

        Private ReadOnly m_properties As New DevExpress.XtraEditors.Repository.RepositoryItemRadioGroup()
        Private ReadOnly m_buttons As New List(Of RadioButton)
        Private m_selectedIndex As Integer = -1
        Private m_updating As Boolean

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            AddHandler m_properties.PropertiesChanged, AddressOf OnPropertiesChanged
        End Sub

        Public ReadOnly Property Properties As DevExpress.XtraEditors.Repository.RepositoryItemRadioGroup
            Get
                Return m_properties
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return m_selectedIndex
            End Get
            Set(ByVal value As Integer)
                If value < -1 OrElse value >= m_properties.Items.Count Then value = -1
                If value = m_selectedIndex Then Return
                m_selectedIndex = value
                SyncChecks()
            End Set
        End Property

        Public Property EditValue As Object
            Get
                If m_selectedIndex < 0 Then Return Nothing
                Return m_properties.Items(m_selectedIndex).Value
            End Get
            Set(ByVal value As Object)
                Dim found As Integer = -1
                For i As Integer = 0 To m_properties.Items.Count - 1
                    If Object.Equals(m_properties.Items(i).Value, value) Then
                        found = i
                        Exit For
                    End If
                Next
                SelectedIndex = found
            End Set
        End Property

        Private Sub OnPropertiesChanged(ByVal sender As Object, ByVal e As EventArgs)
            MyBase.BorderStyle = DevExpress.XtraEditors.Repository.RepositoryItem.ToWinFormsBorder(m_properties.BorderStyle)
            m_properties.Appearance.ApplyTo(Me)
            If m_buttons.Count <> m_properties.Items.Count Then RebuildButtons()
            For i As Integer = 0 To m_buttons.Count - 1
                m_buttons(i).Text = m_properties.Items(i).Description
                m_buttons(i).Enabled = Not m_properties.ReadOnly
            Next
            If m_selectedIndex >= m_properties.Items.Count Then m_selectedIndex = -1
            SyncChecks()
        End Sub

        Private Sub RebuildButtons()
            SuspendLayout()
            For Each rb As RadioButton In m_buttons
                Controls.Remove(rb)
                rb.Dispose()
            Next
            m_buttons.Clear()
            For i As Integer = 0 To m_properties.Items.Count - 1
                Dim rb As New RadioButton()
                rb.AutoCheck = False
                rb.BackColor = Color.Transparent
                rb.Tag = i
                AddHandler rb.Click, AddressOf OnButtonClick
                m_buttons.Add(rb)
                Controls.Add(rb)
            Next
            ResumeLayout(False)
            LayoutButtons()
        End Sub

        Private Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            If m_properties.ReadOnly Then Return
            SelectedIndex = CInt(CType(sender, RadioButton).Tag)
        End Sub

        Private Sub SyncChecks()
            If m_updating Then Return
            m_updating = True
            For i As Integer = 0 To m_buttons.Count - 1
                m_buttons(i).Checked = (i = m_selectedIndex)
            Next
            m_updating = False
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

    ''' <summary>Shows the Image (or image bytes) held in EditValue, centred.</summary>
    Public Class PictureEdit
        Inherits PictureBox

        Private ReadOnly m_properties As New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()
        Private m_editValue As Object

        Public Sub New()
            SizeMode = PictureBoxSizeMode.CenterImage
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            AddHandler m_properties.PropertiesChanged, AddressOf OnPropertiesChanged
        End Sub

        Public ReadOnly Property Properties As DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit
            Get
                Return m_properties
            End Get
        End Property

        Public Property EditValue As Object
            Get
                Return m_editValue
            End Get
            Set(ByVal value As Object)
                m_editValue = value
                Image = ToImage(value)
            End Set
        End Property

        Friend Shared Function ToImage(ByVal value As Object) As Image
            If TypeOf value Is Image Then Return CType(value, Image)
            If TypeOf value Is Byte() Then
                Dim bytes As Byte() = CType(value, Byte())
                If bytes.Length = 0 Then Return Nothing
                Try
                    Return Image.FromStream(New System.IO.MemoryStream(bytes))
                Catch ex As ArgumentException
                    Return Nothing
                End Try
            End If
            Return Nothing
        End Function

        Private Sub OnPropertiesChanged(ByVal sender As Object, ByVal e As EventArgs)
            MyBase.BorderStyle = DevExpress.XtraEditors.Repository.RepositoryItem.ToWinFormsBorder(m_properties.BorderStyle)
            m_properties.Appearance.ApplyTo(Me)
        End Sub
    End Class

    ''' <summary>A progress bar whose range and step come from Properties; Position (or EditValue) is the value.</summary>
    Public Class ProgressBarControl
        Inherits ProgressBar

        Private ReadOnly m_properties As New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
        Private m_position As Integer

        Public Sub New()
            AddHandler m_properties.PropertiesChanged, AddressOf OnPropertiesChanged
        End Sub

        Public ReadOnly Property Properties As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
            Get
                Return m_properties
            End Get
        End Property

        Public Property Position As Integer
            Get
                Return m_position
            End Get
            Set(ByVal value As Integer)
                m_position = Math.Max(m_properties.Minimum, Math.Min(m_properties.Maximum, value))
                MyBase.Value = m_position
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return m_position
            End Get
            Set(ByVal value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then
                    Position = m_properties.Minimum
                Else
                    Position = CInt(value)
                End If
            End Set
        End Property

        Private Sub OnPropertiesChanged(ByVal sender As Object, ByVal e As EventArgs)
            MyBase.Minimum = Math.Min(m_properties.Minimum, m_properties.Maximum)
            MyBase.Maximum = m_properties.Maximum
            MyBase.Step = m_properties.Step
            MyBase.Style = If(m_properties.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Solid, ProgressBarStyle.Continuous, ProgressBarStyle.Blocks)
            Position = m_position
        End Sub
    End Class

    ''' <summary>
    ''' An editable drop-down list (Properties.Items) with the extra buttons of Properties.Buttons
    ''' drawn at its right; clicking one raises ButtonClick. The Combo button is the list's own arrow.
    ''' </summary>
    Public Class ComboBoxEdit
        Inherits UserControl

        Private ReadOnly m_properties As New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Private ReadOnly m_combo As New ComboBox()
        Private ReadOnly m_buttonPanel As New FlowLayoutPanel()
        Private ReadOnly m_buttonMap As New Dictionary(Of Button, DevExpress.XtraEditors.Controls.EditorButton)

        Public Event ButtonClick As DevExpress.XtraEditors.Controls.ButtonPressedEventHandler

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
            AddHandler m_combo.TextChanged, AddressOf OnComboTextChanged
            AddHandler m_properties.PropertiesChanged, Sub(s, e) RebuildButtons()
            AddHandler m_properties.Items.CollectionChanged, Sub(s, e) SyncItems()
        End Sub

        Public ReadOnly Property Properties As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
            Get
                Return m_properties
            End Get
        End Property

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

        Private Sub OnComboTextChanged(ByVal sender As Object, ByVal e As EventArgs)
            OnTextChanged(EventArgs.Empty)
        End Sub

        Private Sub SyncItems()
            Dim text As String = m_combo.Text
            m_combo.BeginUpdate()
            m_combo.Items.Clear()
            For Each it As Object In m_properties.Items
                m_combo.Items.Add(it)
            Next
            m_combo.EndUpdate()
            If m_properties.Items.Count = 0 Then m_combo.Text = String.Empty
        End Sub

        Private Sub RebuildButtons()
            For Each b As Button In m_buttonMap.Keys
                m_buttonPanel.Controls.Remove(b)
                b.Dispose()
            Next
            m_buttonMap.Clear()
            For Each eb As DevExpress.XtraEditors.Controls.EditorButton In m_properties.Buttons
                If eb.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Combo Then Continue For
                Dim b As New Button()
                b.Margin = Padding.Empty
                b.UseVisualStyleBackColor = True
                m_buttonMap(b) = eb
                ApplyButton(b, eb)
                AddHandler eb.Changed, Sub(s, e)
                                           If Not b.IsDisposed AndAlso m_buttonMap.ContainsKey(b) Then ApplyButton(b, eb)
                                       End Sub
                AddHandler b.Click, AddressOf OnEditorButtonClick
                m_buttonPanel.Controls.Add(b)
            Next
        End Sub

        Private Sub ApplyButton(ByVal b As Button, ByVal eb As DevExpress.XtraEditors.Controls.EditorButton)
            Dim h As Integer = Math.Max(m_combo.Height, 20)
            b.Enabled = eb.Enabled
            b.Visible = eb.Visible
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
            Dim eb As DevExpress.XtraEditors.Controls.EditorButton = Nothing
            If m_buttonMap.TryGetValue(CType(sender, Button), eb) Then
                RaiseEvent ButtonClick(Me, New DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(eb))
            End If
        End Sub
    End Class

End Namespace
