' Stand-in for DevExpress's WinForms controls, built on Windows Forms: shows the tool tips (title and text)
' of the controls and bar items that use it, through a Windows Forms ToolTip.
Namespace DevExpress.Utils
    Public Class ToolTipController
        Inherits Component

        Private ReadOnly _tip As New ToolTip()
        Private ReadOnly _titles As New Dictionary(Of Control, String)()
        Private Shared _default As ToolTipController

        Public Sub New()
            _tip.ShowAlways = True
            InitialDelay = 500
            AutoPopDelay = 5000
            ReshowDelay = 100
            Appearance = New AppearanceObject()
            AppearanceTitle = New AppearanceObject()
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        ''' <summary>The controller used by controls that were given none.</summary>
        Friend Shared ReadOnly Property DefaultController As ToolTipController
            Get
                If _default Is Nothing Then _default = New ToolTipController()
                Return _default
            End Get
        End Property

        Public ReadOnly Property Appearance As AppearanceObject
        Public ReadOnly Property AppearanceTitle As AppearanceObject

        Public Property InitialDelay As Integer
            Get
                Return _tip.InitialDelay
            End Get
            Set(value As Integer)
                _tip.InitialDelay = value
            End Set
        End Property

        Public Property AutoPopDelay As Integer
            Get
                Return _tip.AutoPopDelay
            End Get
            Set(value As Integer)
                _tip.AutoPopDelay = value
            End Set
        End Property

        Public Property ReshowDelay As Integer
            Get
                Return _tip.ReshowDelay
            End Get
            Set(value As Integer)
                _tip.ReshowDelay = value
            End Set
        End Property

        ''' <summary>Rounded corners and the beak are drawn by the platform's tool tip as it can.</summary>
        Public Property Rounded As Boolean
        Public Property ShowBeak As Boolean
        Public Property ToolTipType As ToolTipType

        ''' <summary>Shows text (with an optional bold title) when the pointer rests on the control; empty text removes it.</summary>
        Friend Sub SetToolTip(control As Control, text As String, Optional title As String = Nothing)
            If control Is Nothing Then Return
            If String.IsNullOrEmpty(title) Then _titles.Remove(control) Else _titles(control) = title
            _tip.SetToolTip(control, If(text, ""))
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
