Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents viewWordFreq As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents txtOutlineDraft As DevExpress.XtraEditors.MemoEdit
End Class
