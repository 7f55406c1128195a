' Stand-in for Actipro's WPF themes and licensing, which no package registry serves here.
' It keeps theme definitions by name and draws nothing; the licence check refuses every key.
Imports System.Windows.Media

Namespace ActiproSoftware.Products
    Public NotInheritable Class ActiproLicenseManager
        Public Shared Sub RegisterLicense(licensee As String, licenseKey As String)
            ' Every call throws, whatever the key, so a caller that registers a licence must catch
            ' InvalidOperationException; Actipro's own method stores the licence instead of
            ' throwing.
            Throw New InvalidOperationException("The licence for " & licensee & " is refused.")
        End Sub
    End Class
End Namespace

Namespace ActiproSoftware.Windows.Themes
    Public NotInheritable Class ThemeManager
        Private Shared ReadOnly _definitions As New Dictionary(Of String, Generation.ThemeDefinition)
        Private Shared _currentTheme As String

        ' Nothing is drawn, so there is no update to batch.
        Public Shared Sub BeginUpdate()
        End Sub

        Public Shared Sub EndUpdate()
        End Sub

        Public Shared Sub RegisterThemeDefinition(definition As Generation.ThemeDefinition)
            _definitions(definition.Name) = definition
        End Sub

        Public Shared Property AreNativeThemesEnabled As Boolean

        Public Shared Property CurrentTheme As String
            Get
                Return _currentTheme
            End Get
            Set(value As String)
                If Not _definitions.ContainsKey(value) Then
                    Throw New ArgumentException("No theme definition is registered as " & value & ".", NameOf(value))
                End If
                _currentTheme = value
            End Set
        End Property
    End Class
End Namespace

Namespace ActiproSoftware.Windows.Themes.Generation
    Public Enum ColorFamilyName
        Gray
        Orange
    End Enum

    Public Class ThemeDefinition
        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
    End Class

    Public Class OfficeColorfulThemeDefinition
        Inherits ThemeDefinition

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Public Property BaseColorOrange As Color
        Public Property PrimaryAccentColorFamilyName As ColorFamilyName
        Public Property WindowColorFamilyName As ColorFamilyName
    End Class
End Namespace
