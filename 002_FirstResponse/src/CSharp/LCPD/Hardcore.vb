' Declares the public class Hardcore here with no fields, methods or behaviour of its own.
Namespace CSharp.LCPD
    Public Class Hardcore

    End Class
End Namespace
