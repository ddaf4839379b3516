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
        Return Member(Of T)(Form, name)
    End Function

    ''' <summary>A member of any object (a dialog's control, a stand-in's inner part) by its name: a property, else a field.</summary>
    Public Shared Function Member(Of T)(owner As Object, name As String) As T
        Dim p = owner.GetType().GetProperty(name, Members)
        Return CType(If(p IsNot Nothing, p.GetValue(owner), owner.GetType().GetField(name, Members).GetValue(owner)), T)
    End Function

    ''' <summary>The first control of the type below root (depth first) that matches.</summary>
    Public Shared Function FindControl(Of T As Control)(root As Control, match As Func(Of T, Boolean)) As T
        For Each c As Control In root.Controls
            Dim hit = If(TypeOf c Is T AndAlso match(CType(c, T)), CType(c, T), FindControl(c, match))
            If hit IsNot Nothing Then Return hit
        Next
        Return Nothing
    End Function

    ''' <summary>The Windows Forms control inside a grid or tree list that shows its rows and gets the mouse (DataGridView, TreeView).</summary>
    Public Function Inner(Of T As Control)(name As String) As T
        Return [Get](Of Control)(name).Controls.OfType(Of T)().Single()
    End Function

    ''' <summary>The words of the ranking (gridWordFreq) as its rows show them, top first.</summary>
    Public Function RankedWords() As List(Of String)
        Return Inner(Of DataGridView)("gridWordFreq").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Word").Value)).ToList()
    End Function

    ''' <summary>Whether the popup menu of that name is open on screen.</summary>
    Public Function MenuShown(popupName As String) As Boolean
        Return Member(Of ContextMenuStrip)([Get](Of PopupMenu)(popupName), "_strip").Visible
    End Function

    ''' <summary>A field of each link of a bar item: Main, the ToolStripItem it stands as; Editor, an edit item's editor.</summary>
    Public Function LinkFields(Of T)(itemName As String, field As String) As List(Of T)
        Return Member(Of List(Of BarItemLink))([Get](Of BarItem)(itemName), "Links").Select(Function(l) Member(Of T)(l, field)).ToList()
    End Function

    ''' <summary>Puts the URLs in the pasted list, runs 貼り付けたURLリストを一括解析 and waits for its end.</summary>
    Public Async Function AnalyzePastedAsync(ParamArray urls As String()) As Task
        [Get](Of DevExpress.XtraEditors.MemoEdit)("txtManualUrls").Text = String.Join(vbCrLf, urls)
        Click("bbiAnalyzeManualUrls")
        Await WaitUntilAsync(Function() Footer.StartsWith("解析完了"))
    End Function

    ''' <summary>Clicks the bar item where it stands (menu, tool bar, tab bar or context menu); it must be enabled.</summary>
    Public Sub Click(itemName As String)
        Dim places = LinkFields(Of ToolStripItem)(itemName, "Main").Where(Function(e) e IsNot Nothing).ToList()
        Assert.True(places.Count > 0, $"{itemName} stands nowhere.")
        Assert.True([Get](Of BarItem)(itemName).Enabled AndAlso places.Any(Function(e) e.Enabled), $"{itemName} is disabled.")
        places.First(Function(e) e.Enabled).PerformClick()
    End Sub

    ''' <summary>
    ''' A click (or double click) of the left or right button at a point of a control, sent as the window system
    ''' sends it (button down, button up; a double click's second down is the double-click message), so that a
    ''' right-click opens the control's context menu as it does for a user.
    ''' </summary>
    Public Shared Sub MouseClick(target As Control, button As MouseButtons, at As Point, Optional clicks As Integer = 1)
        Dim wndProc = GetType(Control).GetMethod("WndProc", Members)
        Dim down = If(button = MouseButtons.Right, &H204, &H201), lParam = New IntPtr((at.Y << 16) Or at.X)
        For press = 1 To clicks
            wndProc.Invoke(target, {Message.Create(target.Handle, If(press = 2, down + 2, down), New IntPtr(If(button = MouseButtons.Right, 2, 1)), lParam)})
            wndProc.Invoke(target, {Message.Create(target.Handle, down + 1, IntPtr.Zero, lParam)})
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

    ''' <summary>Clicks the bar item and answers the window it opens; gives what the answer returns.</summary>
    Public Async Function ClickAndAnswerAsync(itemName As String, answer As Func(Of Form, String)) As Task(Of String)
        Dim answered = AnswerNextWindow(answer)
        Click(itemName)
        Return Await answered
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
        FileNameBox(dialog).Text = filePath
        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
        Return filePath
    End Function

    Private Shared Function FileNameBox(dialog As Form) As ComboBox
        Return dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
    End Function

    ''' <summary>
    ''' Clicks a save item, saves in AppData under the file name (else the one the save dialog offers) and closes
    ''' the 保存完了 box that follows; gives the saved file's path.
    ''' </summary>
    Public Async Function SaveThroughDialogAsync(itemName As String, Optional fileName As String = Nothing) As Task(Of String)
        Dim done As Task(Of String) = Nothing
        Dim savedPath = Await ClickAndAnswerAsync(itemName, Function(f)
                                                                Dim target = Path.Combine(AppData, If(fileName, FileNameBox(f).Text))
                                                                done = AnswerNextWindow(AddressOf CloseMessageBox)
                                                                Return SaveAs(f, target)
                                                            End Function)
        Assert.StartsWith("保存完了", Await done)
        Return savedPath
    End Function

    ''' <summary>
    ''' Runs the action with a recording fake xdg-open first on PATH (expecting 0 URLs: no opener on PATH at all),
    ''' puts PATH back and gives the URLs the opener was handed once there are as many as expected (10 s at most).
    ''' </summary>
    Public Shared Function UrlsOpenedBy(action As Action, Optional expected As Integer = 1) As String()
        Dim dir = NewTempFolder(), log = Path.Combine(dir, "opened")
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        If expected > 0 Then
            File.WriteAllText(Path.Combine(dir, "xdg-open"), $"#!/bin/sh{vbLf}printf '%s\n' ""$1"" >> '{log}'{vbLf}")
            Process.Start("chmod", $"+x '{dir}/xdg-open'").WaitForExit()
        End If
        Environment.SetEnvironmentVariable("PATH", If(expected > 0, dir & ":" & oldPath, dir))
        Try
            action()
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
        Dim opened = Function() If(File.Exists(log), File.ReadAllLines(log), New String() {})
        Dim limit = DateTime.UtcNow.AddSeconds(10)
        While opened().Length < expected AndAlso DateTime.UtcNow < limit
            Thread.Sleep(50)
        End While
        Return opened()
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
