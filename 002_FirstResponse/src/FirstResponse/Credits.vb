' Declares an empty public class in the FirstResponse namespace, with no fields, methods or
' behaviour.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms

Namespace FirstResponse
    Public Class Credits

    End Class
End Namespace
