' Stand-in for DevExpress's WinForms controls, built on Windows Forms: the tree list, a TreeView whose nodes
' are built from the data source through KeyFieldName, ParentFieldName and RootValue, and whose rows show
' each node's column values (painted in columns under a header, raising NodeCellStyle per cell). The first
' column holds the tree's indentation and stays in place; the others scroll sideways when they are wider
' than the tree. The find box (or ApplyFindFilter) keeps only the matching nodes and their parents.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Menu
Imports DevExpress.XtraTreeList.Nodes

Namespace DevExpress.XtraTreeList
    Public Class TreeList
        Inherits Control
        Implements ISupportInitialize

        Private Shared ReadOnly EvenRowColor As Color = Color.FromArgb(246, 248, 251)

        Private ReadOnly _view As New TreeView()
        Private ReadOnly _header As New HeaderBar()
        Private ReadOnly _scroll As New HScrollBar() With {.Visible = False, .SmallChange = 20}
        Private ReadOnly _find As New FindPanel()
        Private ReadOnly _roots As New List(Of TreeListNode)()
        Private _dataSource As Object
        Private _updateCount As Integer
        Private _filling As Boolean
        Private _layingOut As Boolean
        Private _lastFocused As TreeListNode
        Private _rows As List(Of TreeNode)
        Private _rowIndex As Dictionary(Of TreeNode, Integer)
        Private _shown As New List(Of TreeListColumn)()
        Private _widths As Integer() = {}
        Private _lefts As Integer() = {}

        Public Sub New()
            Columns = New TreeListColumnCollection(Me)
            Nodes = New TreeListNodes(_roots)
            SetStyle(ControlStyles.ResizeRedraw, True)
            Padding = New Padding(1)
            With _view
                .Dock = DockStyle.Fill
                .BorderStyle = BorderStyle.None
                .DrawMode = TreeViewDrawMode.OwnerDrawText
                .FullRowSelect = True
                .ShowLines = False
                .HideSelection = False
                .Indent = 16
            End With
            _header.Dock = DockStyle.Top
            _header.Owner = Me
            _scroll.Dock = DockStyle.Bottom
            Controls.Add(_view)
            Controls.Add(_scroll)
            Controls.Add(_header)
            Controls.Add(_find)
            AddHandler _view.DrawNode, AddressOf View_DrawNode
            AddHandler _view.AfterSelect, Sub(s, e)
                                              _view.Invalidate()
                                              If Not _filling Then CheckFocusChanged()
                                          End Sub
            AddHandler _view.AfterExpand, Sub(s, e) OnExpandedChanged(e.Node, True)
            AddHandler _view.AfterCollapse, Sub(s, e) OnExpandedChanged(e.Node, False)
            AddHandler _view.MouseDown, AddressOf View_MouseDown
            AddHandler _view.MouseUp, AddressOf View_MouseUp
            AddHandler _view.Resize, Sub(s, e) LayoutColumns()
            AddHandler _view.GotFocus, Sub(s, e) _view.Invalidate()
            AddHandler _view.LostFocus, Sub(s, e) _view.Invalidate()
            AddHandler _header.MouseUp, AddressOf Header_MouseUp
            AddHandler _scroll.ValueChanged, Sub(s, e) Repaint()
            AddHandler _find.Box.EditValueChanged, Sub(s, e) ShowNodes()
            ApplyOptions()
        End Sub

        Public ReadOnly Property Columns As TreeListColumnCollection
        ''' <summary>The root nodes (all of them, whatever the find filter shows).</summary>
        Public ReadOnly Property Nodes As TreeListNodes
        Public ReadOnly Property OptionsBehavior As New TreeListOptionsBehavior()
        Public ReadOnly Property OptionsView As New TreeListOptionsView()
        Public ReadOnly Property OptionsFind As New TreeListOptionsFind()
        Public Property KeyFieldName As String = ""
        Public Property ParentFieldName As String = ""
        ''' <summary>The parent value that marks a root row.</summary>
        Public Property RootValue As Object

        ''' <summary>The height of a row; -1 fits it to the font.</summary>
        Public Property RowHeight As Integer = -1

        Public Event FocusedNodeChanged As EventHandler(Of FocusedNodeChangedEventArgs)
        ''' <summary>Raised on a right-click on a node or the column header, with the point in tree list coordinates.</summary>
        Public Event PopupMenuShowing As EventHandler(Of PopupMenuShowingEventArgs)
        ''' <summary>Raised for each cell as it is painted; the colours and font the handler sets are used.</summary>
        Public Event NodeCellStyle As EventHandler(Of GetCustomNodeCellStyleEventArgs)

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                RefreshDataSource()
            End Set
        End Property

        Public Property FocusedNode As TreeListNode
            Get
                Return If(_view.SelectedNode Is Nothing, Nothing, TryCast(_view.SelectedNode.Tag, TreeListNode))
            End Get
            Set(value As TreeListNode)
                If value Is Nothing OrElse value.ViewNode Is Nothing Then Return
                _view.SelectedNode = value.ViewNode
                CheckFocusChanged()
            End Set
        End Property

        ''' <summary>
        ''' In this stub, BeginInit and EndInit share one counter with BeginUpdate and EndUpdate.
        ''' DevExpress's tree list keeps initialisation and update batching as separate methods.
        ''' </summary>
        Public Sub BeginUpdate() Implements ISupportInitialize.BeginInit
            _updateCount += 1
        End Sub

        Public Sub EndUpdate() Implements ISupportInitialize.EndInit
            _updateCount = Math.Max(0, _updateCount - 1)
            If _updateCount = 0 Then
                ApplyOptions()
                OnColumnsChanged()
            End If
        End Sub

        ''' <summary>Builds the nodes from the data source again (all closed).</summary>
        Public Sub RefreshDataSource()
            _roots.Clear()
            Dim rows = DataAccess.GetRows(_dataSource)
            Dim byKey As New Dictionary(Of Object, Object)()
            For Each row In rows
                Dim key = DataAccess.GetValue(row, KeyFieldName)
                If key IsNot Nothing AndAlso Not byKey.ContainsKey(key) Then byKey.Add(key, row)
            Next
            Dim made As New Dictionary(Of Object, TreeListNode)()
            Dim making As New HashSet(Of Object)()
            For Each row In rows
                MakeNode(row, byKey, made, making)
            Next
            _lastFocused = Nothing
            ShowNodes()
        End Sub

        ''' <summary>Makes a row's node after its parent's; a row whose parent is RootValue, missing or
        ''' its own descendant is a root.</summary>
        Private Function MakeNode(row As Object, byKey As Dictionary(Of Object, Object),
                                  made As Dictionary(Of Object, TreeListNode), making As HashSet(Of Object)) As TreeListNode
            Dim node As TreeListNode = Nothing
            If made.TryGetValue(row, node) Then Return node
            making.Add(row)
            Dim parentKey = DataAccess.GetValue(row, ParentFieldName)
            Dim parentRow As Object = Nothing
            Dim parent As TreeListNode = Nothing
            If Not IsRootValue(parentKey) AndAlso byKey.TryGetValue(parentKey, parentRow) AndAlso Not making.Contains(parentRow) Then
                parent = MakeNode(parentRow, byKey, made, making)
            End If
            node = New TreeListNode(row, parent)
            If parent Is Nothing Then _roots.Add(node) Else parent.AddChild(node)
            made.Add(row, node)
            making.Remove(row)
            Return node
        End Function

        Private Function IsRootValue(value As Object) As Boolean
            If value Is Nothing OrElse Object.Equals(value, RootValue) Then Return True
            Return RootValue IsNot Nothing AndAlso String.Equals(Convert.ToString(value), Convert.ToString(RootValue), StringComparison.Ordinal)
        End Function

        Private Iterator Function AllNodes() As IEnumerable(Of TreeListNode)
            For Each root In _roots
                For Each node In root.WithDescendants()
                    Yield node
                Next
            Next
        End Function

        Public Sub ExpandAll()
            For Each node In AllNodes()
                node.Expanded = True
            Next
            _view.ExpandAll()
        End Sub

        Public Sub CollapseAll()
            For Each node In AllNodes()
                node.Expanded = False
            Next
            _view.CollapseAll()
        End Sub

        ''' <summary>Opens the nodes of the given level and the levels above it (0 is the roots).</summary>
        Public Sub ExpandToLevel(level As Integer)
            For Each node In AllNodes()
                If node.Level > level Then Continue For
                node.Expanded = True
                If node.ViewNode IsNot Nothing Then node.ViewNode.Expand()
            Next
        End Sub

        ''' <summary>Puts the text in the find box: only the nodes whose cells hold it, and their parents, stay shown.</summary>
        Public Sub ApplyFindFilter(filterText As String)
            _find.Box.EditValue = If(filterText, "")
        End Sub

        ''' <summary>What is at a point in tree list coordinates.</summary>
        Public Function CalcHitInfo(pt As Point) As TreeListHitInfo
            Dim p As New Point(pt.X - _view.Left, pt.Y - _view.Top)
            Dim row = If(_view.ClientRectangle.Contains(p), RowAt(p.Y), Nothing)
            Return New TreeListHitInfo(If(row Is Nothing, Nothing, TryCast(row.Tag, TreeListNode)))
        End Function

        ' ---- showing the nodes ----

        ''' <summary>Fills the TreeView with the nodes the find text lets through, each open as it was.</summary>
        Private Sub ShowNodes()
            Dim focused = If(FocusedNode, _lastFocused)
            Dim findText = _find.FindText
            RefreshShownColumns()
            Dim passed As New Dictionary(Of TreeListNode, Boolean)()
            For Each root In _roots
                FilterPasses(root, findText, passed)
            Next
            _filling = True
            _view.BeginUpdate()
            Try
                For Each node In AllNodes()
                    node.ViewNode = Nothing
                Next
                _view.Nodes.Clear()
                For Each root In _roots
                    AddViewNode(_view.Nodes, root, passed)
                Next
            Finally
                _view.EndUpdate()
                _filling = False
            End Try
            _rows = Nothing
            Dim target = If(focused IsNot Nothing AndAlso focused.ViewNode IsNot Nothing, focused.ViewNode,
                            If(_view.Nodes.Count > 0, _view.Nodes(0), Nothing))
            If target IsNot Nothing Then _view.SelectedNode = target
            LayoutColumns()
            CheckFocusChanged()
        End Sub

        Private Function FilterPasses(node As TreeListNode, findText As String, passed As Dictionary(Of TreeListNode, Boolean)) As Boolean
            Dim result = findText.Length = 0 OrElse _shown.Any(Function(c) DataAccess.Matches(CellText(node, c), findText))
            For Each child In node.Nodes
                If FilterPasses(child, findText, passed) Then result = True
            Next
            passed(node) = result
            Return result
        End Function

        Private Sub AddViewNode(target As TreeNodeCollection, node As TreeListNode, passed As Dictionary(Of TreeListNode, Boolean))
            If Not passed(node) Then Return
            Dim viewNode As New TreeNode(FirstCellText(node)) With {.Tag = node}
            node.ViewNode = viewNode
            target.Add(viewNode)
            For Each child In node.Nodes
                AddViewNode(viewNode.Nodes, child, passed)
            Next
            If node.Expanded Then viewNode.Expand()
        End Sub

        Private Sub OnExpandedChanged(viewNode As TreeNode, expanded As Boolean)
            _rows = Nothing
            Dim node = TryCast(viewNode.Tag, TreeListNode)
            If node IsNot Nothing AndAlso Not _filling Then node.Expanded = expanded
            If Not _filling Then LayoutColumns()
        End Sub

        Private Sub CheckFocusChanged()
            Dim node = FocusedNode
            If node Is _lastFocused Then Return
            _lastFocused = node
            RaiseEvent FocusedNodeChanged(Me, New FocusedNodeChangedEventArgs())
        End Sub

        ''' <summary>The TreeView nodes on screen in order (those whose parents are all open).</summary>
        Private Function VisibleRows() As List(Of TreeNode)
            If _rows Is Nothing Then
                _rows = New List(Of TreeNode)()
                _rowIndex = New Dictionary(Of TreeNode, Integer)()
                AddVisibleRows(_view.Nodes)
            End If
            Return _rows
        End Function

        Private Sub AddVisibleRows(nodes As TreeNodeCollection)
            For Each node As TreeNode In nodes
                _rowIndex(node) = _rows.Count
                _rows.Add(node)
                If node.IsExpanded Then AddVisibleRows(node.Nodes)
            Next
        End Sub

        Private Function RowAt(y As Integer) As TreeNode
            For Each row In VisibleRows()
                Dim b = row.Bounds
                If y >= b.Top AndAlso y < b.Bottom Then Return row
            Next
            Return Nothing
        End Function

        ' ---- columns ----

        Friend Sub OnColumnsChanged()
            If _updateCount > 0 Then Return
            For Each node In AllNodes()
                If node.ViewNode IsNot Nothing Then node.ViewNode.Text = FirstCellText(node)
            Next
            LayoutColumns()
        End Sub

        Private Function CellText(node As TreeListNode, column As TreeListColumn) As String
            Return column.Format.Format(node.GetValue(column.FieldName))
        End Function

        Private Function FirstCellText(node As TreeListNode) As String
            Return If(_shown.Count > 0, CellText(node, _shown(0)), "")
        End Function

        ''' <summary>Works out the shown columns' widths and places (fitted to the tree with AutoWidth) and
        ''' whether the sideways scroll bar is needed.</summary>
        Private Sub LayoutColumns()
            If _layingOut Then Return
            _layingOut = True
            Try
                RefreshShownColumns()
                Dim rowsHeight = VisibleRows().Count * _view.ItemHeight
                Dim room = _view.ClientSize.Width - If(rowsHeight > _view.ClientSize.Height, SystemInformation.VerticalScrollBarWidth, 0)
                Dim widths = _shown.Select(Function(c) Math.Max(c.MinWidth, c.Width)).ToArray()
                Dim total = widths.Sum()
                If OptionsView.AutoWidth AndAlso total > 0 AndAlso room > 0 Then
                    Dim used = 0
                    For i = 0 To widths.Length - 1
                        widths(i) = If(i = widths.Length - 1, Math.Max(_shown(i).MinWidth, room - used),
                                       Math.Max(_shown(i).MinWidth, CInt(_shown(i).Width * CDbl(room) / total)))
                        used += widths(i)
                    Next
                    total = used
                End If
                _widths = widths
                _lefts = New Integer(widths.Length - 1) {}
                For i = 1 To widths.Length - 1
                    _lefts(i) = _lefts(i - 1) + widths(i - 1)
                Next
                Dim scroll = Not OptionsView.AutoWidth AndAlso total > room AndAlso room > 0
                If scroll Then
                    _scroll.Maximum = total
                    _scroll.LargeChange = room
                    _scroll.Value = Math.Min(_scroll.Value, total - room)
                Else
                    _scroll.Value = 0
                End If
                _scroll.Visible = scroll
                _header.Height = Font.Height + 10
            Finally
                _layingOut = False
            End Try
            Repaint()
        End Sub

        Private Sub RefreshShownColumns()
            _shown = Columns.Where(Function(c) c.VisibleIndex >= 0).OrderBy(Function(c) c.VisibleIndex).ToList()
        End Sub

        ''' <summary>Where a shown column starts on screen (the first one does not scroll).</summary>
        Private Function ColumnLeft(index As Integer) As Integer
            Return If(index = 0, 0, _lefts(index) - _scroll.Value)
        End Function

        Private Sub Repaint()
            _header.Invalidate()
            _view.Invalidate()
        End Sub

        Private Sub ApplyOptions()
            _view.ItemHeight = If(RowHeight > 0, RowHeight, Font.Height + 8)
            _find.Apply(OptionsFind.AlwaysVisible, OptionsFind.FindNullPrompt)
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            ApplyOptions()
            LayoutColumns()
        End Sub

        ' ---- painting ----

        Private Sub View_DrawNode(sender As Object, e As DrawTreeNodeEventArgs)
            Dim node = TryCast(e.Node.Tag, TreeListNode)
            If node Is Nothing OrElse e.Bounds.Height <= 0 OrElse _widths.Length = 0 Then Return
            Dim g = e.Graphics
            Dim y = e.Bounds.Top
            Dim h = e.Bounds.Height
            Dim selected = e.Node Is _view.SelectedNode
            VisibleRows()
            Dim index = 0
            _rowIndex.TryGetValue(e.Node, index)
            Dim rowBack = If(OptionsView.EnableAppearanceEvenRow AndAlso index Mod 2 = 1, EvenRowColor, _view.BackColor)
            If selected Then rowBack = If(_view.Focused, SystemColors.Highlight, Color.FromArgb(222, 228, 238))
            Using b As New SolidBrush(rowBack)
                g.FillRectangle(b, e.Bounds.X, y, _view.ClientSize.Width - e.Bounds.X, h)
            End Using
            Dim frozenRight = _widths(0)
            For i = 0 To _shown.Count - 1
                Dim column = _shown(i)
                Dim x1 = If(i = 0, e.Bounds.X, Math.Max(frozenRight, ColumnLeft(i)))
                Dim x2 = ColumnLeft(i) + _widths(i)
                If x2 - x1 <= 0 Then Continue For
                Dim cell = Rectangle.FromLTRB(x1, y, x2, y + h)
                Dim appearance As New AppearanceObject()
                RaiseEvent NodeCellStyle(Me, New GetCustomNodeCellStyleEventArgs(node, appearance))
                Dim fore As Color
                If selected AndAlso _view.Focused Then
                    fore = SystemColors.HighlightText
                Else
                    fore = appearance.GetForeColor(column.AppearanceCell.GetForeColor(_view.ForeColor))
                    Dim back = appearance.GetBackColor(rowBack)
                    If Not selected AndAlso back <> rowBack Then
                        Using b As New SolidBrush(back)
                            g.FillRectangle(b, cell)
                        End Using
                    End If
                End If
                Dim cellFont = appearance.GetFont(column.AppearanceCell.GetFont(_view.Font))
                Dim flags = column.AppearanceCell.GetTextFormatFlags() Or TextFormatFlags.EndEllipsis
                TextRenderer.DrawText(g, CellText(node, column), cellFont, Rectangle.FromLTRB(cell.Left + 3, cell.Top, cell.Right - 3, cell.Bottom), fore, flags)
            Next
        End Sub

        Friend Sub PaintHeader(g As Graphics, area As Size)
            g.Clear(SystemColors.Control)
            If _widths.Length = 0 Then Return
            Dim frozenRight = _widths(0)
            For i = _shown.Count - 1 To 0 Step -1
                Dim x1 = ColumnLeft(i)
                Dim x2 = x1 + _widths(i)
                If i > 0 AndAlso x2 <= frozenRight Then Continue For
                Dim cell = Rectangle.FromLTRB(If(i = 0, x1, Math.Max(frozenRight, x1)), 0, x2, area.Height)
                g.SetClip(cell)
                TextRenderer.DrawText(g, _shown(i).Caption, Font, Rectangle.FromLTRB(x1 + 4, 0, x2 - 4, area.Height - 1), ForeColor,
                                      TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
                g.ResetClip()
                g.DrawLine(SystemPens.ControlDark, x2 - 1, 3, x2 - 1, area.Height - 4)
            Next
            g.DrawLine(SystemPens.ControlDark, 0, area.Height - 1, area.Width, area.Height - 1)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
        End Sub

        ' ---- mouse ----

        Private Sub View_MouseDown(sender As Object, e As MouseEventArgs)
            ' A click right of a node's own text (in the other columns) selects the node too.
            Dim row = RowAt(e.Y)
            If row IsNot Nothing AndAlso e.X >= row.Bounds.Right Then _view.SelectedNode = row
        End Sub

        Private Sub View_MouseUp(sender As Object, e As MouseEventArgs)
            If e.Button <> MouseButtons.Right OrElse RowAt(e.Y) Is Nothing Then Return
            RaiseEvent PopupMenuShowing(Me, New PopupMenuShowingEventArgs(TreeListMenuType.Node, New Point(e.X + _view.Left, e.Y + _view.Top)))
        End Sub

        Private Sub Header_MouseUp(sender As Object, e As MouseEventArgs)
            If e.Button <> MouseButtons.Right Then Return
            RaiseEvent PopupMenuShowing(Me, New PopupMenuShowingEventArgs(TreeListMenuType.Column, New Point(e.X + _header.Left, e.Y + _header.Top)))
        End Sub

        ''' <summary>The column header row above the tree.</summary>
        Private Class HeaderBar
            Inherits Control

            Friend Owner As TreeList

            Friend Sub New()
                SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            End Sub

            Protected Overrides Sub OnPaint(e As PaintEventArgs)
                Owner.PaintHeader(e.Graphics, ClientSize)
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Neither flag is read by this stub's tree list, which has no cell editing. DevExpress's tree
    ''' list edits cells in place when Editable is set and ReadOnly is not.
    ''' </summary>
    Public Class TreeListOptionsBehavior
        Public Property Editable As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    ''' <summary>The view options; the stand-in shows no row indicator, so ShowIndicator changes nothing.</summary>
    Public Class TreeListOptionsView
        Public Property ShowIndicator As Boolean = True
        Public Property AutoWidth As Boolean = True
        Public Property EnableAppearanceEvenRow As Boolean
    End Class

    Public Class TreeListOptionsFind
        Public Property AlwaysVisible As Boolean
        Public Property FindNullPrompt As String = ""
    End Class

    ''' <summary>
    ''' In this stub, the hit info holds only the node under the point. DevExpress's TreeListHitInfo
    ''' also reports the hit type and the column that was hit.
    ''' </summary>
    Public Class TreeListHitInfo
        Friend Sub New(node As TreeListNode)
            Me.Node = node
        End Sub

        Public ReadOnly Property Node As TreeListNode
    End Class

    ''' <summary>
    ''' These arguments carry nothing in this stub, unlike DevExpress, whose
    ''' FocusedNodeChangedEventArgs give the newly focused node and the old one.
    ''' </summary>
    Public Class FocusedNodeChangedEventArgs
        Inherits EventArgs

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' This stub gives no Column, unlike DevExpress, whose arguments name the cell's column. Here a
    ''' handler gets the same arguments for every cell of a row and cannot style one column apart
    ''' from the others.
    ''' </summary>
    Public Class GetCustomNodeCellStyleEventArgs
        Inherits EventArgs

        Friend Sub New(node As TreeListNode, appearance As AppearanceObject)
            Me.Node = node
            Me.Appearance = appearance
        End Sub

        Public ReadOnly Property Node As TreeListNode
        Public ReadOnly Property Appearance As AppearanceObject
    End Class

    Public Class PopupMenuShowingEventArgs
        Inherits EventArgs

        Friend Sub New(menuType As TreeListMenuType, point As Point)
            Me.MenuType = menuType
            Me.Point = point
        End Sub

        Public ReadOnly Property MenuType As TreeListMenuType
        Public ReadOnly Property Point As Point
        ''' <summary>Whether the tree list's own menu may open; the stand-in's tree list has none.</summary>
        Public Property Allow As Boolean = True
    End Class
End Namespace

Namespace DevExpress.XtraTreeList.Menu
    Public Enum TreeListMenuType
        Column
        Node
    End Enum
End Namespace
