' Stand-in for the keyboard-hook library's KeyStroke, the type that a module's YSHotkeyAction takes.
Namespace HookLibrary
    Public Class KeyStroke
    End Class
End Namespace
