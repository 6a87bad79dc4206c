Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents bbiToolbarCheckLatest As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSrcOpenFolder As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSrcCopyPath As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiImgCopyToClipboard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiImgOpenSourceFolder As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiImgCopyInfo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiImgInvertSelection As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSelectAllPlainText As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSelectAllCleanHtml As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents popupImages As DevExpress.XtraBars.PopupMenu
    Friend WithEvents popupImagePreview As DevExpress.XtraBars.PopupMenu
    Friend WithEvents popupPlainText As DevExpress.XtraBars.PopupMenu
    Friend WithEvents popupCleanHtml As DevExpress.XtraBars.PopupMenu
    Friend WithEvents colSrcType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSrcStatus As DevExpress.XtraGrid.Columns.GridColumn

End Class
