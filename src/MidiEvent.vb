''' <summary>
''' Represents one timed MIDI message: a beat position, an event type from the status byte's high
''' nibble, and a four-slot Data array with the channel at index 0 and up to three data bytes after
''' it. Events come either from the constructors, which split a raw status byte, or from the shared
''' CreateEvent_ helpers, which set the fields directly. CompareTo orders events by beat and, at
''' equal beats, puts note offs before note ons. NoteEventComparer passes that ordering to sorts,
''' and Clone gives each copy its own Data array.
''' </summary>
Public Class MidiEvent
    Implements IComparable(Of MidiEvent)
    Implements ICloneable

    ''' <summary>
    ''' Values below 240 match a status byte And &amp;HF0, so the constructors map raw status bytes
    ''' straight onto them; the larger values can never come from that mask.
    ''' </summary>
    Enum MidiEvent_Type As Integer
        NoteOff = 128 'data1=channel.Note Data2=Velocity? (time on??)
        NoteOn = 144
        AfterTouch = 160
        Controller = 176
        Patch = 192
        ChannelPressure = 208
        PitchWheel = 224
        SysEx = 240
        Tempo = 65361
        TimeSignature = 65368
        KeySignature = 65369
        Marker = 65286
        LoopJump = 65536
    End Enum

    ''' <summary>
    ''' MIDI controller numbers, stored in Data(1) by CreateEvent_Controller.
    ''' </summary>
    Enum Controllers 'cake piano->usb-polyphonic keyboard user guide.pdf
        Bank_Select = 0             'COARSE control
        Modulation_Wheel_COARSE = 1
        Breath_controller_COARSE = 2
        Foot_Pedal_COARSE = 4
        Portamento_Time_COARSE = 5
        Data_Entry_COARSE = 6
        Volume_COARSE = 7
        Balance_COARSE = 8
        Pan_position_COARSE = 10
        Expression_COARSE = 11
        Effect_Control_1_COARSE = 12
        Effect_Control_2_COARSE = 13
        General_Purpose_Slider_1 = 16
        General_Purpose_Slider_2 = 17
        General_Purpose_Slider_3 = 18
        General_Purpose_Slider_4 = 19
        Bank_Select_FINE = 32           'FINE control
        Modulation_Wheel_FINE = 33
        Breath_controller_FINE = 34
        Foot_Pedal_FINE = 36
        Portamento_Time_FINE = 37
        Data_Entry_FINE = 38
        Volume_FINE = 39
        Balance_FINE = 40
        Pan_position_FINE = 42
        Expression_FINE = 43
        Effect_Control_1_FINE = 44
        Effect_Control_2_FINE = 45
        Hold_Pedal_ONOFF = 64
        Portamento_ONOFF = 65
        Sustenuto_Pedal_ONOFF = 66
        Soft_Pedal_ONOFF = 67
        Legato_Pedal_ONOFF = 68
        Hold_2_Pedal_ONOFF = 69
        Sound_Variation = 70
        Sound_Timbre = 71
        Sound_Release_Time = 72
        Sound_Attack_Time = 73
        Sound_Brightness = 74
        Sound_Control_6 = 75
        Sound_Control_7 = 76
        Sound_Control_8 = 77
        Sound_Control_9 = 78
        Sound_Control_10 = 79
        General_Purpose_Button_1_ONOFF = 80
        General_Purpose_Button_2_ONOFF = 81
        General_Purpose_Button_3_ONOFF = 82
        General_Purpose_Button_4_ONOFF = 83
        Effects_Level = 91
        Tremulo_Level = 92
        Chorus_Level = 93
        Celeste_Level = 94
        Phaser_Level = 95
        Data_Button_increment = 96
        Data_Button_decrement = 97
        Non_registered_Parameter_COARSE = 98
        Non_registered_Parameter_FINE = 99
        Registered_Parameter_COARSE = 100
        Registered_Parameter_FINE = 101
        All_Sound_Off = 120         'Channel mode
        All_Controllers_Off = 121
        Local_Keyboard_ONOFF = 122
        All_Notes_Off = 123
        Omni_Mode_Off = 124
        Omni_Mode_On = 125
        Mono_Operation = 126
        Poly_Operation = 127
    End Enum

    Public EventType As MidiEvent_Type
    ''' <summary>
    ''' Beat position, and the primary key in CompareTo.
    ''' </summary>
    Public BeatN As Double

    ''' <summary>
    ''' Slot meaning depends on EventType: note and velocity for note events, controller number and
    ''' value for Controller events, patch number for Patch.
    ''' </summary>
    Public Data() As Integer


    Public FloatData As Double
    Public Length As Double 'beats used to display duration
    Public ID As Integer



    ''' <summary>
    ''' Left out of XML serialization, so a reloaded event comes back unselected.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Selected As Boolean


    Public Const Event_ChannelN_Index = 0

    Public Const NoteEvent_Note_Index = 1
    Public Const NoteEvent_Velocity_Index = 2

    'control change
    Public Const ControllerEvent_Type = 1
    Public Const ControllerEvent_Value = 2

    Public ReadOnly Property MidiChannel() As Integer
        Get
            Return Data(Event_ChannelN_Index)
        End Get
    End Property

    Public ReadOnly Property IsNoteEvent() As Boolean
        Get
            If EventType = MidiEvent_Type.NoteOff Or EventType = MidiEvent_Type.NoteOn Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' For example BeatN 4.0 with Length 0.5 gives 4.5.
    ''' </summary>
    Public ReadOnly Property EndBeatN() As Double
        Get
            Return BeatN + Length
        End Get
    End Property

    ''' <summary>
    ''' Requires a positive velocity, because a NoteOn with velocity 0 counts as a note off.
    ''' </summary>
    Public ReadOnly Property IsNoteOnEvent() As Boolean
        Get
            Return (EventType = MidiEvent_Type.NoteOn And Data(2) > 0)
        End Get
    End Property

    Public ReadOnly Property IsNoteOffEvent() As Boolean 'event or off event
        Get
            ' And binds tighter than OrElse, so this is true for any NoteOff, or for a NoteOn
            ' whose velocity in Data(2) is 0.
            If EventType = MidiEvent_Type.NoteOff OrElse EventType = MidiEvent_Type.NoteOn And Data(2) = 0 Then Return True
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Checks only Data, over this event's array bounds, so EventType, BeatN and ID play no part.
    ''' </summary>
    Public Function IsRawDataEqualTO(other As MidiEvent) As Boolean
        For n As Integer = 0 To Data.GetUpperBound(0)
            If Data(n) <> other.Data(n) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' At equal beats, note offs sort before note ons, so a note ending at a beat is released
    ''' before one starting there. For example at beat 2.0, a NoteOn with velocity 0 compared with
    ''' one of velocity 64 gives -1. Any other pair at the same beat, including a note event against
    ''' a non-note event, gives 0.
    ''' </summary>
    Public Function CompareTo(other As MidiEvent) As Integer Implements IComparable(Of MidiEvent).CompareTo
        If BeatN > other.BeatN Then Return 1
        If BeatN < other.BeatN Then Return -1

        If IsNoteEvent AndAlso other.IsNoteEvent Then
            If Me.IsNoteOffEvent And other.IsNoteOffEvent Then Return 0
            If Me.IsNoteOffEvent Then Return -1
            If other.IsNoteOffEvent Then Return 1
        End If

        Return 0
    End Function

    Public Sub New()
        ' Four slots, indices 0 to 3, which the CreateEvent_ helpers rely on when they assign by
        ' index.
        ReDim Data(3)
    End Sub

    Public Sub New(ID As Long, BeatN As Double, StatusByte As Integer, Optional ByVal DataByte1 As Integer = 0, Optional ByVal DataByte2 As Integer = 0, Optional ByVal DataByte3 As Integer = 0)
        ReDim Data(3)

        Me.ID = ID
        ' For example status &H93 (147) gives EventType NoteOn (144) and channel 3 in Data(0).
        EventType = StatusByte And &HF0
        Data(0) = StatusByte And &HF

        Data(1) = DataByte1
        Data(2) = DataByte2
        Data(3) = DataByte3

        Me.BeatN = BeatN

    End Sub

    ''' <summary>
    ''' Same split as the constructor above, leaving ID at 0.
    ''' </summary>
    Public Sub New(BeatN As Double, StatusByte As Integer, Optional ByVal DataByte1 As Integer = 0, Optional ByVal DataByte2 As Integer = 0, Optional ByVal DataByte3 As Integer = 0)
        ReDim Data(3)
        EventType = StatusByte And &HF0
        Data(0) = StatusByte And &HF

        Data(1) = DataByte1
        Data(2) = DataByte2
        Data(3) = DataByte3

        Me.BeatN = BeatN

    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim NewObj As MidiEvent
        ' MemberwiseClone shares the Data array, so a new one is filled below; without it, editing
        ' the clone's Data would change this event too.
        NewObj = DirectCast(Me.MemberwiseClone(), MidiEvent)

        ReDim NewObj.Data(Data.GetUpperBound(0))
        For n As Integer = 0 To Data.GetUpperBound(0)
            NewObj.Data(n) = Me.Data(n)
        Next

        Return NewObj
    End Function

    Public Shared Function CreateEvent_NoteOn(ChannelN As Integer, NoteN As Integer, Velocity As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        Dim newEvent As New MidiEvent

        newEvent.EventType = MidiEvent_Type.NoteOn
        newEvent.Data(0) = ChannelN
        newEvent.Data(1) = NoteN
        newEvent.Data(2) = Velocity

        newEvent.BeatN = BeatN
        Return newEvent
    End Function

    ''' <summary>
    ''' Builds a NoteOn with velocity 0, not a NoteOff; IsNoteOffEvent and CompareTo treat both
    ''' forms as note offs.
    ''' </summary>
    Public Shared Function CreateEvent_NoteOff(ChannelN As Integer, NoteN As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        Dim newEvent As New MidiEvent

        newEvent.EventType = MidiEvent_Type.NoteOn
        newEvent.Data(0) = ChannelN
        newEvent.Data(1) = NoteN
        newEvent.Data(2) = 0

        newEvent.BeatN = BeatN
        Return newEvent
    End Function


    Public Shared Function CreateEvent_Controller(ChannelN As Integer, ControllerType As Controllers, Value As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        Dim newEvent As New MidiEvent

        newEvent.EventType = MidiEvent_Type.Controller
        newEvent.Data(0) = ChannelN
        newEvent.Data(1) = ControllerType
        newEvent.Data(2) = Value

        newEvent.BeatN = BeatN

        Return newEvent
    End Function

    ''' <summary>
    ''' Only channel and patch number are set; Data(2) and Data(3) stay 0.
    ''' </summary>
    Public Shared Function CreateEvent_PatchChange(ChannelN As Integer, PatchN As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        Dim newEvent As New MidiEvent

        newEvent.EventType = MidiEvent_Type.Patch
        newEvent.Data(0) = ChannelN
        newEvent.Data(1) = PatchN
        newEvent.BeatN = BeatN

        Return newEvent
    End Function

    ''' <summary>
    ''' Exposes the CompareTo ordering to APIs that take an IComparer(Of MidiEvent).
    ''' </summary>
    Public Class NoteEventComparer
        Implements IComparer(Of MidiEvent)

        Public Function Compare(x As MidiEvent, y As MidiEvent) As Integer Implements IComparer(Of MidiEvent).Compare
            Return x.CompareTo(y)
        End Function

    End Class
End Class 'MidiEvent
