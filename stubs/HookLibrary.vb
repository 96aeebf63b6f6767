' Stand-in for HookLibrary, the keyboard hook library: only the type that the module names.
Namespace HookLibrary
    Public Class KeyStroke
    End Class
End Namespace
