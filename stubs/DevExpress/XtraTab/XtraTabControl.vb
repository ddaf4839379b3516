' Stand-in for DevExpress's WinForms controls, built on Windows Forms: XtraTabControl and XtraTabPage on
' TabControl and TabPage.
Namespace DevExpress.XtraTab
    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Private _initializing As Boolean
        Private _current As XtraTabPage

        ''' <summary>Raised when another page is selected (not while the designer code initialises the control).</summary>
        Public Event SelectedPageChanged As EventHandler(Of TabPageChangedEventArgs)

        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                SelectedTab = value
            End Set
        End Property

        Public Property SelectedTabPageIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaisePageChanged()
        End Sub

        Private Sub RaisePageChanged()
            Dim page = SelectedTabPage
            If _initializing OrElse page Is _current Then Return
                        _current = page
            RaiseEvent SelectedPageChanged(Me, New TabPageChangedEventArgs())
        End Sub

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            _current = SelectedTabPage
        End Sub
    End Class

    Public Class XtraTabPage
        Inherits TabPage

        Public Sub New()
            UseVisualStyleBackColor = True
        End Sub
    End Class

    ''' <summary>
    ''' These arguments carry nothing in this stub, unlike DevExpress, whose TabPageChangedEventArgs
    ''' give the previous page and the newly selected page.
    ''' </summary>
    Public Class TabPageChangedEventArgs
        Inherits EventArgs
    End Class
End Namespace
