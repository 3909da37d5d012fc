' Shows a splash image as the WPF application starts and exposes metadata read from the running
' assembly.
Imports System.Windows

Partial Public Class Application
    Inherits System.Windows.Application

    Public splash As System.Windows.SplashScreen = New System.Windows.SplashScreen("img\splash_screen.jpg")

    Private Sub Application_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
        ' Auto-close dismisses the splash once startup finishes; topmost keeps it above other
        ' windows.
        splash.Show(True, True)
    End Sub

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <System.Diagnostics.DebuggerHidden()>
        Get
            ' Each read builds a fresh AssemblyInfo object.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
