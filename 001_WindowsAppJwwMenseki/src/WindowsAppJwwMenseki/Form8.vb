' Declares Form8 with an empty class body and no behaviour of its own.
Namespace WindowsAppJwwMenseki
Public Class Form8

End Class
End Namespace
