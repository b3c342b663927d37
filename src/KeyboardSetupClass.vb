''' <summary>
''' para teclado virtual
''' </summary>
Public Class KeyboardSetupClass
    ''' <summary>
    ''' Added to the user-facing octave values before they are passed to event copies, e.g. a
    ''' NotesOctave of 3 becomes 5.
    ''' </summary>
    Private Const ChordOctaveADD As Integer = 2
    Private Const NotesOctaveADD As Integer = 2
    Private wChordsOctave As Integer
    Private wNotesOctave As Integer
    ''' <summary>
    ''' One slot per key number 0 to 255; every read and write of the array takes SyncObj.
    ''' </summary>
    Private KeysEvent() As Object = New Object(0 To 255) {}
    Private SyncObj As New Object

    Public Property ChordsOctave() As Integer
        Get
            Return wChordsOctave
        End Get
        Set(ByVal value As Integer)
            wChordsOctave = value
        End Set
    End Property

    Public Property NotesOctave() As Integer
        Get
            Return wNotesOctave
        End Get
        Set(ByVal value As Integer)
            wNotesOctave = value
        End Set
    End Property

    ''' <summary>
    ''' A KeyN outside 0 to 255 throws from the array; each Cfg setter replaces whatever event the
    ''' slot held.
    ''' </summary>
    Public Sub CfgSetNoteEvent(ByVal KeyN As Integer, ByVal NoteN As Integer, Optional ByVal Volume As Integer = 100)
        SyncLock SyncObj
            Dim EventObj As New ChEvent_Note_Class
            EventObj.NoteN = NoteN
            EventObj.Volume = Volume
            KeysEvent(KeyN) = EventObj
        End SyncLock
    End Sub

    Public Sub CfgSetChordEvent(ByVal KeyN As Integer, ByVal ChordObj As ChEvent_Chord_Class)
        SyncLock SyncObj
            KeysEvent(KeyN) = ChordObj
        End SyncLock
    End Sub

    Public Sub CfgSetOctaveChangeEvent(ByVal KeyN As Integer, ByVal Target As MiscEvent_ChangeOctave.TargetEnum, ByVal Octave As Integer)
        SyncLock SyncObj
            Dim EventObj As New MiscEvent_ChangeOctave(Target, Octave)
            KeysEvent(KeyN) = EventObj
        End SyncLock
    End Sub

    ''' <summary>
    ''' Nothing, or an object whose event type is None, empties the slot instead of being stored.
    ''' </summary>
    Public Sub CfgSetEvent(ByVal KeyN As Integer, ByVal EventObj As Object)
        SyncLock SyncObj
            If Not EventObj Is Nothing Then
                If Util_EventsClass.GetEventType(EventObj) = Util_EventsClass.EventTypeEnum.None Then
                    KeysEvent(KeyN) = Nothing
                Else
                    KeysEvent(KeyN) = EventObj
                End If
            Else
                KeysEvent(KeyN) = Nothing
            End If
        End SyncLock
    End Sub

    Public Sub CfgClearSetup()
        SyncLock SyncObj
            Dim I As Integer
            ' Clears all 256 slots under one lock, so no GetKeyEvent call sees a half-cleared
            ' table.
            For I = 0 To KeysEvent.GetUpperBound(0)
                KeysEvent(I) = Nothing
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns a new copy of the stored event, never the stored object, so callers cannot change
    ''' the setup. Note and chord copies get the current octave plus 2, octave-change events are
    ''' copied with their own values, and empty or unknown slots give Nothing.
    ''' </summary>
    Public Function GetKeyEvent(ByVal KeyN As Integer) As Object
        Dim ReturnObj As Object
        SyncLock SyncObj
            Select Case Util_EventsClass.GetEventType(KeysEvent(KeyN))
                Case Util_EventsClass.EventTypeEnum.Note
                    ' The octave properties are read here under the lock, but their setters do not
                    ' take it.
                    ReturnObj = New ChEvent_Note_Class(DirectCast(KeysEvent(KeyN), ChEvent_Note_Class), NotesOctave + NotesOctaveADD)
                Case Util_EventsClass.EventTypeEnum.Chord
                    ReturnObj = New ChEvent_Chord_Class(DirectCast(KeysEvent(KeyN), ChEvent_Chord_Class), ChordsOctave + ChordOctaveADD)
                Case Util_EventsClass.EventTypeEnum.Input_OctaveChange
                    ReturnObj = New MiscEvent_ChangeOctave((DirectCast(KeysEvent(KeyN), MiscEvent_ChangeOctave)))
                Case Else
                    ReturnObj = Nothing
            End Select
        End SyncLock
        Return ReturnObj

    End Function


End Class
