' Hosts the desktop application. On startup it applies a custom theme, starts usage reporting,
' creates the core application object, sets up host and core services, picks an initial mode and
' then applies command-line mode switches. GetService gives other code this host, its factories
' and its image resource, and falls back to a shared Services object. On exit it raises Closing,
' terminates the core object, tears down both sets of services and stops usage reporting. Shutdown
' starts either through IApplicationHost.Close or when the main user interface raises Terminated.
Imports SolbeLia.AutomateWorks.Windows
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Threading
Imports System.Reflection
Imports SolbeLia.Interfaces.Usage
Imports SolbeLia.Library.UserInterface
Imports SolbeLia.Wpf
Imports SolbeLia.Library.Application
Imports System.Windows

''' <summary>
''' Builds and activates a custom color theme. Licenses are registered before any theme manager call
''' is made.
''' </summary>
Public Class ApplicationTheme
    Friend Shared Sub DefineApplicationTheme()

        Licenses.RegisterLicenses()

        ' BeginUpdate is paired with EndUpdate in the Finally block, so the manager leaves update
        ' mode even if registration or selection throws.
        ActiproSoftware.Windows.Themes.ThemeManager.BeginUpdate()
        Try
            ' Create the custom theme definition
            Dim themeDefinition As ActiproSoftware.Windows.Themes.Generation.OfficeColorfulThemeDefinition

            ' Set common properties for all variations of the theme
            Dim name As String = "Custom"

            ' Create the variations
            themeDefinition = New ActiproSoftware.Windows.Themes.Generation.OfficeColorfulThemeDefinition(name)
            ' The orange base color is replaced by this opaque ARGB value, and orange is then
            ' chosen as the primary accent family, so the accent follows the custom color.
            themeDefinition.BaseColorOrange = System.Windows.Media.Color.FromArgb(&HFF, &HEC, &H71, &H77)
            themeDefinition.PrimaryAccentColorFamilyName = ActiproSoftware.Windows.Themes.Generation.ColorFamilyName.Orange
            themeDefinition.WindowColorFamilyName = ActiproSoftware.Windows.Themes.Generation.ColorFamilyName.Gray
            ActiproSoftware.Windows.Themes.ThemeManager.RegisterThemeDefinition(themeDefinition)

            ActiproSoftware.Windows.Themes.ThemeManager.AreNativeThemesEnabled = True

            ' The theme is selected by the same name it was registered under, so the two names
            ' must match.
            ActiproSoftware.Windows.Themes.ThemeManager.CurrentTheme = name

        Finally
            ActiproSoftware.Windows.Themes.ThemeManager.EndUpdate()
        End Try
    End Sub
End Class

Public Class Application
    Implements IApplicationHost

    Private _automateWorks As Global.SolbeLia.AutomateWorks.Application
    ''' <summary>
    ''' Declared WithEvents so _mainUserInterface_Terminated is wired up. It is assigned only at the
    ''' end of a successful startup.
    ''' </summary>
    Private WithEvents _mainUserInterface As IUserInterface
    Private _userInterfaceFactory As UserInterfaceFactory
    Private _viewFactory As ViewFactory
    Private _modeFactory As ModeFactory
    Private _services As Services
    Private _imageResource As ImageResource

    Public ReadOnly Property AutomateWorks As Global.SolbeLia.AutomateWorks.Application
        Get
            Return _automateWorks
        End Get
    End Property

    Public ReadOnly Property MainUserInterface As IUserInterface

        Get
            Return _mainUserInterface
        End Get
    End Property

    ''' <summary>
    ''' The order matters: theme, usage proxy, core object, host services, core services, then
    ''' application initialization. Any exception shows the full error and exits with code -1.
    ''' </summary>
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

        Try

            ApplicationTheme.DefineApplicationTheme()

            ' The name reported is the last dot-separated segment of the assembly name, so
            ' "A.B.Standalone" gives "Standalone".
            AutomateWorksApplication.InitializeUsageProxy(Me.GetType().Assembly.GetName().Name.Split("."c).Last(), My.Application.Info.Version, Nothing, Nothing)
            _automateWorks = New AutomateWorksApplication(Me)
            InitializeServices()
            _automateWorks.InitializeServices()

            _automateWorks.InitializeApplication()

            ' Home mode is activated unless initialization left the application in a mode named
            ' "Activation", which is kept.
            If _automateWorks.ActiveMode Is Nothing OrElse Not AutomateWorks.ActiveMode.Name.Equals("Activation") Then
                _automateWorks.ActivateHomeMode()
            End If

            ' Read arguments
            Dim args As Queue(Of String) = New Queue(Of String)(e.Args)
            ' Each pass dequeues one token, and a second token is taken only after "-Mode". For
            ' {"x","-Mode","Link"}, "x" is skipped and link mode is activated. A trailing "-Mode"
            ' is dropped, and unknown mode values are consumed and ignored.
            While args.Count <> 0
                If args.Dequeue() = "-Mode" AndAlso args.Count > 0 Then

                    Select Case args.Dequeue()
                        Case "Link"
                            _automateWorks.ActivateLinkMode()
                        Case "RunConfigurator"
                            ' Run mode waits until the license state is known. If licensed,
                            ' activation is queued as a task rather than run inline; otherwise an
                            ' informational message is shown and startup continues.
                            _automateWorks.WaitForLicense( _
                                Sub(hasLicense As Boolean)
                                    If hasLicense Then
                                        _automateWorks.EnqueueTask(Sub(t) _automateWorks.ActivateRunMode(False, False), "Start run mode", Nothing, Nothing, False, False)
                                    Else
                                        MessageBox.Show("Failed to run configuration: license is not activated.", "License required", MessageBoxButton.OK, MessageBoxImage.Information)
                                    End If
                                End Sub)
                    End Select
                End If
            End While

            ' This assignment hooks Terminated, so closing the main user interface shuts the
            ' application down.
            _mainUserInterface = _automateWorks.MainUserInterface
            _mainUserInterface.TopMost = True
        Catch ex As Exception
            Dim msg As New Text.StringBuilder
            msg.AppendLine("Unhandled exception occured while trying to start AutomateWorks:")
            msg.AppendLine(ex.ToString())
            msg.AppendLine("Stack trace:")
            msg.AppendLine(ex.StackTrace)
            msg.AppendLine("The application will now exit.")
            ' MsgBox blocks until it is dismissed, and Shutdown(-1) then sets the process exit
            ' code.
            MsgBox(msg.ToString(), MsgBoxStyle.Critical, "Error")
            Shutdown(-1)
        End Try
    End Sub

    ''' <summary>
    ''' The null-conditional calls let teardown run even after a startup failure in which the core
    ''' object was never created.
    ''' </summary>
    Private Sub Application_Exit(sender As Object, e As ExitEventArgs) Handles Me.Exit
        OnClosing(EventArgs.Empty)
        _automateWorks?.TerminateApplication()

        _automateWorks?.TerminateServices()
        TerminateServices()

        AutomateWorksApplication.TerminateUsageProxy()
    End Sub

    ''' <summary>
    ''' Runs during startup before the core object's own InitializeServices. The mode factory takes
    ''' _automateWorks, so the core object must already exist.
    ''' </summary>
    Private Sub InitializeServices() Implements IApplicationHost.InitializeServices
        _userInterfaceFactory = New UserInterfaceFactory()
        _viewFactory = New ViewFactory(Me.GetType().Assembly, "StandaloneApplication")
        _modeFactory = New CallingAssemblyModeFactory(_automateWorks)
        _modeFactory.Initialize("StandaloneApplication")
        _imageResource = New ImageResource(Me, ".png")
        _services = New Services(_automateWorks)
    End Sub

    ''' <summary>
    ''' Only the user interface factory and Services are disposed. The view and mode factories are
    ''' just released, and the image resource is left in place.
    ''' </summary>
    Private Sub TerminateServices() Implements IApplicationHost.TerminateServices
        _userInterfaceFactory?.Dispose()
        _userInterfaceFactory = Nothing

        _viewFactory = Nothing
        _modeFactory = Nothing

        _services?.Dispose()
        _services = Nothing
    End Sub

    ReadOnly Property HostType As ApplicationHostType Implements IApplicationHost.HostType
        Get
            Return ApplicationHostType.None
        End Get
    End Property

    Private Sub IApplicationHost_Close() Implements IApplicationHost.Close
        Me.Shutdown()
    End Sub

    Private Sub _mainUserInterface_Terminated(sender As Object, e As EventArgs) Handles _mainUserInterface.Terminated
        Me.Shutdown()
    End Sub

    Public Event Closing(obj As Object, e As EventArgs) Implements IApplication.Closing

    Protected Sub OnClosing(e As EventArgs)
        RaiseEvent Closing(Me, e)
    End Sub

    ''' <summary>
    ''' Checks candidates in order and returns the first one whose type is T, derives from T or
    ''' implements T. For example, asking for IApplicationHost returns this host. If no candidate
    ''' matches, the request goes to Services.
    ''' </summary>
    Function GetService(Of T As Class)() As T Implements IServiceProvider.GetService
        Dim candidates As Object() = {Me, _modeFactory, _viewFactory, _userInterfaceFactory, _imageResource}
        For Each candidate As Object In candidates
            If GetType(T).IsAssignableFrom(candidate.GetType()) Then
                Return candidate
            End If
        Next
        Return _services.GetService(Of T)()
    End Function

    ''' <summary>
    ''' The feed observer members accept and discard every notification.
    ''' </summary>
    Public Sub OnCompleted() Implements IObserver(Of IFeed).OnCompleted
        'Do nothing
    End Sub

    Public Sub OnError([error] As System.Exception) Implements IObserver(Of IFeed).OnError
        'Do nothing
    End Sub

    Public Sub OnNext(value As IFeed) Implements IObserver(Of IFeed).OnNext
        'Do nothing
    End Sub

    ''' <summary>
    ''' Every mode descriptor is allowed.
    ''' </summary>
    Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplication.CanActivateMode
        Return True
    End Function

    ''' <summary>
    ''' Idle callbacks are not supported here, so every caller gets NotSupportedException.
    ''' </summary>
    Function SetIdleCallback(callback As System.Action) As IDisposable Implements IApplication.SetIdleCallback
        Throw New NotSupportedException()
    End Function

    ''' <summary>
    ''' Returns 0 when the core object, its main user interface or the window that contains it is
    ''' missing. Otherwise it returns the native window handle as an Integer.
    ''' </summary>
    Public ReadOnly Property HWnd() As Integer Implements IApplication.HWnd
        Get
            If _automateWorks Is Nothing Then
                Return 0
            End If
            If _automateWorks.MainUserInterface Is Nothing Then
                Return 0
            End If
            Dim w = Window.GetWindow(_automateWorks.MainUserInterface)
            If w Is Nothing Then
                Return 0
            End If
            Dim wh As New System.Windows.Interop.WindowInteropHelper(w)
            Return wh.Handle.ToInt32()
        End Get
    End Property
End Class
