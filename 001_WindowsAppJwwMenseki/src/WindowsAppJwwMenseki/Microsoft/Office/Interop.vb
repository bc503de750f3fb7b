' Declares an empty class with no members, accessible only inside this assembly.
Namespace WindowsAppJwwMenseki.Microsoft.Office
Friend Class Interop

End Class
End Namespace
