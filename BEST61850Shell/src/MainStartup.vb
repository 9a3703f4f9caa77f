' Boots the desktop shell under a single-instance guard. Main hands the command line to a
' SingleInstanceHandler, keyed by a registry path and a fixed identifier, and the handler raises
' StartUp. For a new instance, StartUp configures logging, shows a centered splash while the main
' form is built, then runs the message loop. For a later launch, it forwards the new arguments to
' the form that is already running. The module-level _mainForm is the state that links both
' branches.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Basler.TracerX
Imports Basler.Utilities
Friend Module MainStartup
    ''' <summary>
    ''' Assigned only in the new-instance branch of StartUp and read by later activations, so it is
    ''' Nothing until that branch has run.
    ''' </summary>
    Private _mainForm As MainForm
    Private ReadOnly log As Logger = Logger.GetLogger("BEST61850Shell.MainStartup")
    ''' <summary>
    ''' Shared by both entry points: Main configures and runs it, and StartUp marks it Initialized
    ''' once the form exists.
    ''' </summary>
    Private ReadOnly _handler As New SingleInstanceHandler
    ''' <summary>
    ''' Windows Forms requires a single-threaded apartment on the entry thread.
    ''' </summary>
    <STAThread>
    Public Sub Main(ByVal args() As String)
        ' Wraps the raw array so that the handler and MainForm receive a read-only view of the
        ' arguments.
        Main(New ReadOnlyCollection(Of String)(args))
    End Sub
    Public Sub Main(ByVal args As ReadOnlyCollection(Of String))
        ' The key, the identifier and the event subscription are all set before Run, because Run
        ' is what raises StartUpEvent.
        _handler.RegistryKey = ProgramData.BASEREGISTRYKEY
        _handler.UniqueIdentifier = "3cf3fba0-4878-47b7-8500-e516b1fcb689"
        AddHandler _handler.StartUpEvent, AddressOf StartUp
        _handler.Run(args)
    End Sub
    Public Sub StartUp(ByVal sender As Object, ByVal event_args As StartUpEventArgs)
        Try
            If event_args.NewInstance Then
                ' Visual styles must be enabled before any control is created, so this comes
                ' before the splash screen.
                Application.EnableVisualStyles()
                Thread.CurrentThread.Name = "Main Thread"
                InitLogging()
                ProgramStandardData()
                log.Info("[BEST61850] starting appliation.")
                ' Circular logging is started only after the standard culture data has been
                ' written.
                log.BinaryFile.StartCircularLogging()
                Using log.DebugCall("Startup - (Initialization of new instance)")
                    ' This setting is only allowed before the first window is created.
                    ' ThrowException lets UI-thread exceptions propagate instead of showing the
                    ' default dialog.
                    Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
                    Dim screen_area As Rectangle = Screen.PrimaryScreen.Bounds
                    ' Half the primary screen's width and height give its center: a 1920x1080
                    ' screen yields (960, 540). CInt rounds exact halves to even.
                    Dim x As Integer = CInt((screen_area.Right - screen_area.Left) / 2)
                    Dim y As Integer = CInt((screen_area.Bottom - screen_area.Top) / 2)
                    Dim splash = New SplashScreen()
                    splash.Initialize(GetSplashScreenInfo())
                    splash.StartPosition = FormStartPosition.Manual
                    SetFormPosition(splash, x, y)
                    splash.Show()
                    splash.Refresh()
                    ' The main form is built and handed its arguments while the splash is visible,
                    ' so the splash covers the construction time.
                    _mainForm = New MainForm()
                    _mainForm.ProcessCommandLine(event_args.Args)
                    _mainForm.StartPosition = FormStartPosition.Manual
                    SetFormPosition(_mainForm, x, y)
                    splash.Close()
                    splash.Dispose()
                    MainForm.Version = GetShellVersion()
                    ' Set only after _mainForm exists, because the activation branch below
                    ' dereferences it.
                    _handler.Initialized = True
                End Using
                ' Blocks until the main form closes.
                Application.Run(_mainForm)
                log.Info("[BEST61850] exiting application.")
            Else
                If event_args.Args.Count = 0 Then
                    log.Info("Activating current running instance.  No command line arguments.")
                Else
                    log.Info("Activating current running instance.")
                    log.Info("Command line arguments:")
                    For i As Integer = 0 To event_args.Args.Count - 1
                        log.InfoFormat("  {0} - {1}", i, event_args.Args(i))
                    Next
                    log.Info("End command line arguments")
                End If
                ' Invoke takes the delegate's arguments as an Object array, whose single element
                ' here is the whole argument collection. ProcessCommandLine then runs on the
                ' thread that owns the form, and Invoke returns when it finishes.
                Dim args(0) As Object
                args(0) = event_args.Args
                _mainForm.Invoke(New MainForm.ProcessCommandLineDelegate(AddressOf _mainForm.ProcessCommandLine), args)
            End If
        Catch ex As Exception
            ' A failure in either branch is logged with its exception, shown to the user, and ends
            ' the application.
            log.Error(String.Format("Application Exception Occurred in {0} Shell", ProgramData.PROGRAM_NAME))
            log.Error(ex)
            CustomMessageBoxController.ShowMessage(ex.Message, ex.StackTrace,
                                                   String.Format("Application Exception Occurred in {0} Shell", ProgramData.PROGRAM_NAME),
                                                   MessageBoxButtons.OK, MessageBoxIcon.Error, False, True)
            Application.Exit()
        End Try
    End Sub
    Public Sub SetFormPosition(ByVal myform As Form, ByVal x As Integer, ByVal y As Integer)
        ' Centers the form on (x, y): with x=960, y=540 and a 400x300 form, the location is (760,
        ' 390).
        myform.Location = New Point(x - CInt(myform.Width / 2), y - CInt(myform.Height / 2))
    End Sub
    Private Function GetSplashScreenInfo() As SplashScreen.SplashScreenInfo
        Dim splash_info As New SplashScreen.SplashScreenInfo
        splash_info.Version = VersionUtils.FormatVerForBasler(GetShellVersion(), False)
        splash_info.CompanyName = "Basler Electric"
        splash_info.ProductName = ProgramData.PROGRAM_DISPLAYNAME
        splash_info.CopyrightYears = ProgramData.COPYRIGHT
        Return splash_info
    End Function
    Private Function GetShellVersion() As String
        ' System.Version throws on a malformed ProductVersion string, and StartUp's Catch then
        ' reports the error. This is called both for the splash and for MainForm.Version.
        Return VersionUtils.FormatVerForBasler(New System.Version(Application.ProductVersion), -1, True)
    End Function

    Private Sub InitLogging()
        ' The assignments after Configure take precedence over anything it set for the same
        ' properties, and everything is in place before Open.
        Logger.DefaultBinaryFile.MaxSizeMb = 25
        'Bring in the Logger configuration that was copied to output directory.
        Logger.Xml.Configure("LoggerConfig.xml")
        'Set the circular logging file name to begin with the program name.
        Logger.DefaultBinaryFile.Name = "BEST61850_Log" 'Default is appliation file name.
        ' Circular-logging thresholds of 4 KB and no delay; StartUp also starts circular logging
        ' explicitly.
        Logger.DefaultBinaryFile.CircularStartSizeKb = 4
        Logger.DefaultBinaryFile.CircularStartDelaySeconds = 0
        Logger.DefaultBinaryFile.Open()
    End Sub
    Private Sub ProgramStandardData()

        ' Records the culture settings that affect number and date parsing, grouped inside one
        ' InfoCall scope.
        With Logger.StandardData
            Using .InfoCall

                .Info("Thread.CurrentThread.CurrentCulture = ", Thread.CurrentThread.CurrentCulture)
                .Info("Thread.CurrentThread.CurrentUICulture = ", Thread.CurrentThread.CurrentUICulture)

                Dim separator As String = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
                ' The two common separators are labelled by name; any other separator is logged as
                ' is.
                Select Case separator
                    Case "."
                        .Info("NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = Period (", separator, ")")
                    Case ","
                        .Info("NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = Comma (", separator, ")")
                    Case Else
                        .Info("NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = ", separator)
                End Select

            End Using
        End With

    End Sub

End Module
