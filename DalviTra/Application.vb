''' <summary>
''' Subclasses the WPF application and exposes assembly metadata of the executing assembly through a
''' new AssemblyInfo object on each read.
''' </summary>
Friend Class Application
    Inherits System.Windows.Application

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
