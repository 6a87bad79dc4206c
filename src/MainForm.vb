' Main window of a document asset extraction tool, holding the services, bound lists and per-run
' state (current bundle, preview image, cancellation source, busy flags) that the rest of the
' class works on. The constructor runs a fixed setup sequence once the designer controls exist,
' ending with control states and an empty HTML preview. Window placement is restored on load and
' saved on closing. DisposeManagedResources tears down the cancellation source, preview image,
' current bundle and icon. ApplyColorTheme gives the extract button and panel captions a bold
' accent style based on the active skin.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Skins
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Services

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    Private Const Dalrilin2Url As String = "https://vendor-site.example/"
    Private Const Dalrilin2FreeSoftUrl As String = "https://vendor-site.example/freesoft/"
    Private Const OnlineManualUrl As String = "https://vendor-site.example/help/doc-asset-extractor.html"
    Private Const MaxLeftPaneLogicalWidth As Integer = 360

    Private ReadOnly _imageProcessor As New ImageProcessorService()
    Private ReadOnly _textCleanup As New TextCleanupService()
    Private ReadOnly _sourceQueue As New BindingList(Of SourceQueueItem)()
    Private _imageBindingList As New BindingList(Of ExtractedImageItem)()
    Private _options As New ExtractOptions()
    Private _currentBundle As ExtractedBundle = Nothing
    Private _currentPreviewImage As Image = Nothing
    Private _cts As Threading.CancellationTokenSource = Nothing
    Private _isBusy As Boolean = False
    Private _isUpdatingUi As Boolean = False
    Private _isDragHovering As Boolean = False
    Private _lastExportDirectory As String = String.Empty
    Private _lastExportBaseDirectory As String = String.Empty
    Private _latestLogText As String = String.Empty
    Private _latestWarningCount As Integer = 0
    Private _appIcon As Icon = Nothing
    ''' <summary>
    ''' Field initializers run in declaration order, so the image processor and text cleanup
    ''' instances already exist here and are shared with the coordinator and export service.
    ''' </summary>
    Private ReadOnly _coordinator As New DocumentBatchCoordinator(_imageProcessor, _textCleanup)
    Private ReadOnly _exportService As New HpAssetExportService(_imageProcessor)

    Public Sub New()
        InitializeComponent()
        ' InitializeComponent must come first because the following steps style and bind
        ' designer-created controls such as bbiExtract and grpFileInput.
        ApplyAppIcon()
        ApplyColorTheme()
        ApplySvgIcons()
        ConfigureCreditHyperlink()
        AttachContextMenus()
        InitializeDataBindings()
        UpdateControlStates()
        RenderHtmlPreview(String.Empty)
    End Sub

    Private Sub ApplyAppIcon()
        ' LoadAppIcon may return Nothing; the form then keeps its default icon.
        _appIcon = Utils.AppIconHelper.LoadAppIcon()
        If _appIcon IsNot Nothing Then
            Me.Icon = _appIcon
        End If
    End Sub

    Private Sub DisposeManagedResources()
        ' Cancel comes before Dispose so any work watching the token is signalled. Errors are
        ' swallowed so teardown continues, for example when Cancel throws on an already disposed
        ' source.
        If _cts IsNot Nothing Then
            Try
                _cts.Cancel()
                _cts.Dispose()
            Catch
            End Try
            _cts = Nothing
        End If

        ReleasePreviewImage()

        If _currentBundle IsNot Nothing Then
            _currentBundle.Dispose()
            _currentBundle = Nothing
        End If

        If _appIcon IsNot Nothing Then
            Try
                ' The form's reference is cleared before disposing so it never points at a
                ' disposed icon.
                Me.Icon = Nothing
                _appIcon.Dispose()
            Catch
            End Try
            _appIcon = Nothing
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' When no saved state is restored (False), the position is adjusted instead.
        If Not Utils.FormLocationHelper.RestoreMainFormState(Me) Then
            Utils.FormLocationHelper.FormLocationAdjustment(Me)
        End If
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' State is saved before the base call raises FormClosing, so it is stored even if a
        ' handler then cancels the close.
        Utils.FormLocationHelper.SaveMainFormState(Me)
        MyBase.OnFormClosing(e)
    End Sub

    Private Sub ApplyColorTheme()
        Dim themeAccent As Color = ColorTranslator.FromHtml("#2B5B9E")
        Dim themeAccentHover As Color = ColorTranslator.FromHtml("#1D4ED8")
        Dim accentFont As New Font("Yu Gothic UI", 9.25F, FontStyle.Bold)

        ' The active skin's disabled text color is used; SystemColors.GrayText covers skins that
        ' leave it empty.
        Dim disabledColor As Color = CommonSkins.GetSkin(UserLookAndFeel.Default).Colors.GetColor(CommonColors.DisabledText)
        If disabledColor.IsEmpty Then
            disabledColor = SystemColors.GrayText
        End If

        ' Each state sets both the value and its Use option, because DevExpress appearances ignore
        ' values whose Use flag is False.
        With bbiExtract.ItemAppearance
            .Normal.ForeColor = themeAccent
            .Normal.Font = accentFont
            .Normal.Options.UseForeColor = True
            .Normal.Options.UseFont = True
            .Hovered.ForeColor = themeAccentHover
            .Hovered.Font = accentFont
            .Hovered.Options.UseForeColor = True
            .Hovered.Options.UseFont = True
            .Disabled.ForeColor = disabledColor
            .Disabled.Font = accentFont
            .Disabled.Options.UseForeColor = True
            .Disabled.Options.UseFont = True
        End With

        ' Both group captions share the same bold accent font instance as the extract button.
        For Each panel As GroupControl In New GroupControl() {grpFileInput, grpImageList}
            panel.AppearanceCaption.Font = accentFont
            panel.AppearanceCaption.Options.UseFont = True
        Next

        lblImageMetaDetail.Appearance.ForeColor = Utils.ThemePalette.TextSecondary
        lblImageMetaDetail.Appearance.Options.UseForeColor = True
    End Sub
End Class
