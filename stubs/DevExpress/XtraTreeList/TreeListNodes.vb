' Stand-in for DevExpress's WinForms controls, built on Windows Forms: the tree list's nodes (one per data
' row) and its columns.
Imports DevExpress.Data
Imports DevExpress.Utils

Namespace DevExpress.XtraTreeList.Nodes
    Public Class TreeListNode
        Private ReadOnly _row As Object
        Private ReadOnly _parent As TreeListNode
        Private ReadOnly _children As New List(Of TreeListNode)()
        Friend ReadOnly Level As Integer
        ''' <summary>Whether the node is open; kept while the find filter hides it.</summary>
        Friend Expanded As Boolean
        ''' <summary>The TreeView node showing this node, Nothing while the find filter hides it.</summary>
        Friend ViewNode As TreeNode

        Friend Sub New(row As Object, parent As TreeListNode)
            _row = row
            _parent = parent
            Level = If(parent Is Nothing, 0, parent.Level + 1)
            Nodes = New TreeListNodes(_children)
        End Sub

        Public ReadOnly Property Nodes As TreeListNodes

        Public ReadOnly Property ParentNode As TreeListNode
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>The value of a field of the node's data row.</summary>
        Public Function GetValue(fieldName As String) As Object
            Return DataAccess.GetValue(_row, fieldName)
        End Function

        Friend Sub AddChild(node As TreeListNode)
            _children.Add(node)
        End Sub

        Friend Iterator Function WithDescendants() As IEnumerable(Of TreeListNode)
            Yield Me
            For Each child In _children
                For Each node In child.WithDescendants()
                    Yield node
                Next
            Next
        End Function
    End Class

    Public Class TreeListNodes
        Inherits Collections.ObjectModel.ReadOnlyCollection(Of TreeListNode)

        Friend Sub New(list As List(Of TreeListNode))
            MyBase.New(list)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraTreeList.Columns
    Public Class TreeListColumn
        Private ReadOnly _owner As TreeList
        Private _width As Integer = 75
        Private _minWidth As Integer = 20
        Private _visibleIndex As Integer = -1
        Private _caption As String = ""
        Private _fieldName As String = ""

        Friend Sub New(owner As TreeList)
            _owner = owner
            AddHandler AppearanceCell.Changed, Sub(s, e) _owner.OnColumnsChanged()
        End Sub

        Public ReadOnly Property AppearanceCell As New AppearanceObject()
        Public ReadOnly Property Format As New FormatInfo()

        Public Property FieldName As String
            Get
                Return _fieldName
            End Get
            Set(value As String)
                _fieldName = If(value, "") : _owner.OnColumnsChanged()
            End Set
        End Property

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "") : _owner.OnColumnsChanged()
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value : _owner.OnColumnsChanged()
            End Set
        End Property

        ''' <summary>The narrowest the column gets when AutoWidth fits the columns to the tree.</summary>
        Public Property MinWidth As Integer
            Get
                Return _minWidth
            End Get
            Set(value As Integer)
                _minWidth = value : _owner.OnColumnsChanged()
            End Set
        End Property

        ''' <summary>The column's place among the shown columns; -1 hides it.</summary>
        Public Property VisibleIndex As Integer
            Get
                Return _visibleIndex
            End Get
            Set(value As Integer)
                _visibleIndex = value : _owner.OnColumnsChanged()
            End Set
        End Property
    End Class

    Public Class TreeListColumnCollection
        Inherits NotifyingCollection(Of TreeListColumn)

        Private ReadOnly _owner As TreeList

        Friend Sub New(owner As TreeList)
            _owner = owner
            Changed = AddressOf owner.OnColumnsChanged
        End Sub

        ''' <summary>Adds a new column, hidden until its VisibleIndex is set.</summary>
        Public Overloads Function Add() As TreeListColumn
            Dim column As New TreeListColumn(_owner)
            Add(column)
            Return column
        End Function
    End Class
End Namespace
