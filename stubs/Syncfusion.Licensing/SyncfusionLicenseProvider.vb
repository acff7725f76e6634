' Stand-in for Syncfusion.Licensing: the program registers a key at start-up but uses no
' Syncfusion control, so there is nothing to validate or unlock.
Public Class SyncfusionLicenseProvider
    Public Shared Sub RegisterLicense(licenseKey As String)
    End Sub
End Class
