' Declares the public class Roadblock here with no fields, methods or behaviour of its own.
Namespace FirstResponse.LCPD
    Public Class Roadblock

    End Class
End Namespace
