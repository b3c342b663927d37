''' <summary>
''' Plays a collection of channels by giving each one a ChannelPlayerClass that shares this object's
''' wClock and Midi, then polling all players from one background thread. Set wClock and Midi, then
''' call Init, which builds the players and creates the thread, before calling Play. The thread
''' stops when Stop sets endThread or when no player is still playing. In the second case EndReached
''' becomes true and Event_EndReached is raised on that background thread.
''' </summary>
Public Class PlayerClass
    Private isPlaying As Boolean
    Private wEndReached As Boolean
    Private endThread As Boolean
    Private Players As New Collection


    Public wClock As ClockClass
    Public Midi As MidiApiClass
    Private wThread As Threading.Thread

    Public Event PlaybackStart()
    Public Event PlayBackStop()
    Public Event Event_EndReached()

    Public ReadOnly Property EndReached() As Boolean
        Get
            Return wEndReached
        End Get
    End Property

    Public Sub Init(ByVal ChannelCollection As Collection)
        If (isPlaying) Then
            Exit Sub
        End If

        Players.Clear()

        For Each Channel As ChannelClass In ChannelCollection
            Dim ChannelPlayer As New ChannelPlayerClass()
            ChannelPlayer.wClock = wClock
            ChannelPlayer.Midi = Midi
            ChannelPlayer.Init(Channel)
            Try
                ' Collection.Add throws ArgumentException on a duplicate key, so a channel whose
                ' key is already taken is added without a key.
                Players.Add(ChannelPlayer, Channel.Key)
            Catch ex As ArgumentException
                Players.Add(ChannelPlayer)
            End Try
        Next

        wThread = New System.Threading.Thread(AddressOf PlayerThread)
    End Sub

    Public Sub Seek(ByVal TimePos As Double)
        For Each ChannelPlayer As ChannelPlayerClass In Players
            ChannelPlayer.Seek(TimePos)
        Next
    End Sub

    Public Sub Play()
        If (isPlaying) Then
            Exit Sub
        End If

        isPlaying = True

        wEndReached = False
        endThread = False
        For Each ChannelPlayer As ChannelPlayerClass In Players
            ChannelPlayer.Play()
        Next

        wThread.Start()

        RaiseEvent PlaybackStart()
    End Sub

    Public Sub [Stop]()
        If (isPlaying = False) Then
            Exit Sub
        End If

        endThread = True
        If (wThread.IsAlive) Then
            wThread.Join(1000)
        End If

        If (wThread.IsAlive) Then
        End If

        For Each ChannelPlayer As ChannelPlayerClass In Players
            ChannelPlayer.Stop()
        Next
        isPlaying = False

        RaiseEvent PlayBackStop()
    End Sub

    Private Sub PlayerThread()

        Do Until endThread
            Dim StillPlaying As Boolean = False
            For Each ChannelPlayer As ChannelPlayerClass In Players
                ' Or rather than OrElse calls PlayFunction on every player each pass, even after
                ' one has already reported it is still playing.
                StillPlaying = (ChannelPlayer.PlayFunction() = True) Or StillPlaying
            Next

            If (StillPlaying = False) Then
                wEndReached = True
                RaiseEvent Event_EndReached()
                Exit Do
            End If

            ' The 2 ms sleep sets the polling interval.
            Threading.Thread.Sleep(2)
        Loop
    End Sub

End Class
