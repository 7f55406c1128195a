' Stand-in for the SolbeLia interfaces: the contract between the engine and the application that hosts it.
Namespace SolbeLia.Interfaces.Usage
    ' Nothing reads a feed here, so it has no member.
    Public Interface IFeed
    End Interface
End Namespace

Namespace SolbeLia.Interfaces.Application
    Public Interface IServiceProvider
        Function GetService(Of T As Class)() As T
    End Interface

    Public Interface IApplicationModeDescriptor
        ReadOnly Property Name As String
    End Interface

    Public Interface IApplication
        Inherits IServiceProvider, IObserver(Of Usage.IFeed)

        Event Closing(obj As Object, e As EventArgs)
        Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean
        Function SetIdleCallback(callback As Action) As IDisposable
        ReadOnly Property HWnd As Integer
    End Interface

    Public Enum ApplicationHostType
        None
    End Enum

    Public Interface IApplicationHost
        Inherits IApplication

        Sub InitializeServices()
        Sub TerminateServices()
        ReadOnly Property HostType As ApplicationHostType
        Sub Close()
    End Interface
End Namespace
