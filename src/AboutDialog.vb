' Shows an About dialog with the app logo, themed secondary text colours, the executing assembly's
' version and two buttons that open web pages in the default browser. The constructor loads the
' window icon, applies theme and version info, and gives focus to the close button. At load the
' form is positioned relative to its owner, and on close the loaded icon is detached and disposed.
' Both buttons go through OpenUrl, which reports launch failures in a warning box instead of
' throwing.
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DocAssetExtractor.Utils

Public Class AboutDialog
Inherits XtraForm

#Region "定数"

    ''' <summary>WELDALIA 公式サイト URL</summary>
    Private Const WeldaliaUrl As String =
        "https://vendor-site.example/"

    ''' <summary>WELDALIA フリーソフト公開ページ URL</summary>
    Private Const WeldaliaFreeSoftUrl As String =
        "https://vendor-site.example/freesoft/"

#End Region

#Region "フィールド"

    ''' <summary>
    ''' Icon loaded once in the constructor and owned by this form; it is released in OnFormClosed.
    ''' </summary>
    Private _appIcon As System.Drawing.Icon = Nothing

#End Region

#Region "コンストラクタ"

    Public Sub New()
        InitializeComponent()
        ApplyAppIcon()
        ApplyThemeAndInfo()
        ' Focus starts on the close button when the dialog opens.
        Me.ActiveControl = Me.btnClose
    End Sub

#End Region

#Region "アイコン"

    Private Sub ApplyAppIcon()
        _appIcon = AppIconHelper.LoadAppIcon()
        If _appIcon IsNot Nothing Then Me.Icon = _appIcon
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The owner is only known once the form is shown, so placement is done here rather than in
        ' the constructor.
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        If _appIcon IsNot Nothing Then
            Try
                ' The icon is detached from the form before disposal so the form does not keep a
                ' disposed icon, and any error is swallowed so closing cannot fail.
                Me.Icon = Nothing
                _appIcon.Dispose()
            Catch
            End Try
            ' Clearing the field keeps a later close from disposing the icon twice.
            _appIcon = Nothing
        End If
    End Sub

#End Region

#Region "テーマ・情報設定"

    ''' <summary>
    ''' テーマ色・ロゴ svg・バージョン表示を設定する
    ''' </summary>
    Private Sub ApplyThemeAndInfo()
        ' ロゴ svg
        Me.picLogo.BackColor = Color.Transparent
        Me.picLogo.SvgImage = AppSvgIcons.AppLogo

        ' テキスト色
        Me.lblCopyright.Appearance.ForeColor = ThemePalette.TextSecondary
        ' Without UseForeColor the DevExpress appearance ignores the ForeColor set above and keeps
        ' the skin colour.
        Me.lblCopyright.Appearance.Options.UseForeColor = True
        Me.lblOssInfo.Appearance.ForeColor = ThemePalette.TextSecondary
        Me.lblOssInfo.Appearance.Options.UseForeColor = True

        ' アセンブリバージョン表示
        Dim ver As Version =
            System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        If ver IsNot Nothing Then
            Me.lblVersion.Text = $"バージョン {ver.Major}.{ver.Minor}.{ver.Build}"
        End If

        ' 最新版確認ボタンのアイコン
        Me.btnCheckLatest.ImageOptions.SvgImage = AppSvgIcons.UpdateCheck
        Me.btnCheckLatest.ImageOptions.SvgImageSize = New Size(16, 16)
        Me.btnCheckLatest.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
        Me.btnCheckLatest.ImageOptions.ImageToTextAlignment = ImageAlignToText.LeftCenter
        Me.btnCheckLatest.ImageOptions.ImageToTextIndent = 6

        ' 公式サイトボタンのアイコン
        Me.btnOpenSite.ImageOptions.SvgImage = AppSvgIcons.GlobeLink
        Me.btnOpenSite.ImageOptions.SvgImageSize = New Size(16, 16)
        Me.btnOpenSite.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
        Me.btnOpenSite.ImageOptions.ImageToTextAlignment = ImageAlignToText.LeftCenter
        Me.btnOpenSite.ImageOptions.ImageToTextIndent = 6
    End Sub

#End Region

#Region "イベントハンドラ - ボタン"

    Private Sub btnCheckLatest_Click(sender As Object, e As EventArgs) _
        Handles btnCheckLatest.Click
        ' No version comparison happens; the button only opens the free-software page.
        OpenUrl(WeldaliaFreeSoftUrl)
    End Sub

    Private Sub btnOpenSite_Click(sender As Object, e As EventArgs) _
        Handles btnOpenSite.Click
        OpenUrl(WeldaliaUrl)
    End Sub

    ''' <summary>
    ''' 既定ブラウザで URL を開く。失敗時はエラーメッセージを表示する
    ''' </summary>
    Private Sub OpenUrl(url As String)
        Try
            ' UseShellExecute lets the shell pick the default browser for the URL.
            Dim psi As New ProcessStartInfo(url) With {.UseShellExecute = True}
            ' The returned process is disposed at once, so the dialog neither waits for nor tracks
            ' the browser.
            Using proc As Process = ShellLauncher.Start(psi)
                ' fire-and-forget
            End Using
        Catch ex As Exception
            ' Any launch exception ends here, with the URL shown in a warning owned by this
            ' dialog.
            XtraMessageBox.Show(
                Me,
                "ブラウザの起動に失敗しました: " & url,
                "リンクエラー",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
        End Try
    End Sub

#End Region

End Class
