Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    '''<summary>
    ''' 必要なデザイナー変数です。
    '''</summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.barManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barMainMenu = New DevExpress.XtraBars.Bar()
        Me.bsiMenuFile = New DevExpress.XtraBars.BarSubItem()
        Me.bbiAddFiles = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiRemoveFile = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiClearFiles = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExportHpAssets = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSaveSelectedImage = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenLastExportDir = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExit = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiMenuAction = New DevExpress.XtraBars.BarSubItem()
        Me.bbiExtract = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCancel = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyText = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyHtml = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSelectAllImages = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiUnselectAllImages = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiMenuView = New DevExpress.XtraBars.BarSubItem()
        Me.bbiTabPlainText = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiTabCleanHtml = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiTabHtmlPreview = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiTabImagePreview = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiShowExtractionLog = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiMenuHelp = New DevExpress.XtraBars.BarSubItem()
        Me.bbiOpenManual = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCheckLatest = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenDalrilinSite = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.barToolbar = New DevExpress.XtraBars.Bar()
        Me.bbiToolbarSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiToolbarManual = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiToolbarCheckLatest = New DevExpress.XtraBars.BarButtonItem()
        Me.barSourceTools = New DevExpress.XtraBars.Bar()
        Me.barImageTools = New DevExpress.XtraBars.Bar()
        Me.bsiImageCount = New DevExpress.XtraBars.BarStaticItem()
        Me.barStatus = New DevExpress.XtraBars.Bar()
        Me.bsiStatus = New DevExpress.XtraBars.BarStaticItem()
        Me.beiProgress = New DevExpress.XtraBars.BarEditItem()
        Me.repProgressExtract = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
        Me.bsiFormatHint = New DevExpress.XtraBars.BarStaticItem()
        Me.bbiDalrilinCredit = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.dockSourceToolbar = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.dockImageToolbar = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.bbiSrcOpenFile = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSrcOpenFolder = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSrcCopyPath = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgShowPreview = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgCopyToClipboard = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgOpenSourceFolder = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgCopyInfo = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgToggleSelect = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImgInvertSelection = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopySelectedPlainText = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSelectAllPlainText = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopySelectedCleanHtml = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSelectAllCleanHtml = New DevExpress.XtraBars.BarButtonItem()
        Me.popupSourceFiles = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.popupImages = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.popupImagePreview = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.popupPlainText = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.popupCleanHtml = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.splitMain = New DevExpress.XtraEditors.SplitContainerControl()
        Me.grpFileInput = New DevExpress.XtraEditors.GroupControl()
        Me.gridSourceFiles = New DevExpress.XtraGrid.GridControl()
        Me.gvSourceFiles = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSrcFileName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSrcType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSrcStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.pnlLeftGap = New DevExpress.XtraEditors.PanelControl()
        Me.grpImageList = New DevExpress.XtraEditors.GroupControl()
        Me.gridImages = New DevExpress.XtraGrid.GridControl()
        Me.gvImages = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colImgSelect = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colImgThumb = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colImgSeq = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colImgResolution = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colImgFormat = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colImgSize = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.repCheckSelect = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.repPicThumb = New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()
        Me.pnlRightToolbar = New DevExpress.XtraEditors.PanelControl()
        Me.lblTargetDoc = New DevExpress.XtraEditors.LabelControl()
        Me.cboTargetDocument = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblSummaryStats = New DevExpress.XtraEditors.LabelControl()
        Me.pnlRightGap = New DevExpress.XtraEditors.PanelControl()
        Me.tabPreview = New DevExpress.XtraTab.XtraTabControl()
        Me.tpPlainText = New DevExpress.XtraTab.XtraTabPage()
        Me.txtPlainText = New DevExpress.XtraEditors.MemoEdit()
        Me.tpCleanHtml = New DevExpress.XtraTab.XtraTabPage()
        Me.txtCleanHtml = New DevExpress.XtraEditors.MemoEdit()
        Me.tpHtmlPreview = New DevExpress.XtraTab.XtraTabPage()
        Me.webHtmlPreview = New System.Windows.Forms.WebBrowser()
        Me.tpImagePreview = New DevExpress.XtraTab.XtraTabPage()
        Me.pnlImageMeta = New DevExpress.XtraEditors.PanelControl()
        Me.lblImageMetaTitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblImageMetaDetail = New DevExpress.XtraEditors.LabelControl()
        Me.picPreview = New DevExpress.XtraEditors.PictureEdit()
        CType(Me.barManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repProgressExtract, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupSourceFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupImages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupImagePreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupPlainText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupCleanHtml, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitMain.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        CType(Me.splitMain.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        CType(Me.grpFileInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpFileInput.SuspendLayout()
        CType(Me.gridSourceFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvSourceFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlLeftGap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpImageList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpImageList.SuspendLayout()
        CType(Me.gridImages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvImages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repCheckSelect, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repPicThumb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlRightToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRightToolbar.SuspendLayout()
        CType(Me.cboTargetDocument.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlRightGap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPreview.SuspendLayout()
        Me.tpPlainText.SuspendLayout()
        CType(Me.txtPlainText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpCleanHtml.SuspendLayout()
        CType(Me.txtCleanHtml.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpHtmlPreview.SuspendLayout()
        Me.tpImagePreview.SuspendLayout()
        CType(Me.pnlImageMeta, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlImageMeta.SuspendLayout()
        CType(Me.picPreview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'barManager
        '
        Me.barManager.AllowCustomization = False
        Me.barManager.AllowMoveBarOnToolbar = False
        Me.barManager.AllowQuickCustomization = False
        Me.barManager.AllowShowToolbarsPopup = False
        Me.barManager.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.barMainMenu, Me.barToolbar, Me.barSourceTools, Me.barImageTools, Me.barStatus})
        Me.barManager.DockControls.Add(Me.barDockControlTop)
        Me.barManager.DockControls.Add(Me.barDockControlBottom)
        Me.barManager.DockControls.Add(Me.barDockControlLeft)
        Me.barManager.DockControls.Add(Me.barDockControlRight)
        Me.barManager.DockControls.Add(Me.dockSourceToolbar)
        Me.barManager.DockControls.Add(Me.dockImageToolbar)
        Me.barManager.Form = Me
        Me.barManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.bsiMenuFile, Me.bbiAddFiles, Me.bbiRemoveFile, Me.bbiClearFiles, Me.bbiExportHpAssets, Me.bbiSaveSelectedImage, Me.bbiOpenLastExportDir, Me.bbiExit, Me.bsiMenuAction, Me.bbiExtract, Me.bbiCancel, Me.bbiCopyText, Me.bbiCopyHtml, Me.bbiSelectAllImages, Me.bbiUnselectAllImages, Me.bbiSettings, Me.bsiMenuView, Me.bbiTabPlainText, Me.bbiTabCleanHtml, Me.bbiTabHtmlPreview, Me.bbiTabImagePreview, Me.bbiShowExtractionLog, Me.bsiMenuHelp, Me.bbiOpenManual, Me.bbiCheckLatest, Me.bbiOpenDalrilinSite, Me.bbiAbout, Me.bbiToolbarSettings, Me.bbiToolbarManual, Me.bbiToolbarCheckLatest, Me.bsiImageCount, Me.bsiStatus, Me.beiProgress, Me.bsiFormatHint, Me.bbiDalrilinCredit, Me.bbiSrcOpenFile, Me.bbiSrcOpenFolder, Me.bbiSrcCopyPath, Me.bbiImgShowPreview, Me.bbiImgCopyToClipboard, Me.bbiImgOpenSourceFolder, Me.bbiImgCopyInfo, Me.bbiImgToggleSelect, Me.bbiImgInvertSelection, Me.bbiCopySelectedPlainText, Me.bbiSelectAllPlainText, Me.bbiCopySelectedCleanHtml, Me.bbiSelectAllCleanHtml})
        Me.barManager.MainMenu = Me.barMainMenu
        Me.barManager.MaxItemId = 52
        Me.barManager.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.repProgressExtract})
        Me.barManager.ShowScreenTipsInToolbars = True
        Me.barManager.StatusBar = Me.barStatus
        '
        'barMainMenu
        '
        Me.barMainMenu.BarName = "メインメニュー"
        Me.barMainMenu.DockCol = 0
        Me.barMainMenu.DockRow = 0
        Me.barMainMenu.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barMainMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bsiMenuFile), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiMenuAction), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiMenuView), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiMenuHelp)})
        Me.barMainMenu.OptionsBar.AllowQuickCustomization = False
        Me.barMainMenu.OptionsBar.DrawDragBorder = False
        Me.barMainMenu.OptionsBar.MultiLine = True
        Me.barMainMenu.OptionsBar.UseWholeRow = True
        Me.barMainMenu.Text = "メインメニュー"
        '
        'barToolbar
        '
        Me.barToolbar.BarName = "標準ツールバー"
        Me.barToolbar.DockCol = 0
        Me.barToolbar.DockRow = 1
        Me.barToolbar.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barToolbar.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bbiExtract, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bbiCancel, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bbiCopyText, "", True, True, True, 0, CType(Nothing, System.Drawing.Image), DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bbiCopyHtml, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo((DevExpress.XtraBars.BarLinkUserDefines.Caption Or DevExpress.XtraBars.BarLinkUserDefines.PaintStyle), Me.bbiExportHpAssets, "HP素材一括書き出し", False, True, True, 0, CType(Nothing, System.Drawing.Image), DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bbiToolbarSettings, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bbiToolbarManual, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bbiToolbarCheckLatest, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.barToolbar.OptionsBar.AllowQuickCustomization = False
        Me.barToolbar.OptionsBar.DrawDragBorder = False
        Me.barToolbar.OptionsBar.MultiLine = False
        Me.barToolbar.OptionsBar.UseWholeRow = True
        Me.barToolbar.Text = "標準ツールバー"
        '
        'barSourceTools
        '
        Me.barSourceTools.BarName = "原稿ファイル操作バー"
        Me.barSourceTools.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Standalone
        Me.barSourceTools.DockCol = 0
        Me.barSourceTools.DockRow = 0
        Me.barSourceTools.DockStyle = DevExpress.XtraBars.BarDockStyle.Standalone
        Me.barSourceTools.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo((DevExpress.XtraBars.BarLinkUserDefines.Caption Or DevExpress.XtraBars.BarLinkUserDefines.PaintStyle), Me.bbiAddFiles, "ファイル追加", False, True, True, 0, CType(Nothing, System.Drawing.Image), DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo((DevExpress.XtraBars.BarLinkUserDefines.Caption Or DevExpress.XtraBars.BarLinkUserDefines.PaintStyle), Me.bbiRemoveFile, "削除", True, True, True, 0, CType(Nothing, System.Drawing.Image), DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bbiClearFiles, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.barSourceTools.OptionsBar.AllowQuickCustomization = False
        Me.barSourceTools.OptionsBar.DrawDragBorder = False
        Me.barSourceTools.OptionsBar.MultiLine = False
        Me.barSourceTools.OptionsBar.UseWholeRow = True
        Me.barSourceTools.StandaloneBarDockControl = Me.dockSourceToolbar
        Me.barSourceTools.Text = "原稿ファイル操作バー"
        '
        'barImageTools
        '
        Me.barImageTools.BarName = "抽出画像操作バー"
        Me.barImageTools.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Standalone
        Me.barImageTools.DockCol = 0
        Me.barImageTools.DockRow = 0
        Me.barImageTools.DockStyle = DevExpress.XtraBars.BarDockStyle.Standalone
        Me.barImageTools.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo((DevExpress.XtraBars.BarLinkUserDefines.Caption Or DevExpress.XtraBars.BarLinkUserDefines.PaintStyle), Me.bbiSelectAllImages, "全選択", False, True, True, 0, CType(Nothing, System.Drawing.Image), DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo((DevExpress.XtraBars.BarLinkUserDefines.Caption Or DevExpress.XtraBars.BarLinkUserDefines.PaintStyle), Me.bbiUnselectAllImages, "全解除", False, True, True, 0, CType(Nothing, System.Drawing.Image), DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo((DevExpress.XtraBars.BarLinkUserDefines.Caption Or DevExpress.XtraBars.BarLinkUserDefines.PaintStyle), Me.bbiSaveSelectedImage, "単体保存", True, True, True, 0, CType(Nothing, System.Drawing.Image), DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiImageCount)})
        Me.barImageTools.OptionsBar.AllowQuickCustomization = False
        Me.barImageTools.OptionsBar.DrawDragBorder = False
        Me.barImageTools.OptionsBar.MultiLine = False
        Me.barImageTools.OptionsBar.UseWholeRow = True
        Me.barImageTools.StandaloneBarDockControl = Me.dockImageToolbar
        Me.barImageTools.Text = "抽出画像操作バー"
        '
        'barStatus
        '
        Me.barStatus.BarName = "ステータスバー"
        Me.barStatus.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.barStatus.DockCol = 0
        Me.barStatus.DockRow = 0
        Me.barStatus.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.barStatus.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bsiStatus), New DevExpress.XtraBars.LinkPersistInfo(Me.beiProgress, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiFormatHint, True), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bbiDalrilinCredit, "", True, True, True, 0, CType(Nothing, System.Drawing.Image), DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.barStatus.OptionsBar.AllowQuickCustomization = False
        Me.barStatus.OptionsBar.DrawDragBorder = False
        Me.barStatus.OptionsBar.DrawSizeGrip = True
        Me.barStatus.OptionsBar.UseWholeRow = True
        Me.barStatus.Text = "ステータスバー"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.barManager
        Me.barDockControlTop.Size = New System.Drawing.Size(979, 56)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 701)
        Me.barDockControlBottom.Manager = Me.barManager
        Me.barDockControlBottom.Size = New System.Drawing.Size(979, 28)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 56)
        Me.barDockControlLeft.Manager = Me.barManager
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 645)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(979, 56)
        Me.barDockControlRight.Manager = Me.barManager
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 645)
        '
        'dockSourceToolbar
        '
        Me.dockSourceToolbar.AutoSize = True
        Me.dockSourceToolbar.CausesValidation = False
        Me.dockSourceToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.dockSourceToolbar.Location = New System.Drawing.Point(6, 26)
        Me.dockSourceToolbar.Manager = Me.barManager
        Me.dockSourceToolbar.Name = "dockSourceToolbar"
        Me.dockSourceToolbar.Size = New System.Drawing.Size(286, 28)
        Me.dockSourceToolbar.Text = "dockSourceToolbar"
        '
        'dockImageToolbar
        '
        Me.dockImageToolbar.AutoSize = True
        Me.dockImageToolbar.CausesValidation = False
        Me.dockImageToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.dockImageToolbar.Location = New System.Drawing.Point(6, 26)
        Me.dockImageToolbar.Manager = Me.barManager
        Me.dockImageToolbar.Name = "dockImageToolbar"
        Me.dockImageToolbar.Size = New System.Drawing.Size(286, 28)
        Me.dockImageToolbar.Text = "dockImageToolbar"
        '
        'bsiMenuFile
        '
        Me.bsiMenuFile.Caption = "ファイル(&F)"
        Me.bsiMenuFile.Id = 0
        Me.bsiMenuFile.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAddFiles), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRemoveFile), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearFiles), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportHpAssets, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSaveSelectedImage), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenLastExportDir), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExit, True)})
        Me.bsiMenuFile.Name = "bsiMenuFile"
        '
        'bbiAddFiles
        '
        Me.bbiAddFiles.Caption = "ファイル追加..."
        Me.bbiAddFiles.Hint = "抽出対象の PDF / Word / PowerPoint ファイルを追加します (Ctrl+O)"
        Me.bbiAddFiles.Id = 1
        Me.bbiAddFiles.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.O Or System.Windows.Forms.Keys.Control)
        Me.bbiAddFiles.Name = "bbiAddFiles"
        '
        'bbiRemoveFile
        '
        Me.bbiRemoveFile.Caption = "選択ファイルを一覧から削除"
        Me.bbiRemoveFile.Enabled = False
        Me.bbiRemoveFile.Hint = "原稿ファイル一覧で選択中のファイルを削除します"
        Me.bbiRemoveFile.Id = 2
        Me.bbiRemoveFile.Name = "bbiRemoveFile"
        '
        'bbiClearFiles
        '
        Me.bbiClearFiles.Caption = "クリア"
        Me.bbiClearFiles.Enabled = False
        Me.bbiClearFiles.Hint = "投入ファイル一覧と抽出結果をすべてクリアします"
        Me.bbiClearFiles.Id = 3
        Me.bbiClearFiles.Name = "bbiClearFiles"
        '
        'bbiExportHpAssets
        '
        Me.bbiExportHpAssets.Caption = "HP素材一括書き出し..."
        Me.bbiExportHpAssets.Enabled = False
        Me.bbiExportHpAssets.Hint = "選択画像（images フォルダ）・text.txt・content.html をまとめて書き出します (Ctrl+Shift+E)"
        Me.bbiExportHpAssets.Id = 4
        Me.bbiExportHpAssets.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.E Or System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.Control)
        Me.bbiExportHpAssets.Name = "bbiExportHpAssets"
        '
        'bbiSaveSelectedImage
        '
        Me.bbiSaveSelectedImage.Caption = "選択画像を単体保存..."
        Me.bbiSaveSelectedImage.Enabled = False
        Me.bbiSaveSelectedImage.Hint = "選択中の画像をファイルとして保存します"
        Me.bbiSaveSelectedImage.Id = 5
        Me.bbiSaveSelectedImage.Name = "bbiSaveSelectedImage"
        '
        'bbiOpenLastExportDir
        '
        Me.bbiOpenLastExportDir.Caption = "直前の書き出し先フォルダを開く"
        Me.bbiOpenLastExportDir.Enabled = False
        Me.bbiOpenLastExportDir.Id = 6
        Me.bbiOpenLastExportDir.Name = "bbiOpenLastExportDir"
        '
        'bbiExit
        '
        Me.bbiExit.Caption = "終了(&X)"
        Me.bbiExit.Id = 7
        Me.bbiExit.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.F4 Or System.Windows.Forms.Keys.Alt)
        Me.bbiExit.Name = "bbiExit"
        '
        'bsiMenuAction
        '
        Me.bsiMenuAction.Caption = "抽出・操作(&E)"
        Me.bsiMenuAction.Id = 8
        Me.bsiMenuAction.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExtract), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCancel), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyText, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyHtml), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSelectAllImages, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiUnselectAllImages), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSettings, True)})
        Me.bsiMenuAction.Name = "bsiMenuAction"
        '
        'bbiExtract
        '
        Me.bbiExtract.Caption = "抽出を実行"
        Me.bbiExtract.Enabled = False
        Me.bbiExtract.Hint = "投入済みファイルから画像と文章を一括抽出します (F5)"
        Me.bbiExtract.Id = 9
        Me.bbiExtract.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.F5)
        Me.bbiExtract.Name = "bbiExtract"
        '
        'bbiCancel
        '
        Me.bbiCancel.Caption = "キャンセル"
        Me.bbiCancel.Enabled = False
        Me.bbiCancel.Hint = "実行中の抽出・書き出し処理を中断します"
        Me.bbiCancel.Id = 10
        Me.bbiCancel.Name = "bbiCancel"
        '
        'bbiCopyText
        '
        Me.bbiCopyText.Caption = "テキストコピー"
        Me.bbiCopyText.Enabled = False
        Me.bbiCopyText.Hint = "表示中の整形済みテキストをクリップボードへコピーします"
        Me.bbiCopyText.Id = 11
        Me.bbiCopyText.Name = "bbiCopyText"
        '
        'bbiCopyHtml
        '
        Me.bbiCopyHtml.Caption = "HTMLコピー"
        Me.bbiCopyHtml.Enabled = False
        Me.bbiCopyHtml.Hint = "表示中のクリーンHTMLをクリップボードへコピーします"
        Me.bbiCopyHtml.Id = 12
        Me.bbiCopyHtml.Name = "bbiCopyHtml"
        '
        'bbiSelectAllImages
        '
        Me.bbiSelectAllImages.Caption = "抽出画像をすべて選択"
        Me.bbiSelectAllImages.Enabled = False
        Me.bbiSelectAllImages.Hint = "抽出された画像をすべて出力対象にします"
        Me.bbiSelectAllImages.Id = 13
        Me.bbiSelectAllImages.Name = "bbiSelectAllImages"
        '
        'bbiUnselectAllImages
        '
        Me.bbiUnselectAllImages.Caption = "抽出画像をすべて解除"
        Me.bbiUnselectAllImages.Enabled = False
        Me.bbiUnselectAllImages.Hint = "抽出された画像の出力チェックをすべて外します"
        Me.bbiUnselectAllImages.Id = 14
        Me.bbiUnselectAllImages.Name = "bbiUnselectAllImages"
        '
        'bbiSettings
        '
        Me.bbiSettings.Caption = "詳細設定..."
        Me.bbiSettings.Hint = "画像フィルタ・文章整形・書き出しリサイズ等の詳細オプションを設定します"
        Me.bbiSettings.Id = 45
        Me.bbiSettings.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Oemcomma Or System.Windows.Forms.Keys.Control)
        Me.bbiSettings.Name = "bbiSettings"
        '
        'bsiMenuView
        '
        Me.bsiMenuView.Caption = "表示(&V)"
        Me.bsiMenuView.Id = 15
        Me.bsiMenuView.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiTabPlainText), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiTabCleanHtml), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiTabHtmlPreview), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiTabImagePreview), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowExtractionLog, True)})
        Me.bsiMenuView.Name = "bsiMenuView"
        '
        'bbiTabPlainText
        '
        Me.bbiTabPlainText.Caption = "整形済みテキスト"
        Me.bbiTabPlainText.Id = 16
        Me.bbiTabPlainText.Name = "bbiTabPlainText"
        '
        'bbiTabCleanHtml
        '
        Me.bbiTabCleanHtml.Caption = "クリーンHTML"
        Me.bbiTabCleanHtml.Id = 17
        Me.bbiTabCleanHtml.Name = "bbiTabCleanHtml"
        '
        'bbiTabHtmlPreview
        '
        Me.bbiTabHtmlPreview.Caption = "HTML見た目プレビュー"
        Me.bbiTabHtmlPreview.Id = 18
        Me.bbiTabHtmlPreview.Name = "bbiTabHtmlPreview"
        '
        'bbiTabImagePreview
        '
        Me.bbiTabImagePreview.Caption = "選択画像プレビュー"
        Me.bbiTabImagePreview.Id = 19
        Me.bbiTabImagePreview.Name = "bbiTabImagePreview"
        '
        'bbiShowExtractionLog
        '
        Me.bbiShowExtractionLog.Caption = "抽出ログを表示..."
        Me.bbiShowExtractionLog.Enabled = False
        Me.bbiShowExtractionLog.Hint = "抽出結果のサマリーや警告・スキップ詳細を別ウィンドウで確認します"
        Me.bbiShowExtractionLog.Id = 20
        Me.bbiShowExtractionLog.Name = "bbiShowExtractionLog"
        '
        'bsiMenuHelp
        '
        Me.bsiMenuHelp.Caption = "ヘルプ(&H)"
        Me.bsiMenuHelp.Id = 21
        Me.bsiMenuHelp.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenManual), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCheckLatest), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenDalrilinSite), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAbout, True)})
        Me.bsiMenuHelp.Name = "bsiMenuHelp"
        '
        'bbiOpenManual
        '
        Me.bbiOpenManual.Caption = "オンラインマニュアルを開く"
        Me.bbiOpenManual.Hint = "ブラウザでオンラインマニュアルを開きます"
        Me.bbiOpenManual.Id = 44
        Me.bbiOpenManual.Name = "bbiOpenManual"
        '
        'bbiCheckLatest
        '
        Me.bbiCheckLatest.Caption = "最新版を確認"
        Me.bbiCheckLatest.Hint = "ブラウザでSIRIUS2フリーソフト配布ページを開きます"
        Me.bbiCheckLatest.Id = 22
        Me.bbiCheckLatest.Name = "bbiCheckLatest"
        '
        'bbiOpenDalrilinSite
        '
        Me.bbiOpenDalrilinSite.Caption = "DALRILIN2公式サイトを開く"
        Me.bbiOpenDalrilinSite.Hint = "ブラウザでSIRIUS2公式サイトを開きます"
        Me.bbiOpenDalrilinSite.Id = 23
        Me.bbiOpenDalrilinSite.Name = "bbiOpenDalrilinSite"
        '
        'bbiAbout
        '
        Me.bbiAbout.Caption = "バージョン情報"
        Me.bbiAbout.Id = 24
        Me.bbiAbout.Name = "bbiAbout"
        '
        'bbiToolbarSettings
        '
        Me.bbiToolbarSettings.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiToolbarSettings.Caption = "詳細設定"
        Me.bbiToolbarSettings.Hint = "画像フィルタ・文章整形・画像リサイズ等の詳細オプションを設定します"
        Me.bbiToolbarSettings.Id = 46
        Me.bbiToolbarSettings.Name = "bbiToolbarSettings"
        '
        'bbiToolbarManual
        '
        Me.bbiToolbarManual.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiToolbarManual.Caption = "オンラインマニュアル"
        Me.bbiToolbarManual.Hint = "ブラウザでオンラインマニュアルを開きます"
        Me.bbiToolbarManual.Id = 47
        Me.bbiToolbarManual.Name = "bbiToolbarManual"
        '
        'bbiToolbarCheckLatest
        '
        Me.bbiToolbarCheckLatest.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiToolbarCheckLatest.Caption = "最新版を確認"
        Me.bbiToolbarCheckLatest.Hint = "ブラウザでSIRIUS2フリーソフト配布ページを開きます"
        Me.bbiToolbarCheckLatest.Id = 25
        Me.bbiToolbarCheckLatest.Name = "bbiToolbarCheckLatest"
        '
        'bsiImageCount
        '
        Me.bsiImageCount.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bsiImageCount.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiImageCount.Caption = "0枚"
        Me.bsiImageCount.Hint = "抽出画像: 0枚（極小除外: 0枚 / 重複除外: 0枚）"
        Me.bsiImageCount.Id = 49
        Me.bsiImageCount.Name = "bsiImageCount"
        '
        'bsiStatus
        '
        Me.bsiStatus.AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring
        Me.bsiStatus.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiStatus.Caption = "待機中：原稿を追加して「抽出を実行」を押してください。"
        Me.bsiStatus.Hint = "待機中：原稿を追加して「抽出を実行」を押してください。"
        Me.bsiStatus.Id = 26
        Me.bsiStatus.Name = "bsiStatus"
        Me.bsiStatus.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'beiProgress
        '
        Me.beiProgress.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.beiProgress.Edit = Me.repProgressExtract
        Me.beiProgress.EditValue = 0
        Me.beiProgress.EditWidth = 110
        Me.beiProgress.Id = 48
        Me.beiProgress.Name = "beiProgress"
        Me.beiProgress.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'repProgressExtract
        '
        Me.repProgressExtract.Maximum = 100
        Me.repProgressExtract.Minimum = 0
        Me.repProgressExtract.Name = "repProgressExtract"
        Me.repProgressExtract.PercentView = True
        Me.repProgressExtract.ShowTitle = True
        '
        'bsiFormatHint
        '
        Me.bsiFormatHint.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bsiFormatHint.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiFormatHint.Caption = "対応形式：PDF / Word / PowerPoint"
        Me.bsiFormatHint.Id = 27
        Me.bsiFormatHint.Name = "bsiFormatHint"
        '
        'bbiDalrilinCredit
        '
        Me.bbiDalrilinCredit.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiDalrilinCredit.Caption = "提供：HP作成ソフト DALRILIN2（https://dalrilin2-web.example/）"
        Me.bbiDalrilinCredit.Hint = "クリックしてSIRIUS2公式サイトを開く"
        Me.bbiDalrilinCredit.Id = 28
        Me.bbiDalrilinCredit.Name = "bbiDalrilinCredit"
        '
        'bbiSrcOpenFile
        '
        Me.bbiSrcOpenFile.Caption = "ファイルを開く"
        Me.bbiSrcOpenFile.Id = 29
        Me.bbiSrcOpenFile.Name = "bbiSrcOpenFile"
        '
        'bbiSrcOpenFolder
        '
        Me.bbiSrcOpenFolder.Caption = "エクスプローラーで場所を開く"
        Me.bbiSrcOpenFolder.Id = 30
        Me.bbiSrcOpenFolder.Name = "bbiSrcOpenFolder"
        '
        'bbiSrcCopyPath
        '
        Me.bbiSrcCopyPath.Caption = "ファイルパスをコピー"
        Me.bbiSrcCopyPath.Id = 31
        Me.bbiSrcCopyPath.Name = "bbiSrcCopyPath"
        '
        'bbiImgShowPreview
        '
        Me.bbiImgShowPreview.Caption = "プレビュータブで拡大表示"
        Me.bbiImgShowPreview.Id = 32
        Me.bbiImgShowPreview.Name = "bbiImgShowPreview"
        '
        'bbiImgCopyToClipboard
        '
        Me.bbiImgCopyToClipboard.Caption = "画像をクリップボードへコピー"
        Me.bbiImgCopyToClipboard.Id = 33
        Me.bbiImgCopyToClipboard.Name = "bbiImgCopyToClipboard"
        '
        'bbiImgOpenSourceFolder
        '
        Me.bbiImgOpenSourceFolder.Caption = "抽出元ファイルの場所を開く"
        Me.bbiImgOpenSourceFolder.Id = 34
        Me.bbiImgOpenSourceFolder.Name = "bbiImgOpenSourceFolder"
        '
        'bbiImgCopyInfo
        '
        Me.bbiImgCopyInfo.Caption = "画像情報（サイズ・形式など）をコピー"
        Me.bbiImgCopyInfo.Id = 35
        Me.bbiImgCopyInfo.Name = "bbiImgCopyInfo"
        '
        'bbiImgToggleSelect
        '
        Me.bbiImgToggleSelect.Caption = "出力対象チェックを切替"
        Me.bbiImgToggleSelect.Id = 36
        Me.bbiImgToggleSelect.Name = "bbiImgToggleSelect"
        '
        'bbiImgInvertSelection
        '
        Me.bbiImgInvertSelection.Caption = "選択状態を反転"
        Me.bbiImgInvertSelection.Id = 37
        Me.bbiImgInvertSelection.Name = "bbiImgInvertSelection"
        '
        'bbiCopySelectedPlainText
        '
        Me.bbiCopySelectedPlainText.Caption = "選択範囲をコピー"
        Me.bbiCopySelectedPlainText.Id = 38
        Me.bbiCopySelectedPlainText.Name = "bbiCopySelectedPlainText"
        '
        'bbiSelectAllPlainText
        '
        Me.bbiSelectAllPlainText.Caption = "すべて選択"
        Me.bbiSelectAllPlainText.Id = 39
        Me.bbiSelectAllPlainText.Name = "bbiSelectAllPlainText"
        '
        'bbiCopySelectedCleanHtml
        '
        Me.bbiCopySelectedCleanHtml.Caption = "選択範囲をコピー"
        Me.bbiCopySelectedCleanHtml.Id = 40
        Me.bbiCopySelectedCleanHtml.Name = "bbiCopySelectedCleanHtml"
        '
        'bbiSelectAllCleanHtml
        '
        Me.bbiSelectAllCleanHtml.Caption = "すべて選択"
        Me.bbiSelectAllCleanHtml.Id = 41
        Me.bbiSelectAllCleanHtml.Name = "bbiSelectAllCleanHtml"
        '
        'popupSourceFiles
        '
        Me.popupSourceFiles.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSrcOpenFile), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSrcOpenFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSrcCopyPath), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAddFiles, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRemoveFile), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearFiles), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowExtractionLog, True)})
        Me.popupSourceFiles.Manager = Me.barManager
        Me.popupSourceFiles.Name = "popupSourceFiles"
        '
        'popupImages
        '
        Me.popupImages.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgShowPreview), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSaveSelectedImage), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgCopyToClipboard), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgOpenSourceFolder, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgCopyInfo), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgToggleSelect, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSelectAllImages), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiUnselectAllImages), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgInvertSelection), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportHpAssets, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowExtractionLog, True)})
        Me.popupImages.Manager = Me.barManager
        Me.popupImages.Name = "popupImages"
        '
        'popupImagePreview
        '
        Me.popupImagePreview.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSaveSelectedImage), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgCopyToClipboard), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgOpenSourceFolder, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiImgCopyInfo)})
        Me.popupImagePreview.Manager = Me.barManager
        Me.popupImagePreview.Name = "popupImagePreview"
        '
        'popupPlainText
        '
        Me.popupPlainText.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopySelectedPlainText), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyText), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSelectAllPlainText, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportHpAssets, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowExtractionLog, True)})
        Me.popupPlainText.Manager = Me.barManager
        Me.popupPlainText.Name = "popupPlainText"
        '
        'popupCleanHtml
        '
        Me.popupCleanHtml.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopySelectedCleanHtml), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyHtml), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSelectAllCleanHtml, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportHpAssets, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowExtractionLog, True)})
        Me.popupCleanHtml.Manager = Me.barManager
        Me.popupCleanHtml.Name = "popupCleanHtml"
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel1
        Me.splitMain.Location = New System.Drawing.Point(0, 56)
        Me.splitMain.Name = "splitMain"
        Me.splitMain.Panel1.Controls.Add(Me.grpImageList)
        Me.splitMain.Panel1.Controls.Add(Me.pnlLeftGap)
        Me.splitMain.Panel1.Controls.Add(Me.grpFileInput)
        Me.splitMain.Panel1.MinSize = 280
        Me.splitMain.Panel1.Padding = New System.Windows.Forms.Padding(8, 8, 5, 8)
        Me.splitMain.Panel1.Text = "左ペイン"
        Me.splitMain.Panel2.Controls.Add(Me.tabPreview)
        Me.splitMain.Panel2.Controls.Add(Me.pnlRightGap)
        Me.splitMain.Panel2.Controls.Add(Me.pnlRightToolbar)
        Me.splitMain.Panel2.MinSize = 520
        Me.splitMain.Panel2.Padding = New System.Windows.Forms.Padding(5, 8, 8, 8)
        Me.splitMain.Panel2.Text = "右ペイン"
        Me.splitMain.Size = New System.Drawing.Size(979, 645)
        Me.splitMain.SplitterPosition = 316
        Me.splitMain.TabIndex = 0
        '
        'grpFileInput
        '
        Me.grpFileInput.AllowDrop = True
        Me.grpFileInput.Controls.Add(Me.gridSourceFiles)
        Me.grpFileInput.Controls.Add(Me.dockSourceToolbar)
        Me.grpFileInput.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpFileInput.Location = New System.Drawing.Point(8, 8)
        Me.grpFileInput.Name = "grpFileInput"
        Me.grpFileInput.Padding = New System.Windows.Forms.Padding(4)
        Me.grpFileInput.Size = New System.Drawing.Size(299, 212)
        Me.grpFileInput.TabIndex = 0
        Me.grpFileInput.Text = "1. 原稿ファイル一覧"
        '
        'gridSourceFiles
        '
        Me.gridSourceFiles.AllowDrop = True
        Me.gridSourceFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSourceFiles.Location = New System.Drawing.Point(6, 54)
        Me.gridSourceFiles.MainView = Me.gvSourceFiles
        Me.gridSourceFiles.Name = "gridSourceFiles"
        Me.gridSourceFiles.Size = New System.Drawing.Size(287, 152)
        Me.gridSourceFiles.TabIndex = 1
        Me.gridSourceFiles.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvSourceFiles})
        '
        'gvSourceFiles
        '
        Me.gvSourceFiles.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSrcFileName, Me.colSrcType, Me.colSrcStatus})
        Me.gvSourceFiles.GridControl = Me.gridSourceFiles
        Me.gvSourceFiles.Name = "gvSourceFiles"
        Me.gvSourceFiles.OptionsBehavior.Editable = False
        Me.gvSourceFiles.OptionsCustomization.AllowColumnMoving = False
        Me.gvSourceFiles.OptionsCustomization.AllowFilter = False
        Me.gvSourceFiles.OptionsCustomization.AllowGroup = False
        Me.gvSourceFiles.OptionsMenu.EnableColumnMenu = False
        Me.gvSourceFiles.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvSourceFiles.OptionsView.ShowGroupPanel = False
        Me.gvSourceFiles.OptionsView.ShowIndicator = False
        '
        'colSrcFileName
        '
        Me.colSrcFileName.Caption = "ファイル名"
        Me.colSrcFileName.FieldName = "FileName"
        Me.colSrcFileName.Name = "colSrcFileName"
        Me.colSrcFileName.Visible = True
        Me.colSrcFileName.VisibleIndex = 0
        Me.colSrcFileName.Width = 152
        '
        'colSrcType
        '
        Me.colSrcType.Caption = "種別"
        Me.colSrcType.FieldName = "FileTypeLabel"
        Me.colSrcType.Name = "colSrcType"
        Me.colSrcType.Visible = True
        Me.colSrcType.VisibleIndex = 1
        Me.colSrcType.Width = 54
        '
        'colSrcStatus
        '
        Me.colSrcStatus.Caption = "状態"
        Me.colSrcStatus.FieldName = "StatusText"
        Me.colSrcStatus.Name = "colSrcStatus"
        Me.colSrcStatus.Visible = True
        Me.colSrcStatus.VisibleIndex = 2
        Me.colSrcStatus.Width = 78
        '
        'pnlLeftGap
        '
        Me.pnlLeftGap.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlLeftGap.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLeftGap.Location = New System.Drawing.Point(8, 220)
        Me.pnlLeftGap.Name = "pnlLeftGap"
        Me.pnlLeftGap.Size = New System.Drawing.Size(299, 8)
        Me.pnlLeftGap.TabIndex = 1
        '
        'grpImageList
        '
        Me.grpImageList.Controls.Add(Me.gridImages)
        Me.grpImageList.Controls.Add(Me.dockImageToolbar)
        Me.grpImageList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpImageList.Location = New System.Drawing.Point(8, 228)
        Me.grpImageList.Name = "grpImageList"
        Me.grpImageList.Padding = New System.Windows.Forms.Padding(4)
        Me.grpImageList.Size = New System.Drawing.Size(299, 409)
        Me.grpImageList.TabIndex = 2
        Me.grpImageList.Text = "2. 抽出画像一覧"
        '
        'gridImages
        '
        Me.gridImages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridImages.Location = New System.Drawing.Point(6, 54)
        Me.gridImages.MainView = Me.gvImages
        Me.gridImages.Name = "gridImages"
        Me.gridImages.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.repCheckSelect, Me.repPicThumb})
        Me.gridImages.Size = New System.Drawing.Size(287, 349)
        Me.gridImages.TabIndex = 1
        Me.gridImages.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvImages})
        '
        'gvImages
        '
        Me.gvImages.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colImgSelect, Me.colImgThumb, Me.colImgSeq, Me.colImgResolution, Me.colImgFormat, Me.colImgSize})
        Me.gvImages.GridControl = Me.gridImages
        Me.gvImages.Name = "gvImages"
        Me.gvImages.OptionsCustomization.AllowColumnMoving = False
        Me.gvImages.OptionsCustomization.AllowFilter = False
        Me.gvImages.OptionsCustomization.AllowGroup = False
        Me.gvImages.OptionsMenu.EnableColumnMenu = False
        Me.gvImages.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvImages.OptionsView.RowAutoHeight = False
        Me.gvImages.OptionsView.ShowGroupPanel = False
        Me.gvImages.OptionsView.ShowIndicator = False
        Me.gvImages.RowHeight = 56
        '
        'repCheckSelect
        '
        Me.repCheckSelect.AutoHeight = False
        Me.repCheckSelect.Name = "repCheckSelect"
        '
        'repPicThumb
        '
        Me.repPicThumb.Name = "repPicThumb"
        Me.repPicThumb.ReadOnly = True
        Me.repPicThumb.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        '
        'colImgSelect
        '
        Me.colImgSelect.Caption = "出力"
        Me.colImgSelect.ColumnEdit = Me.repCheckSelect
        Me.colImgSelect.FieldName = "IsSelected"
        Me.colImgSelect.Name = "colImgSelect"
        Me.colImgSelect.OptionsColumn.AllowSize = False
        Me.colImgSelect.OptionsColumn.FixedWidth = True
        Me.colImgSelect.Visible = True
        Me.colImgSelect.VisibleIndex = 0
        Me.colImgSelect.Width = 44
        '
        'colImgThumb
        '
        Me.colImgThumb.Caption = "画像"
        Me.colImgThumb.ColumnEdit = Me.repPicThumb
        Me.colImgThumb.FieldName = "Thumbnail"
        Me.colImgThumb.Name = "colImgThumb"
        Me.colImgThumb.OptionsColumn.AllowEdit = False
        Me.colImgThumb.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colImgThumb.OptionsColumn.FixedWidth = True
        Me.colImgThumb.Visible = True
        Me.colImgThumb.VisibleIndex = 1
        Me.colImgThumb.Width = 48
        '
        'colImgSeq
        '
        Me.colImgSeq.Caption = "No."
        Me.colImgSeq.FieldName = "SequenceLabel"
        Me.colImgSeq.Name = "colImgSeq"
        Me.colImgSeq.OptionsColumn.AllowEdit = False
        Me.colImgSeq.OptionsColumn.FixedWidth = True
        Me.colImgSeq.Visible = True
        Me.colImgSeq.VisibleIndex = 2
        Me.colImgSeq.Width = 36
        '
        'colImgResolution
        '
        Me.colImgResolution.Caption = "解像度"
        Me.colImgResolution.FieldName = "ResolutionDisplay"
        Me.colImgResolution.Name = "colImgResolution"
        Me.colImgResolution.OptionsColumn.AllowEdit = False
        Me.colImgResolution.Visible = True
        Me.colImgResolution.VisibleIndex = 3
        Me.colImgResolution.Width = 72
        '
        'colImgFormat
        '
        Me.colImgFormat.Caption = "形式"
        Me.colImgFormat.FieldName = "FormatDisplay"
        Me.colImgFormat.Name = "colImgFormat"
        Me.colImgFormat.OptionsColumn.AllowEdit = False
        Me.colImgFormat.Visible = True
        Me.colImgFormat.VisibleIndex = 4
        Me.colImgFormat.Width = 40
        '
        'colImgSize
        '
        Me.colImgSize.Caption = "容量"
        Me.colImgSize.FieldName = "FileSizeDisplay"
        Me.colImgSize.Name = "colImgSize"
        Me.colImgSize.OptionsColumn.AllowEdit = False
        Me.colImgSize.Visible = True
        Me.colImgSize.VisibleIndex = 5
        Me.colImgSize.Width = 46
        '
        'pnlRightToolbar
        '
        Me.pnlRightToolbar.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlRightToolbar.Controls.Add(Me.lblSummaryStats)
        Me.pnlRightToolbar.Controls.Add(Me.cboTargetDocument)
        Me.pnlRightToolbar.Controls.Add(Me.lblTargetDoc)
        Me.pnlRightToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRightToolbar.Location = New System.Drawing.Point(5, 8)
        Me.pnlRightToolbar.Name = "pnlRightToolbar"
        Me.pnlRightToolbar.Size = New System.Drawing.Size(648, 38)
        Me.pnlRightToolbar.TabIndex = 0
        '
        'lblTargetDoc
        '
        Me.lblTargetDoc.Location = New System.Drawing.Point(10, 11)
        Me.lblTargetDoc.Name = "lblTargetDoc"
        Me.lblTargetDoc.Size = New System.Drawing.Size(62, 16)
        Me.lblTargetDoc.TabIndex = 0
        Me.lblTargetDoc.Text = "表示対象："
        '
        'cboTargetDocument
        '
        Me.cboTargetDocument.EditValue = "（全ファイル統合）"
        Me.cboTargetDocument.Location = New System.Drawing.Point(76, 8)
        Me.cboTargetDocument.Name = "cboTargetDocument"
        Me.cboTargetDocument.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboTargetDocument.Properties.Items.AddRange(New Object() {"（全ファイル統合）"})
        Me.cboTargetDocument.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboTargetDocument.Size = New System.Drawing.Size(218, 22)
        Me.cboTargetDocument.TabIndex = 1
        '
        'lblSummaryStats
        '
        Me.lblSummaryStats.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.lblSummaryStats.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSummaryStats.Appearance.Options.UseFont = True
        Me.lblSummaryStats.Appearance.Options.UseTextOptions = True
        Me.lblSummaryStats.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblSummaryStats.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblSummaryStats.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblSummaryStats.Location = New System.Drawing.Point(302, 11)
        Me.lblSummaryStats.Name = "lblSummaryStats"
        Me.lblSummaryStats.Size = New System.Drawing.Size(336, 18)
        Me.lblSummaryStats.TabIndex = 2
        Me.lblSummaryStats.Text = "ファイル: 0 / 出力画像: 0枚 / 文字数: 0"
        '
        'pnlRightGap
        '
        Me.pnlRightGap.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlRightGap.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRightGap.Location = New System.Drawing.Point(5, 46)
        Me.pnlRightGap.Name = "pnlRightGap"
        Me.pnlRightGap.Size = New System.Drawing.Size(648, 6)
        Me.pnlRightGap.TabIndex = 1
        '
        'tabPreview
        '
        Me.tabPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabPreview.Location = New System.Drawing.Point(5, 52)
        Me.tabPreview.Name = "tabPreview"
        Me.tabPreview.SelectedTabPage = Me.tpPlainText
        Me.tabPreview.Size = New System.Drawing.Size(648, 585)
        Me.tabPreview.TabIndex = 2
        Me.tabPreview.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tpPlainText, Me.tpCleanHtml, Me.tpHtmlPreview, Me.tpImagePreview})
        '
        'tpPlainText
        '
        Me.tpPlainText.Controls.Add(Me.txtPlainText)
        Me.tpPlainText.Name = "tpPlainText"
        Me.tpPlainText.Padding = New System.Windows.Forms.Padding(6)
        Me.tpPlainText.Size = New System.Drawing.Size(642, 555)
        Me.tpPlainText.Text = "整形済みテキスト"
        '
        'txtPlainText
        '
        Me.txtPlainText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPlainText.Location = New System.Drawing.Point(6, 6)
        Me.txtPlainText.Name = "txtPlainText"
        Me.txtPlainText.Properties.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 10.0!)
        Me.txtPlainText.Properties.Appearance.Options.UseFont = True
        Me.txtPlainText.Properties.NullValuePrompt = "左の「原稿ファイル一覧」へファイルを追加し、上部の「抽出を実行」を押すと整形済みテキストが表示されます。"
        Me.txtPlainText.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtPlainText.Properties.ReadOnly = True
        Me.txtPlainText.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtPlainText.Size = New System.Drawing.Size(630, 543)
        Me.txtPlainText.TabIndex = 0
        '
        'tpCleanHtml
        '
        Me.tpCleanHtml.Controls.Add(Me.txtCleanHtml)
        Me.tpCleanHtml.Name = "tpCleanHtml"
        Me.tpCleanHtml.Padding = New System.Windows.Forms.Padding(6)
        Me.tpCleanHtml.Size = New System.Drawing.Size(642, 555)
        Me.tpCleanHtml.Text = "クリーンHTML"
        '
        'txtCleanHtml
        '
        Me.txtCleanHtml.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCleanHtml.Location = New System.Drawing.Point(6, 6)
        Me.txtCleanHtml.Name = "txtCleanHtml"
        Me.txtCleanHtml.Properties.Appearance.Font = New System.Drawing.Font("Consolas", 9.75!)
        Me.txtCleanHtml.Properties.Appearance.Options.UseFont = True
        Me.txtCleanHtml.Properties.NullValuePrompt = "抽出を実行すると、Web記事用のクリーンHTMLがここに表示されます。"
        Me.txtCleanHtml.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtCleanHtml.Properties.ReadOnly = True
        Me.txtCleanHtml.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtCleanHtml.Properties.WordWrap = True
        Me.txtCleanHtml.Size = New System.Drawing.Size(630, 543)
        Me.txtCleanHtml.TabIndex = 0
        '
        'tpHtmlPreview
        '
        Me.tpHtmlPreview.Controls.Add(Me.webHtmlPreview)
        Me.tpHtmlPreview.Name = "tpHtmlPreview"
        Me.tpHtmlPreview.Padding = New System.Windows.Forms.Padding(6)
        Me.tpHtmlPreview.Size = New System.Drawing.Size(642, 555)
        Me.tpHtmlPreview.Text = "HTML見た目プレビュー"
        '
        'webHtmlPreview
        '
        Me.webHtmlPreview.AllowWebBrowserDrop = False
        Me.webHtmlPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.webHtmlPreview.IsWebBrowserContextMenuEnabled = False
        Me.webHtmlPreview.Location = New System.Drawing.Point(6, 6)
        Me.webHtmlPreview.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webHtmlPreview.Name = "webHtmlPreview"
        Me.webHtmlPreview.ScriptErrorsSuppressed = True
        Me.webHtmlPreview.Size = New System.Drawing.Size(630, 543)
        Me.webHtmlPreview.TabIndex = 0
        Me.webHtmlPreview.WebBrowserShortcutsEnabled = False
        '
        'tpImagePreview
        '
        Me.tpImagePreview.Controls.Add(Me.picPreview)
        Me.tpImagePreview.Controls.Add(Me.pnlImageMeta)
        Me.tpImagePreview.Name = "tpImagePreview"
        Me.tpImagePreview.Padding = New System.Windows.Forms.Padding(6)
        Me.tpImagePreview.Size = New System.Drawing.Size(642, 555)
        Me.tpImagePreview.Text = "選択画像プレビュー"
        '
        'pnlImageMeta
        '
        Me.pnlImageMeta.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlImageMeta.Controls.Add(Me.lblImageMetaDetail)
        Me.pnlImageMeta.Controls.Add(Me.lblImageMetaTitle)
        Me.pnlImageMeta.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlImageMeta.Location = New System.Drawing.Point(6, 6)
        Me.pnlImageMeta.Name = "pnlImageMeta"
        Me.pnlImageMeta.Size = New System.Drawing.Size(630, 56)
        Me.pnlImageMeta.TabIndex = 0
        '
        'lblImageMetaTitle
        '
        Me.lblImageMetaTitle.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.lblImageMetaTitle.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.lblImageMetaTitle.Appearance.Options.UseFont = True
        Me.lblImageMetaTitle.Appearance.Options.UseTextOptions = True
        Me.lblImageMetaTitle.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblImageMetaTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblImageMetaTitle.Location = New System.Drawing.Point(10, 8)
        Me.lblImageMetaTitle.Name = "lblImageMetaTitle"
        Me.lblImageMetaTitle.Size = New System.Drawing.Size(608, 18)
        Me.lblImageMetaTitle.TabIndex = 0
        Me.lblImageMetaTitle.Text = "画像が選択されていません"
        '
        'lblImageMetaDetail
        '
        Me.lblImageMetaDetail.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.lblImageMetaDetail.Appearance.Options.UseTextOptions = True
        Me.lblImageMetaDetail.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblImageMetaDetail.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblImageMetaDetail.Location = New System.Drawing.Point(10, 30)
        Me.lblImageMetaDetail.Name = "lblImageMetaDetail"
        Me.lblImageMetaDetail.Size = New System.Drawing.Size(608, 18)
        Me.lblImageMetaDetail.TabIndex = 1
        Me.lblImageMetaDetail.Text = "左ペインの抽出画像一覧から画像をクリックするとサイズや書き出し予定を表示します。"
        '
        'picPreview
        '
        Me.picPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPreview.Location = New System.Drawing.Point(6, 62)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Properties.NullText = "左ペインの抽出画像一覧から画像を選択すると、ここにプレビューが表示されます。"
        Me.picPreview.Properties.ReadOnly = True
        Me.picPreview.Properties.ShowMenu = False
        Me.picPreview.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.picPreview.Size = New System.Drawing.Size(630, 487)
        Me.picPreview.TabIndex = 1
        '
        'MainForm
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(979, 729)
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.MinimumSize = New System.Drawing.Size(880, 640)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PDF・Word Web素材抽出スタジオ by DALRILIN2"
        CType(Me.barManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repProgressExtract, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupSourceFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupImages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupImagePreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupPlainText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupCleanHtml, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.splitMain.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel1.ResumeLayout(False)
        CType(Me.splitMain.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        CType(Me.grpFileInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpFileInput.ResumeLayout(False)
        Me.grpFileInput.PerformLayout()
        CType(Me.gridSourceFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvSourceFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlLeftGap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpImageList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpImageList.ResumeLayout(False)
        Me.grpImageList.PerformLayout()
        CType(Me.gridImages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvImages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repCheckSelect, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repPicThumb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlRightToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRightToolbar.ResumeLayout(False)
        Me.pnlRightToolbar.PerformLayout()
        CType(Me.cboTargetDocument.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlRightGap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPreview.ResumeLayout(False)
        Me.tpPlainText.ResumeLayout(False)
        CType(Me.txtPlainText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpCleanHtml.ResumeLayout(False)
        CType(Me.txtCleanHtml.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpHtmlPreview.ResumeLayout(False)
        Me.tpImagePreview.ResumeLayout(False)
        CType(Me.pnlImageMeta, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlImageMeta.ResumeLayout(False)
        CType(Me.picPreview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents barManager As DevExpress.XtraBars.BarManager
    Friend WithEvents barMainMenu, barToolbar, barSourceTools, barImageTools, barStatus As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop, barDockControlBottom, barDockControlLeft, barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents dockSourceToolbar, dockImageToolbar As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents popupSourceFiles, popupImages, popupImagePreview, popupPlainText, popupCleanHtml As DevExpress.XtraBars.PopupMenu
    Friend WithEvents bsiMenuFile, bsiMenuAction, bsiMenuView, bsiMenuHelp As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiAddFiles, bbiRemoveFile, bbiClearFiles, bbiExportHpAssets, bbiSaveSelectedImage, bbiOpenLastExportDir, bbiExit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExtract, bbiCancel, bbiCopyText, bbiCopyHtml, bbiSelectAllImages, bbiUnselectAllImages As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSettings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiTabPlainText, bbiTabCleanHtml, bbiTabHtmlPreview, bbiTabImagePreview, bbiShowExtractionLog As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenManual, bbiCheckLatest, bbiOpenDalrilinSite, bbiAbout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiStatus As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents beiProgress As DevExpress.XtraBars.BarEditItem
    Friend WithEvents repProgressExtract As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
    Friend WithEvents bsiFormatHint As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bbiDalrilinCredit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents splitMain As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents grpFileInput As DevExpress.XtraEditors.GroupControl
    Friend WithEvents pnlLeftGap As DevExpress.XtraEditors.PanelControl
    Friend WithEvents grpImageList As DevExpress.XtraEditors.GroupControl
    Friend WithEvents gridSourceFiles As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvSourceFiles As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colSrcFileName, colSrcType, colSrcStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents gridImages As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvImages As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colImgSelect, colImgThumb, colImgSeq, colImgResolution, colImgFormat, colImgSize As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents repCheckSelect As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents repPicThumb As DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit
    Friend WithEvents pnlRightToolbar As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblTargetDoc As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cboTargetDocument As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblSummaryStats As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlRightGap As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tabPreview As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tpPlainText As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents txtPlainText As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents tpCleanHtml As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents txtCleanHtml As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents tpHtmlPreview As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents webHtmlPreview As System.Windows.Forms.WebBrowser
    Friend WithEvents tpImagePreview As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pnlImageMeta As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblImageMetaTitle, lblImageMetaDetail As DevExpress.XtraEditors.LabelControl
    Friend WithEvents picPreview As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents bsiImageCount As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bbiToolbarSettings, bbiToolbarManual, bbiToolbarCheckLatest As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSrcOpenFile, bbiSrcOpenFolder, bbiSrcCopyPath As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiImgShowPreview, bbiImgCopyToClipboard, bbiImgOpenSourceFolder, bbiImgCopyInfo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiImgToggleSelect, bbiImgInvertSelection As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopySelectedPlainText, bbiSelectAllPlainText As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopySelectedCleanHtml, bbiSelectAllCleanHtml As DevExpress.XtraBars.BarButtonItem
End Class
