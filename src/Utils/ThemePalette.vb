' Holds the application's color scheme as read-only Color fields. ColorTranslator.FromHtml parses
' each one from a hex string when the class is first used. The private constructor prevents
' instances, so callers read the fields directly through the class name.
Imports System.Drawing

Namespace Utils
Public NotInheritable Class ThemePalette
    Private Sub New()
    End Sub

    ''' <summary>
    ''' These are Shared ReadOnly rather than Const because Color is a structure and cannot be a
    ''' constant. Callers can't reassign them, and each read yields a value copy.
    ''' </summary>
    Public Shared ReadOnly BaseBackground As Color = ColorTranslator.FromHtml("#F8FAFC")
    Public Shared ReadOnly SurfaceWhite As Color = ColorTranslator.FromHtml("#FFFFFF")
    Public Shared ReadOnly SubtleSurface As Color = ColorTranslator.FromHtml("#F1F5F9")
    Public Shared ReadOnly MainNavy As Color = ColorTranslator.FromHtml("#1B3A5C")
    Public Shared ReadOnly AccentBlue As Color = ColorTranslator.FromHtml("#2563EB")
    Public Shared ReadOnly AccentTeal As Color = ColorTranslator.FromHtml("#0D9488")
    Public Shared ReadOnly DangerMuted As Color = ColorTranslator.FromHtml("#B91C1C")
    Public Shared ReadOnly WarningAmber As Color = ColorTranslator.FromHtml("#B45309")
    Public Shared ReadOnly StatusSuccessText As Color = ColorTranslator.FromHtml("#0F766E")
    Public Shared ReadOnly StatusErrorBack As Color = ColorTranslator.FromHtml("#FEF2F2")
    Public Shared ReadOnly StatusWarningBack As Color = ColorTranslator.FromHtml("#FFFBEB")
    Public Shared ReadOnly StatusSuccessBack As Color = ColorTranslator.FromHtml("#F0FDFA")
    Public Shared ReadOnly TextPrimary As Color = ColorTranslator.FromHtml("#1E293B")
    Public Shared ReadOnly TextSecondary As Color = ColorTranslator.FromHtml("#64748B")
    Public Shared ReadOnly BorderLight As Color = ColorTranslator.FromHtml("#E2E8F0")
    ''' <summary>
    ''' DisabledBack parses the same string as BorderLight, and DisabledFore the same as
    ''' TextSecondary. The pairs are equal today but can diverge by editing one string.
    ''' </summary>
    Public Shared ReadOnly DisabledBack As Color = ColorTranslator.FromHtml("#E2E8F0")
    Public Shared ReadOnly DisabledFore As Color = ColorTranslator.FromHtml("#64748B")
    Public Shared ReadOnly DropZoneBackground As Color = ColorTranslator.FromHtml("#EFF6FF")
    Public Shared ReadOnly DropZoneActiveBackground As Color = ColorTranslator.FromHtml("#DBEAFE")
    Public Shared ReadOnly DropZoneBorder As Color = ColorTranslator.FromHtml("#93C5FD")
End Class
End Namespace
