' Stand-in for the DevExpress WinForms suite (DevExpress.XtraTreeList: TreeList and TreeListColumn).
' A DataGridView shows the DataSource rows as a tree built from KeyFieldName/ParentFieldName:
' the first column is indented with a +/- box per node. Edited cells are written back to the
' data rows, and StateChanged is raised each time a node value changes.
Namespace DevExpress.XtraTreeList

    Public Class TreeList
        Inherits DevExpress.Data.BoundControl

        Private Const IndentWidth As Integer = 16

        Private m_loading As Boolean

        Public Event StateChanged As EventHandler

        Public Sub New()
            Grid.RowHeadersVisible = False
            Grid.SelectionMode = DataGridViewSelectionMode.CellSelect
            Grid.EditMode = DataGridViewEditMode.EditOnEnter
            Grid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
            AddHandler Grid.CellPainting, AddressOf OnCellPainting
            AddHandler Grid.CellMouseClick, AddressOf OnCellMouseClick
            AddHandler Grid.CellDoubleClick, AddressOf OnCellDoubleClick
            AddHandler Grid.CellValueChanged, AddressOf OnCellValueChanged
            AddHandler Grid.CurrentCellDirtyStateChanged, AddressOf OnCurrentCellDirtyStateChanged
            AddHandler Grid.CellContentClick, AddressOf OnCellContentClick
            AddHandler Grid.KeyDown, AddressOf OnGridKeyDown
        End Sub

        Public ReadOnly Property Columns As New DevExpress.Utils.ItemCollection(Of DevExpress.XtraTreeList.Columns.TreeListColumn)()

        ''' <summary>The field holding each row's key; read (like ParentFieldName) when DataSource is set.</summary>
        Public Property KeyFieldName As String = "ID"

        ''' <summary>The field holding the key of each row's parent.</summary>
        Public Property ParentFieldName As String = "ParentID"

        Public Sub ExpandAll()
            For Each row As DataGridViewRow In Grid.Rows
                Dim n As NodeInfo = TryCast(row.Tag, NodeInfo)
                If n IsNot Nothing Then n.Expanded = True
            Next
            UpdateRowVisibility()
        End Sub

        Private Class NodeInfo
            Public Item As Object
            Public Parent As NodeInfo
            Public Level As Integer
            Public Expanded As Boolean
            Public ReadOnly Children As New List(Of NodeInfo)
        End Class

        Private Function NodeOf(ByVal rowIndex As Integer) As NodeInfo
            If rowIndex < 0 OrElse rowIndex >= Grid.Rows.Count Then Return Nothing
            Return TryCast(Grid.Rows(rowIndex).Tag, NodeInfo)
        End Function

        ''' <summary>Rebuilds columns and nodes from Columns and DataSource.</summary>
        Friend Overrides Sub ShowData()
            m_loading = True
            Try
                Grid.Rows.Clear()
                Grid.ShowColumns(Columns, GetItemProperties())
                Dim list As System.Collections.IList = GetList()
                If list Is Nothing OrElse Grid.Columns.Count = 0 Then Return

                ' Build the hierarchy: a row whose parent value matches no key is a root.
                Dim byKey As New Dictionary(Of String, NodeInfo)
                Dim nodes As New List(Of NodeInfo)
                For Each item As Object In list
                    Dim n As New NodeInfo()
                    n.Item = item
                    nodes.Add(n)
                    Dim key As String = KeyText(GetValue(item, KeyFieldName))
                    If key IsNot Nothing AndAlso Not byKey.ContainsKey(key) Then byKey(key) = n
                Next
                Dim roots As New List(Of NodeInfo)
                For Each n As NodeInfo In nodes
                    Dim parentKey As String = KeyText(GetValue(n.Item, ParentFieldName))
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
            Dim values(Grid.Columns.Count - 1) As Object
            For i As Integer = 0 To Grid.Columns.Count - 1
                values(i) = GetValue(n.Item, CType(Grid.Columns(i).Tag, DevExpress.Data.BoundColumn).FieldName)
            Next
            Dim index As Integer = Grid.Rows.Add(values)
            Dim row As DataGridViewRow = Grid.Rows(index)
            row.Tag = n
            For i As Integer = 0 To Grid.Columns.Count - 1
                ' A check box with no value (e.g. a section row) is left blank and cannot be ticked.
                If TypeOf Grid.Columns(i) Is DataGridViewCheckBoxColumn AndAlso (values(i) Is Nothing OrElse IsDBNull(values(i))) Then
                    row.Cells(i).ReadOnly = True
                End If
            Next
            row.Cells(0).Style.Padding = New Padding(IndentWidth * (level + 1), 0, 0, 0)
            For Each child As NodeInfo In n.Children
                AddRows(child, level + 1)
            Next
        End Sub

        Private Sub UpdateRowVisibility()
            Dim current As DataGridViewCell = Grid.CurrentCell
            For Each row As DataGridViewRow In Grid.Rows
                Dim n As NodeInfo = TryCast(row.Tag, NodeInfo)
                If n Is Nothing Then Continue For
                Dim shown As Boolean = True
                Dim p As NodeInfo = n.Parent
                While p IsNot Nothing
                    If Not p.Expanded Then shown = False
                    p = p.Parent
                End While
                If Not shown AndAlso current IsNot Nothing AndAlso current.RowIndex = row.Index Then
                    Grid.CurrentCell = Nothing
                    current = Nothing
                End If
                row.Visible = shown
            Next
            Grid.Invalidate()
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
                If TypeOf Grid.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn AndAlso (e.Value Is Nothing OrElse IsDBNull(e.Value)) Then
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
            If Grid.Columns(e.ColumnIndex).ReadOnly Then Toggle(NodeOf(e.RowIndex))
        End Sub

        Private Sub OnGridKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If Grid.CurrentCell Is Nothing OrElse Grid.IsCurrentCellInEditMode Then Return
            Dim n As NodeInfo = NodeOf(Grid.CurrentCell.RowIndex)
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
            If Grid.IsCurrentCellDirty AndAlso TypeOf Grid.CurrentCell Is DataGridViewCheckBoxCell Then
                Grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End Sub

        Private Sub OnCellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            ' Mono toggles a check box without marking the cell dirty, so the click commits it here.
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If TypeOf Grid.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn AndAlso Grid.IsCurrentCellInEditMode Then
                Grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
                Grid.EndEdit()
            End If
        End Sub

        Private Sub OnCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            If m_loading OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim n As NodeInfo = NodeOf(e.RowIndex)
            If n Is Nothing Then Return
            Dim fieldName As String = CType(Grid.Columns(e.ColumnIndex).Tag, DevExpress.Data.BoundColumn).FieldName
            Dim value As Object = Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
            Dim oldValue As Object = GetValue(n.Item, fieldName)
            If Object.Equals(oldValue, If(value, DBNull.Value)) Then Return
            Try
                SetValue(n.Item, fieldName, value)
            Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is System.Data.NoNullAllowedException
                ' The data refused the value: show the stored one again.
                m_loading = True
                Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = oldValue
                m_loading = False
                Return
            End Try
            RaiseEvent StateChanged(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Columns

    ''' <summary>A tree list column; a header HAlignment of Center centres its header and cells.</summary>
    Public Class TreeListColumn
        Inherits DevExpress.Data.BoundColumn

        Public Sub New()
            MyBase.New(50)
        End Sub

        Public ReadOnly Property AppearanceHeader As New DevExpress.Utils.AppearanceObject()

        Friend Overrides Function CreateGridColumn(ByVal pd As System.ComponentModel.PropertyDescriptor) As DataGridViewColumn
            Dim dc As DataGridViewColumn = MyBase.CreateGridColumn(pd)
            If AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center Then
                dc.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                ' Unlike DevExpress, where AppearanceHeader sets only how the column header looks
                ' and cell text follows AppearanceCell, this stub centres the cells as well as the
                ' header when the header alignment is Center.
                dc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            Return dc
        End Function
    End Class

End Namespace
