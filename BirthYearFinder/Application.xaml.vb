' Forces WebView2 to use the en-US language, registers the Syncfusion license when the application
' starts, and exposes assembly information for the running assembly.
Imports System.Security
Class Application
    Public Sub New()
        ' Set in the constructor so the argument is in place before any WebView2 control starts.
        Environment.SetEnvironmentVariable("WEBVIEW2_ADDITIONAL_BROWSER_ARGUMENTS", "--lang=en-US")
    End Sub

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Dim _licenseKey As String = "YOUR_SYNCFUSION_LICENSE_KEY"
        Syncfusion.Licensing.SyncfusionLicenseProvider.RegisterLicense(_licenseKey)
    End Sub

    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <Global.System.Diagnostics.DebuggerHidden()>
        Get
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
