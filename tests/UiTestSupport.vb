Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program's forms in tests as Program.Main does: on an STA thread with a Windows Forms
''' message loop, with LOCALAPPDATA in a temporary folder and a recording xdg-open on PATH.
''' </summary>
Friend Module UiTestSupport

    Friend ReadOnly SandboxDirectory As String = CreateSandbox()

    ''' <summary>Every URL, file or folder that the program handed to xdg-open, one per line.</summary>
    Friend ReadOnly OpenedLogPath As String = Path.Combine(SandboxDirectory, "xdg-open.log")

    Private Function CreateSandbox() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "DocAssetExtractorTests_" & Guid.NewGuid().ToString("N"))
        Dim binDir = Path.Combine(dir, "bin")
        Directory.CreateDirectory(binDir)
        Dim xdgOpen = Path.Combine(binDir, "xdg-open")
        File.WriteAllText(xdgOpen, "#!/bin/sh" & vbLf & "echo ""$*"" >> """ & Path.Combine(dir, "xdg-open.log") & """" & vbLf)
        Process.Start("chmod", "+x """ & xdgOpen & """").WaitForExit()
        Dim stubsBin = Path.Combine(FindRepositoryRoot(), "stubs", "bin")
        Environment.SetEnvironmentVariable("PATH", binDir & Path.PathSeparator & stubsBin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("LOCALAPPDATA", Path.Combine(dir, "localappdata"))
        Return dir
    End Function

    Private Function FindRepositoryRoot() As String
        Dim dir = New DirectoryInfo(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location))
        While dir IsNot Nothing AndAlso Not Directory.Exists(Path.Combine(dir.FullName, "stubs", "bin"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function

    Friend Function ReadOpenedLog() As String
        Return If(File.Exists(OpenedLogPath), File.ReadAllText(OpenedLogPath), String.Empty)
    End Function

    ''' <summary>
    ''' Runs the body on the tests' one UI thread, an STA thread as the program's own, and rethrows
    ''' its failure. One thread serves every test because Mono's Windows Forms delivers the awaited
    ''' continuations of every form to the thread that made the first control, so every test that
    ''' makes a control makes it here.
    ''' </summary>
    Friend Sub RunOnUiThread(body As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim()
            UiWork.Add(Sub()
                           Try
                               body()
                           Catch ex As Exception
                               failure = ex
                           Finally
                               done.Set()
                           End Try
                       End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then
            Throw New Exception(failure.Message, failure)
        End If
    End Sub

    Private ReadOnly UiWork As Concurrent.BlockingCollection(Of Action) = StartUiThread()

    Private Function StartUiThread() As Concurrent.BlockingCollection(Of Action)
        ' Reading the sandbox first sets PATH and LOCALAPPDATA before any form or process starts.
        If Not Directory.Exists(SandboxDirectory) Then Throw New DirectoryNotFoundException(SandboxDirectory)
        Dim work As New Concurrent.BlockingCollection(Of Action)()
        Dim thread As New Thread(Sub()
                                     For Each queued In work.GetConsumingEnumerable()
                                         queued()
                                     Next
                                 End Sub) With {.IsBackground = True}
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Return work
    End Function

    ''' <summary>Creates and shows the main form, runs the body with it, and closes it.</summary>
    Friend Sub WithMainForm(body As Action(Of MainForm))
        RunOnUiThread(Sub()
                          Using form As New MainForm()
                              form.Show()
                              Pump(Function() form.Visible)
                              body(form)
                              form.Close()
                          End Using
                      End Sub)
    End Sub

    ''' <summary>Processes window messages until the condition holds; fails after the time-out.</summary>
    Friend Sub Pump(condition As Func(Of Boolean), Optional timeoutMs As Integer = 20000)
        Dim watch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If condition() Then Return
            If watch.ElapsedMilliseconds > timeoutMs Then Throw New TimeoutException("The UI did not reach the expected state.")
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Answers the modal dialogs that the program opens next, in order, as a user would: each handler
    ''' gets the dialog form and closes it. Returns the captions of the dialogs answered.
    ''' </summary>
    Friend Function AnswerDialogs(owner As Form, ParamArray handlers As Action(Of Form)()) As List(Of String)
        Dim captions As New List(Of String)
        Dim pending As New Queue(Of Action(Of Form))(handlers)
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        Dim busy = False
        AddHandler timer.Tick, Sub()
                                   If busy OrElse pending.Count = 0 Then Return
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f IsNot owner AndAlso f.Visible AndAlso f.Modal)
                                   If dialog Is Nothing Then Return
                                   busy = True
                                   captions.Add(dialog.Text)
                                   pending.Dequeue()(dialog)
                                   busy = False
                                   If pending.Count = 0 Then timer.Stop()
                               End Sub
        timer.Start()
        Return captions
    End Function

    ''' <summary>A dialog handler that closes the dialog with the given result.</summary>
    Friend Function Answer(result As DialogResult) As Action(Of Form)
        Return Sub(dialog) dialog.DialogResult = result
    End Function

    ''' <summary>
    ''' Writes a Word, a PowerPoint and a PDF file, each with text and one image, into the folder
    ''' and returns their paths in that order.
    ''' </summary>
    Friend Function WriteSampleDocuments(folder As String) As String()
        Dim docx = Path.Combine(folder, "report.docx")
        TestInputs.WriteDocx(docx, TestInputs.WordPara("Word heading", "<w:outlineLvl w:val=""0""/>") &
                             TestInputs.WordPara("Word body text.") & TestInputs.WordPicture("image1"),
                             media:=New Dictionary(Of String, Byte()) From {{"image1.png", TestInputs.MakePng(200, 150, Color.SeaGreen)}})
        Dim pptx = Path.Combine(folder, "slides.pptx")
        TestInputs.WritePptx(pptx, {New KeyValuePair(Of Integer, String)(1, TestInputs.SlideShape("title", "Slide title") &
                                                                            TestInputs.SlideShape("body", "Slide point") &
                                                                            TestInputs.SlidePicture("image2"))},
                             New Dictionary(Of String, Byte()) From {{"image2.jpg", TestInputs.MakeJpeg(160, 120, Color.Goldenrod)}})
        Dim pdf = Path.Combine(folder, "paper.pdf")
        Dim builder As New UglyToad.PdfPig.Writer.PdfDocumentBuilder()
        Dim font = builder.AddStandard14Font(UglyToad.PdfPig.Fonts.Standard14Fonts.Standard14Font.Helvetica)
        Dim page = builder.AddPage(UglyToad.PdfPig.Content.PageSize.A4)
        page.AddText("PDF body line.", 11, New UglyToad.PdfPig.Core.PdfPoint(50, 700), font)
        page.AddJpeg(TestInputs.MakeJpeg(120, 100, Color.SteelBlue), New UglyToad.PdfPig.Core.PdfRectangle(50, 100, 170, 200))
        File.WriteAllBytes(pdf, builder.Build())
        Return {docx, pptx, pdf}
    End Function

    ''' <summary>Queues the files as a drop or the file dialog does, runs 抽出を実行 and waits for the run to end.</summary>
    Friend Sub QueueAndExtract(form As MainForm, paths As String())
        CallPrivate(form, "AddSourcePaths", New Object() {paths})
        Item(form, "bbiExtract").PerformClick()
        Pump(Function() Not GetMember(Of Boolean)(form, "_isBusy"))
    End Sub

    ''' <summary>The main form's bar item of that name.</summary>
    Friend Function Item(form As MainForm, name As String) As DevExpress.XtraBars.BarItem
        Return GetMember(Of DevExpress.XtraBars.BarItem)(form, name)
    End Function

    ''' <summary>The status-bar message that the program shows last.</summary>
    Friend Function Footer(form As MainForm) As String
        Return Item(form, "bsiStatus").Caption
    End Function

    Friend Function GetMember(Of T)(target As Object, name As String) As T
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim prop = target.GetType().GetProperty(name, flags)
        If prop IsNot Nothing Then Return DirectCast(prop.GetValue(target), T)
        Return DirectCast(target.GetType().GetField(name, flags).GetValue(target), T)
    End Function

    Friend Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Dim method = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic)
        Return method.Invoke(target, args)
    End Function

End Module
