' Stand-in for the DevExpress WinForms suite (DevExpress.XtraTreeList: TreeList and TreeListColumn).
' A DataGridView shows the DataSource rows as a tree built from KeyFieldName/ParentFieldName:
' the first column is indented with a +/- box per node. Edited cells are written back to the
' data rows, and StateChanged is raised each time a node value changes.
Namespace DevExpress.XtraTreeList

    Public Class TreeList
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Private Const IndentWidth As Integer = 16

        Private ReadOnly m_grid As TreeGridView
        Private ReadOnly m_columns As DevExpress.XtraTreeList.Columns.TreeListColumnCollection
        Private m_dataSource As Object
        Private m_keyFieldName As String = "ID"
        Private m_parentFieldName As String = "ParentID"
        Private m_initCount As Integer
        Private m_loading As Boolean

        Public Event StateChanged As EventHandler

        Public Sub New()
            m_columns = New DevExpress.XtraTreeList.Columns.TreeListColumnCollection(Me)
            m_grid = New TreeGridView()
            m_grid.Dock = DockStyle.Fill
            m_grid.AllowUserToAddRows = False
            m_grid.AllowUserToDeleteRows = False
            m_grid.AllowUserToResizeRows = False
            m_grid.RowHeadersVisible = False
            m_grid.MultiSelect = False
            m_grid.SelectionMode = DataGridViewSelectionMode.CellSelect
            m_grid.EditMode = DataGridViewEditMode.EditOnEnter
            m_grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            m_grid.BackgroundColor = SystemColors.Window
            m_grid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            m_grid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
            Controls.Add(m_grid)
            AddHandler m_grid.CellPainting, AddressOf OnCellPainting
            AddHandler m_grid.CellMouseClick, AddressOf OnCellMouseClick
            AddHandler m_grid.CellDoubleClick, AddressOf OnCellDoubleClick
            AddHandler m_grid.CellValueChanged, AddressOf OnCellValueChanged
            AddHandler m_grid.CurrentCellDirtyStateChanged, AddressOf OnCurrentCellDirtyStateChanged
            AddHandler m_grid.CellContentClick, AddressOf OnCellContentClick
            AddHandler m_grid.KeyDown, AddressOf OnGridKeyDown
            AddHandler m_grid.DataError, Sub(s, e) e.ThrowException = False
        End Sub

        Public ReadOnly Property Columns As DevExpress.XtraTreeList.Columns.TreeListColumnCollection
            Get
                Return m_columns
            End Get
        End Property

        ''' <summary>A DataTable (or DataView / list) whose rows become the nodes.</summary>
        Public Property DataSource As Object
            Get
                Return m_dataSource
            End Get
            Set(ByVal value As Object)
                m_dataSource = value
                RefreshTree()
            End Set
        End Property

        Public Property KeyFieldName As String
            Get
                Return m_keyFieldName
            End Get
            Set(ByVal value As String)
                m_keyFieldName = If(value, String.Empty)
                RefreshTree()
            End Set
        End Property

        Public Property ParentFieldName As String
            Get
                Return m_parentFieldName
            End Get
            Set(ByVal value As String)
                m_parentFieldName = If(value, String.Empty)
                RefreshTree()
            End Set
        End Property

        Public Sub ExpandAll()
            SetAllExpanded(True)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            m_initCount += 1
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            If m_initCount > 0 Then m_initCount -= 1
            RefreshTree()
        End Sub

        Private Class NodeInfo
            Public Item As Object
            Public Parent As NodeInfo
            Public Level As Integer
            Public Expanded As Boolean
            Public ReadOnly Children As New List(Of NodeInfo)
        End Class

        Private Function NodeOf(ByVal rowIndex As Integer) As NodeInfo
            If rowIndex < 0 OrElse rowIndex >= m_grid.Rows.Count Then Return Nothing
            Return TryCast(m_grid.Rows(rowIndex).Tag, NodeInfo)
        End Function

        ''' <summary>Rebuilds columns and nodes from Columns and DataSource.</summary>
        Friend Sub RefreshTree()
            If m_initCount > 0 Then Return
            m_loading = True
            Try
                m_grid.Rows.Clear()
                m_grid.Columns.Clear()

                Dim list As System.Collections.IList = Nothing
                Dim props As System.ComponentModel.PropertyDescriptorCollection = Nothing
                If m_dataSource IsNot Nothing Then
                    list = TryCast(ListBindingHelper.GetList(m_dataSource), System.Collections.IList)
                    props = ListBindingHelper.GetListItemProperties(m_dataSource)
                End If

                Dim cols As New List(Of DevExpress.XtraTreeList.Columns.TreeListColumn)
                For Each c As DevExpress.XtraTreeList.Columns.TreeListColumn In m_columns
                    If c.Visible Then cols.Add(c)
                Next
                cols.Sort(Function(a, b) a.VisibleIndex.CompareTo(b.VisibleIndex))
                For Each c As DevExpress.XtraTreeList.Columns.TreeListColumn In cols
                    Dim pd As System.ComponentModel.PropertyDescriptor = Nothing
                    If props IsNot Nothing AndAlso c.FieldName.Length > 0 Then pd = props.Find(c.FieldName, True)
                    Dim dc As DataGridViewColumn
                    If pd IsNot Nothing AndAlso pd.PropertyType Is GetType(Boolean) Then
                        dc = New DataGridViewCheckBoxColumn()
                    Else
                        dc = New DataGridViewTextBoxColumn()
                    End If
                    If pd IsNot Nothing Then dc.ValueType = pd.PropertyType
                    dc.Tag = c
                    dc.HeaderText = If(c.Caption.Length > 0, c.Caption, c.FieldName)
                    dc.ReadOnly = Not c.OptionsColumn.AllowEdit OrElse pd Is Nothing OrElse pd.IsReadOnly
                    dc.SortMode = DataGridViewColumnSortMode.NotSortable
                    dc.FillWeight = Math.Max(1, c.Width)
                    Dim align As DataGridViewContentAlignment = c.AppearanceHeader.ToContentAlignment()
                    If align <> DataGridViewContentAlignment.NotSet Then
                        dc.HeaderCell.Style.Alignment = align
                        dc.DefaultCellStyle.Alignment = align
                    End If
                    m_grid.Columns.Add(dc)
                Next

                If list Is Nothing OrElse m_grid.Columns.Count = 0 Then Return

                ' Build the hierarchy: a row whose parent value matches no key is a root.
                Dim byKey As New Dictionary(Of String, NodeInfo)
                Dim nodes As New List(Of NodeInfo)
                For Each item As Object In list
                    Dim n As New NodeInfo()
                    n.Item = item
                    nodes.Add(n)
                    Dim key As String = KeyText(DevExpress.XtraGrid.GridControl.GetItemValue(item, m_keyFieldName))
                    If key IsNot Nothing AndAlso Not byKey.ContainsKey(key) Then byKey(key) = n
                Next
                Dim roots As New List(Of NodeInfo)
                For Each n As NodeInfo In nodes
                    Dim parentKey As String = KeyText(DevExpress.XtraGrid.GridControl.GetItemValue(n.Item, m_parentFieldName))
                    Dim parent As NodeInfo = Nothing
                    If parentKey IsNot Nothing Then byKey.TryGetValue(parentKey, parent)
                    If parent IsNot Nothing AndAlso parent IsNot n AndAlso Not IsAncestor(n, parent) Then
                        n.Parent = parent
                        parent.Children.Add(n)
                    Else
                        roots.Add(n)
                    End If
                Next
                For Each r As NodeInfo In roots
                    AddRows(r, 0)
                Next
                UpdateRowVisibility()
            Finally
                m_loading = False
            End Try
        End Sub

        ''' <summary>Key and parent values compared as text, so e.g. Integer and Long keys match.</summary>
        Private Shared Function KeyText(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture).Trim()
        End Function

        Private Shared Function IsAncestor(ByVal candidate As NodeInfo, ByVal node As NodeInfo) As Boolean
            Dim p As NodeInfo = node
            While p IsNot Nothing
                If p Is candidate Then Return True
                p = p.Parent
            End While
            Return False
        End Function

        Private Sub AddRows(ByVal n As NodeInfo, ByVal level As Integer)
            n.Level = level
            Dim values(m_grid.Columns.Count - 1) As Object
            For i As Integer = 0 To m_grid.Columns.Count - 1
                Dim c As DevExpress.XtraTreeList.Columns.TreeListColumn = CType(m_grid.Columns(i).Tag, DevExpress.XtraTreeList.Columns.TreeListColumn)
                values(i) = DevExpress.XtraGrid.GridControl.GetItemValue(n.Item, c.FieldName)
            Next
            Dim index As Integer = m_grid.Rows.Add(values)
            Dim row As DataGridViewRow = m_grid.Rows(index)
            row.Tag = n
            For i As Integer = 0 To m_grid.Columns.Count - 1
                ' A check box with no value (e.g. a section row) is left blank and cannot be ticked.
                If TypeOf m_grid.Columns(i) Is DataGridViewCheckBoxColumn AndAlso (values(i) Is Nothing OrElse IsDBNull(values(i))) Then
                    row.Cells(i).ReadOnly = True
                End If
            Next
            row.Cells(0).Style.Padding = New Padding(IndentWidth * (level + 1), 0, 0, 0)
            For Each child As NodeInfo In n.Children
                AddRows(child, level + 1)
            Next
        End Sub

        Private Sub SetAllExpanded(ByVal expanded As Boolean)
            For Each row As DataGridViewRow In m_grid.Rows
                Dim n As NodeInfo = TryCast(row.Tag, NodeInfo)
                If n IsNot Nothing Then n.Expanded = expanded
            Next
            UpdateRowVisibility()
        End Sub

        Private Sub UpdateRowVisibility()
            Dim current As DataGridViewCell = m_grid.CurrentCell
            For Each row As DataGridViewRow In m_grid.Rows
                Dim n As NodeInfo = TryCast(row.Tag, NodeInfo)
                If n Is Nothing Then Continue For
                Dim shown As Boolean = True
                Dim p As NodeInfo = n.Parent
                While p IsNot Nothing
                    If Not p.Expanded Then shown = False
                    p = p.Parent
                End While
                If Not shown AndAlso current IsNot Nothing AndAlso current.RowIndex = row.Index Then
                    m_grid.CurrentCell = Nothing
                    current = Nothing
                End If
                row.Visible = shown
            Next
            m_grid.Invalidate()
        End Sub

        Private Sub Toggle(ByVal n As NodeInfo)
            If n Is Nothing OrElse n.Children.Count = 0 Then Return
            n.Expanded = Not n.Expanded
            UpdateRowVisibility()
        End Sub

        Private Function GlyphBounds(ByVal cellBounds As Rectangle, ByVal n As NodeInfo) As Rectangle
            Dim size As Integer = 9
            Dim x As Integer = cellBounds.X + IndentWidth * n.Level + (IndentWidth - size) \ 2
            Dim y As Integer = cellBounds.Y + (cellBounds.Height - size) \ 2
            Return New Rectangle(x, y, size, size)
        End Function

        Private Sub OnCellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If e.ColumnIndex > 0 Then
                If TypeOf m_grid.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn AndAlso (e.Value Is Nothing OrElse IsDBNull(e.Value)) Then
                    e.Paint(e.CellBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ContentForeground)
                    e.Handled = True
                End If
                Return
            End If
            Dim n As NodeInfo = NodeOf(e.RowIndex)
            If n Is Nothing Then Return
            e.Paint(e.CellBounds, DataGridViewPaintParts.All)
            If n.Children.Count > 0 Then
                Dim r As Rectangle = GlyphBounds(e.CellBounds, n)
                e.Graphics.FillRectangle(SystemBrushes.Window, r)
                e.Graphics.DrawRectangle(SystemPens.ControlDark, r)
                Dim midY As Integer = r.Y + r.Height \ 2
                e.Graphics.DrawLine(SystemPens.ControlText, r.X + 2, midY, r.Right - 2, midY)
                If Not n.Expanded Then
                    Dim midX As Integer = r.X + r.Width \ 2
                    e.Graphics.DrawLine(SystemPens.ControlText, midX, r.Y + 2, midX, r.Bottom - 2)
                End If
            End If
            e.Handled = True
        End Sub

        Private Sub OnCellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex <> 0 Then Return
            Dim n As NodeInfo = NodeOf(e.RowIndex)
            If n Is Nothing Then Return
            ' e.X is relative to the cell; the glyph sits after the node's indent.
            Dim glyphStart As Integer = IndentWidth * n.Level
            If e.X >= glyphStart AndAlso e.X < glyphStart + IndentWidth Then Toggle(n)
        End Sub

        Private Sub OnCellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If m_grid.Columns(e.ColumnIndex).ReadOnly Then Toggle(NodeOf(e.RowIndex))
        End Sub

        Private Sub OnGridKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If m_grid.CurrentCell Is Nothing OrElse m_grid.IsCurrentCellInEditMode Then Return
            Dim n As NodeInfo = NodeOf(m_grid.CurrentCell.RowIndex)
            If n Is Nothing OrElse n.Children.Count = 0 Then Return
            If (e.KeyCode = Keys.Add OrElse e.KeyCode = Keys.Right) AndAlso Not n.Expanded Then
                Toggle(n)
                e.Handled = True
            ElseIf (e.KeyCode = Keys.Subtract OrElse e.KeyCode = Keys.Left) AndAlso n.Expanded Then
                Toggle(n)
                e.Handled = True
            End If
        End Sub

        Private Sub OnCurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Check boxes write their value at once, as a click on them is the whole edit.
            If m_grid.IsCurrentCellDirty AndAlso TypeOf m_grid.CurrentCell Is DataGridViewCheckBoxCell Then
                m_grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End Sub

        Private Sub OnCellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            ' Mono toggles a check box without marking the cell dirty, so the click commits it here.
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If TypeOf m_grid.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn AndAlso m_grid.IsCurrentCellInEditMode Then
                m_grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
                m_grid.EndEdit()
            End If
        End Sub

        Private Sub OnCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            If m_loading OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim n As NodeInfo = NodeOf(e.RowIndex)
            If n Is Nothing Then Return
            Dim c As DevExpress.XtraTreeList.Columns.TreeListColumn = CType(m_grid.Columns(e.ColumnIndex).Tag, DevExpress.XtraTreeList.Columns.TreeListColumn)
            Dim value As Object = m_grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
            Dim oldValue As Object = DevExpress.XtraGrid.GridControl.GetItemValue(n.Item, c.FieldName)
            If Object.Equals(oldValue, If(value, DBNull.Value)) Then Return
            Try
                DevExpress.XtraGrid.GridControl.SetItemValue(n.Item, c.FieldName, value)
            Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is System.Data.NoNullAllowedException
                ' The data refused the value: show the stored one again.
                m_loading = True
                m_grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = oldValue
                m_loading = False
                Return
            End Try
            RaiseEvent StateChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The DataGridView inside a TreeList (double-buffered).</summary>
        Private Class TreeGridView
            Inherits DataGridView

            Public Sub New()
                DoubleBuffered = True
            End Sub
        End Class
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Columns

    Public Class OptionsColumn
        Private ReadOnly m_column As TreeListColumn
        Private m_allowEdit As Boolean = True

        Friend Sub New(ByVal column As TreeListColumn)
            m_column = column
        End Sub

        Public Property AllowEdit As Boolean
            Get
                Return m_allowEdit
            End Get
            Set(ByVal value As Boolean)
                m_allowEdit = value
                m_column.OnChanged()
            End Set
        End Property
    End Class

    ''' <summary>A tree list column: shown when Visible, in VisibleIndex order, bound to FieldName.</summary>
    Public Class TreeListColumn
        Inherits System.ComponentModel.Component

        Private m_caption As String = String.Empty
        Private m_fieldName As String = String.Empty
        Private m_visibleIndex As Integer = -1
        Private m_width As Integer = 50
        Private ReadOnly m_options As OptionsColumn
        Private ReadOnly m_appearanceHeader As New DevExpress.Utils.AppearanceObject()
        Friend m_treeList As DevExpress.XtraTreeList.TreeList

        Public Sub New()
            m_options = New OptionsColumn(Me)
            AddHandler m_appearanceHeader.Changed, Sub(s, e) OnChanged()
        End Sub

        Public Property Name As String = String.Empty

        Public ReadOnly Property OptionsColumn As OptionsColumn
            Get
                Return m_options
            End Get
        End Property

        Public ReadOnly Property AppearanceHeader As DevExpress.Utils.AppearanceObject
            Get
                Return m_appearanceHeader
            End Get
        End Property

        Public Property Caption As String
            Get
                Return m_caption
            End Get
            Set(ByVal value As String)
                m_caption = If(value, String.Empty)
                OnChanged()
            End Set
        End Property

        Public Property FieldName As String
            Get
                Return m_fieldName
            End Get
            Set(ByVal value As String)
                m_fieldName = If(value, String.Empty)
                OnChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_visibleIndex >= 0
            End Get
            Set(ByVal value As Boolean)
                If value = Visible Then Return
                If value Then
                    Dim last As Integer = -1
                    If m_treeList IsNot Nothing Then
                        For Each c As TreeListColumn In m_treeList.Columns
                            last = Math.Max(last, c.VisibleIndex)
                        Next
                    End If
                    m_visibleIndex = last + 1
                Else
                    m_visibleIndex = -1
                End If
                OnChanged()
            End Set
        End Property

        Public Property VisibleIndex As Integer
            Get
                Return m_visibleIndex
            End Get
            Set(ByVal value As Integer)
                m_visibleIndex = Math.Max(-1, value)
                OnChanged()
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return m_width
            End Get
            Set(ByVal value As Integer)
                m_width = value
                OnChanged()
            End Set
        End Property

        Friend Sub OnChanged()
            If m_treeList IsNot Nothing Then m_treeList.RefreshTree()
        End Sub
    End Class

    Public Class TreeListColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of TreeListColumn)

        Private ReadOnly m_treeList As DevExpress.XtraTreeList.TreeList

        Friend Sub New(ByVal treeList As DevExpress.XtraTreeList.TreeList)
            m_treeList = treeList
        End Sub

        Public Sub AddRange(ByVal columns As TreeListColumn())
            For Each c As TreeListColumn In columns
                Add(c)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TreeListColumn)
            MyBase.InsertItem(index, item)
            item.m_treeList = m_treeList
            m_treeList.RefreshTree()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Me(index).m_treeList = Nothing
            MyBase.RemoveItem(index)
            m_treeList.RefreshTree()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each c As TreeListColumn In Me
                c.m_treeList = Nothing
            Next
            MyBase.ClearItems()
            m_treeList.RefreshTree()
        End Sub
    End Class

End Namespace
