' Plays a drum pattern of timed hits on MIDI channel index 9, the General MIDI percussion channel
' counted from zero. LoadPatternFromXML reads the bar length and the hits, then sorts the hits by
' beat position through HitEventClass.CompareTo. After StartTime is set and Start resets the
' cursor, the caller invokes PlayProc repeatedly. Each call finds the position within the current
' bar and handles every hit reached since the last call, tracking CurI, PrevHitID and PrevHitBar
' so no hit fires twice in one bar.
#Region "        HIT EVENT CLASS"
Public Class HitEventClass
    Implements IComparable

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106

    Public BeatN As Integer
    Public DivFactor As Integer
    Public DivN As Integer
    Public SoundN As Integer
    Public ID As Integer
    Public Volume As Integer

    ''' <summary>
    ''' Position in beats is the whole beat plus DivN steps of 1/DivFactor; BeatN 2, DivFactor 4 and
    ''' DivN 3 give 2.75.
    ''' </summary>
    Public ReadOnly Property MidiBeatN As Double
        Get
            MidiBeatN = (1 / DivFactor) * DivN + BeatN
        End Get
    End Property

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Sub New(ID As Integer)
        Me.ID = ID
    End Sub

    ''' <summary>
    ''' Reads until the end tag EndElementString; unknown elements are ignored and missing ones stay
    ''' 0.
    ''' </summary>
    Public Sub New(ID As Integer, xml As Xml.XmlTextReader, EndElementString As String)
        Me.ID = ID
        While xml.Read
            Select Case xml.NodeType
                Case System.Xml.XmlNodeType.Element
                    Select Case LCase(xml.Name)
                        Case LCase("BeatN")
                            BeatN = xml.ReadString
                        Case LCase("DivFactor")
                            DivFactor = xml.ReadString
                        Case LCase("DivN")
                            DivN = xml.ReadString
                        Case LCase("SoundN")
                            SoundN = xml.ReadString
                        Case LCase("Volume")
                            Volume = xml.ReadString
                    End Select
                Case System.Xml.XmlNodeType.EndElement
                    If LCase(xml.Name) = LCase(EndElementString) Then
                        Exit While
                    End If
            End Select
        End While
    End Sub

    Public Function SaveToXML(xml As Xml.XmlTextWriter) As Boolean
        xml.WriteElementString("BeatN", BeatN)
        xml.WriteElementString("DivFactor", DivFactor)
        xml.WriteElementString("DivN", DivN)
        xml.WriteElementString("SoundN", SoundN)
        xml.WriteElementString("Volume", Volume)

    End Function
#Enable Warning BC42106

    ''' <summary>
    ''' Hits are ordered by MidiBeatN alone, so hits at the same position compare equal, and
    ''' ArrayList.Sort does not keep their file order.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Dim oHitEv As HitEventClass
        oHitEv = CType(obj, HitEventClass)
        If MidiBeatN < oHitEv.MidiBeatN Then
            CompareTo = -1
        Else
            If MidiBeatN = oHitEv.MidiBeatN Then
                CompareTo = 0
            Else
                CompareTo = 1
            End If
        End If
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
End Class
#End Region

Public Class DPatternPlayerClass
    ''' <summary>
    ''' Converted to beats before use; a hit detected later than this after its time is consumed
    ''' without sound.
    ''' </summary>
    Public HitToleranceSecs As Double = 0.1          ' Tolerance defined in sec.
    Public wClock As ClockClass
    Public Midi As MidiApiClass
    Dim sTime As Double
    Dim wIsPlaying As Boolean
    ''' <summary>
    ''' CurI is where the next scan begins; PrevHitID and PrevHitBar identify the last hit consumed.
    ''' </summary>
    Dim CurI As Integer
    Dim PrevHitBar As Integer
    Dim PrevHitID As Integer
    Dim wBeatsPerBar As Integer
    Dim HitEventList As New ArrayList(30)

    Public Function GetHitEventList() As ArrayList
        GetHitEventList = HitEventList
    End Function

    Public ReadOnly Property BeatsPerBar As Integer
        Get
            BeatsPerBar = wBeatsPerBar
        End Get
    End Property

    Public Property StartTime As Double
        Get
            StartTime = sTime
        End Get
        Set(value As Double)
            sTime = value
        End Set
    End Property

    Public ReadOnly Property isPlaying As Boolean
        Get
            isPlaying = wIsPlaying
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(Midi As MidiApiClass, wClock As ClockClass)
        Me.Midi = Midi
        Me.wClock = wClock
    End Sub
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106

    ''' <summary>
    ''' Replaces any previous hits; IDs are assigned in file order before sorting.
    ''' </summary>
    Public Function LoadPatternFromXML(xml As Xml.XmlTextReader, EndElementString As String) As Boolean
        Dim NewHitEv As HitEventClass
        Dim ID As Integer = 0
        HitEventList.Clear()
        While xml.Read
            Select Case xml.NodeType
                Case System.Xml.XmlNodeType.Element
                    Select Case LCase(xml.Name)
                        Case LCase("BeatsPerBar")
                            wBeatsPerBar = CType(xml.ReadString, Integer)
                        Case LCase("Soundlist")
                        Case LCase("HitEvent")
                            NewHitEv = New HitEventClass(ID, xml, "HitEvent")
                            HitEventList.Add(NewHitEv)
                            ID = ID + 1
                    End Select
                Case System.Xml.XmlNodeType.EndElement
                    If LCase(xml.Name) = LCase(EndElementString) Then
                        Exit While
                    End If
            End Select
        End While
        ' PlayProc scans in list order and relies on ascending MidiBeatN.
        HitEventList.Sort()
        Return True
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' Does not set StartTime. PrevHitID of -1 lets index 0 qualify in bar 0.
    ''' </summary>
    Public Sub Start()
        PrevHitBar = 0
        PrevHitID = -1
        CurI = 0
        wIsPlaying = True
    End Sub

    Public Sub [Stop]()
        wIsPlaying = False
    End Sub

    Public Sub PlayProc()
        Dim oHitEv As HitEventClass
        Dim ObjT As Double
        Dim Bar As Integer

        If wIsPlaying = True Then
            ' A BeatsPerBar of 0, the value before any pattern is loaded, makes every call do
            ' nothing.
            If wBeatsPerBar <> 0 Then
                Dim HitToleranceBeats As Double = wClock.Util_SecsToBeats(HitToleranceSecs)

                ' Elapsed time is in beats, since it is compared with MidiBeatN and with the
                ' tolerance converted to beats. With BeatsPerBar 4 and 9.5 elapsed, Bar is 2 and
                ' ObjT is 1.5.
                ObjT = wClock.CurTime - sTime
                Bar = 0
                If ObjT >= wBeatsPerBar Then
                    Bar = Int(ObjT / wBeatsPerBar)
                    ObjT = ObjT - wBeatsPerBar * Bar
                End If

                ' A new bar restarts the scan from the first hit, and the Bar > PrevHitBar test
                ' below lets earlier indices fire again.
                If Bar > PrevHitBar Then
                    ' cambiato di bar!
                    CurI = 0
                End If

                For i As Integer = CurI To HitEventList.Count - 1
                    oHitEv = HitEventList(i)
                    ' A hit qualifies once its time has passed and it has not been consumed in
                    ' this bar. The loop goes on, so several overdue hits are handled in one call.
                    If ObjT >= oHitEv.MidiBeatN AndAlso (Bar > PrevHitBar Or i > PrevHitID) Then

                        CurI = i + 1
                        ' After the last hit the cursor wraps to 0, and PrevHitID blocks any
                        ' re-firing until the bar changes.
                        If CurI = HitEventList.Count Then
                            CurI = 0
                        End If
                        PrevHitID = i
                        PrevHitBar = Bar

                        ' A hit found late by more than the tolerance is consumed silently, so a
                        ' delayed caller drops missed hits instead of playing them in a burst.
                        If ObjT - oHitEv.MidiBeatN < HitToleranceBeats Then
                            Midi.NoteOn(9, oHitEv.SoundN, oHitEv.Volume)
                        End If
                    End If
                Next
            End If
        End If
    End Sub
#Enable Warning BC42106

    ''' <summary>
    ''' Uses the same bar wrap as PlayProc without changing any state; 9.5 beats at 4 per bar gives
    ''' 1.5.
    ''' </summary>
    Public Function GetPatternTime() As Double
        Dim t As Double
        t = wClock.CurTime - sTime
        If t > wBeatsPerBar Then
            t = t - wBeatsPerBar * Int(t / wBeatsPerBar)
        End If
        GetPatternTime = t
    End Function
End Class
