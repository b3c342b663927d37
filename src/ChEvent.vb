' Holds a pattern's note and chord events and turns chords into separate notes. Each event is read
' from and written to XML as a flat run of child elements. A note's pitch is NoteN, optionally
' raised by twelve semitones per octave; the private octave pair is saved to XML but set only by
' constructors. GetMidiNotes expands a chord's Notes string into note objects that already include
' the octave, so their MidiNoteN returns NoteN unchanged. ChEvent_Wrapper_Class gives either kind
' a common Stime, Length and ID, choosing the branch by exact runtime type through GetEventType.
#Region "                NOTE  CLASS"
Public Class ChEvent_Note_Class

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public NoteN As Integer
    Public Stime As Double
    Public Length As Double
    Public Volume As Integer
    Public ID As Long

    Dim wOctave As Integer
    Dim wIsVariableOctave As Boolean

    ''' <summary>
    ''' Consumes elements until the end tag named EndElementString, so the reader must already be
    ''' inside the note's wrapper element. Names match case-insensitively, unknown elements are
    ''' ignored, and absent fields keep their defaults; Val gives 0 for empty or non-numeric text.
    ''' </summary>
    Public Sub New(xml As Xml.XmlTextReader, wID As Integer, EndElementString As String)
        ID = wID
        While xml.Read
            Select Case xml.NodeType
                Case System.Xml.XmlNodeType.Element
                    Select Case LCase(xml.Name)
                        Case LCase("NoteN")
                            NoteN = xml.ReadString
                        Case LCase("Stime")
                            Stime = Val(xml.ReadString)
                        Case LCase("Length")
                            Length = Val(xml.ReadString)
                        Case LCase("Volume")
                            Volume = xml.ReadString
                        Case LCase("wOctave")
                            wOctave = xml.ReadString
                        Case LCase("wIsVariableOctave")
                            ' The flag is saved as the integer form of the Boolean, -1 for True
                            ' and 0 for False, and any nonzero value reads back as True.
                            wIsVariableOctave = CInt(xml.ReadString)
                    End Select
                Case System.Xml.XmlNodeType.EndElement
                    If LCase(xml.Name) = LCase(EndElementString) Then
                        Exit While
                    End If
            End Select
        End While
    End Sub

    ''' <summary>
    ''' Str writes numbers with a '.' decimal point and a leading space for non-negative values, a
    ''' form Val reads back.
    ''' </summary>
    Public Sub SaveToXML(xml As Xml.XmlTextWriter)
        xml.WriteElementString("NoteN", Str(NoteN))
        xml.WriteElementString("Stime", Str(Stime))
        xml.WriteElementString("Length", Str(Length))
        xml.WriteElementString("Volume", Str(Volume))
        xml.WriteElementString("wOctave", Str(wOctave))
        xml.WriteElementString("wIsVariableOctave", Str(CInt(wIsVariableOctave)))
    End Sub

#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' Example: NoteN 4 with wOctave 5 gives 64 when the octave is variable and 4 when it is fixed.
    ''' </summary>
    ReadOnly Property MidiNoteN() As Integer
        Get
            If wIsVariableOctave = True Then
                MidiNoteN = NoteN + (wOctave * 12)
            Else
                MidiNoteN = NoteN
            End If
        End Get
    End Property

    Public Sub New()
        wIsVariableOctave = True
    End Sub

    Public Sub New(IsVariableOctave As Boolean)
        wIsVariableOctave = IsVariableOctave
    End Sub

    ''' <summary>
    ''' Bakes the octave into the pitch: with the flag briefly True, MidiNoteN returns NoteN +
    ''' Octave*12, which becomes the new NoteN. Clearing the flag stops the offset being added
    ''' again; NoteN 7 with Octave 4 becomes 55. ID is not copied and stays 0.
    ''' </summary>
    Public Sub New(SrcObj As ChEvent_Note_Class, Octave As Integer)
        Me.NoteN = SrcObj.NoteN
        Me.Stime = SrcObj.Stime
        Me.Length = SrcObj.Length
        Me.Volume = SrcObj.Volume
        wIsVariableOctave = True
        wOctave = Octave
        Me.NoteN = MidiNoteN
        wIsVariableOctave = False
    End Sub

End Class
#End Region

#Region "                CHORD  CLASS"


Public Class ChEvent_Chord_Class

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Caption As String
    Public Volume As Integer
    Public Notes As String
    Public Stime As Double
    Public Length As Double
    Public ID As Long

    Dim wOctave As Integer
    Dim wIsVariableOctave As Boolean

    ''' <summary>
    ''' Notes must start with "fmt01" in any case, or an exception is thrown. Six characters, the
    ''' tag plus one separator, are dropped, and the rest is split on commas into "start:note" or
    ''' "start:note:volume" items. Example: "fmt01 0:0,0.5:4:80" with Length 2, Volume 100 and fixed
    ''' octave 5 gives (Stime 0, NoteN 60, Length 2, Volume 100) and (0.5, 64, 1.5, 80).
    ''' </summary>
    Public Sub GetMidiNotes(ByRef NotesEventArray As ChEvent_Note_Class())
        Dim StrArray() As String
        Dim StrArrayF() As String
        Dim c As Integer

        If LCase(Left(Notes, 5)) = "fmt01" Then
            c = 0
            StrArray = Split(Right(Notes, Len(Notes) - 6), ",")
            ' The array gets one element per item plus one; elements not filled, including those
            ' of items without a colon, remain Nothing.
            ReDim NotesEventArray(StrArray.GetUpperBound(0) + 1)
            For Each sItem As String In StrArray
                StrArrayF = Split(sItem, ":")
                If StrArrayF.GetUpperBound(0) > 0 Then

                    ' CDbl and CInt throw on non-numeric text, so one malformed item aborts the
                    ' whole expansion.
                    Dim st As Double = CDbl(Trim(StrArrayF(0)))
                    Dim n As Integer = CInt(Trim(StrArrayF(1)))
                    ' This is the reverse of MidiNoteN: a chord with a fixed octave applies the
                    ' offset here, and the notes it creates are fixed so they are not shifted
                    ' again.
                    If wIsVariableOctave = False Then
                        n = (wOctave * 12) + n

                    End If
                    ' The third field is a percentage of the chord Volume. It is read only when
                    ' there are exactly three fields; otherwise it stays 100.
                    Dim v As Integer = 100
                    If StrArrayF.GetUpperBound(0) = 2 Then
                        v = CInt(Trim(StrArrayF(2)))
                    End If
                    Dim NewNote As New ChEvent_Note_Class(False)
                    ' Each member lasts from its own offset to the chord end, so a later start
                    ' gives a shorter note.
                    NewNote.Length = Length - st
                    NewNote.NoteN = n
                    NewNote.Stime = st
                    NewNote.Volume = (v / 100) * Volume
                    NotesEventArray(c) = NewNote
                    c = c + 1
                End If
            Next
        Else
            Throw New Exception("Invalid chord format")
        End If
    End Sub

    Public Sub New(xml As Xml.XmlTextReader, wID As Integer, EndElementString As String)
        ID = wID
        While xml.Read
            Select Case xml.NodeType
                Case System.Xml.XmlNodeType.Element
                    Select Case LCase(xml.Name)
                        Case LCase("Notes")
                            Notes = xml.ReadString
                        Case LCase("Caption")
                            Caption = xml.ReadString
                        Case LCase("Stime")
                            Stime = Val(xml.ReadString)
                        Case LCase("Length")
                            Length = Val(xml.ReadString)
                        Case LCase("Volume")
                            Volume = xml.ReadString
                        Case LCase("wOctave")
                            wOctave = xml.ReadString
                        Case LCase("wIsVariableOctave")
                            wIsVariableOctave = CInt(xml.ReadString)
                    End Select
                Case System.Xml.XmlNodeType.EndElement
                    If LCase(xml.Name) = LCase(EndElementString) Then
                        Exit While
                    End If
            End Select
        End While
    End Sub
    Public Sub SaveToXML(xml As Xml.XmlTextWriter)
        xml.WriteElementString("Caption", Caption)
        xml.WriteElementString("Notes", Notes)
        xml.WriteElementString("Stime", Str(Stime))
        xml.WriteElementString("Length", Str(Length))
        xml.WriteElementString("Volume", Str(Volume))
        xml.WriteElementString("wOctave", Str(wOctave))
        xml.WriteElementString("wIsVariableOctave", Str(CInt(wIsVariableOctave)))
    End Sub
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    Public Sub New(IsVariableOctave As Boolean)
        wIsVariableOctave = IsVariableOctave
    End Sub

    ''' <summary>
    ''' Copies only Volume, Notes and Caption; Stime, Length and ID stay at their defaults. The
    ''' octave is fixed, so GetMidiNotes shifts every member by Octave*12.
    ''' </summary>
    Public Sub New(SrcObj As ChEvent_Chord_Class, Octave As Integer)
        Volume = SrcObj.Volume
        Notes = SrcObj.Notes
        Caption = SrcObj.Caption
        wIsVariableOctave = False
        wOctave = Octave
    End Sub

End Class
#End Region

#Region "        EVENT WRAPPER CLASS for note/chord EVENTS"
''' <summary>
''' Keeps the original event in whichever of ChordOBJ or NoteOBJ matches its type; the other stays
''' Nothing.
''' </summary>
Public Class ChEvent_Wrapper_Class
    Public Stime As Double
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Length As Double
    Public ID As Long
    Public ChordOBJ As ChEvent_Chord_Class
    Public NoteOBJ As ChEvent_Note_Class

    Public Sub New(SrcObj As Object)
        ' Any other type, including Nothing and octave-change events, leaves every field at its
        ' default.
        Select Case Util_EventsClass.GetEventType(SrcObj)
            Case Util_EventsClass.EventTypeEnum.Chord
                Dim ChordEv As ChEvent_Chord_Class = CType(SrcObj, ChEvent_Chord_Class)
                Stime = ChordEv.Stime
                Length = ChordEv.Length
                ID = ChordEv.ID
                ChordOBJ = ChordEv
            Case Util_EventsClass.EventTypeEnum.Note
                Dim NoteEv As ChEvent_Note_Class = CType(SrcObj, ChEvent_Note_Class)
                Stime = NoteEv.Stime
                Length = NoteEv.Length
                ID = NoteEv.ID
                NoteOBJ = NoteEv
        End Select
    End Sub
End Class
#End Region
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

Partial Public Class Util_EventsClass

    Public Enum EventTypeEnum
        NONE
        Note
        Chord
        Input_OctaveChange
    End Enum

    ''' <summary>
    ''' Matches exact runtime types only, so a subclass of either event class yields NONE, as does
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetEventType(testObj As Object) As EventTypeEnum


        If Not testObj Is Nothing Then
            If testObj.GetType Is GetType(ChEvent_Chord_Class) Then
                GetEventType = EventTypeEnum.Chord
                Exit Function
            Else
                If testObj.GetType Is GetType(ChEvent_Note_Class) Then
                    GetEventType = EventTypeEnum.Note
                    Exit Function
                Else
                    If testObj.GetType Is GetType(MiscEvent_ChangeOctave) Then
                        GetEventType = EventTypeEnum.Input_OctaveChange
                        Exit Function
                    End If
                End If
            End If
        End If
        GetEventType = EventTypeEnum.NONE
    End Function

End Class
