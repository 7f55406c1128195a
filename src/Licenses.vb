' Registers the user interface library license once per process. The flag is set even when
' registration throws, so later calls return immediately.
Imports ActiproSoftware.Products
Imports ActiproSoftware.Licensing
Imports ActiproSoftware.Windows.Shared.Licensing

Module Licenses

    Private _licensesRegistered As Boolean = False

    Sub RegisterLicenses()

        If _licensesRegistered Then Return

        Try
            ActiproLicenseManager.RegisterLicense("Example Licensee Ltd", "YOUR-LICENSE-KEY")

        Catch ex As Exception
            Trace.TraceInformation("ActiPro licenses are already activated.")

        End Try

        _licensesRegistered = True
    End Sub

End Module
