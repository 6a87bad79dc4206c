' Saves and restores the main window's bounds in an XML file under local application data, and
' keeps forms on the current monitor layout. Size is stored in logical units at 96 DPI, so a
' restored window keeps its apparent size on a display with another scale, while position is
' stored in raw screen pixels. Restoring clamps the saved values, applies them, then hands the
' form to FormLocationAdjustment. Child forms are placed at a DPI-scaled offset from their owner.
Imports System.Runtime.InteropServices
Imports System.Xml.Linq
Imports System.IO
Imports System.Globalization

Namespace Utils

    Public NotInheritable Class FormLocationHelper

        Private Sub New()

        End Sub

        ''' <summary>
        ''' This is the offset of a child form from its owner's top-left corner, in 96-DPI units;
        ''' ApplyChildFormLocation scales it by the child's DPI.
        ''' </summary>
        Private Const ChildOffsetLogicalPx As Double = 80.0

        ''' <summary>
        ''' GetSettingsFilePath joins these three segments under local application data to give the
        ''' single file that SaveMainFormState writes and RestoreMainFormState reads.
        ''' </summary>
        Private Const SettingsFolderVendor As String = "WELDALIA"
        Private Const SettingsFolderApp As String = "DocAssetExtractor"
        Private Const SettingsFileName As String = "window_state.xml"

        <DllImport("user32.dll", EntryPoint:="GetDpiForWindow")>
        Private Shared Function GetDpiForWindow(hwnd As IntPtr) As UInteger
        End Function

        Public Shared Function GetSettingsFilePath() As String
            ' The environment variable is read first; the special-folder lookup is only a fallback
            ' when it is unset or blank.
            Dim localApp = Environment.GetEnvironmentVariable("LOCALAPPDATA")
            If String.IsNullOrWhiteSpace(localApp) Then
                localApp = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            End If
            Return Path.Combine(localApp, SettingsFolderVendor, SettingsFolderApp, SettingsFileName)
        End Function

        Public Shared Sub SaveMainFormState(form As Form)

            If form Is Nothing OrElse form.IsDisposed Then Return
            ' Maximized or minimized windows are skipped, so the file keeps the last normal-state
            ' bounds rather than full-screen or minimized ones.
            If form.WindowState <> FormWindowState.Normal OrElse form.Width <= 0 OrElse form.Height <= 0 Then Return

            Try
                Dim dpiScale As Double = GetDpiScale(form)
                ' Physical pixels are divided by the DPI scale: a window 1500 pixels wide at 144
                ' DPI, which is scale 1.5, is stored with a width of 1000.
                Dim logicalW As Double = Math.Round(form.Width / dpiScale, 2)
                Dim logicalH As Double = Math.Round(form.Height / dpiScale, 2)

                Dim settingsPath As String = GetSettingsFilePath()
                Dim folder As String = Path.GetDirectoryName(settingsPath)
                If Not String.IsNullOrEmpty(folder) AndAlso Not Directory.Exists(folder) Then
                    Directory.CreateDirectory(folder)
                End If

                ' Numbers are written with the invariant culture, which the TryParse helpers also
                ' use, so they read back the same on any locale.
                Dim doc As New XDocument(
                    New XElement("WindowState",
                        New XElement("Left", form.Left.ToString(CultureInfo.InvariantCulture)),
                        New XElement("Top", form.Top.ToString(CultureInfo.InvariantCulture)),
                        New XElement("LogicalWidth", logicalW.ToString("0.##", CultureInfo.InvariantCulture)),
                        New XElement("LogicalHeight", logicalH.ToString("0.##", CultureInfo.InvariantCulture))))
                doc.Save(settingsPath)

            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Returns False and leaves the form untouched if the file is missing or unreadable, or
        ''' lacks any of the four values; True means the size, location and manual start position
        ''' were applied.
        ''' </summary>
        Public Shared Function RestoreMainFormState(form As Form) As Boolean
            If form Is Nothing OrElse form.IsDisposed Then Return False

            Dim path As String = GetSettingsFilePath()
            If Not File.Exists(path) Then Return False

            Try
                Dim doc As XDocument = XDocument.Load(path)
                Dim root As XElement = doc.Root
                If root Is Nothing Then Return False

                Dim left As Integer
                Dim top As Integer
                Dim logicalW As Double
                Dim logicalH As Double

                If Not TryParseIntElement(root, "Left", left) Then Return False
                If Not TryParseIntElement(root, "Top", top) Then Return False
                If Not TryParseDoubleElement(root, "LogicalWidth", logicalW) Then Return False
                If Not TryParseDoubleElement(root, "LogicalHeight", logicalH) Then Return False

                ' Double parsing can accept NaN and infinity text, so such values are rejected
                ' here before they reach the size arithmetic.
                If Double.IsNaN(logicalW) OrElse Double.IsNaN(logicalH) OrElse
                   Double.IsInfinity(logicalW) OrElse Double.IsInfinity(logicalH) Then
                    Return False
                End If

                Dim dpiScale As Double = GetDpiScale(form)
                Dim virtualBounds As Rectangle = SystemInformation.VirtualScreen

                ' The logical size is kept between 320 by 240 and the whole virtual desktop in
                ' logical units; for example, a saved width of 5000 on a 3840-pixel desktop at
                ' scale 1.5 is capped at 2560 and becomes 3840 pixels.
                logicalW = Math.Max(320.0, Math.Min(logicalW, Math.Max(320.0, virtualBounds.Width / dpiScale)))
                logicalH = Math.Max(240.0, Math.Min(logicalH, Math.Max(240.0, virtualBounds.Height / dpiScale)))

                Dim width As Integer = CInt(logicalW * dpiScale)
                Dim height As Integer = CInt(logicalH * dpiScale)

                If form.MinimumSize.Width > 0 Then width = Math.Max(width, form.MinimumSize.Width)
                If form.MinimumSize.Height > 0 Then height = Math.Max(height, form.MinimumSize.Height)

                ' This clamp only keeps the origin within the virtual desktop widened by one
                ' window size; FormLocationAdjustment then does the finer check against working
                ' areas.
                left = Math.Min(Math.Max(left, virtualBounds.Left - width), virtualBounds.Right)
                top = Math.Min(Math.Max(top, virtualBounds.Top - height), virtualBounds.Bottom)

                ' A manual start position is needed so the assigned location is not replaced when
                ' the form is first shown.
                form.StartPosition = FormStartPosition.Manual
                form.Size = New Size(width, height)
                form.Location = New Point(left, top)

                FormLocationAdjustment(form)

                Return True

            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Picks the screen whose working area overlaps the form most, shrinks the form to fit it,
        ''' and moves the form inside that working area only when its top strip is not reachable.
        ''' </summary>
        Public Shared Sub FormLocationAdjustment(form As Form)
            If form Is Nothing OrElse form.IsDisposed Then Return

            Dim screens = Screen.AllScreens
            If screens Is Nothing OrElse screens.Length = 0 Then Return

            Dim formRect As Rectangle = form.Bounds

            Dim targetScreen As Screen = Nothing
            Dim bestOverlap As Long = 0

            ' Overlap is computed as a Long so that large rectangles cannot overflow; on a tie the
            ' earlier screen keeps the choice.
            For Each sc As Screen In screens
                Dim inter As Rectangle = Rectangle.Intersect(sc.WorkingArea, formRect)
                If Not inter.IsEmpty Then
                    Dim overlap As Long = CLng(inter.Width) * CLng(inter.Height)
                    If overlap > bestOverlap Then
                        bestOverlap = overlap
                        targetScreen = sc
                    End If
                End If
            Next

            ' The form touches no working area at all, so it is sized to the primary screen's
            ' working area and centered there.
            If targetScreen Is Nothing Then
                Dim primaryWA As Rectangle = Screen.PrimaryScreen.WorkingArea
                Dim w0 As Integer = Math.Min(form.Width, primaryWA.Width)
                Dim h0 As Integer = Math.Min(form.Height, primaryWA.Height)
                If w0 <> form.Width OrElse h0 <> form.Height Then
                    form.Size = New Size(w0, h0)
                End If
                Dim x0 As Integer = primaryWA.Left + Math.Max(0, (primaryWA.Width - form.Width) \ 2)
                Dim y0 As Integer = primaryWA.Top + Math.Max(0, (primaryWA.Height - form.Height) \ 2)
                form.Location = New Point(x0, y0)
                Return
            End If

            Dim workingArea As Rectangle = targetScreen.WorkingArea

            Dim width As Integer = Math.Min(form.Width, workingArea.Width)
            Dim height As Integer = Math.Min(form.Height, workingArea.Height)
            If width <> form.Width OrElse height <> form.Height Then
                form.Size = New Size(width, height)
            End If

            ' Two probe points sit 16 pixels below the top edge, inset from each side by 40 pixels
            ' or a quarter of the width, whichever is smaller; a form 100 pixels wide uses an
            ' inset of 25.
            Dim probeLeft As Point = New Point(form.Left + Math.Min(40, form.Width \ 4), form.Top + 16)
            Dim probeRight As Point = New Point(form.Right - Math.Min(40, form.Width \ 4), form.Top + 16)
            ' The form stays where it is when both probes lie on some working area, its top is not
            ' above the highest working area, and its top is at least 48 pixels above the bottom
            ' of the chosen working area.
            If IsPointInAnyWorkingArea(probeLeft, screens) AndAlso
               IsPointInAnyWorkingArea(probeRight, screens) AndAlso
               form.Top >= GetMinWorkingTop(screens) AndAlso
               form.Top + 48 <= workingArea.Bottom Then
                Return
            End If

            Dim x As Integer = form.Left
            Dim y As Integer = form.Top

            ' Right and bottom edges are pulled in before left and top, so the top-left corner
            ' ends up inside the working area.
            If x + form.Width > workingArea.Right Then x = workingArea.Right - form.Width
            If y + form.Height > workingArea.Bottom Then y = workingArea.Bottom - form.Height
            If x < workingArea.Left Then x = workingArea.Left
            If y < workingArea.Top Then y = workingArea.Top

            form.Location = New Point(x, y)
        End Sub

        ''' <summary>
        ''' Tries the window's native DPI, then the control's device DPI, then the graphics DPI,
        ''' taking the first that is at or above 96 and dividing it by 96, so 120 gives 1.25; if
        ''' none qualifies, or the form is missing or disposed, the scale is 1.0.
        ''' </summary>
        Private Shared Function GetDpiScale(form As Form) As Double
            If form IsNot Nothing AndAlso Not form.IsDisposed Then
                ' The native query is skipped until a handle exists, because reading Handle would
                ' create it.
                If form.IsHandleCreated Then
                    Try
                        Dim nativeDpi As UInteger = GetDpiForWindow(form.Handle)
                        If nativeDpi >= 96UI Then Return nativeDpi / 96.0
                    Catch
                    End Try
                End If
                Try
                    Dim deviceDpi As Integer = ReadDeviceDpi(form)
                    If deviceDpi >= 96 Then Return deviceDpi / 96.0
                Catch
                End Try
                Try
                    Using g As Graphics = form.CreateGraphics()
                        If g.DpiX >= 96.0F Then Return g.DpiX / 96.0
                    End Using
                Catch
                End Try
            End If
            Return 1.0
        End Function

        ''' <summary>
        ''' Control.DeviceDpi is missing from Mono's System.Windows.Forms. Read in a method of its
        ''' own, the MissingMethodException is raised at this call and caught by the caller.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Private Shared Function ReadDeviceDpi(form As Form) As Integer
            Return form.DeviceDpi
        End Function

        Private Shared Function IsPointInAnyWorkingArea(pt As Point, screens As Screen()) As Boolean
            For Each sc As Screen In screens
                If sc.WorkingArea.Contains(pt) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Returns the smallest working-area top across all screens, which is the highest on the
        ''' desktop, or 0 for an empty array.
        ''' </summary>
        Private Shared Function GetMinWorkingTop(screens As Screen()) As Integer
            Dim result As Integer = Integer.MaxValue
            For Each sc As Screen In screens
                If sc.WorkingArea.Top < result Then
                    result = sc.WorkingArea.Top
                End If
            Next
            If result <> Integer.MaxValue Then Return result
            Return 0
        End Function

        ''' <summary>
        ''' A missing element and unparsable text both return False, which makes
        ''' RestoreMainFormState give up.
        ''' </summary>
        Private Shared Function TryParseIntElement(parent As XElement, name As String, ByRef value As Integer) As Boolean
            Dim el As XElement = parent.Element(name)
            If el Is Nothing Then Return False
            Return Integer.TryParse(el.Value, NumberStyles.Integer, CultureInfo.InvariantCulture, value)
        End Function

        Private Shared Function TryParseDoubleElement(parent As XElement, name As String, ByRef value As Double) As Boolean
            Dim el As XElement = parent.Element(name)
            If el Is Nothing Then Return False
            Return Double.TryParse(el.Value, NumberStyles.Float, CultureInfo.InvariantCulture, value)
        End Function

        ''' <summary>
        ''' Places a child form 80 logical pixels right of and below its owner, which is 120 pixels
        ''' at scale 1.5, or centers it on the primary screen when there is no usable owner, then
        ''' clamps it inside the chosen working area.
        ''' </summary>
        Public Shared Sub ApplyChildFormLocation(childForm As Form, ownerForm As Form)
            If childForm Is Nothing OrElse childForm.IsDisposed Then Return

            Dim dpiScale As Double = GetDpiScale(childForm)
            Dim offsetPx As Integer = CInt(ChildOffsetLogicalPx * dpiScale)

            Dim workingArea As Rectangle
            Dim x As Integer
            Dim y As Integer

            If ownerForm IsNot Nothing AndAlso Not ownerForm.IsDisposed Then
                ' The working area comes from the screen that holds the owner, so a child opens on
                ' the owner's monitor.
                workingArea = Screen.FromControl(ownerForm).WorkingArea
                x = ownerForm.Left + offsetPx
                y = ownerForm.Top + offsetPx
            Else
                workingArea = Screen.PrimaryScreen.WorkingArea
                x = workingArea.Left + Math.Max(0, (workingArea.Width - childForm.Width) \ 2)
                y = workingArea.Top + Math.Max(0, (workingArea.Height - childForm.Height) \ 2)
            End If

            ' Right and bottom are clamped before left and top, so a child larger than the working
            ' area keeps its top-left corner visible.
            If x + childForm.Width > workingArea.Right Then x = workingArea.Right - childForm.Width
            If y + childForm.Height > workingArea.Bottom Then y = workingArea.Bottom - childForm.Height
            If x < workingArea.Left Then x = workingArea.Left
            If y < workingArea.Top Then y = workingArea.Top

            childForm.StartPosition = FormStartPosition.Manual
            childForm.Location = New Point(x, y)
        End Sub

    End Class

End Namespace
