''' <summary>
''' Hands text messages between threads through a stack guarded by one lock, so GetMessage sees the
''' newest message first and may drop older Normal ones.
''' </summary>
Public Class Util_ThreadMessageClass
    Private Class MessageClass
        Public wMessageType As MessageTypeEnum
        Public wMessage As String
    End Class

    Public Enum MessageTypeEnum
        Normal = 0
        MustRead = 1
    End Enum

    Private ThreadLock As New Object
    Private wStack As New Stack

    Public ReadOnly Property NewMessageReady As Boolean
        Get
            If wStack.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub SetMessage(ByVal Message As String, ByVal MessageType As MessageTypeEnum)
        SyncLock ThreadLock
            Dim NewItem As New MessageClass
            NewItem.wMessage = Message
            NewItem.wMessageType = MessageType
            wStack.Push(NewItem)
        End SyncLock
    End Sub

    Public Function GetMessage() As String
        Dim PopItem As MessageClass

        SyncLock ThreadLock
            ' Pops newest first and returns the first MustRead found, discarding any newer Normal
            ' messages; a Normal one is returned only if it was the last. Pushing Normal a,
            ' MustRead b, Normal c: one call drops c and returns b, the next returns a.
            Do While wStack.Count > 0
                PopItem = wStack.Pop()
                If PopItem.wMessageType = MessageTypeEnum.MustRead Then
                    Return PopItem.wMessage
                Else
                    If wStack.Count = 0 Then
                        Return PopItem.wMessage
                    Else
                        Continue Do
                    End If
                End If
            Loop
            ' Reached only when the stack was empty on entry.
            Return ""
        End SyncLock
    End Function
End Class
