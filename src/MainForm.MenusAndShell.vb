' Wires the form's menu, popup and toolbar items to text selection, tab switching, help links and
' folder actions. Every external launch goes through one shell helper. Link and folder handlers
' call OpenUrl or OpenDirectoryInExplorer, which build a shell-execute ProcessStartInfo and pass
' it to StartShellProcess. Failures are caught there and shown as warning dialogs, so they never
' escape the click event. Successful clipboard copies are reported in the footer status item.
Imports System.ComponentModel
Imports System.IO
Imports DevExpress.XtraEditors

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    Private Const WeldaliaUrl As String = "https://vendor.example/"
    Private Const WeldaliaFreeSoftUrl As String = "https://vendor.example/freesoft/"

#Region "Edit menu and tabs"
    Private Sub bbiSelectAllPlainText_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSelectAllPlainText.ItemClick
        ' Focus comes first so the selection is shown in this editor and a following keyboard copy
        ' acts on it.
        txtPlainText.Focus()
        txtPlainText.SelectAll()
    End Sub

    Private Sub popupCleanHtml_BeforePopup(sender As Object, e As CancelEventArgs) Handles popupCleanHtml.BeforePopup
        ' The general state refresh runs first, and the two popup-specific settings follow so they
        ' are applied last for this popup.
        UpdateControlStates()
        ' For example, an empty editor disables both items: nothing can be selected, and there is
        ' no text to select.
        bbiCopySelectedCleanHtml.Enabled = txtCleanHtml.SelectionLength > 0
        bbiSelectAllCleanHtml.Enabled = Not String.IsNullOrEmpty(txtCleanHtml.Text)
    End Sub

    Private Sub bbiCopySelectedCleanHtml_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopySelectedCleanHtml.ItemClick
        ' Checked again because the item can also be invoked without the popup opening; an empty
        ' selection copies nothing and leaves the status unchanged.
        If txtCleanHtml.SelectionLength > 0 Then
            CopyTextToClipboard(txtCleanHtml.SelectedText, "選択したHTMLコードをクリップボードへコピーしました。")
        End If
    End Sub

    Private Sub bbiSelectAllCleanHtml_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSelectAllCleanHtml.ItemClick
        txtCleanHtml.Focus()
        txtCleanHtml.SelectAll()
    End Sub
#End Region

#Region "Help and navigation"
    Private Sub bbiOpenLastExportDir_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenLastExportDir.ItemClick
        ' An unset or whitespace path and a folder deleted since export are both ignored silently,
        ' so a missing folder never reaches the shell.
        If Not String.IsNullOrWhiteSpace(_lastExportDirectory) AndAlso Directory.Exists(_lastExportDirectory) Then
            OpenDirectoryInExplorer(_lastExportDirectory)
        End If
    End Sub

    Private Sub bbiExit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExit.ItemClick
        Me.Close()
    End Sub

    Private Sub bbiTabPlainText_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiTabPlainText.ItemClick
        tabPreview.SelectedTabPage = tpPlainText
    End Sub

    Private Sub bbiTabCleanHtml_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiTabCleanHtml.ItemClick
        tabPreview.SelectedTabPage = tpCleanHtml
    End Sub

    Private Sub bbiTabHtmlPreview_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiTabHtmlPreview.ItemClick
        tabPreview.SelectedTabPage = tpHtmlPreview
    End Sub

    Private Sub bbiTabImagePreview_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiTabImagePreview.ItemClick
        tabPreview.SelectedTabPage = tpImagePreview
    End Sub

    Private Sub bbiOpenManual_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenManual.ItemClick
        OpenUrl(OnlineManualUrl)
    End Sub

    Private Sub bbiToolbarManual_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiToolbarManual.ItemClick
        OpenUrl(OnlineManualUrl)
    End Sub

    Private Sub bbiCheckLatest_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCheckLatest.ItemClick
        OpenLatestVersionPage()
    End Sub

    Private Sub bbiToolbarCheckLatest_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiToolbarCheckLatest.ItemClick
        OpenLatestVersionPage()
    End Sub

    ''' <summary>
    ''' This handler and the credit handler below open the same address.
    ''' </summary>
    Private Sub bbiOpenSiriusSite_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenDalrilinSite.ItemClick
        OpenUrl(Dalrilin2Url)
    End Sub

    Private Sub bbiSiriusCredit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiDalrilinCredit.ItemClick
        OpenUrl(Dalrilin2Url)
    End Sub

    Private Sub bbiAbout_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiAbout.ItemClick
        ' ShowDialog does not dispose a modal form when it closes, so Using releases it once the
        ' dialog returns.
        Using dlg As New AboutDialog()
            dlg.ShowDialog(Me)
        End Using
    End Sub
#End Region

#Region "Shell helpers"
    Private Sub OpenLatestVersionPage()
        OpenUrl(Dalrilin2FreeSoftUrl)
    End Sub

    ''' <summary>
    ''' Any launch exception, such as no registered handler, becomes a warning naming the URL, and
    ''' the caller never sees it.
    ''' </summary>
    Private Sub OpenUrl(url As String)
        Try
            StartShellProcess(New ProcessStartInfo(url) With {.UseShellExecute = True})
        Catch ex As Exception
            XtraMessageBox.Show(Me, "ブラウザの起動に失敗しました: " & url, "リンクエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub OpenDirectoryInExplorer(dirPath As String)
        Try
            ' Shell-executing a folder path opens it in the default file manager.
            StartShellProcess(New ProcessStartInfo(dirPath) With {.UseShellExecute = True})
        Catch ex As Exception
            XtraMessageBox.Show(Me, "フォルダを開けませんでした: " & dirPath, "フォルダ起動エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub RevealFileInExplorer(filePath As String)
        Try
            ' For an existing file, explorer's /select argument highlights it. The path is quoted
            ' so spaces survive, e.g. C:\out\a b.png gives /select,"C:\out\a b.png".
            If File.Exists(filePath) Then
                StartShellProcess(New ProcessStartInfo("explorer.exe", "/select,""" & filePath & """") With {.UseShellExecute = True})
                Return
            End If

            ' Otherwise this falls back to the containing folder. If that folder is missing too,
            ' nothing opens and no message appears. The outer Catch covers errors from the
            ' explorer launch or from path parsing.
            Dim dir As String = Path.GetDirectoryName(filePath)
            If Not String.IsNullOrEmpty(dir) AndAlso Directory.Exists(dir) Then
                OpenDirectoryInExplorer(dir)
            End If
        Catch ex As Exception
            XtraMessageBox.Show(Me, "エクスプローラーの起動に失敗しました。" & Environment.NewLine & ex.Message, "フォルダ起動エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Shared Sub StartShellProcess(startInfo As ProcessStartInfo)
        ' The returned process is not needed, so it is disposed at once. VB's Using accepts
        ' Nothing, so a launcher that returns no process does not fail here.
        Using proc = Utils.ShellLauncher.Start(startInfo)
        End Using
    End Sub

    Private Sub CopyTextToClipboard(text As String, statusMessage As String)
        Try
            ' Status changes only after SetText succeeds, so a failed copy leaves the previous
            ' status text in place.
            Clipboard.SetText(text)
            SetFooterStatus(statusMessage)
        Catch ex As Exception
            XtraMessageBox.Show(Me, "クリップボードへのコピーに失敗しました。" & Environment.NewLine & ex.Message, "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub SetFooterStatus(message As String)
        ' The hint repeats the caption, so the full message is also available as a tooltip.
        bsiStatus.Caption = message
        bsiStatus.Hint = message
    End Sub
#End Region

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            ' Managed cleanup runs only on an explicit Dispose; the Finally block makes the base
            ' Dispose run even if that cleanup throws.
            If disposing Then
                DisposeManagedResources()
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
