' Stand-in for the DevExpress WinForms suite (DevExpress.XtraGrid: GridControl, GridView, GridColumn).
' GridControl binds its DataGridView to DataSource; its columns are the view's visible GridColumns
' in VisibleIndex order. Picture-edit columns (or Image data) show images, and progress-bar
' columns are drawn as bars. Row handles are the rows' positions in the grid.
Namespace DevExpress.XtraGrid

    Public Class GridControl
        Inherits DevExpress.Data.BoundControl

        ''' <summary>The handle returned when no row is meant.</summary>
        Friend Const InvalidRowHandle As Integer = -2147483648

        Private Shared ReadOnly s_blankImage As Image = New Bitmap(1, 1)
        Private m_mainView As DevExpress.XtraGrid.Views.Base.BaseView

        Public Sub New()
            Grid.AutoGenerateColumns = False
            Grid.AllowUserToOrderColumns = False
            Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Grid.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
            Grid.RowHeadersWidth = 24
            AddHandler Grid.CellFormatting, AddressOf OnCellFormatting
            AddHandler Grid.CellPainting, AddressOf OnCellPainting
        End Sub

        Public Property MainView As DevExpress.XtraGrid.Views.Base.BaseView
            Get
                Return m_mainView
            End Get
            Set(ByVal value As DevExpress.XtraGrid.Views.Base.BaseView)
                m_mainView = value
                If value IsNot Nothing AndAlso value.GridControl IsNot Me Then value.GridControl = Me
                RefreshData()
            End Set
        End Property

        ''' <summary>Kept only; the columns' ColumnEdit items are what the grid uses.</summary>
        Public ReadOnly Property RepositoryItems As New DevExpress.Utils.ItemCollection(Of DevExpress.XtraEditors.Repository.RepositoryItem)()

        ''' <summary>Kept only; MainView is the view shown.</summary>
        Public ReadOnly Property ViewCollection As New DevExpress.Utils.ItemCollection(Of DevExpress.XtraGrid.Views.Base.BaseView)()

        Private ReadOnly Property View As DevExpress.XtraGrid.Views.Grid.GridView
            Get
                Return TryCast(m_mainView, DevExpress.XtraGrid.Views.Grid.GridView)
            End Get
        End Property

        Friend Function GetRowItem(ByVal rowHandle As Integer) As Object
            Dim list As System.Collections.IList = GetList()
            If list Is Nothing OrElse rowHandle < 0 OrElse rowHandle >= list.Count Then Return Nothing
            Return list(rowHandle)
        End Function

        ''' <summary>Rebuilds the grid's columns from the view and binds the data again, keeping the focused row.</summary>
        Friend Overrides Sub ShowData()
            Dim v As DevExpress.XtraGrid.Views.Grid.GridView = View
            Dim focused As Integer = -1
            If Grid.CurrentCell IsNot Nothing Then focused = Grid.CurrentCell.RowIndex
            Grid.DataSource = Nothing
            If v Is Nothing Then
                Grid.Columns.Clear()
                Return
            End If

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
            Grid.ShowColumns(v.Columns, GetItemProperties())

            If DataSource IsNot Nothing Then
                Grid.DataSource = DataSource
                If focused >= 0 Then v.FocusedRowHandle = focused
            End If
        End Sub

        Friend Function FindColumn(ByVal dgvColumnIndex As Integer) As DevExpress.XtraGrid.Columns.GridColumn
            If dgvColumnIndex < 0 OrElse dgvColumnIndex >= Grid.Columns.Count Then Return Nothing
            Return TryCast(Grid.Columns(dgvColumnIndex).Tag, DevExpress.XtraGrid.Columns.GridColumn)
        End Function

        ''' <summary>Image cells without an image show a blank one, not the missing-image cross.</summary>
        Private Sub OnCellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse Not TypeOf Grid.Columns(e.ColumnIndex) Is DataGridViewImageColumn Then Return
            e.Value = If(TryCast(e.Value, Image), s_blankImage)
            e.FormattingApplied = True
        End Sub

        ''' <summary>Draws cells whose editor (after CustomRowCellEdit) is a progress bar.</summary>
        Private Sub OnCellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim v As DevExpress.XtraGrid.Views.Grid.GridView = View
            Dim col As DevExpress.XtraGrid.Columns.GridColumn = FindColumn(e.ColumnIndex)
            If v Is Nothing OrElse col Is Nothing Then Return
            Dim bar As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar = TryCast(v.GetCellEditor(e.RowIndex, col), DevExpress.XtraEditors.Repository.RepositoryItemProgressBar)
            If bar Is Nothing Then Return

            e.PaintBackground(e.CellBounds, (e.State And DataGridViewElementStates.Selected) <> 0)
            Dim value As Double = 0
            Dim raw As Object = GetValue(GetRowItem(e.RowIndex), col.FieldName)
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

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    Public Enum GridAnimationType
        AnimateAllContent = 1
    End Enum

    ''' <summary>A view of a GridControl; the grid shows it when it is the grid's MainView.</summary>
    Public Class BaseView
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Private m_grid As DevExpress.XtraGrid.GridControl

        Public Property Name As String = String.Empty

        Public Property GridControl As DevExpress.XtraGrid.GridControl
            Get
                Return m_grid
            End Get
            Set(ByVal value As DevExpress.XtraGrid.GridControl)
                If m_grid Is value Then Return
                m_grid = value
                ' Becoming the grid's MainView shows the view.
                If value IsNot Nothing AndAlso value.MainView Is Nothing Then value.MainView = Me
            End Set
        End Property

        ''' <summary>The designer sets the whole view before any EndInit, so the grid control's EndInit shows it.</summary>
        Private Sub Initialize() Implements System.ComponentModel.ISupportInitialize.BeginInit, System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Enum DrawFocusRectStyle
        None = 0
    End Enum

    Public Class CustomRowCellEditEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal rowHandle As Integer, ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal repositoryItem As DevExpress.XtraEditors.Repository.RepositoryItem)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.RepositoryItem = repositoryItem
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As DevExpress.XtraGrid.Columns.GridColumn
        Public Property RepositoryItem As DevExpress.XtraEditors.Repository.RepositoryItem
    End Class

    ''' <summary>ShowColumnHeaders and ShowIndicator are used; the others are kept only.</summary>
    Public Class GridOptionsView
        Public Property ShowColumnHeaders As Boolean = True
        Public Property ShowIndicator As Boolean = True
        Public Property ShowGroupPanel As Boolean = True
        Public Property AnimationType As DevExpress.XtraGrid.Views.Base.GridAnimationType
    End Class

    ''' <summary>Editable off makes every cell read-only.</summary>
    Public Class GridOptionsBehavior
        Public Property Editable As Boolean = True
    End Class

    ''' <summary>Kept only: columns cannot be moved, grouped, hidden or sorted here.</summary>
    Public Class GridOptionsCustomization
        Public Property AllowColumnMoving As Boolean = True
        Public Property AllowGroup As Boolean = True
        Public Property AllowQuickHideColumns As Boolean = True
        Public Property AllowSort As Boolean = True
    End Class

    ''' <summary>Kept only.</summary>
    Public Class GridOptionsMenu
        Public Property EnableGroupPanelMenu As Boolean = True
    End Class

    ''' <summary>EnableAppearanceFocusedRow off draws the focused row like the others; the others are kept only.</summary>
    Public Class GridOptionsSelection
        Public Property EnableAppearanceFocusedRow As Boolean = True
        Public Property EnableAppearanceFocusedCell As Boolean = True
        Public Property UseIndicatorForSelection As Boolean = True
    End Class

    Public Class GridView
        Inherits DevExpress.XtraGrid.Views.Base.BaseView

        Private m_focusedRow As Integer

        Public Event CustomRowCellEdit(ByVal sender As Object, ByVal e As CustomRowCellEditEventArgs)

        Public ReadOnly Property Columns As New DevExpress.Utils.ItemCollection(Of DevExpress.XtraGrid.Columns.GridColumn)()

        ''' <summary>Image list for the view (kept only).</summary>
        Public Property Images As Object
        Public Property FocusRectStyle As DrawFocusRectStyle
        Public ReadOnly Property OptionsView As New GridOptionsView()
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior()
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization()
        Public ReadOnly Property OptionsMenu As New GridOptionsMenu()
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection()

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
            Return DevExpress.XtraGrid.GridControl.GetValue(GridControl.GetRowItem(rowHandle), fieldName)
        End Function

        ''' <summary>
        ''' The real GridView.SetRowCellValue raises CellValueChanged once the value is written, but
        ''' this stub raises no event. It only writes through the row item and repaints the row, so
        ''' handlers that react to cell changes will not run here.
        ''' </summary>
        Public Sub SetRowCellValue(ByVal rowHandle As Integer, ByVal fieldName As String, ByVal value As Object)
            If GridControl Is Nothing Then Return
            DevExpress.XtraGrid.GridControl.SetValue(GridControl.GetRowItem(rowHandle), fieldName, value)
            If rowHandle >= 0 AndAlso rowHandle < GridControl.Grid.Rows.Count Then GridControl.Grid.InvalidateRow(rowHandle)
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

        ''' <summary>The row at a point of the grid control's client area.</summary>
        Public Function CalcHitInfo(ByVal x As Integer, ByVal y As Integer) As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            Dim rowHandle As Integer = DevExpress.XtraGrid.GridControl.InvalidRowHandle
            If GridControl IsNot Nothing Then
                Dim g As DataGridView = GridControl.Grid
                Dim hit As DataGridView.HitTestInfo = g.HitTest(x - g.Left, y - g.Top)
                If hit.RowIndex >= 0 Then rowHandle = hit.RowIndex
            End If
            Return New DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo(rowHandle)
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
        Friend Sub New(ByVal rowHandle As Integer)
            Me.RowHandle = rowHandle
        End Sub

        Public ReadOnly Property RowHandle As Integer
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    ''' <summary>A grid column; MinWidth, MaxWidth and AllowSize off fix its width.</summary>
    Public Class GridColumn
        Inherits DevExpress.Data.BoundColumn

        Public Sub New()
            MyBase.New(75)
        End Sub

        Public Property MinWidth As Integer = 20
        Public Property MaxWidth As Integer

        ''' <summary>The editor the column's cells are shown with (picture edit, progress bar...).</summary>
        Public Property ColumnEdit As DevExpress.XtraEditors.Repository.RepositoryItem

        ''' <summary>An image column for a picture edit or Image data, else the shared kinds; bound to FieldName.</summary>
        Friend Overrides Function CreateGridColumn(ByVal pd As System.ComponentModel.PropertyDescriptor) As DataGridViewColumn
            Dim dc As DataGridViewColumn
            If TypeOf ColumnEdit Is DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit OrElse
               (pd IsNot Nothing AndAlso GetType(Image).IsAssignableFrom(pd.PropertyType)) Then
                Dim ic As New DataGridViewImageColumn()
                ic.ImageLayout = DataGridViewImageCellLayout.Normal
                ic.DefaultCellStyle.NullValue = Nothing
                ic.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                dc = Configure(ic, pd)
            Else
                dc = MyBase.CreateGridColumn(pd)
            End If
            dc.DataPropertyName = FieldName
            dc.MinimumWidth = Math.Max(2, MinWidth)
            If MaxWidth > 0 OrElse Not OptionsColumn.AllowSize Then
                dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                dc.Width = Math.Max(dc.MinimumWidth, If(MaxWidth > 0, Math.Min(Width, MaxWidth), Width))
                dc.Resizable = DataGridViewTriState.False
            Else
                dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If
            Return dc
        End Function
    End Class

End Namespace
