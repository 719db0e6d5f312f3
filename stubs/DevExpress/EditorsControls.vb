' Stand-in for the DevExpress WinForms suite (DevExpress.XtraEditors.Controls: editor enums,
' editor buttons and their event arguments, radio group items).
Namespace DevExpress.XtraEditors.Controls

    ''' <summary>
    ''' Editor enums, buttons and radio items; a button in a collection reports each Caption or
    ''' Enabled change to it, raising its Changed event.
    ''' </summary>
    Public Enum BorderStyles
        [Default] = 0
        NoBorder = 1
        UltraFlat = 5
    End Enum

    Public Enum PictureStoreMode
        [Default] = 0
        Image = 3
    End Enum

    Public Enum ProgressViewStyle
        Broken = 0
        Solid = 1
    End Enum

    Public Enum ButtonPredefines
        Combo = 11
        Glyph = 17
    End Enum

    ''' <summary>A button of a button editor (e.g. ComboBoxEdit); a change of Caption or Enabled shows at once.</summary>
    Public Class EditorButton
        Friend ReadOnly Kind As ButtonPredefines
        Friend ReadOnly Image As Image
        Friend Owner As EditorButtonCollection
        Private m_caption As String = String.Empty
        Private m_enabled As Boolean = True

        ''' <summary>
        ''' This stub ignores superTip, unlike DevExpress, whose EditorButton keeps it as the
        ''' button's SuperTip.
        ''' </summary>
        Public Sub New(ByVal kind As ButtonPredefines, Optional ByVal image As Image = Nothing, Optional ByVal superTip As DevExpress.Utils.SuperToolTip = Nothing)
            Me.Kind = kind
            Me.Image = image
        End Sub

        Public Property Caption As String
            Get
                Return m_caption
            End Get
            Set(ByVal value As String)
                m_caption = If(value, String.Empty)
                If Owner IsNot Nothing Then Owner.OnChanged()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
            Set(ByVal value As Boolean)
                m_enabled = value
                If Owner IsNot Nothing Then Owner.OnChanged()
            End Set
        End Property

        ''' <summary>Position of the button in its editor's Buttons collection.</summary>
        Public ReadOnly Property Index As Integer
            Get
                If Owner Is Nothing Then Return -1
                Return Owner.IndexOf(Me)
            End Get
        End Property
    End Class

    ''' <summary>An editor's buttons; each button added reports its changes here.</summary>
    Public Class EditorButtonCollection
        Inherits DevExpress.Utils.ItemCollection(Of EditorButton)

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As EditorButton)
            item.Owner = Me
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal button As EditorButton)
            Me.Button = button
        End Sub

        Public ReadOnly Property Button As EditorButton
    End Class

    Public Class RadioGroupItem
        Friend ReadOnly Description As String

        Public Sub New(ByVal value As Object, ByVal description As String)
            Me.Value = value
            Me.Description = description
        End Sub

        Public ReadOnly Property Value As Object
    End Class

End Namespace
