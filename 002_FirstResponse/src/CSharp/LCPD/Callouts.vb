Namespace CSharp.LCPD
    ''' <summary>
    ''' The running callout dispatcher, held in ObjectVars.lcpdcallouts.
    ''' </summary>
    Public Class Callouts
        Inherits Global.FirstResponse.Callouts

        Public Sub New()
            Global.FirstResponse.ObjectVars.lcpdcallouts = Me
        End Sub
    End Class
End Namespace
