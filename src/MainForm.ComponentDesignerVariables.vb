Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Component Designer variables "

#End Region

End Class
