' Shows a settings form that edits extraction options and returns the edited result through
' ResultOptions. The constructor takes the incoming options, or defaults when Nothing is passed,
' and keeps its own instance. It then builds the controls, styles the group captions, copies the
' values into the controls and syncs which controls are enabled. Only the OK handler replaces
' ResultOptions, by rebuilding the options from the controls. The icon loaded at construction is
' released when the form closes.
Imports DevExpress.XtraEditors

Public Class SettingsDialog
    Inherits XtraForm

    Private _appIcon As System.Drawing.Icon = Nothing

    Private Shared ReadOnly GroupCaptionFont As Font = New Font("Yu Gothic UI", 9.25, FontStyle.Bold)
    Private _resultOptions As Models.ExtractOptions

    Public Sub New(currentOptions As Models.ExtractOptions)
        ' A Nothing argument falls back to a fresh default options object, so _resultOptions is
        ' never Nothing from here on.
        _resultOptions = If(currentOptions, New Models.ExtractOptions()).Clone()
        InitializeComponent()
        ApplyAppIcon()
        ApplyTheme()
        LoadOptionsToUi(_resultOptions)
        ' This must run after LoadOptionsToUi because it reads the checkbox states that the load
        ' just set.
        UpdateControlStates()
    End Sub

    Private Sub ApplyAppIcon()
        _appIcon = Utils.AppIconHelper.LoadAppIcon()
        If _appIcon IsNot Nothing Then Me.Icon = _appIcon
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Positioning happens after the base load so that the form's size and Owner are known.
        Utils.FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Me.Icon is cleared before disposal so the form no longer refers to a disposed icon, and
        ' any disposal error is swallowed.
        If _appIcon IsNot Nothing Then
            Try
                Me.Icon = Nothing
                _appIcon.Dispose()
            Catch
            End Try
            _appIcon = Nothing
        End If
    End Sub

    Private Sub ApplyTheme()
        Dim groups As DevExpress.XtraEditors.GroupControl() = {grpImageFilter, grpTextCleanup, grpImageExport}
        For Each groupControl In groups
            groupControl.AppearanceCaption.Font = GroupCaptionFont
            groupControl.AppearanceCaption.Options.UseFont = True
        Next
    End Sub

    Public ReadOnly Property ResultOptions As Models.ExtractOptions
        Get
            Return _resultOptions
        End Get
    End Property

    Private Sub LoadOptionsToUi(options As Models.ExtractOptions)
        chkSkipSmallImages.Checked = options.SkipSmallImages
        ' The stored value is clamped into the spinner's own range before assignment, so a value
        ' above MaxValue shows as MaxValue and one below MinValue shows as MinValue.
        spnMinImagePx.Value = Math.Max(spnMinImagePx.Properties.MinValue, Math.Min(spnMinImagePx.Properties.MaxValue, CDec(options.MinImageDimensionPx)))
        chkExcludeDuplicates.Checked = options.ExcludeDuplicateImages

        chkJoinBrokenLines.Checked = options.JoinBrokenPdfLines
        chkNormalizeSpaces.Checked = options.NormalizeJapaneseSpaces
        chkRemovePageNumbers.Checked = options.RemovePageNumberLines
        chkAutoDetectHeadings.Checked = options.AutoDetectPdfHeadings

        chkResizeOnExport.Checked = options.ResizeOnExport
        spnMaxExportWidth.Value = Math.Max(spnMaxExportWidth.Properties.MinValue, Math.Min(spnMaxExportWidth.Properties.MaxValue, CDec(options.MaxExportWidthPx)))

        ' Index 0 means keep the original format, 1 means JPEG and 2 means PNG, and
        ' ReadOptionsFromUi must use the same mapping.
        Select Case options.OutputFormatMode
            Case Models.ImageOutputFormatMode.ForceJpeg
                cboOutputFormat.SelectedIndex = 1
            Case Models.ImageOutputFormatMode.ForcePng
                cboOutputFormat.SelectedIndex = 2
            Case Else
                cboOutputFormat.SelectedIndex = 0
        End Select
    End Sub

    Private Function ReadOptionsFromUi() As Models.ExtractOptions
        Dim outputMode As Models.ImageOutputFormatMode = Models.ImageOutputFormatMode.KeepOriginal
        Select Case cboOutputFormat.SelectedIndex
            Case 1 : outputMode = Models.ImageOutputFormatMode.ForceJpeg
            Case 2 : outputMode = Models.ImageOutputFormatMode.ForcePng
            Case Else : outputMode = Models.ImageOutputFormatMode.KeepOriginal
        End Select

        Return New Models.ExtractOptions() With {
            .SkipSmallImages = chkSkipSmallImages.Checked,
            .MinImageDimensionPx = CInt(spnMinImagePx.Value),
            .ExcludeDuplicateImages = chkExcludeDuplicates.Checked,
            .JoinBrokenPdfLines = chkJoinBrokenLines.Checked,
            .NormalizeJapaneseSpaces = chkNormalizeSpaces.Checked,
            .RemovePageNumberLines = chkRemovePageNumbers.Checked,
            .AutoDetectPdfHeadings = chkAutoDetectHeadings.Checked,
            .ResizeOnExport = chkResizeOnExport.Checked,
            .MaxExportWidthPx = CInt(spnMaxExportWidth.Value),
            .OutputFormatMode = outputMode,
            .JpegQuality = _resultOptions.JpegQuality
        }
    End Function

    Private Sub UpdateControlStates()
        ' A disabled spinner still keeps its value, and ReadOptionsFromUi saves that value either
        ' way.
        spnMinImagePx.Enabled = chkSkipSmallImages.Checked
        spnMaxExportWidth.Enabled = chkResizeOnExport.Checked
    End Sub

    Private Sub chkSkipSmallImages_CheckedChanged(sender As Object, e As EventArgs) Handles chkSkipSmallImages.CheckedChanged
        UpdateControlStates()
    End Sub

    Private Sub chkResizeOnExport_CheckedChanged(sender As Object, e As EventArgs) Handles chkResizeOnExport.CheckedChanged
        UpdateControlStates()
    End Sub

    Private Sub btnResetDefaults_Click(sender As Object, e As EventArgs) Handles btnResetDefaults.Click
        ' Only the controls change here, and ResultOptions keeps its previous value until OK is
        ' clicked.
        LoadOptionsToUi(New Models.ExtractOptions())
        UpdateControlStates()
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        _resultOptions = ReadOptionsFromUi()
    End Sub
End Class
