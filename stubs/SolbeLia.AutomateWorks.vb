' Stand-in for the SolbeLia AutomateWorks engine: it keeps the active mode and the main window. No
' licence or usage server answers here, so the licence check always refuses and usage is only traced.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.UserInterface

Namespace SolbeLia.AutomateWorks
    Public Class Application
        Private Shared _usageName As String
        Private Shared _version As Version

        Private ReadOnly _host As IApplicationHost
        Private _modeFactory As ModeFactory
        Private _userInterfaceFactory As UserInterfaceFactory
        Private _activeMode As IApplicationModeDescriptor
        Private _mainUserInterface As IUserInterface

        Public Sub New(host As IApplicationHost)
            _host = host
        End Sub

        Public ReadOnly Property ActiveMode As IApplicationModeDescriptor
            Get
                Return _activeMode
            End Get
        End Property

        Public ReadOnly Property MainUserInterface As IUserInterface
            Get
                Return _mainUserInterface
            End Get
        End Property

        ' The host passes Nothing for the last two; the stand-in gives them no behaviour.
        Public Shared Sub InitializeUsageProxy(usageName As String, version As Version, arg1 As Object, arg2 As Object)
            _usageName = usageName
            _version = version
            Trace.TraceInformation("Usage of {0} {1} started.", _usageName, _version)
        End Sub

        Public Shared Sub TerminateUsageProxy()
            Trace.TraceInformation("Usage of {0} {1} ended.", _usageName, _version)
        End Sub

        Public Sub InitializeServices()
            _modeFactory = _host.GetService(Of ModeFactory)()
            _userInterfaceFactory = _host.GetService(Of UserInterfaceFactory)()
        End Sub

        Public Sub TerminateServices()
            _modeFactory = Nothing
            _userInterfaceFactory = Nothing
        End Sub

        Public Sub InitializeApplication()
            _mainUserInterface = _userInterfaceFactory.CreateUserInterface()
            If Not CheckLicense() Then
                ActivateMode("Activation")
            End If
        End Sub

        Public Sub TerminateApplication()
            _activeMode = Nothing
        End Sub

        ' No licence server answers here, so the check always refuses.
        Private Function CheckLicense() As Boolean
            Return False
        End Function

        Public Sub WaitForLicense(callback As Action(Of Boolean))
            callback(CheckLicense())
        End Sub

        Public Sub ActivateHomeMode()
            ActivateMode("Home")
        End Sub

        Public Sub ActivateLinkMode()
            ActivateMode("Link")
        End Sub

        ' The host passes False for both; the stand-in gives them no behaviour.
        Public Sub ActivateRunMode(flag1 As Boolean, flag2 As Boolean)
            ActivateMode("Run")
        End Sub

        Private Sub ActivateMode(name As String)
            Dim descriptor As IApplicationModeDescriptor = _modeFactory.GetDescriptor(name)
            If _host.CanActivateMode(descriptor) Then
                _activeMode = descriptor
                CType(_mainUserInterface, Window).Content = descriptor.Name
            End If
        End Sub

        ' The host passes Nothing and False for the last four; the stand-in gives them no behaviour.
        Public Sub EnqueueTask(task As Action(Of CancellationToken), name As String, arg1 As Object, arg2 As Object, flag1 As Boolean, flag2 As Boolean)
            Dispatcher.CurrentDispatcher.InvokeAsync(
                Sub()
                    Trace.TraceInformation("Running task: {0}", name)
                    task(CancellationToken.None)
                End Sub)
        End Sub
    End Class
End Namespace

Namespace SolbeLia.AutomateWorks.Windows
    ' The engine as a Windows host runs it.
    Public Class AutomateWorksApplication
        Inherits Application

        Public Sub New(host As IApplicationHost)
            MyBase.New(host)
        End Sub
    End Class
End Namespace
