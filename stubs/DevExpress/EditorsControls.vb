' Stand-in for the DevExpress WinForms suite (DevExpress.XtraEditors.Controls: editor enums,
' editor buttons and their event arguments, radio group items).
Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default] = 0
        NoBorder = 1
        Simple = 2
        Flat = 3
        HotFlat = 4
        UltraFlat = 5
        Style3D = 6
        Office2003 = 7
    End Enum

    Public Enum PictureStoreMode
        [Default] = 0
        [Object] = 1
        ByteArray = 2
        Image = 3
    End Enum

    Public Enum ProgressViewStyle
        Broken = 0
        Solid = 1
    End Enum

    Public Enum ButtonPredefines
        Ellipsis = 0
        Combo = 11
        Glyph = 17
    End Enum

    ''' <summary>A button shown at the right of a button editor (e.g. ComboBoxEdit).</summary>
    Public Class EditorButton
        Private m_kind As ButtonPredefines = ButtonPredefines.Ellipsis
        Private m_image As Image
        Private m_caption As String = String.Empty
        Private m_enabled As Boolean = True
        Private m_visible As Boolean = True
        Friend Collection As EditorButtonCollection

        Friend Event Changed As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal kind As ButtonPredefines)
            m_kind = kind
        End Sub

        Public Sub New(ByVal kind As ButtonPredefines, ByVal image As Image, ByVal superTip As DevExpress.Utils.SuperToolTip)
            m_kind = kind
            m_image = image
        End Sub

        Public Property Kind As ButtonPredefines
            Get
                Return m_kind
            End Get
            Set(ByVal value As ButtonPredefines)
                m_kind = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Image As Image
            Get
                Return m_image
            End Get
            Set(ByVal value As Image)
                m_image = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Caption As String
            Get
                Return m_caption
            End Get
            Set(ByVal value As String)
                m_caption = If(value, String.Empty)
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
            Set(ByVal value As Boolean)
                m_enabled = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_visible
            End Get
            Set(ByVal value As Boolean)
                m_visible = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Position of the button in its editor's Buttons collection.</summary>
        Public ReadOnly Property Index As Integer
            Get
                If Collection Is Nothing Then Return -1
                Return Collection.IndexOf(Me)
            End Get
        End Property
    End Class

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)

        Friend Event CollectionChanged As EventHandler

        Public Sub AddRange(ByVal buttons As EditorButton())
            For Each b As EditorButton In buttons
                Add(b)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As EditorButton)
            MyBase.InsertItem(index, item)
            item.Collection = Me
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Me(index).Collection = Nothing
            MyBase.RemoveItem(index)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each b As EditorButton In Me
                b.Collection = Nothing
            Next
            MyBase.ClearItems()
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As EditorButton)
            Me(index).Collection = Nothing
            MyBase.SetItem(index, item)
            item.Collection = Me
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs

        Private ReadOnly m_button As EditorButton

        Public Sub New(ByVal button As EditorButton)
            m_button = button
        End Sub

        Public ReadOnly Property Button As EditorButton
            Get
                Return m_button
            End Get
        End Property
    End Class

    Public Delegate Sub ButtonPressedEventHandler(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)

    ''' <summary>The items of a ComboBoxEdit's drop-down list.</summary>
    Public Class ComboBoxItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)

        Friend Event CollectionChanged As EventHandler

        Public Sub AddRange(ByVal items As Object())
            For Each o As Object In items
                Add(o)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Object)
            MyBase.InsertItem(index, item)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As Object)
            MyBase.SetItem(index, item)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RadioGroupItem
        Public Sub New()
        End Sub

        Public Sub New(ByVal value As Object, ByVal description As String)
            Me.Value = value
            Me.Description = description
        End Sub

        Public Property Value As Object
        Public Property Description As String
    End Class

    Public Class RadioGroupItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of RadioGroupItem)

        Friend Event CollectionChanged As EventHandler

        Public Sub AddRange(ByVal items As RadioGroupItem())
            For Each it As RadioGroupItem In items
                Add(it)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As RadioGroupItem)
            MyBase.InsertItem(index, item)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As RadioGroupItem)
            MyBase.SetItem(index, item)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
