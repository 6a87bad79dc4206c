<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        pnlTopCard = New DevExpress.XtraEditors.PanelControl()
        picLogo = New DevExpress.XtraEditors.PictureEdit()
        lblAppName = New DevExpress.XtraEditors.LabelControl()
        lblVersion = New DevExpress.XtraEditors.LabelControl()
        lblCopyright = New DevExpress.XtraEditors.LabelControl()
        lblDescription = New DevExpress.XtraEditors.LabelControl()
        lblOssInfo = New DevExpress.XtraEditors.LabelControl()
        pnlActions = New DevExpress.XtraEditors.PanelControl()
        btnCheckLatest = New DevExpress.XtraEditors.SimpleButton()
        btnOpenSite = New DevExpress.XtraEditors.SimpleButton()
        btnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(pnlTopCard, System.ComponentModel.ISupportInitialize).BeginInit()
        pnlTopCard.SuspendLayout()
        CType(picLogo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(pnlActions, System.ComponentModel.ISupportInitialize).BeginInit()
        pnlActions.SuspendLayout()
        SuspendLayout()
        ' 
        ' pnlTopCard
        ' 
        pnlTopCard.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        pnlTopCard.Controls.Add(lblCopyright)
        pnlTopCard.Controls.Add(lblVersion)
        pnlTopCard.Controls.Add(lblAppName)
        pnlTopCard.Controls.Add(picLogo)
        pnlTopCard.Dock = DockStyle.Top
        pnlTopCard.Location = New Point(16, 16)
        pnlTopCard.Name = "pnlTopCard"
        pnlTopCard.Size = New Size(488, 92)
        pnlTopCard.TabIndex = 0
        ' 
        ' picLogo
        ' 
        picLogo.Location = New Point(16, 18)
        picLogo.Name = "picLogo"
        picLogo.Properties.AllowFocused = False
        picLogo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        picLogo.Properties.ReadOnly = True
        picLogo.Properties.ShowMenu = False
        picLogo.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        picLogo.Size = New Size(54, 54)
        picLogo.TabIndex = 0
        ' 
        ' lblAppName
        ' 
        lblAppName.Appearance.Font = New Font("Yu Gothic UI", 11.25F, FontStyle.Bold)
        lblAppName.Appearance.Options.UseFont = True
        lblAppName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblAppName.Location = New Point(84, 16)
        lblAppName.Name = "lblAppName"
        lblAppName.Size = New Size(390, 24)
        lblAppName.TabIndex = 1
        lblAppName.Text = "PDF・Word Web素材抽出スタジオ by WELDALIA"
        ' 
        ' lblVersion
        ' 
        lblVersion.Appearance.Font = New Font("Yu Gothic UI", 9F)
        lblVersion.Appearance.Options.UseFont = True
        lblVersion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblVersion.Location = New Point(84, 43)
        lblVersion.Name = "lblVersion"
        lblVersion.Size = New Size(390, 18)
        lblVersion.TabIndex = 2
        lblVersion.Text = "バージョン 1.0.0"
        ' 
        ' lblCopyright
        ' 
        lblCopyright.Appearance.Font = New Font("Yu Gothic UI", 8.5F)
        lblCopyright.Appearance.Options.UseFont = True
        lblCopyright.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblCopyright.Location = New Point(84, 64)
        lblCopyright.Name = "lblCopyright"
        lblCopyright.Size = New Size(390, 16)
        lblCopyright.TabIndex = 3
        lblCopyright.Text = "提供：HP作成ソフト WELDALIA（https://vendor-site.example/）"
        ' 
        ' lblDescription
        ' 
        lblDescription.Appearance.Font = New Font("Yu Gothic UI", 9F)
        lblDescription.Appearance.Options.UseFont = True
        lblDescription.Appearance.Options.UseTextOptions = True
        lblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        lblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblDescription.Location = New Point(18, 122)
        lblDescription.Name = "lblDescription"
        lblDescription.Size = New Size(484, 58)
        lblDescription.TabIndex = 1
        lblDescription.Text = "PDF (.pdf)・Word (.docx)・PowerPoint (.pptx) の原稿からオリジナル解像度の埋め込み画像とWeb記事向けクリーンテキスト・HTMLを一括抽出できるWindows用フリーソフトです。"
        ' 
        ' lblOssInfo
        ' 
        lblOssInfo.Appearance.Font = New Font("Yu Gothic UI", 8.5F)
        lblOssInfo.Appearance.Options.UseFont = True
        lblOssInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblOssInfo.Location = New Point(18, 186)
        lblOssInfo.Name = "lblOssInfo"
        lblOssInfo.Size = New Size(484, 18)
        lblOssInfo.TabIndex = 2
        lblOssInfo.Text = "使用オープンソース：PdfPig (UglyToad.PdfPig) - Apache License 2.0"
        ' 
        ' pnlActions
        ' 
        pnlActions.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlActions.Controls.Add(btnClose)
        pnlActions.Controls.Add(btnOpenSite)
        pnlActions.Controls.Add(btnCheckLatest)
        pnlActions.Dock = DockStyle.Bottom
        pnlActions.Location = New Point(16, 218)
        pnlActions.Name = "pnlActions"
        pnlActions.Size = New Size(488, 36)
        pnlActions.TabIndex = 3
        ' 
        ' btnCheckLatest
        ' 
        btnCheckLatest.Location = New Point(0, 4)
        btnCheckLatest.Name = "btnCheckLatest"
        btnCheckLatest.Size = New Size(138, 30)
        btnCheckLatest.TabIndex = 0
        btnCheckLatest.Text = "最新版を確認"
        ' 
        ' btnOpenSite
        ' 
        btnOpenSite.Location = New Point(146, 4)
        btnOpenSite.Name = "btnOpenSite"
        btnOpenSite.Size = New Size(222, 30)
        btnOpenSite.TabIndex = 1
        btnOpenSite.Text = "WELDALIA公式サイトを開く"
        ' 
        ' btnClose
        ' 
        btnClose.DialogResult = DialogResult.OK
        btnClose.Location = New Point(394, 4)
        btnClose.Name = "btnClose"
        btnClose.Size = New Size(94, 30)
        btnClose.TabIndex = 2
        btnClose.Text = "閉じる"
        ' 
        ' AboutDialog
        ' 
        AcceptButton = btnClose
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        CancelButton = btnClose
        ClientSize = New Size(520, 270)
        Controls.Add(pnlActions)
        Controls.Add(lblOssInfo)
        Controls.Add(lblDescription)
        Controls.Add(pnlTopCard)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "AboutDialog"
        Padding = New Padding(16)
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "バージョン情報 - PDF・Word Web素材抽出スタジオ by WELDALIA"
        CType(pnlTopCard, System.ComponentModel.ISupportInitialize).EndInit()
        pnlTopCard.ResumeLayout(False)
        CType(picLogo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(pnlActions, System.ComponentModel.ISupportInitialize).EndInit()
        pnlActions.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents pnlTopCard As DevExpress.XtraEditors.PanelControl
    Friend WithEvents picLogo As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents lblAppName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblVersion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCopyright As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblOssInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnCheckLatest As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOpenSite As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton
End Class
