' Stand-in for DevExpress's WinForms controls, built on Windows Forms: the grid control, a DataGridView (with
' a find box above it) whose rows and columns its main view fills from the data source.
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid
    Public Class GridControl
        Inherits Control
        Implements ISupportInitialize

        Friend ReadOnly Grid As New DataGridView()
        Friend ReadOnly Find As New FindPanel()
        Private _mainView As BaseView
        Private _dataSource As Object

        Public Sub New()
            Grid.Dock = DockStyle.Fill
            Controls.Add(Grid)
            Controls.Add(Find)
        End Sub

        Public ReadOnly Property ViewCollection As New BaseViewCollection()

        ''' <summary>The view that shows the data; a GridView set here is tied to this control.</summary>
        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                _mainView = value
                Dim view = TryCast(value, GridView)
                If view IsNot Nothing Then view.GridControl = Me
            End Set
        End Property

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                Dim view = TryCast(_mainView, GridView)
                If view IsNot Nothing Then view.RefreshData()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class BaseViewCollection
        Inherits Utils.NotifyingCollection(Of BaseView)
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Base
    Public MustInherit Class BaseView
        Inherits Component
    End Class

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs

        Friend Sub New()
        End Sub
    End Class
End Namespace
