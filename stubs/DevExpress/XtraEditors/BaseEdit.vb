' Stand-in for DevExpress's WinForms controls, built on Windows Forms: the base of the editors, a control
' that hosts a Windows Forms control and keeps EditValue in step with it.
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors
    Public Class BaseEdit
        Inherits Control

        Private ReadOnly _properties As RepositoryItem
        Private _editValue As Object
        Private _inner As Control
        Private _showing As Boolean

        Friend Sub New(properties As RepositoryItem)
            ' Focus and tab stops belong to the hosted control, so Shift+Tab never lands on this host.
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
            _properties = properties
            AddHandler properties.PropertiesChanged, AddressOf Properties_Changed
        End Sub

        Public ReadOnly Property Properties As RepositoryItem
            Get
                Return _properties
            End Get
        End Property

        ''' <summary>The value the editor holds; setting it shows it and raises EditValueChanged.</summary>
        Public Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(value As Object)
                If Object.Equals(_editValue, value) Then Return
                _editValue = value
                _showing = True
                ' Mono's multiline TextBox throws when its text is replaced while all of it is selected and scrolled.
                If TypeOf _inner Is TextBoxBase Then DirectCast(_inner, TextBoxBase).SelectionLength = 0
                Try
                    ShowEditValue()
                Finally
                    _showing = False
                End Try
                OnEditValueChanged(EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Raised whenever EditValue changes, by code or by the user.</summary>
        Public Event EditValueChanged As EventHandler

        Private Sub OnEditValueChanged(e As EventArgs)
            RaiseEvent EditValueChanged(Me, e)
            _properties.RaiseEditValueChanged(Me, e)
        End Sub

        ''' <summary>EditValue converted, or the fallback when it is empty or cannot be converted.</summary>
        Friend Function EditValueAs(Of T)(convert As Func(Of Object, T), fallback As T) As T
            If _editValue Is Nothing OrElse TypeOf _editValue Is DBNull Then Return fallback
            Try
                Return convert(_editValue)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return fallback
            End Try
        End Function

        ''' <summary>True while EditValue is being pushed into the hosted control.</summary>
        Friend ReadOnly Property ShowingValue As Boolean
            Get
                Return _showing
            End Get
        End Property

        ''' <summary>Called by the hosted control when the user changes the value.</summary>
        Friend Sub SetValueFromUser(value As Object)
            If _showing OrElse Object.Equals(_editValue, value) Then Return
            _editValue = value
            OnEditValueChanged(EventArgs.Empty)
        End Sub

        ''' <summary>Pushes EditValue into the hosted control.</summary>
        Friend Overridable Sub ShowEditValue()
        End Sub

        ''' <summary>Applies the repository item's settings to the hosted control.</summary>
        Friend Overridable Sub ApplyProperties()
            If _inner IsNot Nothing Then
                Dim app = _properties.Appearance
                _inner.Font = app.GetFont(Font)
                If app.Options.UseBackColor Then _inner.BackColor = app.BackColor
                If app.Options.UseForeColor Then _inner.ForeColor = app.ForeColor
            End If
        End Sub

        Private Sub Properties_Changed(sender As Object, e As EventArgs)
            ApplyProperties()
        End Sub

        Friend ReadOnly Property Inner As Control
            Get
                Return _inner
            End Get
        End Property

        ''' <summary>Hosts the control that does the editing, forwarding its keyboard and mouse events as this editor's.</summary>
        Friend Sub SetInner(control As Control, Optional fill As Boolean = True)
            _inner = control
            If fill Then control.Dock = DockStyle.Fill
            AddHandler control.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler control.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler control.KeyPress, Sub(s, e) OnKeyPress(e)
            AddHandler control.MouseDown, Sub(s, e) OnMouseDown(Translate(e))
            AddHandler control.MouseUp, Sub(s, e) OnMouseUp(Translate(e))
            AddHandler control.MouseClick, Sub(s, e) OnMouseClick(Translate(e))
            AddHandler control.MouseDoubleClick, Sub(s, e) OnMouseDoubleClick(Translate(e))
            AddHandler control.DoubleClick, Sub(s, e) OnDoubleClick(e)
            AddHandler control.Click, Sub(s, e) OnClick(e)
            Controls.Add(control)
            ApplyProperties()
            ShowEditValue()
        End Sub

        ''' <summary>Whether a hosted control that does not fill the editor takes its whole height (else it keeps its
        ''' own height, centred).</summary>
        Friend Overridable ReadOnly Property IsMultiline As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If _inner Is Nothing OrElse _inner.Dock <> DockStyle.None Then Return
            ' Set, not docked: Mono's TextBox takes back its last set height when its handle is created.
            If IsMultiline Then
                _inner.Bounds = ClientRectangle
            Else
                _inner.SetBounds(0, Math.Max(0, (ClientSize.Height - _inner.Height) \ 2), ClientSize.Width, _inner.Height)
            End If
        End Sub

        Private Function Translate(e As MouseEventArgs) As MouseEventArgs
            Return New MouseEventArgs(e.Button, e.Clicks, e.X + _inner.Left, e.Y + _inner.Top, e.Delta)
        End Function

        ''' <summary>Moves the keyboard focus into the hosted control.</summary>
        Public Shadows Function Focus() As Boolean
            If _inner IsNot Nothing AndAlso _inner.CanFocus Then Return _inner.Focus()
            Return MyBase.Focus()
        End Function

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            If _inner IsNot Nothing AndAlso _inner.CanFocus Then _inner.Focus()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            ApplyProperties()
        End Sub

        Protected Overrides Sub OnContextMenuStripChanged(e As EventArgs)
            MyBase.OnContextMenuStripChanged(e)
            If _inner IsNot Nothing Then _inner.ContextMenuStrip = ContextMenuStrip
            ' Mono's text box has a menu of its own, which would open instead of the strip.
            If _inner IsNot Nothing AndAlso ContextMenuStrip IsNot Nothing Then _inner.ContextMenu = Nothing
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then RemoveHandler _properties.PropertiesChanged, AddressOf Properties_Changed
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
