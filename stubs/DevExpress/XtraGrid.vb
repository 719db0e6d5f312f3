' Stand-in for the DevExpress WinForms suite (DevExpress.XtraGrid: GridControl, GridView, GridColumn).
' GridControl hosts a DataGridView bound to DataSource; its columns are the view's visible
' GridColumns in VisibleIndex order. Picture-edit columns (or Image data) show images, and
' progress-bar columns are drawn as bars. Row handles are the rows' positions in the grid.
Namespace DevExpress.XtraGrid

    Public Class GridControl
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        ''' <summary>The handle returned when no row is meant.</summary>
        Public Const InvalidRowHandle As Integer = -2147483648

        Friend ReadOnly Grid As GridDataGridView
        Private ReadOnly m_repositoryItems As New DevExpress.XtraEditors.Repository.RepositoryItemCollection()
        Private ReadOnly m_viewCollection As New ViewRepositoryCollection()
        Private m_mainView As DevExpress.XtraGrid.Views.Base.BaseView
        Private m_dataSource As Object
        Private m_initCount As Integer
        Private Shared s_blankImage As Image

        Public Sub New()
            Grid = New GridDataGridView()
            Grid.Dock = DockStyle.Fill
            Grid.AutoGenerateColumns = False
            Grid.AllowUserToAddRows = False
            Grid.AllowUserToDeleteRows = False
            Grid.AllowUserToResizeRows = False
            Grid.AllowUserToOrderColumns = False
            Grid.MultiSelect = False
            Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Grid.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
            Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            Grid.BackgroundColor = SystemColors.Window
            Grid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Grid.RowHeadersWidth = 24
            Controls.Add(Grid)
            AddHandler Grid.CellFormatting, AddressOf OnCellFormatting
            AddHandler Grid.CellPainting, AddressOf OnCellPainting
            AddHandler Grid.DataError, Sub(s, e) e.ThrowException = False
        End Sub

        Public Property MainView As DevExpress.XtraGrid.Views.Base.BaseView
            Get
                Return m_mainView
            End Get
            Set(ByVal value As DevExpress.XtraGrid.Views.Base.BaseView)
                m_mainView = value
                If value IsNot Nothing AndAlso value.GridControl IsNot Me Then value.GridControl = Me
                RefreshLayout()
            End Set
        End Property

        ''' <summary>A DataTable, DataView, DataSet (its first table) or any list.</summary>
        Public Property DataSource As Object
            Get
                Return m_dataSource
            End Get
            Set(ByVal value As Object)
                m_dataSource = value
                RefreshLayout()
            End Set
        End Property

        Public ReadOnly Property RepositoryItems As DevExpress.XtraEditors.Repository.RepositoryItemCollection
            Get
                Return m_repositoryItems
            End Get
        End Property

        Public ReadOnly Property ViewCollection As ViewRepositoryCollection
            Get
                Return m_viewCollection
            End Get
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            m_initCount += 1
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            If m_initCount > 0 Then m_initCount -= 1
            RefreshLayout()
        End Sub

        Private ReadOnly Property View As DevExpress.XtraGrid.Views.Grid.GridView
            Get
                Return TryCast(m_mainView, DevExpress.XtraGrid.Views.Grid.GridView)
            End Get
        End Property

        Private ReadOnly Property BindingSourceObject As Object
            Get
                If TypeOf m_dataSource Is DataSet Then
                    Dim ds As DataSet = CType(m_dataSource, DataSet)
                    If ds.Tables.Count > 0 Then Return ds.Tables(0)
                    Return Nothing
                End If
                Return m_dataSource
            End Get
        End Property

        ''' <summary>The rows in the order the grid shows them.</summary>
        Friend Function GetList() As System.Collections.IList
            Dim src As Object = BindingSourceObject
            If src Is Nothing Then Return Nothing
            Return TryCast(ListBindingHelper.GetList(src), System.Collections.IList)
        End Function

        Friend Function GetRowItem(ByVal rowHandle As Integer) As Object
            Dim list As System.Collections.IList = GetList()
            If list Is Nothing OrElse rowHandle < 0 OrElse rowHandle >= list.Count Then Return Nothing
            Return list(rowHandle)
        End Function

        Friend Shared Function GetItemValue(ByVal item As Object, ByVal fieldName As String) As Object
            If item Is Nothing OrElse String.IsNullOrEmpty(fieldName) Then Return Nothing
            If TypeOf item Is DataRowView Then
                Dim drv As DataRowView = CType(item, DataRowView)
                If Not drv.Row.Table.Columns.Contains(fieldName) Then Return Nothing
                Return drv(fieldName)
            End If
            Dim pd As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(item).Find(fieldName, True)
            If pd Is Nothing Then Return Nothing
            Return pd.GetValue(item)
        End Function

        Friend Shared Sub SetItemValue(ByVal item As Object, ByVal fieldName As String, ByVal value As Object)
            If item Is Nothing OrElse String.IsNullOrEmpty(fieldName) Then Return
            If TypeOf item Is DataRowView Then
                Dim row As DataRow = CType(item, DataRowView).Row
                If Not row.Table.Columns.Contains(fieldName) Then Return
                row(fieldName) = If(value, DBNull.Value)
                Return
            End If
            Dim pd As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(item).Find(fieldName, True)
            If pd Is Nothing OrElse pd.IsReadOnly Then Return
            pd.SetValue(item, value)
        End Sub

        ''' <summary>Rebuilds the grid's columns from the view and binds the data again.</summary>
        Friend Sub RefreshLayout()
            If m_initCount > 0 Then Return
            Dim v As DevExpress.XtraGrid.Views.Grid.GridView = View
            If v IsNot Nothing AndAlso v.IsInitializing Then Return

            Dim focused As Integer = -1
            If Grid.CurrentCell IsNot Nothing Then focused = Grid.CurrentCell.RowIndex
            Grid.DataSource = Nothing
            Grid.Columns.Clear()
            If v Is Nothing Then Return

            Grid.ColumnHeadersVisible = v.OptionsView.ShowColumnHeaders
            Grid.RowHeadersVisible = v.OptionsView.ShowIndicator
            Grid.ReadOnly = Not v.OptionsBehavior.Editable
            If v.OptionsSelection.EnableAppearanceFocusedRow Then
                Grid.DefaultCellStyle.SelectionBackColor = SystemColors.Highlight
                Grid.DefaultCellStyle.SelectionForeColor = SystemColors.HighlightText
            Else
                Grid.DefaultCellStyle.SelectionBackColor = Grid.DefaultCellStyle.BackColor
                Grid.DefaultCellStyle.SelectionForeColor = Grid.DefaultCellStyle.ForeColor
            End If

            Dim src As Object = BindingSourceObject
            Dim props As System.ComponentModel.PropertyDescriptorCollection = Nothing
            If src IsNot Nothing Then props = ListBindingHelper.GetListItemProperties(src)

            Dim cols As New List(Of DevExpress.XtraGrid.Columns.GridColumn)
            For Each c As DevExpress.XtraGrid.Columns.GridColumn In v.Columns
                If c.Visible Then cols.Add(c)
            Next
            cols.Sort(Function(a, b) a.VisibleIndex.CompareTo(b.VisibleIndex))

            For Each c As DevExpress.XtraGrid.Columns.GridColumn In cols
                Dim dataType As Type = Nothing
                If props IsNot Nothing AndAlso Not String.IsNullOrEmpty(c.FieldName) Then
                    Dim pd As System.ComponentModel.PropertyDescriptor = props.Find(c.FieldName, True)
                    If pd IsNot Nothing Then dataType = pd.PropertyType
                End If
                Dim dc As DataGridViewColumn
                If TypeOf c.ColumnEdit Is DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit OrElse
                   (dataType IsNot Nothing AndAlso (GetType(Image).IsAssignableFrom(dataType) OrElse dataType Is GetType(Byte()))) Then
                    Dim ic As New DataGridViewImageColumn()
                    ic.ImageLayout = DataGridViewImageCellLayout.Normal
                    ic.DefaultCellStyle.NullValue = Nothing
                    ic.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    dc = ic
                ElseIf dataType Is GetType(Boolean) AndAlso c.ColumnEdit Is Nothing Then
                    dc = New DataGridViewCheckBoxColumn()
                Else
                    dc = New DataGridViewTextBoxColumn()
                End If
                dc.Tag = c
                dc.Name = If(String.IsNullOrEmpty(c.Name), c.FieldName, c.Name)
                dc.DataPropertyName = c.FieldName
                dc.HeaderText = c.DisplayCaption
                dc.ReadOnly = Not c.OptionsColumn.AllowEdit
                If v.OptionsCustomization.AllowSort AndAlso c.OptionsColumn.AllowSort <> DevExpress.Utils.DefaultBoolean.False Then
                    dc.SortMode = DataGridViewColumnSortMode.Automatic
                Else
                    dc.SortMode = DataGridViewColumnSortMode.NotSortable
                End If
                dc.MinimumWidth = Math.Max(2, c.MinWidth)
                If c.MaxWidth > 0 OrElse Not c.OptionsColumn.AllowSize Then
                    dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    Dim w As Integer = c.Width
                    If c.MaxWidth > 0 Then w = Math.Min(w, c.MaxWidth)
                    dc.Width = Math.Max(dc.MinimumWidth, w)
                    dc.Resizable = DataGridViewTriState.False
                Else
                    dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    dc.FillWeight = Math.Max(1, c.Width)
                End If
                Grid.Columns.Add(dc)
            Next

            If src IsNot Nothing Then
                Grid.DataSource = src
                If focused >= 0 Then v.FocusedRowHandle = focused
            End If
        End Sub

        Friend Function FindColumn(ByVal dgvColumnIndex As Integer) As DevExpress.XtraGrid.Columns.GridColumn
            If dgvColumnIndex < 0 OrElse dgvColumnIndex >= Grid.Columns.Count Then Return Nothing
            Return TryCast(Grid.Columns(dgvColumnIndex).Tag, DevExpress.XtraGrid.Columns.GridColumn)
        End Function

        Private Sub OnCellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If TypeOf Grid.Columns(e.ColumnIndex) Is DataGridViewImageColumn Then
                Dim img As Image = DevExpress.XtraEditors.PictureEdit.ToImage(e.Value)
                If img Is Nothing Then
                    If s_blankImage Is Nothing Then s_blankImage = New Bitmap(1, 1)
                    img = s_blankImage
                End If
                e.Value = img
                e.FormattingApplied = True
            End If
        End Sub

        ''' <summary>Draws cells whose editor (after CustomRowCellEdit) is a progress bar.</summary>
        Private Sub OnCellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim v As DevExpress.XtraGrid.Views.Grid.GridView = View
            Dim col As DevExpress.XtraGrid.Columns.GridColumn = FindColumn(e.ColumnIndex)
            If v Is Nothing OrElse col Is Nothing Then Return
            Dim editor As DevExpress.XtraEditors.Repository.RepositoryItem = v.GetCellEditor(e.RowIndex, col)
            Dim bar As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar = TryCast(editor, DevExpress.XtraEditors.Repository.RepositoryItemProgressBar)
            If bar Is Nothing Then Return

            e.PaintBackground(e.CellBounds, (e.State And DataGridViewElementStates.Selected) <> 0)
            Dim value As Double = 0
            Dim raw As Object = GetItemValue(GetRowItem(e.RowIndex), col.FieldName)
            If raw IsNot Nothing AndAlso Not IsDBNull(raw) Then
                Double.TryParse(Convert.ToString(raw, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, value)
            End If
            Dim range As Double = bar.Maximum - bar.Minimum
            Dim fraction As Double = 0
            If range > 0 Then fraction = Math.Max(0, Math.Min(1, (value - bar.Minimum) / range))
            Dim r As Rectangle = e.CellBounds
            r.Inflate(-2, -3)
            If r.Width > 2 AndAlso r.Height > 2 Then
                e.Graphics.FillRectangle(SystemBrushes.Window, r)
                Dim filled As New Rectangle(r.X, r.Y, CInt(r.Width * fraction), r.Height)
                Using b As New SolidBrush(Color.FromArgb(96, 160, 224))
                    e.Graphics.FillRectangle(b, filled)
                End Using
                If bar.BorderStyle <> DevExpress.XtraEditors.Controls.BorderStyles.NoBorder Then
                    e.Graphics.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1)
                End If
                If bar.ShowTitle Then
                    TextRenderer.DrawText(e.Graphics, CInt(fraction * 100).ToString() & "%", Grid.Font, r, SystemColors.ControlText,
                                          TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                End If
            End If
            e.Handled = True
        End Sub
    End Class

    Public Class ViewRepositoryCollection
        Inherits System.Collections.ObjectModel.Collection(Of DevExpress.XtraGrid.Views.Base.BaseView)

        Public Sub AddRange(ByVal views As DevExpress.XtraGrid.Views.Base.BaseView())
            For Each v As DevExpress.XtraGrid.Views.Base.BaseView In views
                Add(v)
            Next
        End Sub
    End Class

    ''' <summary>The DataGridView inside a GridControl (double-buffered).</summary>
    Friend Class GridDataGridView
        Inherits DataGridView

        Public Sub New()
            DoubleBuffered = True
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    Public Enum GridAnimationType
        [Default] = 0
        AnimateAllContent = 1
        AnimateFocusedItem = 2
        NeverAnimate = 3
    End Enum

    Public Class BaseView
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Private m_grid As DevExpress.XtraGrid.GridControl
        Private m_initCount As Integer

        Public Property Name As String = String.Empty

        Public Property GridControl As DevExpress.XtraGrid.GridControl
            Get
                Return m_grid
            End Get
            Set(ByVal value As DevExpress.XtraGrid.GridControl)
                If m_grid Is value Then Return
                m_grid = value
                If value IsNot Nothing AndAlso value.MainView Is Nothing Then value.MainView = Me
                OnLayoutChanged()
            End Set
        End Property

        Friend ReadOnly Property IsInitializing As Boolean
            Get
                Return m_initCount > 0
            End Get
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            m_initCount += 1
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            If m_initCount > 0 Then m_initCount -= 1
            OnLayoutChanged()
        End Sub

        ''' <summary>Called when columns or options change, so the grid shows them.</summary>
        Friend Sub OnLayoutChanged()
            If m_initCount > 0 OrElse m_grid Is Nothing OrElse m_grid.MainView IsNot Me Then Return
            m_grid.RefreshLayout()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Enum DrawFocusRectStyle
        None = 0
        CellFocus = 1
        RowFocus = 2
        RowFullFocus = 3
    End Enum

    Public Class CustomRowCellEditEventArgs
        Inherits EventArgs

        Public Sub New(ByVal rowHandle As Integer, ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal repositoryItem As DevExpress.XtraEditors.Repository.RepositoryItem)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.RepositoryItem = repositoryItem
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As DevExpress.XtraGrid.Columns.GridColumn
        Public Property RepositoryItem As DevExpress.XtraEditors.Repository.RepositoryItem
    End Class

    Public Delegate Sub CustomRowCellEditEventHandler(ByVal sender As Object, ByVal e As CustomRowCellEditEventArgs)

    ''' <summary>Base for the option groups: any change makes the grid lay itself out again.</summary>
    Public Class ViewOptionsBase
        Private ReadOnly m_view As DevExpress.XtraGrid.Views.Base.BaseView

        Friend Sub New(ByVal view As DevExpress.XtraGrid.Views.Base.BaseView)
            m_view = view
        End Sub

        Protected Sub Changed()
            m_view.OnLayoutChanged()
        End Sub
    End Class

    Public Class GridOptionsView
        Inherits ViewOptionsBase

        Private m_showColumnHeaders As Boolean = True
        Private m_showIndicator As Boolean = True

        Friend Sub New(ByVal view As DevExpress.XtraGrid.Views.Base.BaseView)
            MyBase.New(view)
        End Sub

        Public Property ShowGroupPanel As Boolean = True
        Public Property AnimationType As DevExpress.XtraGrid.Views.Base.GridAnimationType

        Public Property ShowColumnHeaders As Boolean
            Get
                Return m_showColumnHeaders
            End Get
            Set(ByVal value As Boolean)
                m_showColumnHeaders = value
                Changed()
            End Set
        End Property

        Public Property ShowIndicator As Boolean
            Get
                Return m_showIndicator
            End Get
            Set(ByVal value As Boolean)
                m_showIndicator = value
                Changed()
            End Set
        End Property
    End Class

    Public Class GridOptionsBehavior
        Inherits ViewOptionsBase

        Private m_editable As Boolean = True

        Friend Sub New(ByVal view As DevExpress.XtraGrid.Views.Base.BaseView)
            MyBase.New(view)
        End Sub

        Public Property Editable As Boolean
            Get
                Return m_editable
            End Get
            Set(ByVal value As Boolean)
                m_editable = value
                Changed()
            End Set
        End Property
    End Class

    Public Class GridOptionsCustomization
        Inherits ViewOptionsBase

        Private m_allowSort As Boolean = True

        Friend Sub New(ByVal view As DevExpress.XtraGrid.Views.Base.BaseView)
            MyBase.New(view)
        End Sub

        Public Property AllowColumnMoving As Boolean = True
        Public Property AllowGroup As Boolean = True
        Public Property AllowQuickHideColumns As Boolean = True

        Public Property AllowSort As Boolean
            Get
                Return m_allowSort
            End Get
            Set(ByVal value As Boolean)
                m_allowSort = value
                Changed()
            End Set
        End Property
    End Class

    Public Class GridOptionsMenu
        Inherits ViewOptionsBase

        Friend Sub New(ByVal view As DevExpress.XtraGrid.Views.Base.BaseView)
            MyBase.New(view)
        End Sub

        Public Property EnableGroupPanelMenu As Boolean = True
    End Class

    Public Class GridOptionsSelection
        Inherits ViewOptionsBase

        Private m_focusedRow As Boolean = True

        Friend Sub New(ByVal view As DevExpress.XtraGrid.Views.Base.BaseView)
            MyBase.New(view)
        End Sub

        Public Property UseIndicatorForSelection As Boolean = True
        Public Property EnableAppearanceFocusedCell As Boolean = True

        ''' <summary>False draws the focused row like the others.</summary>
        Public Property EnableAppearanceFocusedRow As Boolean
            Get
                Return m_focusedRow
            End Get
            Set(ByVal value As Boolean)
                m_focusedRow = value
                Changed()
            End Set
        End Property
    End Class

    Public Class GridView
        Inherits DevExpress.XtraGrid.Views.Base.BaseView

        Private ReadOnly m_columns As DevExpress.XtraGrid.Columns.GridColumnCollection
        Private ReadOnly m_optionsView As GridOptionsView
        Private ReadOnly m_optionsBehavior As GridOptionsBehavior
        Private ReadOnly m_optionsCustomization As GridOptionsCustomization
        Private ReadOnly m_optionsMenu As GridOptionsMenu
        Private ReadOnly m_optionsSelection As GridOptionsSelection
        Private m_focusedRow As Integer

        Public Event CustomRowCellEdit As CustomRowCellEditEventHandler

        Public Sub New()
            m_columns = New DevExpress.XtraGrid.Columns.GridColumnCollection(Me)
            m_optionsView = New GridOptionsView(Me)
            m_optionsBehavior = New GridOptionsBehavior(Me)
            m_optionsCustomization = New GridOptionsCustomization(Me)
            m_optionsMenu = New GridOptionsMenu(Me)
            m_optionsSelection = New GridOptionsSelection(Me)
        End Sub

        Public ReadOnly Property Columns As DevExpress.XtraGrid.Columns.GridColumnCollection
            Get
                Return m_columns
            End Get
        End Property

        ''' <summary>Image list for the view (kept only).</summary>
        Public Property Images As Object
        Public Property FocusRectStyle As DrawFocusRectStyle = DrawFocusRectStyle.CellFocus

        Public ReadOnly Property OptionsView As GridOptionsView
            Get
                Return m_optionsView
            End Get
        End Property

        Public ReadOnly Property OptionsBehavior As GridOptionsBehavior
            Get
                Return m_optionsBehavior
            End Get
        End Property

        Public ReadOnly Property OptionsCustomization As GridOptionsCustomization
            Get
                Return m_optionsCustomization
            End Get
        End Property

        Public ReadOnly Property OptionsMenu As GridOptionsMenu
            Get
                Return m_optionsMenu
            End Get
        End Property

        Public ReadOnly Property OptionsSelection As GridOptionsSelection
            Get
                Return m_optionsSelection
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                If GridControl Is Nothing Then Return 0
                Dim list As System.Collections.IList = GridControl.GetList()
                If list Is Nothing Then Return 0
                Return list.Count
            End Get
        End Property

        Public Function GetRowCellValue(ByVal rowHandle As Integer, ByVal fieldName As String) As Object
            If GridControl Is Nothing Then Return Nothing
            Return DevExpress.XtraGrid.GridControl.GetItemValue(GridControl.GetRowItem(rowHandle), fieldName)
        End Function

        Public Sub SetRowCellValue(ByVal rowHandle As Integer, ByVal fieldName As String, ByVal value As Object)
            If GridControl Is Nothing Then Return
            Dim item As Object = GridControl.GetRowItem(rowHandle)
            If item Is Nothing Then Return
            DevExpress.XtraGrid.GridControl.SetItemValue(item, fieldName, value)
            If rowHandle < GridControl.Grid.Rows.Count Then GridControl.Grid.InvalidateRow(rowHandle)
        End Sub

        ''' <summary>The focused row; setting it moves the grid's current row there and scrolls to it.</summary>
        Public Property FocusedRowHandle As Integer
            Get
                Dim count As Integer = RowCount
                If count = 0 Then Return DevExpress.XtraGrid.GridControl.InvalidRowHandle
                Dim cell As DataGridViewCell = GridControl.Grid.CurrentCell
                If cell IsNot Nothing AndAlso cell.RowIndex >= 0 AndAlso cell.RowIndex < count Then Return cell.RowIndex
                Return Math.Max(0, Math.Min(m_focusedRow, count - 1))
            End Get
            Set(ByVal value As Integer)
                m_focusedRow = value
                If GridControl Is Nothing Then Return
                Dim g As DataGridView = GridControl.Grid
                If value < 0 OrElse value >= g.Rows.Count Then Return
                For Each c As DataGridViewColumn In g.Columns
                    If c.Visible Then
                        Try
                            g.CurrentCell = g(c.Index, value)
                        Catch ex As InvalidOperationException
                            ' The grid is committing an edit; the stored handle still answers the getter.
                        End Try
                        Exit For
                    End If
                Next
            End Set
        End Property

        Public Sub SelectRow(ByVal rowHandle As Integer)
            If GridControl Is Nothing Then Return
            Dim g As DataGridView = GridControl.Grid
            If rowHandle >= 0 AndAlso rowHandle < g.Rows.Count Then g.Rows(rowHandle).Selected = True
        End Sub

        ''' <summary>What lies at a point of the grid control's client area.</summary>
        Public Function CalcHitInfo(ByVal pt As Point) As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            Dim info As New DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo()
            If GridControl Is Nothing Then Return info
            Dim g As DataGridView = GridControl.Grid
            Dim local As Point = g.PointToClient(GridControl.PointToScreen(pt))
            If Not g.IsHandleCreated Then local = New Point(pt.X - g.Left, pt.Y - g.Top)
            Dim hit As DataGridView.HitTestInfo = g.HitTest(local.X, local.Y)
            If hit.RowIndex >= 0 Then info.RowHandle = hit.RowIndex
            info.InRowCell = hit.Type = DataGridViewHitTestType.Cell
            info.InRow = hit.RowIndex >= 0 AndAlso (hit.Type = DataGridViewHitTestType.Cell OrElse hit.Type = DataGridViewHitTestType.RowHeader)
            info.Column = GridControl.FindColumn(hit.ColumnIndex)
            Return info
        End Function

        Public Function CalcHitInfo(ByVal x As Integer, ByVal y As Integer) As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            Return CalcHitInfo(New Point(x, y))
        End Function

        ''' <summary>The editor a cell is drawn with: the column's, unless CustomRowCellEdit swaps it.</summary>
        Friend Function GetCellEditor(ByVal rowHandle As Integer, ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As DevExpress.XtraEditors.Repository.RepositoryItem
            Dim args As New CustomRowCellEditEventArgs(rowHandle, column, column.ColumnEdit)
            RaiseEvent CustomRowCellEdit(Me, args)
            Return args.RepositoryItem
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    Public Class GridHitInfo
        Public Property RowHandle As Integer = DevExpress.XtraGrid.GridControl.InvalidRowHandle
        Public Property Column As DevExpress.XtraGrid.Columns.GridColumn
        Public Property InRow As Boolean
        Public Property InRowCell As Boolean
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    Public Class OptionsColumn
        Private ReadOnly m_column As GridColumn
        Private m_allowEdit As Boolean = True
        Private m_allowSize As Boolean = True
        Private m_allowSort As DevExpress.Utils.DefaultBoolean = DevExpress.Utils.DefaultBoolean.Default
        Private m_showCaption As Boolean = True

        Friend Sub New(ByVal column As GridColumn)
            m_column = column
        End Sub

        Public Property AllowFocus As Boolean = True
        Public Property AllowMove As Boolean = True
        Public Property AllowGroup As DevExpress.Utils.DefaultBoolean = DevExpress.Utils.DefaultBoolean.Default

        Public Property AllowEdit As Boolean
            Get
                Return m_allowEdit
            End Get
            Set(ByVal value As Boolean)
                m_allowEdit = value
                m_column.OnChanged()
            End Set
        End Property

        Public Property AllowSize As Boolean
            Get
                Return m_allowSize
            End Get
            Set(ByVal value As Boolean)
                m_allowSize = value
                m_column.OnChanged()
            End Set
        End Property

        Public Property AllowSort As DevExpress.Utils.DefaultBoolean
            Get
                Return m_allowSort
            End Get
            Set(ByVal value As DevExpress.Utils.DefaultBoolean)
                m_allowSort = value
                m_column.OnChanged()
            End Set
        End Property

        Public Property ShowCaption As Boolean
            Get
                Return m_showCaption
            End Get
            Set(ByVal value As Boolean)
                m_showCaption = value
                m_column.OnChanged()
            End Set
        End Property
    End Class

    ''' <summary>A grid column: shown when Visible, in VisibleIndex order, bound to FieldName.</summary>
    Public Class GridColumn
        Inherits System.ComponentModel.Component

        Private m_caption As String = String.Empty
        Private m_fieldName As String = String.Empty
        Private m_visibleIndex As Integer = -1
        Private m_width As Integer = 75
        Private m_minWidth As Integer = 20
        Private m_maxWidth As Integer
        Private m_columnEdit As DevExpress.XtraEditors.Repository.RepositoryItem
        Private ReadOnly m_options As OptionsColumn
        Friend m_view As DevExpress.XtraGrid.Views.Grid.GridView

        Public Sub New()
            m_options = New OptionsColumn(Me)
        End Sub

        Public Property Name As String = String.Empty

        Public ReadOnly Property View As DevExpress.XtraGrid.Views.Grid.GridView
            Get
                Return m_view
            End Get
        End Property

        Public ReadOnly Property OptionsColumn As OptionsColumn
            Get
                Return m_options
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
                    If m_view IsNot Nothing Then
                        For Each c As GridColumn In m_view.Columns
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

        Public Property MinWidth As Integer
            Get
                Return m_minWidth
            End Get
            Set(ByVal value As Integer)
                m_minWidth = value
                OnChanged()
            End Set
        End Property

        Public Property MaxWidth As Integer
            Get
                Return m_maxWidth
            End Get
            Set(ByVal value As Integer)
                m_maxWidth = value
                OnChanged()
            End Set
        End Property

        ''' <summary>The editor the column's cells are shown with (picture edit, progress bar...).</summary>
        Public Property ColumnEdit As DevExpress.XtraEditors.Repository.RepositoryItem
            Get
                Return m_columnEdit
            End Get
            Set(ByVal value As DevExpress.XtraEditors.Repository.RepositoryItem)
                m_columnEdit = value
                OnChanged()
            End Set
        End Property

        ''' <summary>Header text: the caption, else the field name; empty when ShowCaption is off.</summary>
        Friend ReadOnly Property DisplayCaption As String
            Get
                If Not m_options.ShowCaption Then Return String.Empty
                If m_caption.Length > 0 Then Return m_caption
                Return m_fieldName
            End Get
        End Property

        Friend Sub OnChanged()
            If m_view IsNot Nothing Then m_view.OnLayoutChanged()
        End Sub
    End Class

    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)

        Private ReadOnly m_view As DevExpress.XtraGrid.Views.Grid.GridView

        Friend Sub New(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
            m_view = view
        End Sub

        Public Sub AddRange(ByVal columns As GridColumn())
            For Each c As GridColumn In columns
                Add(c)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As GridColumn)
            MyBase.InsertItem(index, item)
            item.m_view = m_view
            m_view.OnLayoutChanged()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Me(index).m_view = Nothing
            MyBase.RemoveItem(index)
            m_view.OnLayoutChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each c As GridColumn In Me
                c.m_view = Nothing
            Next
            MyBase.ClearItems()
            m_view.OnLayoutChanged()
        End Sub
    End Class

End Namespace
