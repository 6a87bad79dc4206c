Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents barToolbar As DevExpress.XtraBars.Bar
    Friend WithEvents barSourceTools As DevExpress.XtraBars.Bar
    Friend WithEvents barImageTools As DevExpress.XtraBars.Bar
    Friend WithEvents barStatus As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents dockImageToolbar As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents bbiRemoveFile As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiClearFiles As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExportHpAssets As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSaveSelectedImage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenLastExportDir As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiMenuAction As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiCancel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyText As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyHtml As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSelectAllImages As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiUnselectAllImages As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiMenuView As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiTabCleanHtml As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiTabHtmlPreview As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiTabImagePreview As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiShowExtractionLog As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiMenuHelp As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiCheckLatest As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenDalrilinSite As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiAbout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiToolbarManual As DevExpress.XtraBars.BarButtonItem
End Class
