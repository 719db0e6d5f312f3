' Stand-in for the DevExpress WinForms suite (DevExpress.XtraBars: bar manager, bars and bar items).
' The main-menu bar becomes a MenuStrip, other visible bars a ToolStrip/StatusStrip, each placed in
' the form's matching BarDockControl. Item captions, Enabled and Visibility are kept in step with
' the menu at run time, and choosing an entry raises the item's ItemClick.
Namespace DevExpress.XtraBars

    Public Enum BarItemVisibility
        Always = 0
        Never = 1
        OnlyInCustomizing = 2
        OnlyInRuntime = 3
    End Enum

    Public Enum BarDockStyle
        None = 0
        Left = 1
        Top = 2
        Right = 3
        Bottom = 4
        Standalone = 5
    End Enum

    <Flags()>
    Public Enum BarCanDockStyle
        None = 0
        Floating = 1
        Left = 2
        Top = 4
        Right = 8
        Bottom = 16
        Standalone = 32
        All = 63
    End Enum

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Private ReadOnly m_item As BarItem

        Public Sub New(ByVal item As BarItem)
            m_item = item
        End Sub

        Public ReadOnly Property Item As BarItem
            Get
                Return m_item
            End Get
        End Property
    End Class

    Public Delegate Sub ItemClickEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs)

    ''' <summary>One link of a bar or sub-menu to an item; BeginGroup puts a separator before it.</summary>
    Public Class LinkPersistInfo
        Public Sub New(ByVal item As BarItem)
            Me.Item = item
        End Sub

        Public Sub New(ByVal item As BarItem, ByVal beginGroup As Boolean)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub

        Public Property Item As BarItem
        Public Property BeginGroup As Boolean
    End Class

    Public Class LinksInfo
        Inherits System.Collections.ObjectModel.Collection(Of LinkPersistInfo)

        Public Sub AddRange(ByVal links As LinkPersistInfo())
            For Each l As LinkPersistInfo In links
                Add(l)
            Next
        End Sub
    End Class

    Public Class BarItem
        Inherits System.ComponentModel.Component

        Private m_caption As String = String.Empty
        Private m_enabled As Boolean = True
        Private m_visibility As BarItemVisibility = BarItemVisibility.Always
        Friend ReadOnly ToolItems As New List(Of ToolStripItem)
        Friend ReadOnly GroupSeparators As New List(Of ToolStripItem)

        Public Event ItemClick As ItemClickEventHandler

        Public Property Id As Integer
        Public Property Name As String = String.Empty

        Public Property Caption As String
            Get
                Return m_caption
            End Get
            Set(ByVal value As String)
                m_caption = If(value, String.Empty)
                UpdateToolItems()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
            Set(ByVal value As Boolean)
                m_enabled = value
                UpdateToolItems()
            End Set
        End Property

        ''' <summary>Never (and OnlyInCustomizing) hides the item's menu entries; Always shows them.</summary>
        Public Property Visibility As BarItemVisibility
            Get
                Return m_visibility
            End Get
            Set(ByVal value As BarItemVisibility)
                m_visibility = value
                UpdateToolItems()
            End Set
        End Property

        Friend ReadOnly Property IsShown As Boolean
            Get
                Return m_visibility = BarItemVisibility.Always OrElse m_visibility = BarItemVisibility.OnlyInRuntime
            End Get
        End Property

        Friend Sub PerformClick()
            If Not m_enabled Then Return
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub

        Friend Sub UpdateToolItems()
            For Each ti As ToolStripItem In ToolItems
                ti.Text = m_caption
                ti.Enabled = m_enabled
                ti.Available = IsShown
            Next
            For Each sep As ToolStripItem In GroupSeparators
                sep.Available = IsShown
            Next
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    ''' <summary>An item that holds links to other items.</summary>
    Public Class BarCustomContainerItem
        Inherits BarItem

        Private ReadOnly m_links As New LinksInfo()

        Public ReadOnly Property LinksPersistInfo As LinksInfo
            Get
                Return m_links
            End Get
        End Property
    End Class

    ''' <summary>A sub-menu: its links become the entries of a drop-down.</summary>
    Public Class BarSubItem
        Inherits BarCustomContainerItem
    End Class

    ''' <summary>A container whose links are shown in place, where the container is linked.</summary>
    Public Class BarLinkContainerItem
        Inherits BarCustomContainerItem
    End Class

    Public Class OptionsBar
        Public Property AllowQuickCustomization As Boolean = True
        Public Property DisableCustomization As Boolean
        Public Property MultiLine As Boolean
        Public Property UseWholeRow As Boolean
        Public Property DrawDragBorder As Boolean = True
    End Class

    Public Class Bar
        Inherits System.ComponentModel.Component

        Private ReadOnly m_links As New LinksInfo()
        Private ReadOnly m_options As New OptionsBar()

        Public Property BarName As String = String.Empty
        Public Property Text As String = String.Empty
        Public Property CanDockStyle As BarCanDockStyle = BarCanDockStyle.All
        Public Property DockCol As Integer
        Public Property DockRow As Integer
        Public Property DockStyle As BarDockStyle = BarDockStyle.Top
        Public Property Visible As Boolean = True

        Public ReadOnly Property LinksPersistInfo As LinksInfo
            Get
                Return m_links
            End Get
        End Property

        Public ReadOnly Property OptionsBar As OptionsBar
            Get
                Return m_options
            End Get
        End Property
    End Class

    Public Class Bars
        Inherits System.Collections.ObjectModel.Collection(Of Bar)

        Public Sub AddRange(ByVal bars As Bar())
            For Each b As Bar In bars
                Add(b)
            Next
        End Sub
    End Class

    Public Class BarManagerItems
        Inherits System.Collections.ObjectModel.Collection(Of BarItem)

        Public Sub AddRange(ByVal items As BarItem())
            For Each it As BarItem In items
                Add(it)
            Next
        End Sub
    End Class

    ''' <summary>The strip of the form edge where bars dock; it sizes itself to the bars it hosts.</summary>
    Public Class BarDockControl
        Inherits Panel
    End Class

    Public Class BarDockControls
        Inherits System.Collections.ObjectModel.Collection(Of BarDockControl)
    End Class

    Public Class BarManager
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Private ReadOnly m_bars As New Bars()
        Private ReadOnly m_items As New BarManagerItems()
        Private ReadOnly m_dockControls As New BarDockControls()
        Private ReadOnly m_strips As New List(Of ToolStrip)
        Private ReadOnly m_builtItems As New HashSet(Of BarItem)
        Private m_form As Control
        Private m_initializing As Boolean

        Public Sub New()
        End Sub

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

        Public ReadOnly Property Bars As Bars
            Get
                Return m_bars
            End Get
        End Property

        Public ReadOnly Property Items As BarManagerItems
            Get
                Return m_items
            End Get
        End Property

        Public ReadOnly Property DockControls As BarDockControls
            Get
                Return m_dockControls
            End Get
        End Property

        Public Property Form As Control
            Get
                Return m_form
            End Get
            Set(ByVal value As Control)
                m_form = value
                If Not m_initializing Then BuildBars()
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            m_initializing = True
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            m_initializing = False
            BuildBars()
        End Sub

        ''' <summary>(Re)creates the strips of all visible bars and puts them in the dock controls.</summary>
        Private Sub BuildBars()
            For Each s As ToolStrip In m_strips
                If s.Parent IsNot Nothing Then s.Parent.Controls.Remove(s)
                s.Dispose()
            Next
            m_strips.Clear()
            For Each it As BarItem In m_builtItems
                it.ToolItems.Clear()
                it.GroupSeparators.Clear()
            Next
            m_builtItems.Clear()
            If m_form Is Nothing Then Return

            For Each bar As Bar In m_bars
                If Not bar.Visible Then Continue For
                Dim strip As ToolStrip
                Dim isMenu As Boolean = bar Is MainMenu
                If isMenu Then
                    strip = New MenuStrip()
                ElseIf bar Is StatusBar Then
                    strip = New StatusStrip()
                Else
                    strip = New ToolStrip()
                End If
                strip.Text = bar.Text
                FillItems(strip.Items, bar.LinksPersistInfo, isMenu, True)

                Dim host As Control = FindDockControl(bar.DockStyle)
                If host Is Nothing Then host = m_form
                strip.Dock = If(bar.DockStyle = BarDockStyle.Bottom, DockStyle.Bottom, DockStyle.Top)
                host.Controls.Add(strip)
                m_strips.Add(strip)
                If isMenu AndAlso TypeOf m_form Is Form Then
                    CType(m_form, Form).MainMenuStrip = CType(strip, MenuStrip)
                End If
            Next

            For Each it As BarItem In m_builtItems
                it.UpdateToolItems()
            Next
            SizeDockControls()
        End Sub

        Private Function FindDockControl(ByVal style As BarDockStyle) As BarDockControl
            Dim wanted As DockStyle
            Select Case style
                Case BarDockStyle.Top
                    wanted = DockStyle.Top
                Case BarDockStyle.Bottom
                    wanted = DockStyle.Bottom
                Case BarDockStyle.Left
                    wanted = DockStyle.Left
                Case BarDockStyle.Right
                    wanted = DockStyle.Right
                Case Else
                    Return Nothing
            End Select
            For Each dc As BarDockControl In m_dockControls
                If dc.Dock = wanted Then Return dc
            Next
            Return Nothing
        End Function

        Private Sub SizeDockControls()
            For Each dc As BarDockControl In m_dockControls
                Dim total As Integer = 0
                For Each c As Control In dc.Controls
                    If TypeOf c Is ToolStrip Then
                        total += If(dc.Dock = DockStyle.Left OrElse dc.Dock = DockStyle.Right, c.Width, c.Height)
                    End If
                Next
                If dc.Dock = DockStyle.Left OrElse dc.Dock = DockStyle.Right Then
                    dc.Width = total
                Else
                    dc.Height = total
                End If
            Next
        End Sub

        Private Sub FillItems(ByVal target As ToolStripItemCollection, ByVal links As LinksInfo, ByVal isMenu As Boolean, ByVal topLevel As Boolean)
            For Each link As LinkPersistInfo In links
                Dim item As BarItem = link.Item
                If item Is Nothing Then Continue For
                m_builtItems.Add(item)
                If link.BeginGroup AndAlso target.Count > 0 Then
                    Dim sep As ToolStripItem = New ToolStripSeparator()
                    target.Add(sep)
                    item.GroupSeparators.Add(sep)
                End If
                If TypeOf item Is BarLinkContainerItem Then
                    FillItems(target, CType(item, BarLinkContainerItem).LinksPersistInfo, isMenu, topLevel)
                ElseIf TypeOf item Is BarSubItem Then
                    Dim sub1 As ToolStripDropDownItem
                    If isMenu OrElse Not topLevel Then
                        sub1 = New ToolStripMenuItem(item.Caption)
                    Else
                        sub1 = New ToolStripDropDownButton(item.Caption)
                    End If
                    FillItems(sub1.DropDownItems, CType(item, BarSubItem).LinksPersistInfo, True, False)
                    item.ToolItems.Add(sub1)
                    target.Add(sub1)
                Else
                    Dim ti As ToolStripItem
                    If isMenu OrElse Not topLevel Then
                        ti = New ToolStripMenuItem(item.Caption)
                    Else
                        ti = New ToolStripButton(item.Caption)
                    End If
                    Dim captured As BarItem = item
                    AddHandler ti.Click, Sub(s, e) captured.PerformClick()
                    item.ToolItems.Add(ti)
                    target.Add(ti)
                End If
            Next
        End Sub
    End Class

End Namespace
