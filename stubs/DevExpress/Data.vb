' Stand-in for the DevExpress WinForms suite (DevExpress.Data: what the grid and the tree list share).
' Both show the rows of a DataTable in a DataGridView: GridControl and TreeList derive from
' BoundControl, which holds the data source and the DataGridView, and GridColumn and TreeListColumn
' from BoundColumn, which makes the DataGridView column. Columns and options are read when the
' control shows its data: at EndInit and whenever DataSource is set.
Namespace DevExpress.Data

    ''' <summary>
    ''' Column options. AllowEdit, ShowCaption and AllowSize (fixed width) are used; the others are
    ''' kept only: columns cannot be moved, grouped or sorted here.
    ''' </summary>
    Public Class OptionsColumn
        Public Property AllowEdit As Boolean = True
        Public Property AllowSize As Boolean = True
        Public Property ShowCaption As Boolean = True
        Public Property AllowFocus As Boolean = True
        Public Property AllowMove As Boolean = True
        Public Property AllowGroup As DevExpress.Utils.DefaultBoolean = DevExpress.Utils.DefaultBoolean.Default
        Public Property AllowSort As DevExpress.Utils.DefaultBoolean = DevExpress.Utils.DefaultBoolean.Default
    End Class

    ''' <summary>A column bound to FieldName, shown when Visible, in VisibleIndex order.</summary>
    Public MustInherit Class BoundColumn
        Inherits System.ComponentModel.Component

        Friend Sub New(ByVal width As Integer)
            Me.Width = width
        End Sub

        Public Property Name As String = String.Empty
        Public Property Caption As String = String.Empty
        Public Property FieldName As String = String.Empty
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer
        Public ReadOnly Property OptionsColumn As New OptionsColumn()

        ''' <summary>The DataGridView column that shows this one: check boxes for Boolean data, else text.</summary>
        Friend Overridable Function CreateGridColumn(ByVal pd As System.ComponentModel.PropertyDescriptor) As DataGridViewColumn
            If pd IsNot Nothing AndAlso pd.PropertyType Is GetType(Boolean) Then Return Configure(New DataGridViewCheckBoxColumn(), pd)
            Return Configure(New DataGridViewTextBoxColumn(), pd)
        End Function

        ''' <summary>
        ''' Sets up a DataGridView column for this one: caption (the field name when empty; none when
        ''' ShowCaption is off), read-only unless AllowEdit and the field can be written, widths
        ''' sharing the control's width in proportion to Width.
        ''' </summary>
        Friend Function Configure(ByVal dc As DataGridViewColumn, ByVal pd As System.ComponentModel.PropertyDescriptor) As DataGridViewColumn
            If pd IsNot Nothing Then dc.ValueType = pd.PropertyType
            dc.Tag = Me
            dc.HeaderText = If(Not OptionsColumn.ShowCaption, String.Empty, If(String.IsNullOrEmpty(Caption), FieldName, Caption))
            dc.ReadOnly = Not OptionsColumn.AllowEdit OrElse pd Is Nothing OrElse pd.IsReadOnly
            dc.SortMode = DataGridViewColumnSortMode.NotSortable
            dc.FillWeight = Math.Max(1, Width)
            Return dc
        End Function
    End Class

    ''' <summary>
    ''' A control that shows the rows of DataSource (a DataTable) in a DataGridView. Between
    ''' BeginInit and EndInit nothing is shown; EndInit and each change of DataSource show the data.
    ''' </summary>
    Public MustInherit Class BoundControl
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Friend ReadOnly Grid As New BoundGridView()
        Private m_dataSource As Object
        Private m_initCount As Integer

        Friend Sub New()
            Controls.Add(Grid)
        End Sub

        Public Property DataSource As Object
            Get
                Return m_dataSource
            End Get
            Set(ByVal value As Object)
                m_dataSource = value
                RefreshData()
            End Set
        End Property

        Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            m_initCount += 1
        End Sub

        Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            If m_initCount > 0 Then m_initCount -= 1
            RefreshData()
        End Sub

        ''' <summary>Shows the data again, unless BeginInit is pending.</summary>
        Friend Sub RefreshData()
            If m_initCount = 0 Then ShowData()
        End Sub

        ''' <summary>Rebuilds the DataGridView's columns and rows.</summary>
        Friend MustOverride Sub ShowData()

        ''' <summary>The rows of DataSource (DataRowViews), or Nothing.</summary>
        Friend Function GetList() As System.Collections.IList
            If m_dataSource Is Nothing Then Return Nothing
            Return TryCast(ListBindingHelper.GetList(m_dataSource), System.Collections.IList)
        End Function

        Friend Function GetItemProperties() As System.ComponentModel.PropertyDescriptorCollection
            If m_dataSource Is Nothing Then Return Nothing
            Return ListBindingHelper.GetListItemProperties(m_dataSource)
        End Function

        ''' <summary>A field of a row (a DataRowView); Nothing when there is no such row or field.</summary>
        Friend Shared Function GetValue(ByVal row As Object, ByVal fieldName As String) As Object
            Dim drv As DataRowView = TryCast(row, DataRowView)
            If drv Is Nothing OrElse String.IsNullOrEmpty(fieldName) OrElse Not drv.Row.Table.Columns.Contains(fieldName) Then Return Nothing
            Return drv(fieldName)
        End Function

        Friend Shared Sub SetValue(ByVal row As Object, ByVal fieldName As String, ByVal value As Object)
            Dim drv As DataRowView = TryCast(row, DataRowView)
            If drv Is Nothing OrElse String.IsNullOrEmpty(fieldName) OrElse Not drv.Row.Table.Columns.Contains(fieldName) Then Return
            drv.Row(fieldName) = If(value, DBNull.Value)
        End Sub
    End Class

    ''' <summary>The double-buffered DataGridView inside a BoundControl.</summary>
    Friend Class BoundGridView
        Inherits DataGridView

        Public Sub New()
            DoubleBuffered = True
            Dock = DockStyle.Fill
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            MultiSelect = False
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            BackgroundColor = SystemColors.Window
            BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            AddHandler DataError, Sub(s, e) e.ThrowException = False
        End Sub

        ''' <summary>Replaces the columns by the visible bound columns, in VisibleIndex order.</summary>
        Friend Sub ShowColumns(ByVal boundColumns As IEnumerable(Of BoundColumn), ByVal props As System.ComponentModel.PropertyDescriptorCollection)
            Columns.Clear()
            Dim shown As New List(Of BoundColumn)
            For Each c As BoundColumn In boundColumns
                If c.Visible Then shown.Add(c)
            Next
            shown.Sort(Function(a, b) a.VisibleIndex.CompareTo(b.VisibleIndex))
            For Each c As BoundColumn In shown
                Dim pd As System.ComponentModel.PropertyDescriptor = Nothing
                If props IsNot Nothing AndAlso Not String.IsNullOrEmpty(c.FieldName) Then pd = props.Find(c.FieldName, True)
                Columns.Add(c.CreateGridColumn(pd))
            Next
        End Sub
    End Class

End Namespace
