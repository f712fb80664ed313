' Stand-in for the menu item type of the third-party "Magic" WinForms library, which no package
' registry serves. clsControlLanguageHelper only tests whether a control is one; nothing here
' creates one.
Namespace Global.Crownwood.Magic.Menus
    Public Class MenuCommand
    End Class
End Namespace
