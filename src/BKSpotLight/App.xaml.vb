' Exposes the running assembly's metadata through a Friend property on the WPF application class,
' built anew on each read.
Imports Library

Namespace BKSpotLight
Class Application
    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
End Namespace
