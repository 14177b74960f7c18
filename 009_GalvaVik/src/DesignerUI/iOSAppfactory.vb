' Factory override that produces an iOSApp as the NativeMobileApp.
Namespace DesignerUI
    Public Class iOSAppfactory : Inherits NativeAppFactory

        Public Overrides Function CreateApp() As NativeMobileApp
            Return New iOSApp()
        End Function

    End Class
End Namespace
