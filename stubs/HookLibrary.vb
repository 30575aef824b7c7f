' Stand-in for HookLibrary, the maker's keyboard hook library: only the KeyStroke type that the
' module's hotkey handler takes is used, and the module takes no hotkeys.
Namespace HookLibrary
    Public Class KeyStroke
    End Class
End Namespace
