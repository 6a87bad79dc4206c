' Starts the Windows Forms application. Main first hooks an assembly resolver that loads
' dependencies from a libs folder under the base directory. It then sets the thread culture to
' ja-JP, enables visual styles and calls RunMainForm, which sets up the DevExpress look-and-feel
' and runs MainForm until it closes. All DevExpress references sit in a separate, non-inlined
' method, so they load only after the resolver is in place.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors
Public NotInheritable Class Program
    Private Sub New()
    End Sub

    <STAThread>
    Public Shared Sub Main()
        RegisterLibsAssemblyResolver()

        ' Setting both cultures makes formatting and resource lookup use ja-JP, so the UI culture
        ' decides which satellite .resources assemblies get requested.
        Dim culture = New CultureInfo("ja-JP")
        Thread.CurrentThread.CurrentCulture = culture
        Thread.CurrentThread.CurrentUICulture = culture

        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        RunMainForm()
    End Sub

    Private Shared Sub RegisterLibsAssemblyResolver()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender As Object, args As ResolveEventArgs) As Assembly
                ' LoadFrom and GetName below can raise AssemblyResolve again on this thread, so
                ' returning Nothing on re-entry stops endless recursion.
                If _isResolvingAssembly Then
                    Return Nothing
                End If

                _isResolvingAssembly = True
                Try
                    Dim requestedName = New AssemblyName(args.Name)
                    ' Satellite requests for the application's own assembly are declined, so
                    ' resource lookup falls back to its neutral resources without probing libs.
                    If String.Equals(requestedName.Name, "DocAssetExtractor.resources", StringComparison.OrdinalIgnoreCase) Then
                        Return Nothing
                    End If

                    ' A loaded assembly with the same simple name is reused whatever its version,
                    ' but only for culture-neutral requests, so a request for version 2.0 can get
                    ' a loaded 1.0.
                    For Each loadedAssembly In AppDomain.CurrentDomain.GetAssemblies()
                        If String.Equals(loadedAssembly.GetName().Name, requestedName.Name, StringComparison.OrdinalIgnoreCase) Then
                            If requestedName.CultureInfo Is Nothing OrElse String.IsNullOrEmpty(requestedName.CultureInfo.Name) Then
                                Return loadedAssembly
                            End If
                        End If
                    Next

                    Dim libsFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "libs")
                    If requestedName.Name.EndsWith(".resources", StringComparison.OrdinalIgnoreCase) Then
                        ' Satellites are probed in libs\<culture>, with ja used when the request
                        ' has no culture. For example, de asks for libs\de\X.resources.dll and
                        ' then libs\ja\X.resources.dll.
                        Dim culture = If(requestedName.CultureInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(requestedName.CultureInfo.Name),
                            requestedName.CultureInfo.Name,
                            "ja")
                        Dim localePath = Path.Combine(libsFolder, culture, requestedName.Name + ".dll")
                        If File.Exists(localePath) Then
                            Return Assembly.LoadFrom(localePath)
                        End If

                        Dim fallbackLocalePath = Path.Combine(libsFolder, "ja", requestedName.Name + ".dll")
                        If File.Exists(fallbackLocalePath) Then
                            Return Assembly.LoadFrom(fallbackLocalePath)
                        End If

                        Return Nothing
                    End If

                    Dim assemblyPath = Path.Combine(libsFolder, requestedName.Name + ".dll")
                    If File.Exists(assemblyPath) Then
                        Return Assembly.LoadFrom(assemblyPath)
                    End If
                Catch
                Finally
                    ' Cleared in Finally so the guard is reset after every return path and after
                    ' any swallowed exception.
                    _isResolvingAssembly = False
                End Try

                Return Nothing
            End Function
    End Sub

    ''' <summary>
    ''' NoInlining keeps this body out of Main, so DevExpress assemblies are requested only when
    ''' this method is JIT-compiled, after the resolver is registered.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Sub RunMainForm()
        WindowsFormsSettings.SetDPIAware()
        WindowsFormsSettings.DefaultFont = New Font("Yu Gothic UI", 9.25F, FontStyle.Regular, GraphicsUnit.Point)

        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.Skins.SkinManager.EnableMdiFormSkins()
        WindowsFormsSettings.CompactUIMode = DevExpress.Utils.DefaultBoolean.Default
        UserLookAndFeel.Default.SetSkinStyle("DevExpress Style")
        ' Using disposes the form once Application.Run returns, which happens when the main window
        ' closes.
        Using form = New MainForm()
            Application.Run(form)
        End Using
    End Sub

    ''' <summary>
    ''' ThreadStatic gives each thread its own guard, so a resolution on one thread never makes
    ''' another thread's request return Nothing.
    ''' </summary>
    <ThreadStatic> Private Shared _isResolvingAssembly As Boolean
End Class
