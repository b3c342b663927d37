''' <summary>
''' Turns key presses from a keyboard input object into live MIDI sound and, separately, into
''' recorded timed note and chord events. The player looks up each key's event through the setup
''' object. For a note it sends note-on directly; for a chord it starts a chord player that shares
''' the player's clock. It keeps per-key state in a 256-slot array so that a release ends exactly
''' what its press began. The recorder stores each key's press time and event, and on release stamps
''' the start time and length before collecting the event for copying into a channel. Both ignore
''' input until Start is called.
''' </summary>
Public Class KeyboardInput_PlayerClass

    Public wClock As New ClockClass
    Public Midi As MidiApiClass
    Private Structure KeyEvents_Struct
        Dim MidiNoteN As Integer
        Dim ChordPlayerObj As ChordPlayerClass
        Dim EventType As Util_EventsClass.EventTypeEnum
    End Structure

    ''' <summary>
    ''' One slot per key number from 0 to 255, recording what that key started. MidiNoteN -1 with
    ''' type NONE marks an idle slot.
    ''' </summary>
    Private KeyEvents(255) As KeyEvents_Struct

    Public WithEvents PlayEventOBJ As Util_EventRaiserClass
    Private isActive As Boolean = False
    Private wMidiChannelN As Integer = 0
    Public Property MidiChannelN As Integer
        Get
            Return wMidiChannelN
        End Get
        Set(value As Integer)
            ' While active, Stop runs before the new value is stored because EndEvent sends
            ' note-offs on the current MidiChannelN. Changing the channel first would aim those
            ' note-offs at the wrong channel.
            If wMidiChannelN <> value Then
                If isActive Then
                    [Stop]()

                    wMidiChannelN = value

                    Start()
                Else
                    wMidiChannelN = value
                End If
            End If
        End Set
    End Property
    Private keySetupObj As KeyboardSetupClass
    Private WithEvents keyInputObj As KeyboardInputClass
    Public Sub New(keyboardInputObj As KeyboardInputClass, keyboardSetupObj As KeyboardSetupClass)
        keyInputObj = keyboardInputObj
        keySetupObj = keyboardSetupObj
    End Sub

    Private Sub util_ClearKeyEvents()

        ' ReDim with the same bound discards every previous entry, including chord player
        ' references, before the loop sets the idle markers.
        ReDim KeyEvents(KeyEvents.GetUpperBound(0))
        For KeyN As Integer = 0 To KeyEvents.GetUpperBound(0)
            KeyEvents(KeyN).ChordPlayerObj = Nothing
            KeyEvents(KeyN).MidiNoteN = -1
            KeyEvents(KeyN).EventType = Util_EventsClass.EventTypeEnum.NONE
        Next
    End Sub

#Region "Start & Stop"
    Public Sub Start()
        If Not isActive Then
            ' The clock restarts from zero on each Start, so chord players created afterwards
            ' share a fresh time base.
            wClock.SetTime(0)
            wClock.Start()
            isActive = True
            util_ClearKeyEvents()
        End If
    End Sub
    Public Sub [Stop]()
        If isActive Then
            ' Every slot is ended before isActive is cleared, so no held note or chord keeps
            ' sounding after Stop. EndEvent does nothing for idle slots.
            For keyN = 0 To KeyEvents.GetUpperBound(0)
                EndEvent(keyN)
            Next
            isActive = False
            wClock.Pause()
        End If
    End Sub
#End Region

    Private Sub keyInputObj_KeyPressed(KeyN As Integer) Handles keyInputObj.KeyPressed

        If Not isActive Then Exit Sub

        Dim EventObj = keySetupObj.GetKeyEvent(KeyN)
        Select Case Util_EventsClass.GetEventType(EventObj)
            Case Util_EventsClass.EventTypeEnum.Note
                Dim _EventObj As ChEvent_Note_Class = EventObj
                Midi.NoteOn(MidiChannelN, _EventObj.MidiNoteN, _EventObj.Volume)

                KeyEvents(KeyN).MidiNoteN = _EventObj.MidiNoteN
                KeyEvents(KeyN).EventType = Util_EventsClass.EventTypeEnum.Note
            Case Util_EventsClass.EventTypeEnum.Chord

                Dim _EventObj As ChEvent_Chord_Class = EventObj

                Dim ChordPlayerObj = New ChordPlayerClass(_EventObj, Midi, MidiChannelN)

                ' The very large length keeps the chord going while the key is held, since the key
                ' release stops the chord player explicitly.
                _EventObj.Length = 1000000
                ChordPlayerObj.wClock = wClock
                ChordPlayerObj.Init(-1)
                ChordPlayerObj.Start()

                KeyEvents(KeyN).ChordPlayerObj = ChordPlayerObj
                KeyEvents(KeyN).EventType = Util_EventsClass.EventTypeEnum.Chord

                ' Calling PlayEvents right away advances the new chord player together with the
                ' others, instead of waiting for the next PlayEventOBJ event.
                PlayEvents()

        End Select
    End Sub

    Private Sub keyInputObj_KeyReleased(KeyN As Integer) Handles keyInputObj.KeyReleased

        If Not isActive Then Exit Sub

        EndEvent(KeyN)
    End Sub
    ''' <summary>
    ''' Only chord slots need periodic work, and each one's PlayFunction runs once per call. Plain
    ''' notes keep sounding until their note-off.
    ''' </summary>
    Public Sub PlayEvents()
        If Not isActive Then Exit Sub

        For KeyN = 0 To KeyEvents.GetUpperBound(0)
            If KeyEvents(KeyN).EventType = Util_EventsClass.EventTypeEnum.Chord Then
                KeyEvents(KeyN).ChordPlayerObj.PlayFunction()
            End If
        Next
    End Sub

    ''' <summary>
    ''' A note slot gets a note-off for the note stored at press time, and a chord slot has its
    ''' player stopped and released. The type is then reset to NONE, so a second release or a later
    ''' Stop does nothing more.
    ''' </summary>
    Private Sub EndEvent(KeyN As Integer)
        Select Case KeyEvents(KeyN).EventType
            Case Util_EventsClass.EventTypeEnum.Note
                Midi.NoteOff(MidiChannelN, KeyEvents(KeyN).MidiNoteN, 100)
            Case Util_EventsClass.EventTypeEnum.Chord
                KeyEvents(KeyN).ChordPlayerObj.Stop()
                KeyEvents(KeyN).ChordPlayerObj = Nothing
        End Select
        KeyEvents(KeyN).EventType = Util_EventsClass.EventTypeEnum.NONE
    End Sub


    Private Sub PlayEventOBJ_EventRaised() Handles PlayEventOBJ.EventRaised
        PlayEvents()
    End Sub
End Class
''' <summary>
''' Collects key presses as timed events in eventsCol until ClearEvents empties it.
''' </summary>
Public Class KeyboardInput_RecorderClass

    Public wClock As New ClockClass
    Private eventsCol As New Collection

    Private Structure KeyEvents_Struct
        Dim EventObj As Object
        Dim Stime As Double
    End Structure

    ''' <summary>
    ''' Per key, holds the press time and the event waiting for that key's release.
    ''' </summary>
    Private KeyEvents(255) As KeyEvents_Struct

    Private isActive As Boolean = False
    Private keySetupObj As KeyboardSetupClass
    Private WithEvents keyInputObj As KeyboardInputClass

    Public Sub New(keyboardInputObj As KeyboardInputClass, keyboardSetupObj As KeyboardSetupClass)
        keyInputObj = keyboardInputObj
        keySetupObj = keyboardSetupObj
    End Sub

    Public Sub ClearEvents()

        eventsCol.Clear()
        util_ClearKeyEvents()

    End Sub
    Private Sub util_ClearKeyEvents()

        ReDim KeyEvents(KeyEvents.GetUpperBound(0))
        For KeyN As Integer = 0 To KeyEvents.GetUpperBound(0)
            KeyEvents(KeyN).EventObj = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Start only enables the handlers. It neither resets wClock nor clears eventsCol, so
    ''' successive recordings accumulate until ClearEvents is called.
    ''' </summary>
    Public Sub Start()
        isActive = True
    End Sub
    Public Sub [Stop]()
        isActive = False
    End Sub

    Public Sub AddEventsToChannel(wChannel As ChannelClass)

        For Each EventObj In eventsCol
            ' Only events of a known type are added to the channel.
            If Util_EventsClass.GetEventType(EventObj) <> Util_EventsClass.EventTypeEnum.NONE Then
                wChannel.Events.AddEvent(EventObj)
            End If
        Next
    End Sub

    Public ReadOnly Property TotalRecordedEvents As Integer
        Get
            Return eventsCol.Count
        End Get
    End Property

    Private Sub keyInputObj_KeyPressed(KeyN As Integer) Handles keyInputObj.KeyPressed

        If Not isActive Then Exit Sub

        Dim EventObj = keySetupObj.GetKeyEvent(KeyN)
        Select Case Util_EventsClass.GetEventType(EventObj)
            ' NONE and octave-change keys are not remembered. Any other type is stored, though
            ' only notes and chords are collected on release.
            Case Util_EventsClass.EventTypeEnum.NONE
            Case Util_EventsClass.EventTypeEnum.Input_OctaveChange
            Case Else
                KeyEvents(KeyN).Stime = wClock.CurTime
                KeyEvents(KeyN).EventObj = EventObj
        End Select

    End Sub

    Private Sub keyInputObj_KeyReleased(KeyN As Integer) Handles keyInputObj.KeyReleased

        If Not isActive Then Exit Sub
        ' A release with no stored press is skipped, for example a key pressed before Start or one
        ' whose type was ignored.
        If KeyEvents(KeyN).EventObj Is Nothing Then Exit Sub

        Select Case Util_EventsClass.GetEventType(KeyEvents(KeyN).EventObj)
            Case Util_EventsClass.EventTypeEnum.Note
                Dim _EventObj As ChEvent_Note_Class = KeyEvents(KeyN).EventObj

                _EventObj.Stime = KeyEvents(KeyN).Stime
                ' Length is measured in wClock time units. For example, a press at 2.5 and a
                ' release at 3.0 give Stime 2.5 and Length 0.5.
                _EventObj.Length = wClock.CurTime - _EventObj.Stime

                eventsCol.Add(_EventObj)
            Case Util_EventsClass.EventTypeEnum.Chord
                Dim _EventObj As ChEvent_Chord_Class = KeyEvents(KeyN).EventObj

                _EventObj.Stime = KeyEvents(KeyN).Stime
                _EventObj.Length = wClock.CurTime - _EventObj.Stime

                eventsCol.Add(_EventObj)
        End Select

        ' Clearing the slot makes a repeated release of the same key do nothing.
        KeyEvents(KeyN).EventObj = Nothing
    End Sub

End Class
