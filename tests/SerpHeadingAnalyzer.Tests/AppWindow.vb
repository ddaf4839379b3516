Imports System.Reflection
Imports DevExpress.XtraBars

''' <summary>
''' The main window as Sub Main creates it, shown under Xvfb with LOCALAPPDATA in a temporary folder, and
''' driven as a user drives it: bar items clicked where they stand, mouse clicks on a control, the windows it
''' opens answered once they are on screen. Use it inside UiThread.RunTask only.
''' </summary>
Public NotInheritable Class AppWindow
    Implements IDisposable

    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
    Public ReadOnly AppData As String
    Public ReadOnly Form As MainForm

    Private Sub New(appData As String)
        Me.AppData = appData
        Environment.SetEnvironmentVariable("LOCALAPPDATA", appData)
        Form = New MainForm()
    End Sub

    ''' <summary>Opens the window and waits until its browser is ready (or has given up).</summary>
    Public Shared Async Function OpenAsync(Optional appData As String = Nothing) As Task(Of AppWindow)
        Dim w As New AppWindow(If(appData, NewTempFolder()))
        w.Form.Show()
        Await WaitUntilAsync(Function() w.Footer.StartsWith("準備完了") OrElse w.Footer.Contains("できませんでした"))
        Return w
    End Function

    Public Shared Function NewTempFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "sha-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Public ReadOnly Property SettingsFile As String
        Get
            Return Directory.GetFiles(AppData, "settings.json", SearchOption.AllDirectories).SingleOrDefault()
        End Get
    End Property

    ''' <summary>The text of the status bar's footer.</summary>
    Public ReadOnly Property Footer As String
        Get
            Return [Get](Of BarStaticItem)("bsiStatusText").Caption
        End Get
    End Property

    ''' <summary>A control, bar item or other designer member of the window by its name.</summary>
    Public Function [Get](Of T)(name As String) As T
        Dim p = GetType(MainForm).GetProperty(name, Members)
        Return CType(If(p IsNot Nothing, p.GetValue(Form), GetType(MainForm).GetField(name, Members).GetValue(Form)), T)
    End Function

    ''' <summary>Puts the URLs in the pasted list, runs 貼り付けたURLリストを一括解析 and waits for its end.</summary>
    Public Async Function AnalyzePastedAsync(ParamArray urls As String()) As Task
        [Get](Of DevExpress.XtraEditors.MemoEdit)("txtManualUrls").Text = String.Join(vbCrLf, urls)
        Click("bbiAnalyzeManualUrls")
        Await WaitUntilAsync(Function() Footer.StartsWith("解析完了"))
    End Function

    ''' <summary>Clicks the bar item where it stands (menu, tool bar, tab bar or context menu); it must be enabled.</summary>
    Public Sub Click(itemName As String)
        Dim item = [Get](Of BarItem)(itemName)
        Dim links = CType(GetType(BarItem).GetField("Links", Members).GetValue(item), IEnumerable(Of BarItemLink))
        Dim places = links.Select(Function(l) CType(GetType(BarItemLink).GetField("Main", Members).GetValue(l), ToolStripItem)).
            Where(Function(e) e IsNot Nothing).ToList()
        Assert.True(places.Count > 0, $"{itemName} stands nowhere.")
        Assert.True(item.Enabled AndAlso places.Any(Function(e) e.Enabled), $"{itemName} is disabled.")
        places.First(Function(e) e.Enabled).PerformClick()
    End Sub

    ''' <summary>A mouse click (or double click) of the given button at a point of a control.</summary>
    Public Shared Sub MouseClick(target As Control, button As MouseButtons, at As Point, Optional clicks As Integer = 1)
        Dim args As New MouseEventArgs(button, clicks, at.X, at.Y, 0)
        For Each handler In If(clicks = 2, {"OnMouseDown", "OnMouseUp", "OnMouseDoubleClick", "OnDoubleClick"}, {"OnMouseDown", "OnMouseUp", "OnMouseClick", "OnClick"})
            Dim m = GetType(Control).GetMethod(handler, Members)
            m.Invoke(target, {If(handler = "OnClick" OrElse handler = "OnDoubleClick", CObj(EventArgs.Empty), args)})
        Next
    End Sub

    ''' <summary>
    ''' Answers the next window that opens over the main one (a message box, a file dialog or one of the
    ''' program's dialogs) once it is on screen; the task ends with what the answer returns.
    ''' </summary>
    Public Shared Function AnswerNextWindow(answer As Func(Of Form, String)) As Task(Of String)
        Dim before = Application.OpenForms.Cast(Of Form).ToList()
        Dim done As New TaskCompletionSource(Of String)()
        Dim poll As New Windows.Forms.Timer() With {.Interval = 100}
        AddHandler poll.Tick, Sub()
                                  Dim opened = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso Not before.Contains(f))
                                  If opened Is Nothing Then Return
                                  poll.Dispose()
                                  Try
                                      done.TrySetResult(answer(opened))
                                  Catch ex As Exception
                                      done.TrySetException(ex)
                                      opened.Close()
                                  End Try
                              End Sub
        poll.Start()
        Return done.Task
    End Function

    ''' <summary>Closes a message box with its first button and gives its caption and text.</summary>
    Public Shared Function CloseMessageBox(box As Form) As String
        Dim text = box.GetType().GetField("msgbox_text", Members)?.GetValue(box)
        Dim result = box.Text & vbLf & CStr(text)
        box.Close()
        Return result
    End Function

    ''' <summary>Fills a save-file dialog's file name with a full path and presses its Save button.</summary>
    Public Shared Function SaveAs(dialog As Form, filePath As String) As String
        Dim all = dialog.Controls.Cast(Of Control)().ToList()
        all.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = filePath
        all.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
        Return filePath
    End Function

    ''' <summary>Waits, with the message loop running, until the condition holds.</summary>
    Public Shared Async Function WaitUntilAsync(condition As Func(Of Boolean), Optional seconds As Integer = 60) As Task
        Dim limit = DateTime.UtcNow.AddSeconds(seconds)
        While Not condition()
            If DateTime.UtcNow > limit Then Throw New TimeoutException("The window did not reach the awaited state.")
            Await Task.Delay(50)
        End While
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Close()
        Form.Dispose()
    End Sub
End Class
