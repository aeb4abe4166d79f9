' Stand-in for DevExpress WinForms (DevExpress.XtraGrid), a commercial library that no registry
' serves: only the types and members src/ uses, on Windows Forms' own DataGridView.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace Global.DevExpress.XtraGrid
    ''' <summary>
    ''' Shows its MainView's grid, with the navigator bar below it when UseEmbeddedNavigator is set.
    ''' </summary>
    Public Class GridControl
        Inherits UserControl
        Implements ISupportInitialize

        Private _MainView As GridView
        Private _DataSource As Object
        Public ReadOnly Property ViewCollection As New List(Of BaseView)
        Public ReadOnly Property RepositoryItems As New List(Of RepositoryItemMemoExEdit)
        Public ReadOnly Property EmbeddedNavigator As New ControlNavigator With {.Dock = DockStyle.Bottom, .Visible = False}

        Public Sub New()
            Controls.Add(EmbeddedNavigator)
        End Sub

        Public Property MainView As GridView
            Get
                Return _MainView
            End Get
            Set(value As GridView)
                _MainView = value
                value.Grid.Dock = DockStyle.Fill
                Controls.Add(value.Grid)
                value.Grid.BringToFront()
                EmbeddedNavigator.View = value
            End Set
        End Property

        Public ReadOnly Property FocusedView As BaseView
            Get
                Return _MainView
            End Get
        End Property

        Public Property UseEmbeddedNavigator As Boolean
            Get
                Return EmbeddedNavigator.Visible
            End Get
            Set(value As Boolean)
                EmbeddedNavigator.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' A list whose items the view shows, one a row; setting it again rebuilds every row.
        ''' </summary>
        Public Property DataSource As Object
            Get
                Return _DataSource
            End Get
            Set(value As Object)
                _DataSource = value
                _MainView.SetRows(value)
            End Set
        End Property

        ''' <summary>
        ''' Empty here, so each setting takes effect as soon as it is made; DevExpress holds back
        ''' the control's updates until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' While enabled, colours the cells of its column whose text meets its rule.
    ''' </summary>
    Public Class GridFormatRule
        Private _Enabled As Boolean = True
        Public Property Column As GridColumn
        Public Property Rule As FormatConditionRuleValue

        Public Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(value As Boolean)
                _Enabled = value
                Column.Column.DataGridView?.Invalidate()
            End Set
        End Property
    End Class
End Namespace

Namespace Global.DevExpress.XtraGrid.Views.Base
    Public Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class CustomColumnDataEventArgs
        Inherits EventArgs
        Public Column As GridColumn
        Public IsGetData As Boolean
        Public Row As Object
        Public ListSourceRowIndex As Integer
        Public Value As Object
    End Class

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs
    End Class
End Namespace

Namespace Global.DevExpress.XtraGrid.Columns
    Public Class OptionsColumn
        Public Property AllowEdit As Boolean = True
        ' Kept only: no column menu opens.
        Public Property AllowShowHide As Boolean = True
    End Class

    Public Class GridColumn
        Private _MaxWidth As Integer = 0
        ' The DataGridView column that shows this one.
        Friend ReadOnly Column As New DataGridViewTextBoxColumn With {.SortMode = DataGridViewColumnSortMode.NotSortable, .Tag = Me}
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public ReadOnly Property OptionsColumn As New OptionsColumn
        Public Property UnboundType As UnboundColumnType = UnboundColumnType.Bound
        ''' <summary>
        ''' Never read here, so an unbound column gets its value only from the
        ''' CustomUnboundColumnData handler; DevExpress computes a column that has an
        ''' UnboundExpression from that expression.
        ''' </summary>
        Public Property UnboundExpression As String = String.Empty
        Public Property ColumnEdit As RepositoryItemMemoExEdit

        Public Property FieldName As String
            Get
                Return Column.Name
            End Get
            Set(value As String)
                Column.Name = value
            End Set
        End Property

        Public Property Caption As String
            Get
                Return Column.HeaderText
            End Get
            Set(value As String)
                Column.HeaderText = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return Column.Width
            End Get
            Set(value As Integer)
                If _MaxWidth > 0 Then
                    value = Math.Min(value, _MaxWidth)
                End If
                Column.Width = value
            End Set
        End Property

        Public Property MaxWidth As Integer
            Get
                Return _MaxWidth
            End Get
            Set(value As Integer)
                _MaxWidth = value
                Width = Column.Width
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Column.Visible
            End Get
            Set(value As Boolean)
                Column.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' The column's place among the shown columns, -1 while it is hidden.
        ''' </summary>
        Public Property VisibleIndex As Integer
            Get
                If Not Column.Visible Then
                    Return -1
                End If
                Return Column.DisplayIndex
            End Get
            Set(value As Integer)
                ' Only the display order changes here. -1 throws, since a DataGridView column's
                ' DisplayIndex cannot be negative, and a hidden column stays hidden; DevExpress
                ' hides a column given -1 and shows a hidden one given 0 or more.
                Column.DisplayIndex = value
            End Set
        End Property
    End Class
End Namespace

Namespace Global.DevExpress.XtraGrid.Views.Grid
    Public Enum DrawFocusRectStyle
        CellFocus
        RowFullFocus
    End Enum

    Public Class GridColumnCollection
        Private ReadOnly Grid As DataGridView

        Friend Sub New(grid As DataGridView)
            Me.Grid = grid
        End Sub

        Public Function AddField(fieldName As String) As GridColumn
            Dim Column As New GridColumn With {.FieldName = fieldName, .Visible = False}
            Grid.Columns.Add(Column.Column)
            Return Column
        End Function

        Default Public ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                ' A field name with no column gives Nothing from the DataGridView's collection, so
                ' reading its Tag throws here; DevExpress returns Nothing instead.
                Return Grid.Columns(fieldName).Tag
            End Get
        End Property
    End Class

    Public Class GridOptionsView
        Private ReadOnly Grid As DataGridView
        Private _AllowCellMerge As Boolean = False
        Public Property EnableAppearanceEvenRow As Boolean
        Public Property EnableAppearanceOddRow As Boolean

        Friend Sub New(grid As DataGridView)
            Me.Grid = grid
        End Sub

        ''' <summary>
        ''' While set, a cell equal to the one above it in its column shows as part of it (blank).
        ''' </summary>
        Public Property AllowCellMerge As Boolean
            Get
                Return _AllowCellMerge
            End Get
            Set(value As Boolean)
                _AllowCellMerge = value
                Grid.Invalidate()
            End Set
        End Property
    End Class

    Public Class GridOptionsSelection
        ''' <summary>
        ''' Nothing here reads this, so the focused cell never gets a look of its own; DevExpress
        ''' draws it distinctly while this is True.
        ''' </summary>
        Public Property EnableAppearanceFocusedCell As Boolean = True
    End Class

    ' Kept only: nothing in src/ groups rows.
    Public Class GridGroupSummaryItemCollection
        Inherits List(Of KeyValuePair(Of String, SummaryItemType))

        Public Overloads Sub Add(summaryType As SummaryItemType, fieldName As String)
            Add(New KeyValuePair(Of String, SummaryItemType)(fieldName, summaryType))
        End Sub
    End Class

    ''' <summary>
    ''' Shows the items of its GridControl's DataSource in a DataGridView in virtual mode: each
    ''' displayed cell asks for its value when it is painted.
    ''' </summary>
    Public Class GridView
        Inherits BaseView

        Friend WithEvents Grid As New DataGridView With {.VirtualMode = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .MultiSelect = False}
        ' The items shown, copied when the DataSource is set, so that painting never reads a list
        ' that another thread is refilling.
        Private Rows As New List(Of Object)
        Private LastFocusedRowHandle As Integer = -1
        Private _FocusRectStyle As DrawFocusRectStyle = DrawFocusRectStyle.CellFocus
        Public ReadOnly Property Columns As New GridColumnCollection(Grid)
        Public ReadOnly Property OptionsView As New GridOptionsView(Grid)
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection
        Public ReadOnly Property GroupSummary As New GridGroupSummaryItemCollection
        Public ReadOnly Property FormatRules As New List(Of GridFormatRule)
        Public Property GridControl As GridControl
        Public Property Name As String

        Public Event CustomUnboundColumnData As EventHandler(Of CustomColumnDataEventArgs)
        Public Event FocusedRowChanged As EventHandler(Of FocusedRowChangedEventArgs)

        ''' <summary>
        ''' RowFullFocus selects and shows whole rows.
        ''' </summary>
        Public Property FocusRectStyle As DrawFocusRectStyle
            Get
                Return _FocusRectStyle
            End Get
            Set(value As DrawFocusRectStyle)
                _FocusRectStyle = value
                If value = DrawFocusRectStyle.RowFullFocus Then
                    Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                Else
                    Grid.SelectionMode = DataGridViewSelectionMode.CellSelect
                End If
            End Set
        End Property

        ''' <summary>
        ''' The list index of the focused row, -1 when there is none. Set, it moves the focus to
        ''' that row, or to the first or last where the grid has fewer.
        ''' </summary>
        Public Property FocusedRowHandle As Integer
            Get
                ' This is -1 here when no cell is current; DevExpress gives
                ' GridControl.InvalidRowHandle when the view has no rows.
                Return Grid.CurrentCellAddress.Y
            End Get
            Set(value As Integer)
                If Grid.RowCount > 0 Then
                    value = Math.Max(0, Math.Min(value, Grid.RowCount - 1))
                    ' The focus keeps its column, or starts in the first shown one.
                    Dim ColumnIndex As Integer = Grid.CurrentCellAddress.X
                    If ColumnIndex < 0 Then
                        ColumnIndex = Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(Column) Column.Visible).OrderBy(Function(Column) Column.DisplayIndex).First().Index
                    End If
                    Grid.CurrentCell = Grid.Rows(value).Cells(ColumnIndex)
                End If
            End Set
        End Property

        Public Function GetRow(rowHandle As Integer) As Object
            If rowHandle < 0 OrElse rowHandle >= Rows.Count Then
                Return Nothing
            End If
            Return Rows(rowHandle)
        End Function

        Public Sub Focus()
            Grid.Focus()
        End Sub

        Friend Sub SetRows(dataSource As Object)
            If dataSource Is Nothing Then
                Rows = New List(Of Object)
            Else
                Rows = CType(dataSource, IEnumerable).Cast(Of Object).ToList()
            End If
            Grid.RowCount = 0
            Grid.RowCount = Rows.Count
            ' New rows give the grid its first focused row.
            If FocusedRowHandle < 0 Then
                FocusedRowHandle = 0
            End If
            Grid.Invalidate()
        End Sub

        ''' <summary>
        ''' The text a cell shows before merging: its item's property named by the column's
        ''' FieldName, or for an unbound column the Value the CustomUnboundColumnData handler sets.
        ''' </summary>
        Private Function GetCellText(rowIndex As Integer, column As GridColumn) As String
            Dim Value As Object
            If column.UnboundType = UnboundColumnType.Bound Then
                Value = CallByName(Rows(rowIndex), column.FieldName, CallType.Get)
            Else
                Dim Args As New CustomColumnDataEventArgs With {.Column = column, .IsGetData = True, .Row = Rows(rowIndex), .ListSourceRowIndex = rowIndex}
                RaiseEvent CustomUnboundColumnData(Me, Args)
                Value = Args.Value
            End If

            If Value Is Nothing Then
                Return String.Empty
            ElseIf column.DisplayFormat.FormatType = FormatType.DateTime AndAlso TypeOf Value Is Date Then
                Return CDate(Value).ToString(column.DisplayFormat.FormatString)
            End If
            Return Value.ToString
        End Function

        Private Sub Grid_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs) Handles Grid.CellValueNeeded
            If e.RowIndex < Rows.Count Then
                e.Value = GetCellText(e.RowIndex, Grid.Columns(e.ColumnIndex).Tag)
            End If
        End Sub

        Private Sub Grid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles Grid.CellFormatting
            Dim Column As GridColumn = Grid.Columns(e.ColumnIndex).Tag
            Dim Text As String = CStr(e.Value)

            ' Even and odd rows alternate their colours where their appearances are enabled.
            If e.RowIndex Mod 2 = 0 AndAlso OptionsView.EnableAppearanceEvenRow Then
                ' These colours are fixed here; DevExpress paints these rows with the view's
                ' even-row and odd-row appearances.
                e.CellStyle.BackColor = Color.White
            ElseIf e.RowIndex Mod 2 = 1 AndAlso OptionsView.EnableAppearanceOddRow Then
                e.CellStyle.BackColor = Color.AliceBlue
            End If

            For Each FormatRule As GridFormatRule In FormatRules
                ' Only Equal is applied here. It matches the cell's text against Value1's text and
                ' sets just the back colour; DevExpress compares the values themselves and applies
                ' the rule's whole appearance.
                If FormatRule.Enabled AndAlso FormatRule.Column Is Column AndAlso FormatRule.Rule.Condition = FormatCondition.Equal AndAlso Text = CStr(FormatRule.Rule.Value1) Then
                    e.CellStyle.BackColor = FormatRule.Rule.Appearance.BackColor
                End If
            Next

            If OptionsView.AllowCellMerge AndAlso e.RowIndex > 0 AndAlso Text = CStr(Grid.Rows(e.RowIndex - 1).Cells(e.ColumnIndex).Value) Then
                e.Value = String.Empty
                e.FormattingApplied = True
            End If
        End Sub

        Private Sub Grid_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles Grid.CellBeginEdit
            ' A cell opens for editing only where its column allows it and its editor is not
            ' read-only.
            Dim Column As GridColumn = Grid.Columns(e.ColumnIndex).Tag
            e.Cancel = Not Column.OptionsColumn.AllowEdit OrElse (Column.ColumnEdit IsNot Nothing AndAlso Column.ColumnEdit.ReadOnly)
        End Sub

        Private Sub Grid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellDoubleClick
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then
                Return
            End If
            Dim Column As GridColumn = Grid.Columns(e.ColumnIndex).Tag
            If Column.ColumnEdit IsNot Nothing Then
                Dim CellBounds As Rectangle = Grid.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
                Column.ColumnEdit.ShowPopup(Grid, CStr(Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value), Grid.PointToScreen(New Point(CellBounds.Left, CellBounds.Bottom)))
            End If
        End Sub

        Private Sub Grid_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles Grid.ColumnWidthChanged
            ' A column dragged wider than its MaxWidth goes back to it.
            Dim Column As GridColumn = e.Column.Tag
            Column.Width = e.Column.Width
        End Sub

        Private Sub Grid_CurrentCellChanged(sender As Object, e As EventArgs) Handles Grid.CurrentCellChanged
            If FocusedRowHandle <> LastFocusedRowHandle Then
                LastFocusedRowHandle = FocusedRowHandle
                RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs())
            End If
        End Sub
    End Class
End Namespace
