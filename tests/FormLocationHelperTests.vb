Imports DocAssetExtractor.Utils

Public Class FormLocationHelperTests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run in order, so the temporary folder exists before LOCALAPPDATA is
    ''' pointed at its path, and every settings file a test reads or writes therefore lies inside
    ''' that folder.
    ''' </summary>
    Private ReadOnly _tmp As New TestInputs.TempFolder()
    Private ReadOnly _env As IDisposable = TestInputs.SetEnvironment("LOCALAPPDATA", _tmp.Path)

    ''' <summary>
    ''' The environment variable is restored before the folder is deleted, which undoes the setup in
    ''' reverse order.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _env.Dispose()
        _tmp.Dispose()
    End Sub

    ' Forms are made on the tests' UI thread, where the program makes its own.
    Private Shared Function NewForm(bounds As Rectangle) As Form
        ' Manual start position keeps the given Bounds as they are, so a test can tell whether a
        ' restore changed them.
        Return New Form With {.StartPosition = FormStartPosition.Manual, .Bounds = bounds}
    End Function

    ''' <summary>
    ''' Writes raw XML to the path the helper reads from. The parent folder is created first because
    ''' the redirected LOCALAPPDATA starts out empty.
    ''' </summary>
    Private Shared Sub WriteState(xml As String)
        Dim file = FormLocationHelper.GetSettingsFilePath()
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, xml)
    End Sub

    ''' <summary>
    ''' Uses the element names that a real save writes, as J19 reads back. Width and height are
    ''' passed as strings so a test can supply values of any size or form.
    ''' </summary>
    Private Shared Function State(left As Integer, top As Integer, width As String, height As String) As String
        Return $"<WindowState><Left>{left}</Left><Top>{top}</Top><LogicalWidth>{width}</LogicalWidth><LogicalHeight>{height}</LogicalHeight></WindowState>"
    End Function

    ''' <summary>
    ''' A round trip: the state is saved from one form and restored into a second form that has
    ''' other bounds and CenterScreen. The restore reports success, copies the bounds and switches
    ''' to Manual so that centering cannot move the window when it is shown.
    ''' </summary>
    <Fact>
    Public Sub FormLocation_SavedBoundsAreRestoredFromLocalAppData()
        RunOnUiThread(Sub()
            Using f = NewForm(New Rectangle(30, 40, 400, 300))
                FormLocationHelper.SaveMainFormState(f)
            End Using
            ' The file lies in fixed subfolders under the redirected LOCALAPPDATA, so the Using
            ' block above really wrote it there.
            Assert.Equal(Path.Combine(_tmp.Path, "WELDALIA", "DocAssetExtractor", "window_state.xml"), FormLocationHelper.GetSettingsFilePath())
            Assert.True(File.Exists(FormLocationHelper.GetSettingsFilePath()))
            Using g = NewForm(New Rectangle(0, 0, 500, 500))
                g.StartPosition = FormStartPosition.CenterScreen
                Assert.True(FormLocationHelper.RestoreMainFormState(g))
                Assert.Equal(New Rectangle(30, 40, 400, 300), g.Bounds)
                Assert.Equal(FormStartPosition.Manual, g.StartPosition)
            End Using
        End Sub)
    End Sub

    ''' <summary>
    ''' The second save, made while the window is maximized, leaves the first file alone, so the
    ''' restore still gives the bounds of the normal window (30, 40, 400 × 300).
    ''' </summary>
    <Fact>
    Public Sub FormLocation_OnlyANormalWindowIsSaved()
        RunOnUiThread(Sub()
            Using f = NewForm(New Rectangle(30, 40, 400, 300))
                FormLocationHelper.SaveMainFormState(f)
                f.Bounds = New Rectangle(10, 10, 600, 400)
                f.WindowState = FormWindowState.Maximized
                FormLocationHelper.SaveMainFormState(f)
            End Using
            Using g = NewForm(New Rectangle(0, 0, 500, 500))
                Assert.True(FormLocationHelper.RestoreMainFormState(g))
                Assert.Equal(New Rectangle(30, 40, 400, 300), g.Bounds)
            End Using
        End Sub)
    End Sub

    ''' <summary>
    ''' Four bad inputs: a NaN width, a missing Top, truncated XML, and Nothing, which writes no
    ''' file at all. In each case the restore must return False and leave the bounds at (5, 6, 500 ×
    ''' 400).
    ''' </summary>
    <Theory>
    <InlineData("<WindowState><Left>30</Left><Top>40</Top><LogicalWidth>NaN</LogicalWidth><LogicalHeight>300</LogicalHeight></WindowState>")>
    <InlineData("<WindowState><Left>30</Left><LogicalWidth>400</LogicalWidth><LogicalHeight>300</LogicalHeight></WindowState>")>
    <InlineData("<WindowState><Left>30</Left><Top>40</Top><LogicalWidth>400")>
    <InlineData(Nothing)>
    Public Sub FormLocation_RestoreRefusesBadStateAndLeavesTheWindowAlone(xml As String)
        RunOnUiThread(Sub()
            If xml IsNot Nothing Then WriteState(xml)
            Using g = NewForm(New Rectangle(5, 6, 500, 400))
                Assert.False(FormLocationHelper.RestoreMainFormState(g))
                Assert.Equal(New Rectangle(5, 6, 500, 400), g.Bounds)
            End Using
        End Sub)
    End Sub

    ''' <summary>
    ''' A saved width of 100 is raised to the minimum of 320. A saved height of 99999 ends between
    ''' 240 and the primary working area's height, so a range check is used because the upper limit
    ''' depends on the machine.
    ''' </summary>
    <Fact>
    Public Sub FormLocation_RestoreClampsSizeToMinimumAndScreen()
        RunOnUiThread(Sub()
            WriteState(State(0, 0, "100", "99999"))
            Using g = NewForm(New Rectangle(0, 0, 500, 500))
                Assert.True(FormLocationHelper.RestoreMainFormState(g))
                Assert.Equal(320, g.Width)
                Assert.InRange(g.Height, 240, Screen.PrimaryScreen.WorkingArea.Height)
            End Using
        End Sub)
    End Sub

    ''' <summary>
    ''' A position of 90000, 90000 is on no screen, so the saved size is kept and the window is
    ''' centred in the primary working area. For example, a 1920 × 1040 area at the origin gives
    ''' (760, 370).
    ''' </summary>
    <Fact>
    Public Sub FormLocation_RestoreBringsAnOffScreenWindowBack()
        RunOnUiThread(Sub()
            WriteState(State(90000, 90000, "400", "300"))
            Using g = NewForm(New Rectangle(0, 0, 500, 500))
                Assert.True(FormLocationHelper.RestoreMainFormState(g))
                Dim wa = Screen.PrimaryScreen.WorkingArea
                Assert.Equal(New Size(400, 300), g.Size)
                Assert.Equal(New Point(wa.Left + (wa.Width - 400) \ 2, wa.Top + (wa.Height - 300) \ 2), g.Location)
            End Using
        End Sub)
    End Sub

End Class
