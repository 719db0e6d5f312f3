' Stand-in for the DevExpress WinForms suite (DevExpress.XtraEditors.Repository: the editor
' settings objects behind each editor's Properties and behind grid columns' ColumnEdit).
Namespace DevExpress.XtraEditors.Repository

    ''' <summary>
    ''' Settings shared by all editors. An editor control listens to PropertiesChanged and applies
    ''' what it can show; a grid column uses the item to choose how its cells are drawn.
    ''' </summary>
    Public Class RepositoryItem
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Private m_borderStyle As DevExpress.XtraEditors.Controls.BorderStyles = DevExpress.XtraEditors.Controls.BorderStyles.Default
        Private m_readOnly As Boolean
        Private ReadOnly m_appearance As New DevExpress.Utils.AppearanceObject()

        Friend Event PropertiesChanged As EventHandler

        Public Sub New()
            AddHandler m_appearance.Changed, AddressOf OnAppearanceChanged
        End Sub

        Public Property Name As String = String.Empty
        Public Property AllowFocused As Boolean = True

        Public Property [ReadOnly] As Boolean
            Get
                Return m_readOnly
            End Get
            Set(ByVal value As Boolean)
                m_readOnly = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property BorderStyle As DevExpress.XtraEditors.Controls.BorderStyles
            Get
                Return m_borderStyle
            End Get
            Set(ByVal value As DevExpress.XtraEditors.Controls.BorderStyles)
                m_borderStyle = value
                OnPropertiesChanged()
            End Set
        End Property

        Public ReadOnly Property Appearance As DevExpress.Utils.AppearanceObject
            Get
                Return m_appearance
            End Get
        End Property

        Private Sub OnAppearanceChanged(ByVal sender As Object, ByVal e As EventArgs)
            OnPropertiesChanged()
        End Sub

        Protected Sub OnPropertiesChanged()
            RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            OnPropertiesChanged()
        End Sub

        ''' <summary>Maps the DevExpress border style onto a WinForms one.</summary>
        Friend Shared Function ToWinFormsBorder(ByVal style As DevExpress.XtraEditors.Controls.BorderStyles) As System.Windows.Forms.BorderStyle
            Select Case style
                Case DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
                    Return System.Windows.Forms.BorderStyle.None
                Case DevExpress.XtraEditors.Controls.BorderStyles.Style3D
                    Return System.Windows.Forms.BorderStyle.Fixed3D
                Case Else
                    Return System.Windows.Forms.BorderStyle.FixedSingle
            End Select
        End Function
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        Public Property PictureStoreMode As DevExpress.XtraEditors.Controls.PictureStoreMode = DevExpress.XtraEditors.Controls.PictureStoreMode.Default
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Private m_maximum As Integer = 100
        Private m_minimum As Integer
        Private m_step As Integer = 10
        Private m_showTitle As Boolean

        Public Property Maximum As Integer
            Get
                Return m_maximum
            End Get
            Set(ByVal value As Integer)
                m_maximum = value
                If m_minimum > value Then m_minimum = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property Minimum As Integer
            Get
                Return m_minimum
            End Get
            Set(ByVal value As Integer)
                m_minimum = value
                If m_maximum < value Then m_maximum = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property [Step] As Integer
            Get
                Return m_step
            End Get
            Set(ByVal value As Integer)
                m_step = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>Shows the percentage as text over the bar.</summary>
        Public Property ShowTitle As Boolean
            Get
                Return m_showTitle
            End Get
            Set(ByVal value As Boolean)
                m_showTitle = value
                OnPropertiesChanged()
            End Set
        End Property

        Private m_viewStyle As DevExpress.XtraEditors.Controls.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Broken

        ''' <summary>Solid draws a continuous bar, Broken a bar of blocks.</summary>
        Public Property ProgressViewStyle As DevExpress.XtraEditors.Controls.ProgressViewStyle
            Get
                Return m_viewStyle
            End Get
            Set(ByVal value As DevExpress.XtraEditors.Controls.ProgressViewStyle)
                m_viewStyle = value
                OnPropertiesChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private m_caption As String = String.Empty

        Public Property Caption As String
            Get
                Return m_caption
            End Get
            Set(ByVal value As String)
                m_caption = If(value, String.Empty)
                OnPropertiesChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemRadioGroup
        Inherits RepositoryItem

        Private ReadOnly m_items As New DevExpress.XtraEditors.Controls.RadioGroupItemCollection()

        Public Sub New()
            AddHandler m_items.CollectionChanged, Sub(s, e) OnPropertiesChanged()
        End Sub

        Public ReadOnly Property Items As DevExpress.XtraEditors.Controls.RadioGroupItemCollection
            Get
                Return m_items
            End Get
        End Property
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItem

        Private ReadOnly m_buttons As New DevExpress.XtraEditors.Controls.EditorButtonCollection()

        Public Sub New()
            AddHandler m_buttons.CollectionChanged, Sub(s, e) OnPropertiesChanged()
        End Sub

        Public ReadOnly Property Buttons As DevExpress.XtraEditors.Controls.EditorButtonCollection
            Get
                Return m_buttons
            End Get
        End Property
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Private ReadOnly m_items As New DevExpress.XtraEditors.Controls.ComboBoxItemCollection()

        Public ReadOnly Property Items As DevExpress.XtraEditors.Controls.ComboBoxItemCollection
            Get
                Return m_items
            End Get
        End Property
    End Class

    ''' <summary>The repository items a GridControl holds for its columns.</summary>
    Public Class RepositoryItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of RepositoryItem)

        Public Sub AddRange(ByVal items As RepositoryItem())
            For Each it As RepositoryItem In items
                Add(it)
            Next
        End Sub
    End Class

End Namespace
