' Stand-in for Recaptcha.RecaptchaControl, the captcha web control. The designer only derives its
' property-grid view of a captcha control from it (Aspx_RecaptchaControl) and calls no member of its own.
Namespace Recaptcha

    Public Class RecaptchaControl
        Inherits System.Web.UI.WebControls.WebControl
    End Class

End Namespace
