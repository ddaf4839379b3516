Imports System.Text.RegularExpressions
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

''' <summary>The summary bar and the status badge after a run.</summary>
Public Class SummaryBarTests
    <Fact>
    Public Sub SummaryBarAndBadge_ShowDashesBeforeARun_ThenCountAverageMedianAndRange()
        UiThread.RunTask(Async Function()
                             Using site = TestSite.Start(), app = Await AppWindow.OpenAsync()
                                 Dim bar = app.Get(Of LabelControl)("lblSummaryBar")
                                 Dim badge = app.Get(Of BarStaticItem)("bsiSummaryBadge")
                                 ' Before any run every figure is a dash and the badge counts 0.
                                 Assert.Equal("解析成功: - / -  ｜  平均文字数: -  ｜  中央値: -  ｜  範囲: - 〜 -", Shown(bar))
                                 Assert.Equal("解析結果：0件", badge.Caption)

                                 ' /gone answers 404, so three of the four pages succeed, and the
                                 ' failed one is the second row.
                                 Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/gone"), site.Url("/b"), site.Url("/c"))
                                 Dim grid = app.Inner(Of DataGridView)("gridComparison")
                                 Dim column = grid.Columns.Cast(Of DataGridViewColumn).Single(Function(c) c.HeaderText = "本文文字数").Index
                                 ' The body counts of the other three rows, sorted so that index 1
                                 ' is the median and indexes 0 and 2 are the range.
                                 Dim chars = grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Index <> 1).Select(Function(r) CInt(r.Cells(column).Value)).OrderBy(Function(n) n).ToList()
                                 ' The average is rounded with Math.Round, which rounds halves to
                                 ' even, and every figure is shown with thousands separators.
                                 Assert.Equal($"解析成功: 3 / 4  ｜  平均文字数: {Math.Round(chars.Average()):N0}文字  ｜  中央値: {chars(1):N0}文字  ｜  範囲: {chars(0):N0} 〜 {chars(2):N0}", Shown(bar))
                                 Assert.Equal("解析結果：成功 3 / 4件", badge.Caption)
                             End Using
                         End Function)
    End Sub

    ''' <summary>The bar's text as it reads on screen, without its formatting tags.</summary>
    Private Shared Function Shown(label As LabelControl) As String
        ' Removes every run from a < to the next >, so any text written between angle brackets
        ' would vanish too.
        Return Regex.Replace(label.Text, "<[^>]+>", "")
    End Function
End Class
