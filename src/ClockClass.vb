' Measures playback position in beats from the system Timer: while paused the position is the
' stored lSetTime, while running it is the seconds since sTime times beats per second. Tempo
' changes keep the current beat position and only alter the rate.
Option Strict On
Option Explicit On
Public Class ClockClass
    Private Paused As Boolean = True
    Private lSetTime As Double = 0
    Private sTime As Double
    Private beatsPerSecond As Double = 1
    Private wBPM As Single = 60
    Public Property BPM() As Single
        Get
            BPM = wBPM
        End Get
        Set(ByVal value As Single)

            Dim SCheck As Boolean = False
            If Paused = False Then
                SCheck = True
                Pause()
            End If

            wBPM = value
            beatsPerSecond = wBPM / 60

            SetTime(lSetTime)

            If SCheck = True Then Start()

        End Set
    End Property

    Public Sub Start()
        If Paused = True Then
            ' Back-dates sTime so the clock resumes from lSetTime: at BPM 120 (2 beats per
            ' second), beat 4 and Timer 1000 give sTime 998.
            sTime = DateAndTime.Timer - (lSetTime / beatsPerSecond)
            Paused = False
        End If
    End Sub

    Public Sub Pause()
        lSetTime = CurTime
        Paused = True
    End Sub

    Public Sub SetTime(ByVal NewTime As Double)
        lSetTime = NewTime
        If Paused = False Then
            sTime = DateAndTime.Timer - (lSetTime / beatsPerSecond)
        End If
    End Sub

    Public ReadOnly Property CurTime() As Double
        Get
            If Paused = True Then
                CurTime = lSetTime
            Else
                'Check for new day
                Dim CuTime As Double = DateAndTime.Timer
                If CuTime < sTime Then
                    ' Timer restarts at 0 at midnight; moving sTime below zero keeps the
                    ' difference right: sTime 86000 and Timer 100 give sTime -400 and 500 seconds
                    ' elapsed.
                    sTime = -(86400 - sTime)
                End If

                CurTime = (CuTime - sTime) * beatsPerSecond
            End If
        End Get
    End Property

    Public ReadOnly Property CurTimeSECS() As Double
        Get
            CurTimeSECS = CurTime / beatsPerSecond
        End Get
    End Property

    Public Function Util_SecsToBeats(ByVal Secs As Double) As Double
        Return Secs * beatsPerSecond
    End Function
  
End Class
