''' <summary>
''' Extends the WPF application class with a property that exposes metadata about the running
''' assembly.
''' </summary>
Friend Class Application
    Inherits System.Windows.Application

    <DebuggerHidden()>
    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            ' Each read builds a new AssemblyInfo object for the assembly containing this code.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
