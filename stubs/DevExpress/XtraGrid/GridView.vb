' Stand-in for DevExpress's WinForms controls, built on Windows Forms: the grid view. It shows its grid
' control's data source in the control's DataGridView, one column per GridColumn (caption, width, cell
' alignment, display format), raises RowCellStyle for each cell it paints and applies the colours and font
' the handler sets, and filters the rows by the find box. A row handle is the row's index on screen.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace DevExpress.XtraGrid.Views.Grid
    Public Enum GridMenuType
        Column
        Row
    End Enum

    Public Class GridView
        Inherits BaseView
        Implements ISupportInitialize

        ''' <summary>The handle of no row (DevExpress's GridControl.InvalidRowHandle).</summary>
        Private Const InvalidRowHandle As Integer = Integer.MinValue

        Private _gridControl As GridControl
        Private _updateCount As Integer
        Private _filling As Boolean
        Private _lastFocused As Integer = InvalidRowHandle

        Public Sub New()
            Columns = New GridColumnCollection(Me)
            AddHandler Appearance.HeaderPanel.Changed, Sub(s, e) ApplyOptions()
        End Sub

        Public ReadOnly Property Columns As GridColumnCollection
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior()
        Public ReadOnly Property OptionsView As New GridOptionsView()
        Public ReadOnly Property OptionsFind As New GridOptionsFind()
        Public ReadOnly Property Appearance As New GridViewAppearances()
        Public Property Name As String = ""

        ''' <summary>The height of a row; -1 fits it to the font.</summary>
        Public Property RowHeight As Integer = -1

        Public Event RowCellStyle As EventHandler(Of RowCellStyleEventArgs)
        Public Event FocusedRowChanged As EventHandler(Of FocusedRowChangedEventArgs)
        Public Event DoubleClick As EventHandler
        ''' <summary>Raised on a right-click on a row or a column header, with the point in grid control coordinates.</summary>
        Public Event PopupMenuShowing As EventHandler(Of PopupMenuShowingEventArgs)

        Public Property GridControl As GridControl
            Get
                Return _gridControl
            End Get
            Set(value As GridControl)
                If value Is _gridControl Then Return
                If _gridControl IsNot Nothing Then Detach(_gridControl)
                _gridControl = value
                If value Is Nothing Then Return
                Dim grid = value.Grid
                AddHandler grid.CellFormatting, AddressOf Grid_CellFormatting
                AddHandler grid.CurrentCellChanged, AddressOf Grid_CurrentCellChanged
                AddHandler grid.MouseUp, AddressOf Grid_MouseUp
                AddHandler grid.DoubleClick, AddressOf Grid_DoubleClick
                AddHandler value.Find.Box.EditValueChanged, AddressOf Find_Changed
                If value.MainView IsNot Me Then value.MainView = Me
                Rebuild()
            End Set
        End Property

        Private Sub Detach(control As GridControl)
            Dim grid = control.Grid
            RemoveHandler grid.CellFormatting, AddressOf Grid_CellFormatting
            RemoveHandler grid.CurrentCellChanged, AddressOf Grid_CurrentCellChanged
            RemoveHandler grid.MouseUp, AddressOf Grid_MouseUp
            RemoveHandler grid.DoubleClick, AddressOf Grid_DoubleClick
            RemoveHandler control.Find.Box.EditValueChanged, AddressOf Find_Changed
        End Sub

        Private ReadOnly Property Grid As DataGridView
            Get
                Return If(_gridControl Is Nothing, Nothing, _gridControl.Grid)
            End Get
        End Property

        ''' <summary>Holds back the columns and options until EndUpdate (also the designer's BeginInit/EndInit).</summary>
        Public Sub BeginUpdate() Implements ISupportInitialize.BeginInit
            _updateCount += 1
        End Sub

        Public Sub EndUpdate() Implements ISupportInitialize.EndInit
            _updateCount = Math.Max(0, _updateCount - 1)
            If _updateCount = 0 Then Rebuild()
        End Sub

        ''' <summary>Reads the rows from the data source again.</summary>
        Public Sub RefreshData()
            Dim grid = Me.Grid
            If grid Is Nothing Then Return
            Dim focusedRow = GetFocusedRow()
            _filling = True
            Try
                grid.Rows.Clear()
                If grid.Columns.Count > 0 Then
                    Dim findText = _gridControl.Find.FindText
                    For Each row In DataAccess.GetRows(_gridControl.DataSource)
                        Dim values = Columns.Select(Function(c) DataAccess.GetValue(row, c.FieldName)).ToArray()
                        If findText.Length > 0 AndAlso Not Columns.Where(Function(c, i) DataAccess.Matches(c.DisplayFormat.Format(values(i)), findText)).Any() Then Continue For
                        Dim index = grid.Rows.Add(values)
                        grid.Rows(index).Tag = row
                    Next
                    If grid.SortedColumn IsNot Nothing Then
                        grid.Sort(grid.SortedColumn, If(grid.SortOrder = SortOrder.Descending, ComponentModel.ListSortDirection.Descending, ComponentModel.ListSortDirection.Ascending))
                    End If
                End If
            Finally
                _filling = False
            End Try
            ' The row focused before stays focused when it is still shown, else the first row is.
            Dim target = 0
            For i = 0 To grid.Rows.Count - 1
                If grid.Rows(i).Tag Is focusedRow Then target = i : Exit For
            Next
            If grid.Rows.Count > 0 Then FocusedRowHandle = target
            CheckFocusedRowChanged()
        End Sub

        Public Function GetRow(rowHandle As Integer) As Object
            Dim grid = Me.Grid
            If grid Is Nothing OrElse rowHandle < 0 OrElse rowHandle >= grid.Rows.Count Then Return Nothing
            Return grid.Rows(rowHandle).Tag
        End Function

        Public Function GetFocusedRow() As Object
            Return GetRow(FocusedRowHandle)
        End Function

        Public Property FocusedRowHandle As Integer
            Get
                Dim grid = Me.Grid
                If grid Is Nothing OrElse grid.CurrentCell Is Nothing Then Return InvalidRowHandle
                Return grid.CurrentCell.RowIndex
            End Get
            Set(value As Integer)
                Dim grid = Me.Grid
                If grid Is Nothing OrElse value < 0 OrElse value >= grid.Rows.Count OrElse grid.Columns.Count = 0 Then Return
                Dim column = If(grid.CurrentCell IsNot Nothing, grid.CurrentCell.ColumnIndex, 0)
                grid.CurrentCell = grid.Rows(value).Cells(column)
            End Set
        End Property

        ''' <summary>What is at a point in grid control coordinates.</summary>
        Public Function CalcHitInfo(pt As Point) As GridHitInfo
            Dim grid = Me.Grid
            If grid Is Nothing Then Return New GridHitInfo(False, InvalidRowHandle)
            Dim hit = grid.HitTest(pt.X - grid.Left, pt.Y - grid.Top)
            Dim inRow = hit.RowIndex >= 0 AndAlso (hit.Type = DataGridViewHitTestType.Cell OrElse hit.Type = DataGridViewHitTestType.RowHeader)
            Return New GridHitInfo(inRow, If(inRow, hit.RowIndex, InvalidRowHandle))
        End Function

        Friend Sub OnColumnsChanged()
            If _updateCount = 0 Then Rebuild()
        End Sub

        Friend Sub OnColumnWidthChanged(column As GridColumn)
            Dim grid = Me.Grid
            If grid Is Nothing Then Return
            For Each c As DataGridViewColumn In grid.Columns
                If c.Tag Is column Then c.Width = Math.Max(c.MinimumWidth, column.Width)
            Next
        End Sub

        ''' <summary>Makes the DataGridView's columns and options from the view's, then fills the rows.</summary>
        Private Sub Rebuild()
            Dim grid = Me.Grid
            If grid Is Nothing OrElse _updateCount > 0 Then Return
            _filling = True
            Try
                grid.Rows.Clear()
                grid.Columns.Clear()
                For Each column In Columns
                    Dim c As New DataGridViewTextBoxColumn() With {
                        .Name = column.FieldName,
                        .HeaderText = column.Caption,
                        .Tag = column,
                        .SortMode = DataGridViewColumnSortMode.Automatic}
                    c.Width = Math.Max(c.MinimumWidth, column.Width)
                    c.DefaultCellStyle.Alignment = column.AppearanceCell.GetContentAlignment()
                    grid.Columns.Add(c)
                Next
            Finally
                _filling = False
            End Try
            ApplyOptions()
            RefreshData()
        End Sub

        Private Sub ApplyOptions()
            Dim grid = Me.Grid
            If grid Is Nothing OrElse _updateCount > 0 Then Return
            grid.ReadOnly = OptionsBehavior.ReadOnly OrElse Not OptionsBehavior.Editable
            grid.AllowUserToAddRows = False
            grid.AllowUserToDeleteRows = False
            grid.AllowUserToResizeRows = False
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            grid.MultiSelect = False
            grid.ShowCellToolTips = True
            grid.RowHeadersWidth = 24
            grid.BackgroundColor = SystemColors.Window
            grid.BorderStyle = BorderStyle.None
            grid.EnableHeadersVisualStyles = False
            grid.AutoSizeColumnsMode = If(OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
            grid.AutoSizeRowsMode = If(OptionsView.RowAutoHeight, DataGridViewAutoSizeRowsMode.AllCells, DataGridViewAutoSizeRowsMode.None)
            grid.RowTemplate.Height = If(RowHeight > 0, RowHeight, grid.Font.Height + 9)
            grid.AlternatingRowsDefaultCellStyle.BackColor = If(OptionsView.EnableAppearanceEvenRow, Color.FromArgb(246, 248, 251), Color.Empty)
            grid.ColumnHeadersDefaultCellStyle.Font = Appearance.HeaderPanel.GetFont(grid.Font)
            grid.ColumnHeadersHeight = Appearance.HeaderPanel.GetFont(grid.Font).Height + 12
            _gridControl.Find.Apply(OptionsFind.AlwaysVisible, OptionsFind.FindNullPrompt)
        End Sub

        Private Sub Grid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim column = TryCast(Grid.Columns(e.ColumnIndex).Tag, GridColumn)
            If column Is Nothing Then Return
            e.Value = column.DisplayFormat.Format(e.Value)
            e.FormattingApplied = True
            Dim appearance As New AppearanceObject()
            RaiseEvent RowCellStyle(Me, New RowCellStyleEventArgs(e.RowIndex, column, appearance))
            If appearance.Options.UseForeColor Then e.CellStyle.ForeColor = appearance.ForeColor
            If appearance.Options.UseBackColor Then e.CellStyle.BackColor = appearance.BackColor
            If appearance.Options.UseFont Then e.CellStyle.Font = appearance.Font
        End Sub

        Private Sub Grid_CurrentCellChanged(sender As Object, e As EventArgs)
            If Not _filling Then CheckFocusedRowChanged()
        End Sub

        Private Sub CheckFocusedRowChanged()
            Dim handle = FocusedRowHandle
            If handle = _lastFocused Then Return
            _lastFocused = handle
            ' The event arguments here carry no row handles, unlike DevExpress's
            ' FocusedRowChangedEventArgs, which gives the previous and the new focused row handle;
            ' a handler reads FocusedRowHandle instead.
            RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs())
        End Sub

        Private Sub Grid_MouseUp(sender As Object, e As MouseEventArgs)
            If e.Button <> MouseButtons.Right Then Return
            Dim hit = Grid.HitTest(e.X, e.Y)
            Dim menuType As GridMenuType
            Select Case hit.Type
                Case DataGridViewHitTestType.Cell, DataGridViewHitTestType.RowHeader
                    menuType = GridMenuType.Row
                Case DataGridViewHitTestType.ColumnHeader
                    menuType = GridMenuType.Column
                Case Else
                    Return
            End Select
            ' The arguments here carry only the menu type and the point; DevExpress's
            ' PopupMenuShowingEventArgs also gives the hit info and the menu to show.
            RaiseEvent PopupMenuShowing(Me, New PopupMenuShowingEventArgs(menuType, New Point(e.X + Grid.Left, e.Y + Grid.Top)))
        End Sub

        Private Sub Grid_DoubleClick(sender As Object, e As EventArgs)
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Private Sub Find_Changed(sender As Object, e As EventArgs)
            RefreshData()
        End Sub
    End Class

    Public Class GridOptionsBehavior
        Public Property Editable As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    ''' <summary>The view options; the stand-in has no group panel, so ShowGroupPanel changes nothing.</summary>
    Public Class GridOptionsView
        Public Property ShowGroupPanel As Boolean = True
        Public Property ColumnAutoWidth As Boolean = True
        Public Property EnableAppearanceEvenRow As Boolean
        Public Property RowAutoHeight As Boolean
    End Class

    Public Class GridOptionsFind
        Public Property AlwaysVisible As Boolean
        Public Property FindNullPrompt As String = ""
    End Class

    Public Class GridViewAppearances
        Public ReadOnly Property HeaderPanel As New AppearanceObject()
    End Class

    Public Class RowCellStyleEventArgs
        Inherits EventArgs

        Friend Sub New(rowHandle As Integer, column As GridColumn, appearance As AppearanceObject)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.Appearance = appearance
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        ''' <summary>The colours and font the cell is painted with; the handler sets them.</summary>
        Public ReadOnly Property Appearance As AppearanceObject
    End Class

    Public Class PopupMenuShowingEventArgs
        Inherits EventArgs

        Friend Sub New(menuType As GridMenuType, point As Point)
            Me.MenuType = menuType
            Me.Point = point
        End Sub

        Public ReadOnly Property MenuType As GridMenuType
        Public ReadOnly Property Point As Point
        ''' <summary>Whether the grid's own menu may open; the stand-in's grid has none.</summary>
        Public Property Allow As Boolean = True
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
    Public Class GridHitInfo
        Friend Sub New(inRow As Boolean, rowHandle As Integer)
            Me.InRow = inRow
            Me.RowHandle = rowHandle
        End Sub

        Public ReadOnly Property InRow As Boolean
        Public ReadOnly Property RowHandle As Integer
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Columns
    Public Class GridColumn
        Private ReadOnly _view As GridView
        Private _width As Integer = 75

        ''' <summary>
        ''' Columns here can only be made through AddVisible, since this constructor needs the
        ''' owning view; DevExpress's GridColumn has a public parameterless constructor and can be
        ''' added with Columns.Add.
        ''' </summary>
        Friend Sub New(view As GridView)
            _view = view
        End Sub

        Public Property FieldName As String = ""
        ''' <summary>
        ''' Caption is a Friend field here, unlike the public Caption property of DevExpress's
        ''' GridColumn, and only Rebuild reads it, so a later change doesn't reach the header until
        ''' the columns are rebuilt.
        ''' </summary>
        Friend Caption As String = ""
        Public ReadOnly Property AppearanceCell As New AppearanceObject()
        Public ReadOnly Property DisplayFormat As New FormatInfo()

        ''' <summary>
        ''' This value doesn't follow the DataGridView column when the user drags it or the Fill
        ''' mode sizes it, so it keeps the last width set from code; DevExpress's GridColumn.Width
        ''' reports the width shown.
        ''' </summary>
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value
                _view.OnColumnWidthChanged(Me)
            End Set
        End Property
    End Class

    Public Class GridColumnCollection
        Inherits NotifyingCollection(Of GridColumn)

        Private ReadOnly _view As GridView

        Friend Sub New(view As GridView)
            _view = view
            Changed = AddressOf view.OnColumnsChanged
        End Sub

        ''' <summary>Adds a shown column after the others.</summary>
        Public Function AddVisible(fieldName As String, caption As String) As GridColumn
            Dim column As New GridColumn(_view) With {.FieldName = fieldName, .Caption = caption}
            Add(column)
            Return column
        End Function
    End Class
End Namespace
