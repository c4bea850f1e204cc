' Gives the running program its own assembly metadata through Info, which builds a new
' AssemblyInfo from the executing assembly on every read.
Imports System.Reflection
Imports System.Windows
Friend Class Application
    Inherits System.Windows.Application

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo([Assembly].GetExecutingAssembly)
        End Get

    End Property

End Class
