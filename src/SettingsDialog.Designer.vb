<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SettingsDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.grpImageFilter = New DevExpress.XtraEditors.GroupControl()
        Me.chkSkipSmallImages = New DevExpress.XtraEditors.CheckEdit()
        Me.spnMinImagePx = New DevExpress.XtraEditors.SpinEdit()
        Me.lblMinImageSuffix = New DevExpress.XtraEditors.LabelControl()
        Me.chkExcludeDuplicates = New DevExpress.XtraEditors.CheckEdit()
        Me.grpTextCleanup = New DevExpress.XtraEditors.GroupControl()
        Me.chkJoinBrokenLines = New DevExpress.XtraEditors.CheckEdit()
        Me.chkNormalizeSpaces = New DevExpress.XtraEditors.CheckEdit()
        Me.chkRemovePageNumbers = New DevExpress.XtraEditors.CheckEdit()
        Me.chkAutoDetectHeadings = New DevExpress.XtraEditors.CheckEdit()
        Me.grpImageExport = New DevExpress.XtraEditors.GroupControl()
        Me.chkResizeOnExport = New DevExpress.XtraEditors.CheckEdit()
        Me.spnMaxExportWidth = New DevExpress.XtraEditors.SpinEdit()
        Me.lblMaxWidthSuffix = New DevExpress.XtraEditors.LabelControl()
        Me.lblOutputFormat = New DevExpress.XtraEditors.LabelControl()
        Me.cboOutputFormat = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.pnlActions = New DevExpress.XtraEditors.PanelControl()
        Me.btnResetDefaults = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.grpImageFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpImageFilter.SuspendLayout()
        CType(Me.chkSkipSmallImages.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnMinImagePx.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeDuplicates.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpTextCleanup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTextCleanup.SuspendLayout()
        CType(Me.chkJoinBrokenLines.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkNormalizeSpaces.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkRemovePageNumbers.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkAutoDetectHeadings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpImageExport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpImageExport.SuspendLayout()
        CType(Me.chkResizeOnExport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnMaxExportWidth.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOutputFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpImageFilter
        '
        Me.grpImageFilter.Controls.Add(Me.chkExcludeDuplicates)
        Me.grpImageFilter.Controls.Add(Me.lblMinImageSuffix)
        Me.grpImageFilter.Controls.Add(Me.spnMinImagePx)
        Me.grpImageFilter.Controls.Add(Me.chkSkipSmallImages)
        Me.grpImageFilter.Location = New System.Drawing.Point(16, 14)
        Me.grpImageFilter.Name = "grpImageFilter"
        Me.grpImageFilter.Size = New System.Drawing.Size(508, 92)
        Me.grpImageFilter.TabIndex = 0
        Me.grpImageFilter.Text = "抽出時の画像フィルタ"
        '
        'chkSkipSmallImages
        '
        Me.chkSkipSmallImages.EditValue = True
        Me.chkSkipSmallImages.Location = New System.Drawing.Point(14, 31)
        Me.chkSkipSmallImages.Name = "chkSkipSmallImages"
        Me.chkSkipSmallImages.Properties.Caption = "幅・高さ"
        Me.chkSkipSmallImages.Size = New System.Drawing.Size(80, 20)
        Me.chkSkipSmallImages.TabIndex = 0
        '
        'spnMinImagePx
        '
        Me.spnMinImagePx.EditValue = New Decimal(New Integer() {80, 0, 0, 0})
        Me.spnMinImagePx.Location = New System.Drawing.Point(96, 28)
        Me.spnMinImagePx.Name = "spnMinImagePx"
        Me.spnMinImagePx.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnMinImagePx.Properties.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.spnMinImagePx.Properties.IsFloatValue = False
        Me.spnMinImagePx.Properties.MaxValue = New Decimal(New Integer() {2000, 0, 0, 0})
        Me.spnMinImagePx.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.spnMinImagePx.Size = New System.Drawing.Size(70, 24)
        Me.spnMinImagePx.TabIndex = 1
        '
        'lblMinImageSuffix
        '
        Me.lblMinImageSuffix.Location = New System.Drawing.Point(172, 33)
        Me.lblMinImageSuffix.Name = "lblMinImageSuffix"
        Me.lblMinImageSuffix.Size = New System.Drawing.Size(210, 16)
        Me.lblMinImageSuffix.TabIndex = 2
        Me.lblMinImageSuffix.Text = "px未満の極小画像をスキップ"
        '
        'chkExcludeDuplicates
        '
        Me.chkExcludeDuplicates.EditValue = True
        Me.chkExcludeDuplicates.Location = New System.Drawing.Point(14, 62)
        Me.chkExcludeDuplicates.Name = "chkExcludeDuplicates"
        Me.chkExcludeDuplicates.Properties.Caption = "同一画像の重複を自動除外"
        Me.chkExcludeDuplicates.Size = New System.Drawing.Size(420, 20)
        Me.chkExcludeDuplicates.TabIndex = 3
        '
        'grpTextCleanup
        '
        Me.grpTextCleanup.Controls.Add(Me.chkAutoDetectHeadings)
        Me.grpTextCleanup.Controls.Add(Me.chkRemovePageNumbers)
        Me.grpTextCleanup.Controls.Add(Me.chkNormalizeSpaces)
        Me.grpTextCleanup.Controls.Add(Me.chkJoinBrokenLines)
        Me.grpTextCleanup.Location = New System.Drawing.Point(16, 114)
        Me.grpTextCleanup.Name = "grpTextCleanup"
        Me.grpTextCleanup.Size = New System.Drawing.Size(508, 134)
        Me.grpTextCleanup.TabIndex = 1
        Me.grpTextCleanup.Text = "日本語文章クリーニング・見出し推定（OK後にプレビューへ即時反映）"
        '
        'chkJoinBrokenLines
        '
        Me.chkJoinBrokenLines.EditValue = True
        Me.chkJoinBrokenLines.Location = New System.Drawing.Point(14, 30)
        Me.chkJoinBrokenLines.Name = "chkJoinBrokenLines"
        Me.chkJoinBrokenLines.Properties.Caption = "PDFの途中改行を自動でつなぐ"
        Me.chkJoinBrokenLines.Size = New System.Drawing.Size(440, 20)
        Me.chkJoinBrokenLines.TabIndex = 0
        '
        'chkNormalizeSpaces
        '
        Me.chkNormalizeSpaces.EditValue = True
        Me.chkNormalizeSpaces.Location = New System.Drawing.Point(14, 55)
        Me.chkNormalizeSpaces.Name = "chkNormalizeSpaces"
        Me.chkNormalizeSpaces.Properties.Caption = "全角・半角スペースの乱れを整理"
        Me.chkNormalizeSpaces.Size = New System.Drawing.Size(440, 20)
        Me.chkNormalizeSpaces.TabIndex = 1
        '
        'chkRemovePageNumbers
        '
        Me.chkRemovePageNumbers.EditValue = True
        Me.chkRemovePageNumbers.Location = New System.Drawing.Point(14, 80)
        Me.chkRemovePageNumbers.Name = "chkRemovePageNumbers"
        Me.chkRemovePageNumbers.Properties.Caption = "ページ番号行・反復ヘッダ／フッタを除外"
        Me.chkRemovePageNumbers.Size = New System.Drawing.Size(440, 20)
        Me.chkRemovePageNumbers.TabIndex = 2
        '
        'chkAutoDetectHeadings
        '
        Me.chkAutoDetectHeadings.EditValue = True
        Me.chkAutoDetectHeadings.Location = New System.Drawing.Point(14, 105)
        Me.chkAutoDetectHeadings.Name = "chkAutoDetectHeadings"
        Me.chkAutoDetectHeadings.Properties.Caption = "PDFの見出し候補を自動推定"
        Me.chkAutoDetectHeadings.Size = New System.Drawing.Size(440, 20)
        Me.chkAutoDetectHeadings.TabIndex = 3
        '
        'grpImageExport
        '
        Me.grpImageExport.Controls.Add(Me.cboOutputFormat)
        Me.grpImageExport.Controls.Add(Me.lblOutputFormat)
        Me.grpImageExport.Controls.Add(Me.lblMaxWidthSuffix)
        Me.grpImageExport.Controls.Add(Me.spnMaxExportWidth)
        Me.grpImageExport.Controls.Add(Me.chkResizeOnExport)
        Me.grpImageExport.Location = New System.Drawing.Point(16, 258)
        Me.grpImageExport.Name = "grpImageExport"
        Me.grpImageExport.Size = New System.Drawing.Size(508, 98)
        Me.grpImageExport.TabIndex = 2
        Me.grpImageExport.Text = "保存・書き出し時の画像リサイズと形式"
        '
        'chkResizeOnExport
        '
        Me.chkResizeOnExport.EditValue = True
        Me.chkResizeOnExport.Location = New System.Drawing.Point(14, 31)
        Me.chkResizeOnExport.Name = "chkResizeOnExport"
        Me.chkResizeOnExport.Properties.Caption = "保存時に最大横幅"
        Me.chkResizeOnExport.Size = New System.Drawing.Size(134, 20)
        Me.chkResizeOnExport.TabIndex = 0
        '
        'spnMaxExportWidth
        '
        Me.spnMaxExportWidth.EditValue = New Decimal(New Integer() {1200, 0, 0, 0})
        Me.spnMaxExportWidth.Location = New System.Drawing.Point(150, 28)
        Me.spnMaxExportWidth.Name = "spnMaxExportWidth"
        Me.spnMaxExportWidth.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnMaxExportWidth.Properties.Increment = New Decimal(New Integer() {50, 0, 0, 0})
        Me.spnMaxExportWidth.Properties.IsFloatValue = False
        Me.spnMaxExportWidth.Properties.MaxValue = New Decimal(New Integer() {4096, 0, 0, 0})
        Me.spnMaxExportWidth.Properties.MinValue = New Decimal(New Integer() {200, 0, 0, 0})
        Me.spnMaxExportWidth.Size = New System.Drawing.Size(78, 24)
        Me.spnMaxExportWidth.TabIndex = 1
        '
        'lblMaxWidthSuffix
        '
        Me.lblMaxWidthSuffix.Location = New System.Drawing.Point(234, 33)
        Me.lblMaxWidthSuffix.Name = "lblMaxWidthSuffix"
        Me.lblMaxWidthSuffix.Size = New System.Drawing.Size(210, 16)
        Me.lblMaxWidthSuffix.TabIndex = 2
        Me.lblMaxWidthSuffix.Text = "pxにリサイズ（拡大なし）"
        '
        'lblOutputFormat
        '
        Me.lblOutputFormat.Location = New System.Drawing.Point(16, 66)
        Me.lblOutputFormat.Name = "lblOutputFormat"
        Me.lblOutputFormat.Size = New System.Drawing.Size(116, 16)
        Me.lblOutputFormat.TabIndex = 3
        Me.lblOutputFormat.Text = "保存時の画像形式："
        '
        'cboOutputFormat
        '
        Me.cboOutputFormat.EditValue = "元の形式を維持"
        Me.cboOutputFormat.Location = New System.Drawing.Point(138, 62)
        Me.cboOutputFormat.Name = "cboOutputFormat"
        Me.cboOutputFormat.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboOutputFormat.Properties.Items.AddRange(New Object() {"元の形式を維持", "JPGに統一（標準画質）", "PNGに統一"})
        Me.cboOutputFormat.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboOutputFormat.Size = New System.Drawing.Size(226, 24)
        Me.cboOutputFormat.TabIndex = 4
        '
        'pnlActions
        '
        Me.pnlActions.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlActions.Controls.Add(Me.btnCancel)
        Me.pnlActions.Controls.Add(Me.btnOk)
        Me.pnlActions.Controls.Add(Me.btnResetDefaults)
        Me.pnlActions.Location = New System.Drawing.Point(16, 366)
        Me.pnlActions.Name = "pnlActions"
        Me.pnlActions.Size = New System.Drawing.Size(508, 36)
        Me.pnlActions.TabIndex = 3
        '
        'btnResetDefaults
        '
        Me.btnResetDefaults.Location = New System.Drawing.Point(0, 3)
        Me.btnResetDefaults.Name = "btnResetDefaults"
        Me.btnResetDefaults.Size = New System.Drawing.Size(124, 30)
        Me.btnResetDefaults.TabIndex = 0
        Me.btnResetDefaults.Text = "既定値に戻す"
        '
        'btnOk
        '
        Me.btnOk.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.25!, System.Drawing.FontStyle.Bold)
        Me.btnOk.Appearance.Options.UseFont = True
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(312, 3)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(94, 30)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(414, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(94, 30)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "キャンセル"
        '
        'SettingsDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(540, 416)
        Me.Controls.Add(Me.pnlActions)
        Me.Controls.Add(Me.grpImageExport)
        Me.Controls.Add(Me.grpTextCleanup)
        Me.Controls.Add(Me.grpImageFilter)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "詳細設定 - PDF・Word Web素材抽出スタジオ by WELDALIA"
        CType(Me.grpImageFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpImageFilter.ResumeLayout(False)
        Me.grpImageFilter.PerformLayout()
        CType(Me.chkSkipSmallImages.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnMinImagePx.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeDuplicates.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpTextCleanup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTextCleanup.ResumeLayout(False)
        CType(Me.chkJoinBrokenLines.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkNormalizeSpaces.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkRemovePageNumbers.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkAutoDetectHeadings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpImageExport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpImageExport.ResumeLayout(False)
        Me.grpImageExport.PerformLayout()
        CType(Me.chkResizeOnExport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnMaxExportWidth.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOutputFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlActions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpImageFilter As DevExpress.XtraEditors.GroupControl
    Friend WithEvents chkSkipSmallImages As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents spnMinImagePx As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblMinImageSuffix As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkExcludeDuplicates As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents grpTextCleanup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents chkJoinBrokenLines As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkNormalizeSpaces As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkRemovePageNumbers As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkAutoDetectHeadings As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents grpImageExport As DevExpress.XtraEditors.GroupControl
    Friend WithEvents chkResizeOnExport As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents spnMaxExportWidth As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblMaxWidthSuffix As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblOutputFormat As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cboOutputFormat As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents pnlActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnResetDefaults As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
End Class
