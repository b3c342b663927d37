''' <summary>
''' Lets any caller fire EventRaised on demand through [RaiseEvent], so every handler subscribed to
''' the same instance runs on each call.
''' </summary>
Public Class Util_EventRaiserClass
    Public Event EventRaised()

    Public Sub [RaiseEvent]()
        RaiseEvent EventRaised()
    End Sub
End Class
