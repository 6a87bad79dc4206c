' Sets up the main form's look and commands, and manages the queue of source documents to extract
' from. The setup routines style the status-bar credit link from the skin's brightness, assign SVG
' icons, attach context menus and bind the two grids to _sourceQueue and _imageBindingList. Paths
' arrive from the open-file dialog, a double-click on the empty list, or a drop on the form, input
' group or grid, and all of them go through AddSourcePaths, which expands folders, filters by
' extension, skips duplicates, then refreshes the grid and calls UpdateControlStates.
' UpdateControlStates recomputes every command's enabled state from _isBusy and the current data,
' so it is called after each change to them. The drag handlers set _isDragHovering through
' SetDropZoneHighlight, and the empty-list painter reads it.
Imports System.IO
Imports System.Security
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Utils

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The skin is read once per call, so the link colors match whichever skin is active when this
    ''' runs. Pressed reuses the hover color, so the link keeps its highlighted look while the mouse
    ''' button is held down, and one underlined font instance is shared by all three states.
    ''' </summary>
    Private Sub ConfigureCreditHyperlink()
        Dim isDark = IsDarkSkinBackground()
        ' メモ: テーマに合わせたリンク色（ダークテーマでは明るく、ライトテーマでは深い青）
        Dim normalLinkColor = If(isDark, ColorTranslator.FromHtml("#93C5FD"), ColorTranslator.FromHtml("#1E40AF"))
        Dim hoverLinkColor = If(isDark, ColorTranslator.FromHtml("#BFDBFE"), ColorTranslator.FromHtml("#1E3A8A"))
        Dim underlineFont As New Font("Yu Gothic UI", 9, FontStyle.Underline)

        ' メモ: ステータスバー左下に配置したクレジットリンクの各状態（通常・マウスオーバー・押下）の色を個別に設定
        bbiDalrilinCredit.ItemAppearance.Normal.ForeColor = normalLinkColor
        bbiDalrilinCredit.ItemAppearance.Normal.Font = underlineFont
        bbiDalrilinCredit.ItemAppearance.Normal.Options.UseForeColor = True
        bbiDalrilinCredit.ItemAppearance.Normal.Options.UseFont = True
        bbiDalrilinCredit.ItemAppearance.Hovered.ForeColor = hoverLinkColor
        bbiDalrilinCredit.ItemAppearance.Hovered.Font = underlineFont
        bbiDalrilinCredit.ItemAppearance.Hovered.Options.UseForeColor = True
        bbiDalrilinCredit.ItemAppearance.Hovered.Options.UseFont = True
        bbiDalrilinCredit.ItemAppearance.Pressed.ForeColor = hoverLinkColor
        bbiDalrilinCredit.ItemAppearance.Pressed.Font = underlineFont
        bbiDalrilinCredit.ItemAppearance.Pressed.Options.UseForeColor = True
        bbiDalrilinCredit.ItemAppearance.Pressed.Options.UseFont = True
        bbiDalrilinCredit.Hint = "クリックしてSIRIUS2公式サイトを開く"

        ' The rich tooltip shows the same prompt as the hint as its title, with the link's address
        ' on a second line.
        Dim linkTip As New DevExpress.Utils.SuperToolTip()
        linkTip.Items.AddTitle("クリックしてSIRIUS2公式サイトを開く")
        linkTip.Items.Add(Dalrilin2Url)
        bbiDalrilinCredit.SuperTip = linkTip
    End Sub

    ''' <summary>
    ''' 現在適用されている DevExpress ルック＆アンド＆フィールのスキン背景色の暗さを測定し、ダークテーマか判定します。
    ''' </summary>
    Private Shared Function IsDarkSkinBackground() As Boolean
        Try
            Dim skin = DevExpress.Skins.CommonSkins.GetSkin(DevExpress.LookAndFeel.UserLookAndFeel.Default)
            ' Worked example: a background of RGB(45,45,48) gives 0.299×45 + 0.587×45 + 0.114×48 ≈
            ' 45.3, so it counts as dark, while RGB(240,240,240) gives 240 and counts as light.
            Dim bg = skin.Colors.GetColor(DevExpress.Skins.CommonColors.Control)
            ' Luminance = 0.299R + 0.587G + 0.114B. 128未満を暗色とする
            Return (0.299 * bg.R + 0.587 * bg.G + 0.114 * bg.B) < 128
        Catch
            ' Any failure while reading the skin is treated as a light theme, so the deep-blue
            ' link colors are used.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The event also fires with a null link when the pointer leaves every bar link, which resets
    ''' the cursor to the default arrow.
    ''' </summary>
    Private Sub barManager_HighlightedLinkChanged(ByVal sender As Object, ByVal e As DevExpress.XtraBars.HighlightedLinkChangedEventArgs) Handles barManager.HighlightedLinkChanged
        ' メモ: テキストリンク部にマウスカーソルを重ねた際にカーソルをクリック可能な「手のひらマーク」に切り替え、ユーザーの操作性向上を図る。
        Dim cursor As Cursor = If(e.Link IsNot Nothing AndAlso e.Link.Item Is bbiDalrilinCredit, Cursors.Hand, Cursors.Default)
        barDockControlBottom.Cursor = cursor
        ' The child controls get the same cursor, so it also applies while the pointer is over a
        ' bar docked inside the bottom dock control.
        For Each c As Control In barDockControlBottom.Controls
            c.Cursor = cursor
        Next
    End Sub

    ''' <summary>
    ''' Several images are shared between entries, for example the settings gear for both the menu
    ''' and the toolbar button, and CopyPath for four different copy commands.
    ''' </summary>
    Private Sub ApplySvgIcons()
        SetBarItemIcon(bbiAddFiles, AppSvgIcons.AddFile)
        SetBarItemIcon(bbiRemoveFile, AppSvgIcons.RemoveItem)
        SetBarItemIcon(bbiClearFiles, AppSvgIcons.ClearAll)
        SetBarItemIcon(bbiExtract, AppSvgIcons.PlayExtract)
        SetBarItemIcon(bbiCancel, AppSvgIcons.CancelStop)
        SetBarItemIcon(bbiCopyText, AppSvgIcons.CopyText)
        SetBarItemIcon(bbiCopyHtml, AppSvgIcons.CopyHtml)
        SetBarItemIcon(bbiExportHpAssets, AppSvgIcons.ExportFolder)
        SetBarItemIcon(bbiSaveSelectedImage, AppSvgIcons.SaveImage)
        SetBarItemIcon(bbiOpenLastExportDir, AppSvgIcons.OpenFolder)
        SetBarItemIcon(bbiExit, AppSvgIcons.ExitApp)
        SetBarItemIcon(bbiSelectAllImages, AppSvgIcons.CheckAll)
        SetBarItemIcon(bbiUnselectAllImages, AppSvgIcons.UncheckAll)
        SetBarItemIcon(bbiSettings, AppSvgIcons.SettingsGear)
        SetBarItemIcon(bbiToolbarSettings, AppSvgIcons.SettingsGear)

        SetBarItemIcon(bbiTabPlainText, AppSvgIcons.TabText)
        SetBarItemIcon(bbiTabCleanHtml, AppSvgIcons.CopyHtml)
        SetBarItemIcon(bbiTabHtmlPreview, AppSvgIcons.TabWebPreview)
        SetBarItemIcon(bbiTabImagePreview, AppSvgIcons.CopyImage)
        SetBarItemIcon(bbiShowExtractionLog, AppSvgIcons.TabLog)
        SetBarItemIcon(bbiOpenManual, AppSvgIcons.ManualBook)
        SetBarItemIcon(bbiToolbarManual, AppSvgIcons.ManualBook)
        SetBarItemIcon(bbiCheckLatest, AppSvgIcons.UpdateCheck)
        SetBarItemIcon(bbiToolbarCheckLatest, AppSvgIcons.UpdateCheck)
        SetBarItemIcon(bbiOpenDalrilinSite, AppSvgIcons.GlobeLink)
        SetBarItemIcon(bbiAbout, AppSvgIcons.InfoAbout)
        ' The credit link gets a 14-pixel icon instead of the 16-pixel default used by the other
        ' bar items.
        SetBarItemIcon(bbiDalrilinCredit, AppSvgIcons.GlobeSubtle, 14)


        SetBarItemIcon(bbiSrcOpenFile, AppSvgIcons.OpenFile)
        SetBarItemIcon(bbiSrcOpenFolder, AppSvgIcons.OpenFolder)
        SetBarItemIcon(bbiSrcCopyPath, AppSvgIcons.CopyPath)
        SetBarItemIcon(bbiImgShowPreview, AppSvgIcons.PreviewImage)
        SetBarItemIcon(bbiImgCopyToClipboard, AppSvgIcons.CopyImage)
        SetBarItemIcon(bbiImgOpenSourceFolder, AppSvgIcons.OpenFolder)
        SetBarItemIcon(bbiImgCopyInfo, AppSvgIcons.CopyPath)
        SetBarItemIcon(bbiImgToggleSelect, AppSvgIcons.CheckAll)
        SetBarItemIcon(bbiImgInvertSelection, AppSvgIcons.InvertSelection)
        SetBarItemIcon(bbiCopySelectedPlainText, AppSvgIcons.CopyPath)
        SetBarItemIcon(bbiSelectAllPlainText, AppSvgIcons.SelectAllText)
        SetBarItemIcon(bbiCopySelectedCleanHtml, AppSvgIcons.CopyPath)
        SetBarItemIcon(bbiSelectAllCleanHtml, AppSvgIcons.SelectAllText)

        SetTabPageIcon(tpPlainText, AppSvgIcons.TabText)
        SetTabPageIcon(tpCleanHtml, AppSvgIcons.CopyHtml)
        SetTabPageIcon(tpHtmlPreview, AppSvgIcons.TabWebPreview)
        SetTabPageIcon(tpImagePreview, AppSvgIcons.CopyImage)
    End Sub

    ''' <summary>
    ''' The size is always square: callers pass one edge length, and it defaults to 16 pixels.
    ''' </summary>
    Private Shared Sub SetBarItemIcon(ByVal item As DevExpress.XtraBars.BarItem,
                                      ByVal icon As DevExpress.Utils.Svg.SvgImage,
                                      Optional ByVal iconSize As Integer = 16)
        item.ImageOptions.SvgImage = icon
        item.ImageOptions.SvgImageSize = New Size(iconSize, iconSize)
        item.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Default
    End Sub

    ''' <summary>
    ''' Tab page icons are fixed at 14 by 14 pixels, with no size parameter.
    ''' </summary>
    Private Shared Sub SetTabPageIcon(ByVal page As DevExpress.XtraTab.XtraTabPage,
                                      ByVal icon As DevExpress.Utils.Svg.SvgImage)
        page.ImageOptions.SvgImage = icon
        page.ImageOptions.SvgImageSize = New Size(14, 14)
        page.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Default
    End Sub

    ''' <summary>
    ''' The two text editors get the bar-manager popups as their right-click menus. The list popups
    ''' re-run UpdateControlStates when they close, because their commands can change selection or
    ''' data.
    ''' </summary>
    Private Sub AttachContextMenus()
        barManager.SetPopupContextMenu(txtPlainText, popupPlainText)
        barManager.SetPopupContextMenu(txtCleanHtml, popupCleanHtml)
        AddHandler txtPlainText.Properties.BeforeShowMenu, AddressOf SuppressDefaultEditorMenu
        AddHandler txtCleanHtml.Properties.BeforeShowMenu, AddressOf SuppressDefaultEditorMenu
        AddHandler popupSourceFiles.CloseUp, AddressOf OnListPopupCloseUp
        AddHandler popupImages.CloseUp, AddressOf OnListPopupCloseUp
    End Sub

    Private Sub SuppressDefaultEditorMenu(ByVal sender As Object,
                                          ByVal e As BeforeShowMenuEventArgs)
        ' Emptying the item list leaves the editor's built-in edit menu with nothing to show, so
        ' only the bar popup attached in AttachContextMenus adds entries for these editors.
        DirectCast(e.Menu, DXSubMenuItem).Items.Clear()
    End Sub


    Private Sub OnListPopupCloseUp(ByVal sender As Object, ByVal e As EventArgs)
        UpdateControlStates()
    End Sub

    ''' <summary>
    ''' The grids are bound straight to the in-memory collections, so code that adds to or removes
    ''' from _sourceQueue calls RefreshData afterwards so the grid shows the change.
    ''' </summary>
    Private Sub InitializeDataBindings()
        gridSourceFiles.DataSource = _sourceQueue
        gridImages.DataSource = _imageBindingList
        cboTargetDocument.SelectedIndex = 0
    End Sub

    Private Sub splitMain_SplitterPositionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles splitMain.SplitterPositionChanged
        ' メモ: 左ペイン（抽出原稿一覧）の最大可動幅を 360 ピクセル（DPI 換算）に制限する
        Dim dpiScale As Double = If(DeviceDpi > 0, DeviceDpi / 96.0, 1.0)
        Dim maxLeftPaneWidth As Integer = CInt(MaxLeftPaneLogicalWidth * dpiScale)
        If splitMain.SplitterPosition > maxLeftPaneWidth Then
            ' Assigning the clamped position can raise this event again, and on that pass the
            ' position equals the limit, so no further change is made.
            splitMain.SplitterPosition = maxLeftPaneWidth
        End If
    End Sub


    ''' <summary>
    ''' 原稿一覧のドラッグ中ホバー状態を更新します。
    ''' </summary>
    Private Sub SetDropZoneHighlight(ByVal active As Boolean)
        ' DragEnter can fire repeatedly and from three controls, so an unchanged state returns
        ' early and skips a redundant repaint.
        If _isDragHovering = active Then Return
        _isDragHovering = active
        ' The repaint re-runs gvSourceFiles_CustomDrawEmptyForeground, which reads _isDragHovering
        ' to pick the background and text color.
        gvSourceFiles.Invalidate()
    End Sub

    ''' <summary>
    ''' 原稿一覧が空のときキャンバス中央に表示するドロップゾーン・ガイドを描画します。
    ''' </summary>
    Private Sub gvSourceFiles_CustomDrawEmptyForeground(ByVal sender As Object,
                                                        ByVal e As CustomDrawEventArgs) Handles gvSourceFiles.CustomDrawEmptyForeground
        ' The guide is drawn only while the queue is empty. Once any file is queued, the normal
        ' rows are shown instead.
        If _sourceQueue.Count > 0 Then Return

        Dim area = e.Bounds

        ' メモ: ドラッグ中は背景色を変化させる
        If _isDragHovering Then
            Using bg As New SolidBrush(ThemePalette.DropZoneActiveBackground)
                e.Graphics.FillRectangle(bg, area)
            End Using
        End If

        ' メモ: 状態に応じた直感的なガイドテキスト
        Dim text = "PDF / Word / PowerPoint を" & Environment.NewLine &
            "ここへドラッグ＆ドロップ"

        ' メモ: マウスホバー検出時、テキストガイドをアクセントカラーの青色に変化させ状態を明示する。
        ' 通常時はテーマの控えめテキスト色。
        Dim guideColor = If(_isDragHovering, ThemePalette.AccentBlue, ThemePalette.TextSecondary)
        Using foreBrush As New SolidBrush(guideColor)
            Using sf As New StringFormat()
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                ' The text is inset 10 pixels horizontally and 6 vertically from the empty area,
                ' centered both ways, and uses the grid's row font.
                e.Graphics.DrawString(text, gvSourceFiles.Appearance.Row.Font, foreBrush, Rectangle.Inflate(area, -10, -6), sf)
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' 抽出画像一覧が空のときキャンバス中央に表示する案内テキストを描画します。
    ''' </summary>
    Private Sub gvImages_CustomDrawEmptyForeground(ByVal sender As Object,
                                                   ByVal e As CustomDrawEventArgs) Handles gvImages.CustomDrawEmptyForeground
        ' Same drawing pattern as the source list, but without the drag highlight, because nothing
        ' can be dropped on the image grid.
        If _imageBindingList.Count > 0 Then Return

        ' メモ: 次工程へのアクションを示す簡潔なガイダンス文
        Dim text = "「抽出を実行」を行うと、" & Environment.NewLine &
            "抽出画像のサムネイルが表示されます。"
        Using foreBrush As New SolidBrush(ThemePalette.TextSecondary)
            Using sf As New StringFormat()
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(text, gvImages.Appearance.Row.Font, foreBrush, Rectangle.Inflate(e.Bounds, -10, -6), sf)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each flag is derived from current data, and each command is then enabled from those flags. A
    ''' copy command needs both a result bundle with at least one document and non-empty text, so
    ''' leftover text with no bundle stays disabled. Worked example: while busy with three queued
    ''' files, only Cancel and, where their own conditions hold, the open-last-export and show-log
    ''' commands stay enabled, because those two do not check _isBusy.
    ''' </summary>
    Private Sub UpdateControlStates()
        Dim hasSource = _sourceQueue.Count > 0
        Dim hasSelection = hasSource AndAlso (GetFocusedSourceItem() IsNot Nothing)
        Dim hasResult = _currentBundle IsNot Nothing AndAlso _currentBundle.TotalDocumentCount > 0
        Dim hasPlainText = hasResult AndAlso Not String.IsNullOrEmpty(txtPlainText.Text)
        Dim hasCleanHtml = hasResult AndAlso Not String.IsNullOrEmpty(txtCleanHtml.Text)
        Dim hasImages = _imageBindingList.Count > 0
        Dim hasImageSelection = hasImages AndAlso (GetFocusedImageItem() IsNot Nothing)
        Dim canExportHp = Not _isBusy AndAlso hasResult AndAlso (hasPlainText OrElse hasImages)
        ' The export folder's existence is checked on disk on every call, so a folder deleted
        ' outside the app disables the command at the next state update.
        Dim canOpenLastExport = Not String.IsNullOrWhiteSpace(_lastExportDirectory) AndAlso Directory.Exists(_lastExportDirectory)
        Dim canShowLog = Not String.IsNullOrEmpty(_latestLogText)

        ' If(_isBusy, False, x) has the same result as Not _isBusy AndAlso x. Both forms are used
        ' below.
        cboTargetDocument.Enabled = If(_isBusy, False, hasResult)
        bbiAddFiles.Enabled = Not _isBusy
        bbiRemoveFile.Enabled = If(_isBusy, False, hasSelection)
        bbiClearFiles.Enabled = Not _isBusy AndAlso (hasSource OrElse hasResult)
        bbiExtract.Enabled = If(_isBusy, False, hasSource)
        bbiCancel.Enabled = _isBusy
        bbiCopyText.Enabled = If(_isBusy, False, hasPlainText)
        bbiCopyHtml.Enabled = If(_isBusy, False, hasCleanHtml)
        bbiExportHpAssets.Enabled = canExportHp
        bbiSaveSelectedImage.Enabled = If(_isBusy, False, hasImageSelection)
        bbiSelectAllImages.Enabled = If(_isBusy, False, hasImages)
        bbiUnselectAllImages.Enabled = If(_isBusy, False, hasImages)
        bbiOpenLastExportDir.Enabled = canOpenLastExport
        bbiShowExtractionLog.Enabled = canShowLog
        bbiSettings.Enabled = Not _isBusy
        bbiToolbarSettings.Enabled = Not _isBusy
    End Sub

    ''' <summary>
    ''' Negative row handles are special rows, such as group rows, which have no SourceQueueItem
    ''' behind them. The status text is matched by its prefix with ordinal comparison. Any other
    ''' status, or an empty one, keeps the grid's default appearance, so a status starting with 完了
    ''' gets the success colors and one such as 処理中 gets none.
    ''' </summary>
    Private Sub gvSourceFiles_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles gvSourceFiles.RowStyle
        If e.RowHandle < 0 Then Return
        Dim item = TryCast(gvSourceFiles.GetRow(e.RowHandle), SourceQueueItem)
        If item Is Nothing OrElse String.IsNullOrEmpty(item.StatusText) Then Return

        If item.StatusText.StartsWith("エラー", StringComparison.Ordinal) Then
            e.Appearance.BackColor = ThemePalette.StatusErrorBack
            e.Appearance.ForeColor = ThemePalette.DangerMuted
        ElseIf item.StatusText.StartsWith("キャンセル", StringComparison.Ordinal) Then
            e.Appearance.BackColor = ThemePalette.StatusWarningBack
            e.Appearance.ForeColor = ThemePalette.WarningAmber
        ElseIf item.StatusText.StartsWith("完了", StringComparison.Ordinal) Then
            e.Appearance.BackColor = ThemePalette.StatusSuccessBack
            e.Appearance.ForeColor = ThemePalette.StatusSuccessText
        End If
    End Sub

    ''' <summary>
    ''' Changing the focused row changes hasSelection in UpdateControlStates, which gates the remove
    ''' command.
    ''' </summary>
    Private Sub gvSourceFiles_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) Handles gvSourceFiles.FocusedRowChanged
        UpdateControlStates()
    End Sub

    Private Sub gridSourceFiles_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles gridSourceFiles.DoubleClick
        ' A double-click opens the file dialog only on an empty, idle list, matching the drop-zone
        ' guide drawn there.
        If _sourceQueue.Count = 0 AndAlso Not _isBusy Then
            ExecuteAddFiles()
        End If
    End Sub

    Private Sub gridSourceFiles_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridSourceFiles.KeyDown
        ' Handled is set only when a removal was attempted, so other keys keep their normal grid
        ' behavior.
        If e.KeyCode = Keys.Delete AndAlso Not _isBusy Then
            ExecuteRemoveSelectedFile()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Only file-drop data is accepted, shown as a copy. Any other data, or any drag while busy,
    ''' gets no effect and no highlight.
    ''' </summary>
    Private Sub HandleFileDragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles Me.DragEnter, grpFileInput.DragEnter, gridSourceFiles.DragEnter
        If _isBusy Then
            e.Effect = DragDropEffects.None
            Return
        End If
        If e.Data IsNot Nothing AndAlso e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
            SetDropZoneHighlight(True)
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub HandleFileDragLeave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DragLeave, grpFileInput.DragLeave, gridSourceFiles.DragLeave
        SetDropZoneHighlight(False)
    End Sub

    ''' <summary>
    ''' The highlight is cleared before the busy check, so an ignored drop still ends the hover
    ''' state.
    ''' </summary>
    Private Sub HandleFileDragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles Me.DragDrop, grpFileInput.DragDrop, gridSourceFiles.DragDrop
        SetDropZoneHighlight(False)
        If _isBusy OrElse e.Data Is Nothing Then Return
        Dim droppedPaths = TryCast(e.Data.GetData(DataFormats.FileDrop), String())
        If droppedPaths Is Nothing OrElse droppedPaths.Length = 0 Then Return

        ' BeginInvoke lets the drop event return before AddSourcePaths runs, so any message box it
        ' shows appears after the drag-and-drop operation has finished rather than while the drag
        ' source is still waiting.
        BeginInvoke(New Action(Sub() AddSourcePaths(droppedPaths)))
    End Sub

    Private Sub bbiAddFiles_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiAddFiles.ItemClick
        ExecuteAddFiles()
    End Sub

    ''' <summary>
    ''' The first filter entry, which combines all three supported types, is the one selected when
    ''' the dialog opens. Folders can only arrive through drag-and-drop, not through this dialog.
    ''' </summary>
    Private Sub ExecuteAddFiles()
        If _isBusy Then Return

        Using dlg As New OpenFileDialog()
            dlg.Title = "抽出対象の原稿ファイルを選択（複数選択可）"
            dlg.Filter = "対応原稿ファイル (*.pdf;*.docx;*.pptx)|*.pdf;*.docx;*.pptx|PDFファイル (*.pdf)|*.pdf|Word文書 (*.docx)|*.docx|PowerPoint (*.pptx)|*.pptx"
            dlg.Multiselect = True
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                AddSourcePaths(dlg.FileNames)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The duplicate set starts from the paths already queued and ignores case, so it catches
    ''' repeats both against the existing queue and within this batch. A folder contributes only its
    ''' top-level files, because GetFiles is called without a search option.
    ''' </summary>
    Private Sub AddSourcePaths(ByVal paths As IEnumerable(Of String))
        Dim existing = New HashSet(Of String)(
            _sourceQueue.Select(Function(q) q.FilePath),
            StringComparer.OrdinalIgnoreCase)
        Dim addedCount As Integer = 0
        Dim unsupportedCount As Integer = 0
        Dim unreadableFolders As New List(Of String)

        For Each path In paths
            If String.IsNullOrWhiteSpace(path) Then Continue For

            ' Any path whose processing throws one of the listed exception types is recorded as
            ' unreadable. Files from the same folder that were added before the exception stay in
            ' the queue.
            Try
                If Directory.Exists(path) Then
                    For Each filePath In Directory.GetFiles(path)
                        TryAddSingleFile(filePath, existing, addedCount, unsupportedCount)
                    Next
                ElseIf File.Exists(path) Then
                    TryAddSingleFile(path, existing, addedCount, unsupportedCount)
                End If
            Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse
                TypeOf ex Is IOException OrElse
                TypeOf ex Is ArgumentException OrElse
                TypeOf ex Is NotSupportedException OrElse
                TypeOf ex Is SecurityException
                ' メモ: アクセス拒否・I/Oエラーなどでフォルダー内を列挙できない場合、その場ではダイアログを出さずにスキップ
                unreadableFolders.Add(path)
            End Try
        Next

        ' The grid is refreshed and states updated even when nothing was added.
        gvSourceFiles.RefreshData()
        UpdateControlStates()

        ' メモ: 読み込めなかったフォルダーがない場合、ダイアログなしでステータスバーに件数のみ通知する
        If Not unreadableFolders.Count > 0 Then
            ' Worked example: 3 files added and 1 unsupported, with a new total of 5, gives one
            ' footer message that includes the exclusion note. If nothing was added and only
            ' unsupported files were found, an information dialog is shown instead. If every path
            ' was a duplicate, no message appears at all.
            If addedCount > 0 Then
                Dim msg = $"{addedCount} 件の原稿ファイルを追加しました（合計 {_sourceQueue.Count} 件）。「抽出を実行」を押してください。"
                If unsupportedCount > 0 Then
                    msg &= $" ※未対応形式 {unsupportedCount} 件は除外"
                End If
                SetFooterStatus(msg)
            ElseIf unsupportedCount > 0 Then
                XtraMessageBox.Show(Me, "未対応のファイル形式でした。PDF (.pdf)、Word (.docx)、PowerPoint (.pptx) を指定してください。",
                    "対応形式のご案内", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return
        End If

        ' メモ: 読み込めないフォルダーが含まれていた場合のみダイアログで情報提示する
        Dim unreadableList = String.Join(Environment.NewLine,
            unreadableFolders.Take(5).Select(Function(p) "・" & p))
        ' At most five paths are listed. With 8 unreadable paths, the dialog shows five lines plus
        ' a line counting the remaining 3.
        If unreadableFolders.Count > 5 Then
            unreadableList &= Environment.NewLine & $"ほか {unreadableFolders.Count - 5} 件"
        End If
        ' Files that were added are still reported in the footer, but the warning dialog is always
        ' shown in this branch.
        If addedCount > 0 Then
            SetFooterStatus($"{addedCount} 件の原稿ファイルを追加しました（合計 {_sourceQueue.Count} 件）。読み込めなかったフォルダー {unreadableFolders.Count} 件は除外しました。")
        End If
        XtraMessageBox.Show(Me,
            "次のフォルダーは、開く権限がないなどの理由で中のファイルを読み込めなかったため、追加しませんでした。" & Environment.NewLine &
            Environment.NewLine &
            unreadableList & Environment.NewLine &
            Environment.NewLine &
            "ファイルを直接選ぶか、読み込めるフォルダーへコピーしてから追加してください。",
            "フォルダーを読み込めませんでした",
            MessageBoxButtons.OK,
            MessageBoxIcon.Warning)
    End Sub

    Private Sub TryAddSingleFile(ByVal filePath As String,
                                 ByVal existing As HashSet(Of String),
                                 ByRef addedCount As Integer,
                                 ByRef unsupportedCount As Integer)
        ' The extension is lower-cased, so B.PDF is accepted. Unsupported files are counted before
        ' the path is normalized, while duplicates are skipped without being counted.
        Dim ext = Path.GetExtension(filePath).ToLowerInvariant()
        If ext <> ".pdf" AndAlso ext <> ".docx" AndAlso ext <> ".pptx" Then
            unsupportedCount += 1
            Return
        End If

        ' The full path is used for both the duplicate key and the stored item, so a relative path
        ' and an absolute path to the same file compare equal.
        Dim fullPath = Path.GetFullPath(filePath)
        If existing.Contains(fullPath) Then
            Return
        End If

        existing.Add(fullPath)
        _sourceQueue.Add(SourceQueueItem.CreateFromFile(fullPath))
        addedCount += 1
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row is focused or the focused row is not a SourceQueueItem.
    ''' </summary>
    Private Function GetFocusedSourceItem() As SourceQueueItem
        Return TryCast(gvSourceFiles.GetFocusedRow(), SourceQueueItem)
    End Function

    Private Sub bbiRemoveFile_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiRemoveFile.ItemClick
        ExecuteRemoveSelectedFile()
    End Sub

    Private Sub ExecuteRemoveSelectedFile()
        If _isBusy Then Return
        Dim item = GetFocusedSourceItem()
        If item Is Nothing Then Return
        ' Only the focused item is removed, and results that were already extracted are left as
        ' they are, unlike ExecuteClearFiles.
        _sourceQueue.Remove(item)
        gvSourceFiles.RefreshData()
        UpdateControlStates()
        SetFooterStatus("選択ファイルを一覧から削除しました。")
    End Sub

    Private Sub bbiClearFiles_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiClearFiles.ItemClick
        ExecuteClearFiles()
    End Sub

    ''' <summary>
    ''' Clearing removes both the queue and the extracted result, then updates command states, hides
    ''' the progress display and reports in the footer.
    ''' </summary>
    Private Sub ExecuteClearFiles()
        If _isBusy Then Return
        _sourceQueue.Clear()
        ClearExtractedResult()
        UpdateControlStates()
        HideStatusProgress()
        SetFooterStatus("ファイル一覧と抽出結果をクリアしました。")
    End Sub

    ''' <summary>
    ''' The menu command and the toolbar button both route to ExecuteOpenSettings, and
    ''' UpdateControlStates enables and disables them together.
    ''' </summary>
    Private Sub bbiSettings_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSettings.ItemClick
        ExecuteOpenSettings()
    End Sub


    Private Sub bbiToolbarSettings_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiToolbarSettings.ItemClick
        ExecuteOpenSettings()
    End Sub
End Class
