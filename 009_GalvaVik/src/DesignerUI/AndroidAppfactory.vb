' Factory override that produces an AndroidApp as the NativeMobileApp to generate.
Namespace DesignerUI
    Public Class AndroidAppfactory : Inherits NativeAppFactory

        Public Overrides Function CreateApp() As NativeMobileApp
            Return New AndroidApp()
        End Function

    End Class
End Namespace
