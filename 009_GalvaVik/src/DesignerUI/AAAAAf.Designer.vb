Namespace DesignerUI
Partial Class AAAAAf
    Inherits Form

    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button

    Friend WithEvents roleInfoTipDomain As AAAAAAW

    Friend WithEvents roleInfoTipMaxCachedResults As AAAAAAW
    Friend WithEvents tbxMaxCachedResults As TextBox
    Friend WithEvents lblMaxCachedResults As Label


    Friend WithEvents roleInfoTipCookiePath As AAAAAAW
    Friend WithEvents roleInfoTipRequireSSL As AAAAAAW
    Friend WithEvents roleInfoTipCookieSlidingExpiration As AAAAAAW
    Friend WithEvents cbxCookieRequireSSL As ComboBox
    Friend WithEvents roleInfoTipCookieProtection As AAAAAAW
    Friend WithEvents lblCookieRequireSSL As Label
    Friend WithEvents roleInfoTipCreatePersistentCookie As AAAAAAW
    Friend WithEvents cbxCookieSlidingExpiration As ComboBox
    Friend WithEvents lblCookieTimeout As Label
    Friend WithEvents lblCookieSlidingExpiration As Label
    Friend WithEvents cbxCreatePersistentCookie As ComboBox
    Friend WithEvents tbxCookieTimeout As TextBox
    Friend WithEvents lblCreatePersistentCookie As Label
    Friend WithEvents roleInfoTipCookieTimeout As AAAAAAW
    Friend WithEvents lblCacheRolesInCookie As Label
    Friend WithEvents cbxCacheRolesInCookie As ComboBox
    Friend WithEvents roleInfoTipCacheRolesInCookie As AAAAAAW
    Friend WithEvents tbxDomain As TextBox
    Friend WithEvents lblCookieName As Label
    Friend WithEvents lblDomain As Label
    Friend WithEvents tbxCookieName As TextBox
    Friend WithEvents roleInfoTipCookieName As AAAAAAW
    Friend WithEvents lblCookiePath As Label
    Friend WithEvents tbxCookiePath As TextBox
    Friend WithEvents cbxCookieProtection As ComboBox
    Friend WithEvents lblCookieProtection As Label

    Friend components As System.ComponentModel.IContainer
End Class

End Namespace
