' Stand-in for the DevExpress WinForms suite (DevExpress.XtraEditors.Repository: the editor
' settings objects behind each editor's Properties and behind grid columns' ColumnEdit).
Namespace DevExpress.XtraEditors.Repository

    ''' <summary>
    ''' Settings shared by all editors. An editor control applies them when PropertiesChanged is
    ''' raised: at EndInit (the designer sets them between BeginInit and EndInit) and when one of
    ''' the settings' collections changes. A grid column uses the item to choose how its cells are
    ''' drawn. AllowFocused and ReadOnly are kept only: the editors that have them show images.
    ''' </summary>
    Public Class RepositoryItem
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Friend Event PropertiesChanged As EventHandler

        Public Property Name As String = String.Empty
        Public Property AllowFocused As Boolean = True
        Public Property [ReadOnly] As Boolean
        Public Property BorderStyle As DevExpress.XtraEditors.Controls.BorderStyles
        Public ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject()

        Friend Sub OnPropertiesChanged()
            RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            OnPropertiesChanged()
        End Sub

        ''' <summary>Maps the DevExpress border style onto a WinForms one: none for NoBorder, else a line.</summary>
        Friend Shared Function ToWinFormsBorder(ByVal style As DevExpress.XtraEditors.Controls.BorderStyles) As System.Windows.Forms.BorderStyle
            If style = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder Then Return System.Windows.Forms.BorderStyle.None
            Return System.Windows.Forms.BorderStyle.FixedSingle
        End Function
    End Class

    ''' <summary>PictureStoreMode is kept only: pictures are Image objects.</summary>
    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        Public Property PictureStoreMode As DevExpress.XtraEditors.Controls.PictureStoreMode
    End Class

    ''' <summary>Step is kept only; ShowTitle writes the percentage over a grid cell's bar.</summary>
    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Public Property Maximum As Integer = 100
        Public Property Minimum As Integer
        Public Property [Step] As Integer = 10
        Public Property ShowTitle As Boolean

        ''' <summary>Solid draws a continuous bar, Broken a bar of blocks.</summary>
        Public Property ProgressViewStyle As DevExpress.XtraEditors.Controls.ProgressViewStyle
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Public Property Caption As String = String.Empty
    End Class

    Public Class RepositoryItemRadioGroup
        Inherits RepositoryItem

        Public ReadOnly Property Items As New DevExpress.Utils.ItemCollection(Of DevExpress.XtraEditors.Controls.RadioGroupItem)()
    End Class

    ''' <summary>Settings of an editor with buttons; a change of the buttons is applied at once.</summary>
    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItem

        Public Sub New()
            AddHandler Buttons.Changed, Sub(s, e) OnPropertiesChanged()
        End Sub

        Public ReadOnly Property Buttons As New DevExpress.XtraEditors.Controls.EditorButtonCollection()
    End Class

    ''' <summary>The ComboBoxEdit settings; the editor follows changes of Items at once.</summary>
    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Public ReadOnly Property Items As New DevExpress.Utils.ItemCollection(Of Object)()
    End Class

End Namespace
