' Stand-in for the SolbeLia libraries that serve a host: its main window, its mode and view factories
' and its services. The views and images that the real libraries draw are left out.
Imports System.Windows
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.UserInterface
    Public Interface IUserInterface
        Property TopMost As Boolean
        Event Terminated(sender As Object, e As EventArgs)
    End Interface

    ' The standalone main window; the engine shows the active mode's name in it.
    Public Class UserInterfaceWindow
        Inherits Window
        Implements IUserInterface

        Public Event Terminated(sender As Object, e As EventArgs) Implements IUserInterface.Terminated

        Private Property IUserInterface_TopMost As Boolean Implements IUserInterface.TopMost
            Get
                Return Topmost
            End Get
            Set(value As Boolean)
                Topmost = value
            End Set
        End Property

        Protected Overrides Sub OnClosed(e As EventArgs)
            MyBase.OnClosed(e)
            RaiseEvent Terminated(Me, e)
        End Sub
    End Class

    Public Class UserInterfaceFactory
        Implements IDisposable

        Public Function CreateUserInterface() As IUserInterface
            Dim window As New UserInterfaceWindow()
            window.Show()
            Return window
        End Function

        ' The factory holds nothing, so there is nothing to release.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace SolbeLia.Library.Application
    Public Class ModeDescriptor
        Implements IApplicationModeDescriptor

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String Implements IApplicationModeDescriptor.Name
    End Class

    Public Class ModeFactory
        Private ReadOnly _descriptors As New Dictionary(Of String, IApplicationModeDescriptor)

        ' The stand-in knows only the modes of the standalone host, whatever hostName it is given.
        Public Sub Initialize(hostName As String)
            For Each name As String In {"Activation", "Home", "Link", "Run"}
                _descriptors(name) = New ModeDescriptor(name)
            Next
        End Sub

        Public Function GetDescriptor(name As String) As IApplicationModeDescriptor
            Return _descriptors(name)
        End Function
    End Class

    ' The real factory finds the modes in the assembly that calls it; the stand-in's are fixed.
    Public Class CallingAssemblyModeFactory
        Inherits ModeFactory

        Public Sub New(application As Global.SolbeLia.AutomateWorks.Application)
        End Sub
    End Class

    Public Class Services
        Implements IDisposable

        Private _application As Global.SolbeLia.AutomateWorks.Application

        Public Sub New(application As Global.SolbeLia.AutomateWorks.Application)
            _application = application
        End Sub

        Public Function GetService(Of T As Class)() As T
            Return TryCast(_application, T)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _application = Nothing
        End Sub
    End Class
End Namespace

Namespace SolbeLia.Wpf
    ' The stand-in engine draws no views, so the host only registers this factory as a service.
    Public Class ViewFactory
        Public Sub New(assembly As Reflection.Assembly, hostName As String)
        End Sub
    End Class

    ' The stand-in engine draws no images, so the host only registers this resource as a service.
    Public Class ImageResource
        Public Sub New(application As IApplication, extension As String)
        End Sub
    End Class
End Namespace
