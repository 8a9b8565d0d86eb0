' Declares the public class Main here with no fields, methods or behaviour of its own.
Namespace LCMD
    Public Class Main

    End Class
End Namespace
