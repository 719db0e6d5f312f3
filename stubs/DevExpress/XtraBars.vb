' Stand-in for the DevExpress WinForms suite (DevExpress.XtraBars: bar manager, bars and bar items).
' At EndInit each visible bar becomes a MenuStrip in the form's matching BarDockControl (the main
' menu is the form's MainMenuStrip); sub-items become drop-downs. An item's Visibility shows or
' hides its entries (and the separator before them) at run time, and choosing an entry raises
' the item's ItemClick.
Namespace DevExpress.XtraBars

    Public Enum BarItemVisibility
        Always = 0
        Never = 1
    End Enum

    Public Enum BarDockStyle
        Top = 2
        Bottom = 4
    End Enum

    <Flags()>
    Public Enum BarCanDockStyle
        Top = 4
        Bottom = 16
    End Enum

    Public Class ItemClickEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>One link of a bar or sub-menu to an item; BeginGroup puts a separator before it.</summary>
    Public Class LinkPersistInfo
        Friend ReadOnly Item As BarItem
        Friend ReadOnly BeginGroup As Boolean

        Public Sub New(ByVal item As BarItem, Optional ByVal beginGroup As Boolean = False)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub
    End Class

    Public Class BarItem
        Inherits System.ComponentModel.Component

        Private m_visibility As BarItemVisibility = BarItemVisibility.Always

        ''' <summary>The menu entries made for the item, and the separators put before them.</summary>
        Friend ReadOnly MenuItems As New List(Of ToolStripItem)

        Public Event ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)

        Public Property Id As Integer
        Public Property Name As String = String.Empty
        Public Property Caption As String = String.Empty

        ''' <summary>Never hides the item's menu entries; Always shows them.</summary>
        Public Property Visibility As BarItemVisibility
            Get
                Return m_visibility
            End Get
            Set(ByVal value As BarItemVisibility)
                m_visibility = value
                For Each entry As ToolStripItem In MenuItems
                    entry.Available = (value = BarItemVisibility.Always)
                Next
            End Set
        End Property

        Friend Sub PerformClick()
            RaiseEvent ItemClick(Me, New ItemClickEventArgs())
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    ''' <summary>A sub-menu: its links become the entries of a drop-down.</summary>
    Public Class BarSubItem
        Inherits BarItem

        Public ReadOnly Property LinksPersistInfo As New DevExpress.Utils.ItemCollection(Of LinkPersistInfo)()
    End Class

    ''' <summary>A container of links; the programs link none, so it is only an item here.</summary>
    Public Class BarLinkContainerItem
        Inherits BarItem
    End Class

    ''' <summary>Kept only.</summary>
    Public Class OptionsBar
        Public Property AllowQuickCustomization As Boolean = True
        Public Property DisableCustomization As Boolean
        Public Property MultiLine As Boolean
        Public Property UseWholeRow As Boolean
        Public Property DrawDragBorder As Boolean = True
    End Class

    ''' <summary>A bar of links; Visible and DockStyle are used, the other settings are kept only.</summary>
    Public Class Bar
        Inherits System.ComponentModel.Component

        Public Property BarName As String = String.Empty
        Public Property Text As String = String.Empty
        Public Property CanDockStyle As BarCanDockStyle
        Public Property DockCol As Integer
        Public Property DockRow As Integer
        Public Property DockStyle As BarDockStyle = BarDockStyle.Top
        Public Property Visible As Boolean = True
        Public ReadOnly Property LinksPersistInfo As New DevExpress.Utils.ItemCollection(Of LinkPersistInfo)()
        Public ReadOnly Property OptionsBar As New OptionsBar()
    End Class

    ''' <summary>The strip of the form edge where bars dock; it sizes itself to the bars it hosts.</summary>
    Public Class BarDockControl
        Inherits Panel
    End Class

    ''' <summary>Builds the bars into Form at EndInit; the Allow settings, MaxItemId, StatusBar and Items are kept only.</summary>
    Public Class BarManager
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property AllowCustomization As Boolean = True
        Public Property AllowMoveBarOnToolbar As Boolean = True
        Public Property AllowQuickCustomization As Boolean = True
        Public Property AllowShowToolbarsPopup As Boolean = True
        Public Property MaxItemId As Integer
        Public Property MainMenu As Bar
        Public Property StatusBar As Bar
        Public Property Form As Control
        Public ReadOnly Property Bars As New DevExpress.Utils.ItemCollection(Of Bar)()
        Public ReadOnly Property Items As New DevExpress.Utils.ItemCollection(Of BarItem)()
        Public ReadOnly Property DockControls As New DevExpress.Utils.ItemCollection(Of BarDockControl)()

        Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        ''' <summary>Puts a strip for each visible bar in the dock control of its side (or the form).</summary>
        Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            If Form Is Nothing Then Return
            For Each bar As Bar In Bars
                If Not bar.Visible Then Continue For
                Dim strip As New MenuStrip()
                FillItems(strip.Items, bar.LinksPersistInfo)
                strip.Dock = If(bar.DockStyle = BarDockStyle.Bottom, DockStyle.Bottom, DockStyle.Top)
                Dim host As Control = Form
                For Each dc As BarDockControl In DockControls
                    If dc.Dock = strip.Dock Then host = dc : Exit For
                Next
                host.Controls.Add(strip)
                If bar Is MainMenu AndAlso TypeOf Form Is Form Then CType(Form, Form).MainMenuStrip = strip
            Next
            For Each dc As BarDockControl In DockControls
                If dc.Dock <> DockStyle.Top AndAlso dc.Dock <> DockStyle.Bottom Then Continue For
                Dim total As Integer = 0
                For Each c As Control In dc.Controls
                    total += c.Height
                Next
                dc.Height = total
            Next
        End Sub

        Private Sub FillItems(ByVal target As ToolStripItemCollection, ByVal links As DevExpress.Utils.ItemCollection(Of LinkPersistInfo))
            For Each link As LinkPersistInfo In links
                If link.BeginGroup AndAlso target.Count > 0 Then AddEntry(target, link.Item, New ToolStripSeparator())
                Dim entry As New ToolStripMenuItem(link.Item.Caption)
                If TypeOf link.Item Is BarSubItem Then
                    FillItems(entry.DropDownItems, CType(link.Item, BarSubItem).LinksPersistInfo)
                Else
                    AddHandler entry.Click, AddressOf link.Item.PerformClick
                End If
                AddEntry(target, link.Item, entry)
            Next
        End Sub

        Private Shared Sub AddEntry(ByVal target As ToolStripItemCollection, ByVal item As BarItem, ByVal entry As ToolStripItem)
            target.Add(entry)
            entry.Available = (item.Visibility = BarItemVisibility.Always)
            item.MenuItems.Add(entry)
        End Sub
    End Class

End Namespace
