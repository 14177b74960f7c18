' Stand-in for Genghis.Windows.Forms.CoolMainMenu: the form's menu bar that holds CoolMenuItems; a
' Windows Forms MainMenu.

Namespace Windows.Forms

    Public Class CoolMainMenu
        Inherits MainMenu
    End Class

End Namespace
