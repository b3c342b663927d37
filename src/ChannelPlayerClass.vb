' Plays one ChannelClass through MidiApiClass against a ClockClass: Init sends the channel's
' settings, Seek places the event cursor, Play clears note state, and PlayFunction is then called
' repeatedly to start due events and stop finished notes. Chords are expanded into single notes
' queued by absolute start time, and each MIDI pitch keeps one pending off-time. Midi and wClock
' must be assigned before Init and PlayFunction.
Option Explicit On
Option Strict On

Public Class ChannelPlayerClass
    Public Midi As MidiApiClass
    Public wClock As ClockClass
 
    Private wChannel As ChannelClass
    Private IDCounter As Integer
    ''' <summary>
    ''' Indexed by MIDI note number; holds the beat at which that pitch gets a NoteOff, or -1 when
    ''' it is silent. A retriggered pitch overwrites the earlier time.
    ''' </summary>
    Private MuteNoteTime(0 To 127) As Double
    Private ChordsNotesCollection As New Collection

    Public Sub Init(ByVal wChannelObj As ChannelClass)
        wChannel = wChannelObj
        'Default Init Settings
        Midi.SetChannelPan(wChannel.MidiChannelN, wChannel.Pan)
        Midi.SetChannelVolume(wChannel.MidiChannelN, wChannel.Volume)
        Midi.SetChannelPatch(wChannel.MidiChannelN, wChannel.PatchN)

    End Sub

    Public Sub Seek(ByVal TimePos As Double)
        wChannel.Events.Seek(TimePos)
    End Sub

    Public Sub Play()
        IDCounter = 0
        For i = 0 To MuteNoteTime.GetUpperBound(0)
            MuteNoteTime(i) = -1
        Next
        ChordsNotesCollection.Clear()
    End Sub
    Public Sub [Stop]()
        ' A time 10 beats past the end of the last event makes each recorded end time up to then
        ' due, so those notes get a NoteOff.
        MuteActiveNotes(wChannel.Events.GetChannelLength() + 10)
    End Sub
    Public Function PlayFunction() As Boolean

        PlayFunction = False

        ' A muted channel returns False without consuming events, so its cursor stays put.
        If wChannel.Muted = True Then Exit Function

        Dim CurTime As Double = wClock.CurTime

        Dim STime As Double = wChannel.Events.GetNextEvent_Stime
        Dim MutedNotes As Boolean = False

        'Mute any active notes
        MutedNotes = MuteActiveNotes(CurTime)

        'Play any active musical chord notes
        Dim ActiveChordNotes As Boolean = PlayChordNotes(CurTime)

        'Play Events
        If STime <> -1 Then
            Do While STime <= CurTime And STime <> -1

                Dim EventE As Object = wChannel.Events.GetNextEvent()
                Dim E As New ChEvent_Wrapper_Class(EventE)

                ' Events whose end has already passed are consumed silently: at CurTime 10, an
                ' event at 8 with length 1 is skipped, while one at 9.5 with length 1 plays and is
                ' muted at 10.5.
                If E.Length + E.Stime > CurTime Then
                    Select Case Util_EventsClass.GetEventType(EventE)
                        Case Util_EventsClass.EventTypeEnum.Note
                            Dim ENote As ChEvent_Note_Class = DirectCast(EventE, ChEvent_Note_Class)
                            'Play Note
                            Midi.NoteOn(wChannel.MidiChannelN, ENote.MidiNoteN, ENote.Volume)
                            MuteNoteTime(ENote.MidiNoteN) = E.Length + E.Stime
                        Case Util_EventsClass.EventTypeEnum.Chord
                            Dim chord As ChEvent_Chord_Class = DirectCast(EventE, ChEvent_Chord_Class)
                            Dim Notes() As ChEvent_Note_Class
                            'Loops through notes ; note stime is relative to the chord
                            chord.GetMidiNotes(Notes)
                            For Each N In Notes
                                If N Is Nothing = False Then
                                    ' Chord note times are offsets from the chord start and become
                                    ' absolute here; the ID is the collection key that
                                    ' PlayChordNotes uses to remove a played note.
                                    N.Stime = chord.STime + N.Stime
                                    N.ID = IDCounter
                                    ChordsNotesCollection.Add(N, Str(IDCounter))
                                    IDCounter += 1
                                End If
                            Next
                            PlayChordNotes(CurTime)
                    End Select



                End If

                STime = wChannel.Events.GetNextEvent_Stime()
            Loop
            ' True whenever events remained at the start of the call; once they are used up, True
            ' only while notes sound or chord notes wait, so False marks the channel finished.
            PlayFunction = True
        Else
            PlayFunction = MutedNotes Or ActiveChordNotes
        End If

    End Function

    Private Function PlayChordNotes(ByVal wTime As Double) As Boolean
        PlayChordNotes = False
        'Loop through active notes - play/delete
        For Each N As ChEvent_Note_Class In ChordsNotesCollection
            If N.Stime > wTime Then
                PlayChordNotes = True
            Else
                'Play Note
                Midi.NoteOn(wChannel.MidiChannelN, N.MidiNoteN, N.Volume)
                MuteNoteTime(N.MidiNoteN) = N.Length + N.Stime
                ChordsNotesCollection.Remove(Str(N.ID))
            End If
        Next
    End Function
    Private Function MuteActiveNotes(ByVal wTime As Double) As Boolean
        MuteActiveNotes = False
        For i = 0 To MuteNoteTime.GetUpperBound(0)

            If MuteNoteTime(i) > wTime Then
                MuteActiveNotes = True

            ElseIf MuteNoteTime(i) >= 0 Then
                Midi.NoteOff(wChannel.MidiChannelN, i, 100)
                MuteNoteTime(i) = -1
            End If
        Next


    End Function
End Class
