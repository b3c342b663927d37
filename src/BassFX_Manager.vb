''' <summary>
''' Keeps a record of every effect it sets so that a channel never holds two effects of the same
''' type.
''' </summary>
Public Class BassFX_Manager

    'This class handles all effects for the BASS and BASSMIX libraries.
    '
    'When you call a BASS effect function, it check for other effects with the same type
    'and remove them before apply the new FX
    '
    'Example: if you use a flanger effect it will not stack up with other flangers

    Private Class FXInfo
        Public FXHandle As Integer
        Public Priority As Integer
        Public FXType As Integer
        Public ChannelHandle As Integer
        Public key As Integer
    End Class

    Private Shared KeyCounter As Integer = 0
    Private Shared FXList As New Collection

    Public Shared Function ChannelSetFX(handle As Integer, FXtype As Integer, Priority As Integer) As Integer

        ' Any effect of this type already on the channel is removed first, so effects of one type
        ' never stack on a channel.
        RemoveFX(handle, FXtype)

        Dim ReturnValue = BASS_ChannelSetFX(handle, FXtype, Priority)
        Dim NvFx As BassFX_Manager.FXInfo

        ' A zero handle means BASS did not set the effect; nothing is recorded then, and the zero
        ' still goes back to the caller.
        If Not ReturnValue = Nothing Then
            NvFx = New BassFX_Manager.FXInfo
            NvFx.FXHandle = ReturnValue
            NvFx.ChannelHandle = handle
            NvFx.Priority = Priority
            NvFx.FXType = FXtype
            NvFx.key = KeyCounter
            ' The counter value is the entry's key, so RemoveFX can drop this exact entry later.
            FXList.Add(NvFx, KeyCounter)
            KeyCounter = KeyCounter + 1
        End If

        Return ReturnValue

    End Function


    Public Shared Sub RemoveFX(ChannelHandle As Integer, FXType As Integer)
        Dim FXHandle = GetFXHandle(ChannelHandle, FXType)
        If Not FXHandle = Nothing Then RemoveFX(FXHandle)
    End Sub

    Public Shared Sub RemoveFX(FXhandle As Integer)
        Dim NvFx As BassFX_Manager.FXInfo
        Dim LastKey As Integer = -1

        For Each NvFx In FXList
            If NvFx.FXHandle = FXhandle Then
                LastKey = NvFx.key
                Exit For
            End If
        Next

        If Not LastKey = -1 Then
            ' Exit For leaves NvFx on the matching entry, and that entry is what gets removed
            ' here.
            BASS_ChannelRemoveFX(NvFx.ChannelHandle, NvFx.FXHandle)
            FXList.Remove(CStr(LastKey))
        End If
    End Sub


    Public Shared Function GetFXHandle(ChannelHandle As Integer, FXType As Integer) As Integer
        For Each item As BassFX_Manager.FXInfo In FXList
            If item.ChannelHandle = ChannelHandle AndAlso item.FXType = FXType Then
                Return item.FXHandle
            End If
        Next item

        ' Zero when no effect of that type is recorded for the channel.
        Return Nothing
    End Function

End Class
