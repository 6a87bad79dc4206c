' A dialog that shows extraction log text and a summary of how many warnings there were. The
' constructor decides once whether the log has content, then sets the icon, the summary label
' colour and the copy button from that decision. When the dialog opens, it positions itself
' relative to its owner and puts the caret at the top of the log. On close, it releases the icon
' it loaded. The copy button puts the log on the clipboard and reuses the summary label to confirm
' the copy.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

''' <summary>
''' 抽出ログ・警告詳細専用ダイアログ
''' </summary>
Public Class ExtractionLogDialog

    ''' <summary>
    ''' アプリケーション用アイコン（ダイアログ表示中のみ保持し、フォームを閉じる時に解放する）
    ''' </summary>
    Private _appIcon As Icon = Nothing

    ''' <summary>
    ''' 抽出ログなどのログ内容が存在するかどうか
    ''' </summary>
    Private ReadOnly _hasLogContent As Boolean

    Public Sub New(logText As String, warningCount As Integer)
        ' A log that is only whitespace counts as empty. This flag must be set before ApplyTheme,
        ' which reads it.
        _hasLogContent = Not String.IsNullOrWhiteSpace(logText)

        InitializeComponent()
        ApplyAppIcon()
        ApplyTheme(warningCount)

        If _hasLogContent Then
            txtLogs.Text = logText
        Else
            txtLogs.Text =
                    "まだ抽出処理が実行されていません。" & Environment.NewLine &
                    "原稿ファイルを追加して「抽出を実行」を行うと、ここに抽出サマリーやスキップ・警告詳細が表示されます。"
        End If

        ' Disabled when the placeholder text is showing, so that text can never be copied.
        btnCopyLog.Enabled = _hasLogContent
    End Sub

    ''' <summary>
    ''' 子フォームとして Owner 基準で配置する。
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Utils.FormLocationHelper.ApplyChildFormLocation(Me, Owner)
    End Sub

    ''' <summary>
    ''' 初期表示時にログ先頭を表示する。（誤ってメッセージに書き込まないよう ReadOnly は維持）
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' Clears any selection so the log is shown from its beginning.
        txtLogs.SelectionStart = 0
        txtLogs.SelectionLength = 0
        btnClose.Focus()
    End Sub

    Private Sub ApplyAppIcon()
        _appIcon = Utils.AppIconHelper.LoadAppIcon()
        If _appIcon IsNot Nothing Then
            Me.Icon = _appIcon
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If _appIcon IsNot Nothing Then
            Try
                ' Detaches the icon before disposing it, so the form never holds a disposed icon.
                Me.Icon = Nothing
                _appIcon.Dispose()
            Catch
            End Try
            ' Cleared so a later close does nothing.
            _appIcon = Nothing
        End If
    End Sub

    Private Sub ApplyTheme(warningCount As Integer)
        If Not _hasLogContent Then
            lblSummary.Text = "抽出未実行"
            lblSummary.Appearance.ForeColor = Utils.ThemePalette.TextSecondary
        ElseIf warningCount > 0 Then
            ' With warningCount 3, the label reads "…：3 件" in amber. A count of zero or less falls
            ' through to the success text.
            lblSummary.Text = $"警告・スキップ・エラー：{warningCount} 件"
            lblSummary.Appearance.ForeColor = Utils.ThemePalette.WarningAmber
        Else
            lblSummary.Text = "警告・エラーなし"
            lblSummary.Appearance.ForeColor = Utils.ThemePalette.StatusSuccessText
        End If
        ' Without this, the DevExpress appearance ignores the ForeColor set above.
        lblSummary.Appearance.Options.UseForeColor = True

        btnCopyLog.ImageOptions.SvgImage = Utils.AppSvgIcons.CopyText
        btnCopyLog.ImageOptions.SvgImageSize = New Size(15, 15)
        btnCopyLog.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
        btnCopyLog.ImageOptions.ImageToTextAlignment = ImageAlignToText.LeftCenter
        btnCopyLog.ImageOptions.ImageToTextIndent = 5
    End Sub

    Private Sub btnCopyLog_Click(sender As Object, e As EventArgs) Handles btnCopyLog.Click
        If Not _hasLogContent OrElse String.IsNullOrEmpty(txtLogs.Text) Then Exit Sub
        Try
            ' If this fails, the error is shown in a message box and the summary label keeps its
            ' earlier text.
            Clipboard.SetText(txtLogs.Text)
            lblSummary.Text = "抽出ログをクリップボードへコピーしました"
            lblSummary.Appearance.ForeColor = Utils.ThemePalette.AccentTeal
            lblSummary.Appearance.Options.UseForeColor = True
        Catch ex As Exception
            XtraMessageBox.Show(Me, "クリップボードへのコピーに失敗しました。" & Environment.NewLine & ex.Message,
                                "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Class
