''' <summary>
''' Plays a single chord. Done becomes True only once every note has started and none is still
''' sounding.
''' </summary>
Public Class ChordPlayerClass
    Public Event ChordEnded()
    Public wClock As ClockClass
    Private STime As Double
    Private wChord As ChEvent_Chord_Class
    Private Midi As MidiApiClass
    Private wMidiChannelN As Integer
    Private IDCounter As Integer
    Private ChordsNotesCollection As New Collection
    Private NotesEndTime(0 To 127) As Double

    Private wDone As Boolean = False
    Public ReadOnly Property Done() As Boolean
        Get
            Done = wDone
        End Get
    End Property

    Public Sub New(ByVal ChordObj As ChEvent_Chord_Class, ByVal MidiApiObj As MidiApiClass, ByVal MidiChannelN As Integer)
        wChord = ChordObj
        wMidiChannelN = MidiChannelN
        Midi = MidiApiObj
    End Sub

    ''' <summary>
    ''' StartTime -1 means the current clock time, so wClock must be set first. IDCounter is never
    ''' reset, so repeated Init calls keep collection keys unique.
    ''' </summary>
    Public Sub Init(Optional ByVal StartTime As Double = -1)

        STime = StartTime
        If StartTime = -1 Then STime = wClock.CurTime

        'Get all the midi notes,offset them to make them relative to the time of play
        Dim Notes() As ChEvent_Note_Class
        wChord.GetMidiNotes(Notes)
        For Each N In Notes
            If N Is Nothing = False Then
                'Init the note
                N.Stime = STime + N.Stime
                N.ID = IDCounter
                'Add to collection
                ChordsNotesCollection.Add(N, Str(IDCounter))
                IDCounter += 1
            End If
        Next

        'Reset note list
        For i = 0 To NotesEndTime.GetUpperBound(0)
            NotesEndTime(i) = -1
        Next

    End Sub

    ''' <summary>
    ''' MusicTime is absolute and wins when given. Otherwise ChordTime is added to the chord start,
    ''' e.g. start 4 with ChordTime 1 gives 5. -1 means the argument was omitted.
    ''' </summary>
    Public Sub Seek(Optional ByVal ChordTime As Double = -1, Optional ByVal MusicTime As Double = -1)
        'This function seeks to the specified position
        Dim STime2 As Double
        STime2 = MusicTime
        If STime2 = -1 Then STime2 = STime + ChordTime
        If MusicTime = -1 And ChordTime = -1 Then Throw New ArgumentException("Both arguments are empty")

        'Loop through all the notes and delete those who's event has played
        For Each N As ChEvent_Note_Class In ChordsNotesCollection
            ' Notes before the seek point are dropped without ever sounding, so they need no
            ' NoteOff.
            If N.Stime < STime2 Then ChordsNotesCollection.Remove(Str(N.ID))
        Next

    End Sub
    Public Sub Start()
        PlayFunction()
    End Sub
    Public Function PlayFunction() As Boolean
        'Returns true if we are not done, false if done
        Dim CurTime As Double = wClock.CurTime

        'Loop through active notes - play/delete
        For Each N As ChEvent_Note_Class In ChordsNotesCollection

            If N.Stime <= CurTime Then
                Midi.NoteOn(wMidiChannelN, N.MidiNoteN, N.Volume)
                NotesEndTime(N.MidiNoteN) = N.Stime + N.Length
                ChordsNotesCollection.Remove(Str(N.ID))
            End If
        Next

 

        ' Once the queue is empty, ChordEnded fires on every call while notes still sound, and
        ' PlayFunction returns True until the last of them is muted.
        If ChordsNotesCollection.Count = 0 Then
            If MuteActiveNotes(wClock.CurTime) = False Then wDone = True Else PlayFunction = True
            RaiseEvent ChordEnded()
        Else
            'delayed note
            PlayFunction = True
        End If


    End Function
    Private Function MuteActiveNotes(ByVal CurTime As Double) As Boolean
        MuteActiveNotes = False

        For i = 0 To NotesEndTime.GetUpperBound(0)
            If NotesEndTime(i) = -1 Then GoTo skip
            If NotesEndTime(i) > CurTime Then
                MuteActiveNotes = True
            Else
                'Mute
                Midi.NoteOff(wMidiChannelN, i, 100)
                NotesEndTime(i) = -1
            End If
skip:
        Next

    End Function
    Public Sub [Stop]()
        'Stops the chord for any reason
        'Mute any active notes
        For i = 0 To NotesEndTime.GetUpperBound(0)
            If NotesEndTime(i) <> -1 Then
                Midi.NoteOff(wMidiChannelN, i, 100)
            End If
        Next

    End Sub

End Class
