' Keeps a channel's events in a list sorted by start time, with a read cursor (SeekIndex) that
' players place with Seek and then step through, peeking with GetNextEvent_Stime and taking with
' GetNextEvent. AddEvent and DeleteEvents shift the cursor so it stays on the same event after an
' insert or removal. Events are note or chord objects, read through ChEvent_Wrapper_Class for
' start time and length, and saved to or rebuilt from XML as one Event element each.
Imports System.Xml

Public Class ChannelEventsClass
    Public ReadOnly Property TotalEvents() As Integer
        Get
            TotalEvents = EventsList.Count
        End Get
    End Property

    Private EventsList As New ArrayList
    ''' <summary>
    ''' -1 means no current event; privateGetNextEvent returns Nothing for it and for any index past
    ''' the end.
    ''' </summary>
    Private SeekIndex As Integer = -1
    Private IDCounter As Integer = 0
    Public ManageIDs As Boolean = True

    Sub ClearEvents()
        EventsList.Clear()
        SeekIndex = -1
    End Sub

    ''' <summary>
    ''' Inserts before the first event whose start time is equal or later, so among equal times the
    ''' newest comes first: adding 2 to [0, 2, 5] puts it at index 1. With ManageIDs on, note and
    ''' chord events get the next ID.
    ''' </summary>
    Sub AddEvent(ByVal wEvent As Object)
        Dim TempObj As New ChEvent_Wrapper_Class(wEvent)
        Dim ObjWrap As ChEvent_Wrapper_Class
        If ManageIDs Then
            Select Case Util_EventsClass.GetEventType(wEvent)
                Case Util_EventsClass.EventTypeEnum.Note
                    TempObj.NoteOBJ.ID = IDCounter
                Case Util_EventsClass.EventTypeEnum.Chord
                    TempObj.ChordOBJ.ID = IDCounter
            End Select
            IDCounter += 1
        End If
        'Loop through list and find a ChEvent_Note_Class with higher Stime

        'Add to List
        Dim i As Integer = 0
        For Each EventE In EventsList

            ObjWrap = New ChEvent_Wrapper_Class(EventE)
            If TempObj.Stime <= ObjWrap.Stime Then
                EventsList.Insert(i, wEvent)
                ' An insert at or before the cursor pushes the current event one place right, so
                ' the cursor follows it.
                If i <= SeekIndex Then
                    SeekIndex += 1
                End If
                Exit Sub
            End If

            i += 1
        Next


        'Add
        EventsList.Add(wEvent)

    End Sub

    ''' <summary>
    ''' Places the cursor on the first event starting at or after wTime, e.g. Seek(3) on [0, 2, 5]
    ''' gives index 2; if none does, the cursor stays -1.
    ''' </summary>
    Sub Seek(ByVal wTime As Double)
        Dim i As Integer = 0
        SeekIndex = -1
        For Each EventX In EventsList
            If New ChEvent_Wrapper_Class(EventX).Stime >= wTime Then
                SeekIndex = i
                Exit Sub
            End If
            i += 1
        Next
    End Sub

    Private Function privateGetNextEvent() As Object
        If SeekIndex > EventsList.Count - 1 Or SeekIndex < 0 Then Return Nothing

        Return EventsList.Item(SeekIndex)

    End Function
    Function GetNextEvent() As Object
        GetNextEvent = privateGetNextEvent()

        SeekIndex += 1

    End Function
    ''' <summary>
    ''' Peeks without moving the cursor; -1 signals no more events, which ChannelPlayerClass uses to
    ''' end its loop.
    ''' </summary>
    Function GetNextEvent_Stime() As Double
        Dim X As Object
        X = privateGetNextEvent()
        If X Is Nothing Then Return -1
        Return New ChEvent_Wrapper_Class(X).Stime
    End Function
    ''' <summary>
    ''' Removes events starting within [Stime, EndTime], inclusive; sorting makes them one block,
    ''' ending at the first later event or the list end. Example: on [0, 2, 4, 6, 8],
    ''' DeleteEvents(2, 5) finds start 1 and end 3 and leaves [0, 6, 8].
    ''' </summary>
    Sub DeleteEvents(ByVal Stime As Double, ByVal EndTime As Double)
        Dim X As Object
        Dim Obj As ChEvent_Wrapper_Class
        Dim i As Integer = 0
        Dim StartIndex As Integer = -1
        Dim EndIndex As Integer = -1
        'Loop to find start
        For Each X In EventsList

            Obj = New ChEvent_Wrapper_Class(X)
            If Obj.Stime >= Stime Then
                If Obj.Stime <= EndTime Then
                    If StartIndex = -1 Then StartIndex = i
                Else
                    EndIndex = i
                    Exit For
                End If
            End If

            i += 1
        Next

        If EndIndex = -1 Then EndIndex = i

        If StartIndex = -1 Then Exit Sub

        'Remove
        Dim RemoveCount As Integer = EndIndex - StartIndex
        If RemoveCount <= 0 Then Exit Sub

        EventsList.RemoveRange(StartIndex, RemoveCount)
        ' Keeps the cursor on the same event, as AddEvent does; inside the removed block it moves
        ' to the first event after it.
        If SeekIndex >= EndIndex Then
            SeekIndex -= RemoveCount
        ElseIf SeekIndex > StartIndex Then
            SeekIndex = StartIndex
        End If


    End Sub

    ''' <summary>
    ''' The latest end time (start plus length) of any event, or 0 for an empty list.
    ''' </summary>
    Function GetChannelLength() As Double
        Dim Obj As ChEvent_Wrapper_Class
        Dim LastEventL As Double = 0
        For Each X In EventsList
            Obj = New ChEvent_Wrapper_Class(X)

            If Obj.Length + Obj.Stime > LastEventL Then LastEventL = Obj.Length + Obj.Stime

        Next
        Return LastEventL
    End Function

    Sub New()
        EventsList.Capacity = 100
    End Sub

    ''' <summary>
    ''' Item is the event's position in the list; only note and chord events get a Type attribute
    ''' and content.
    ''' </summary>
    Public Sub SaveToXML(ByVal xml As XmlTextWriter)

        Dim i As Integer = 0

        For Each MusEvent In EventsList

            xml.WriteStartElement("Event")
            xml.WriteAttributeString("Item", i)

            Dim ECTRL As New ChEvent_Wrapper_Class(MusEvent)

            Select Case Util_EventsClass.GetEventType(MusEvent)
                Case Util_EventsClass.EventTypeEnum.Note
                    xml.WriteAttributeString("Type", "note")
                    ECTRL.NoteOBJ.SaveToXML(xml)
                Case Util_EventsClass.EventTypeEnum.Chord
                    xml.WriteAttributeString("Type", "chord")
                    ECTRL.ChordOBJ.SaveToXML(xml)
            End Select

            xml.WriteEndElement() 'Event

            i += 1
        Next
    End Sub

    Public Sub LoadFromXML(ByVal xml As XmlTextReader, ByVal EndElementString As String)
        IDCounter = 0
        SeekIndex = -1
        EventsList.Clear()
        ' An empty EventList element has no end tag, so reading on would run past it into the
        ' parent's content.
        If xml.IsEmptyElement = True Then Exit Sub


        Do While xml.Read

            If xml.NodeType = XmlNodeType.Element Then
                'Is it an event ?
                If LCase(xml.Name) = LCase("Event") Then
                    ' Events without a Type attribute are skipped; an unknown Type is skipped too
                    ' but still advances IDCounter.
                    If xml.MoveToAttribute("Type") = True Then
                        Select Case LCase(Trim(xml.Value))
                            Case "note"
                                Dim X As New ChEvent_Note_Class(xml, IDCounter, "Event")
                                AddEvent(X)

                            Case "chord"
                                Dim X As New ChEvent_Chord_Class(xml, IDCounter, "Event")
                                AddEvent(X)

                        End Select
                        IDCounter += 1
                    End If
                End If

            ElseIf xml.NodeType = XmlNodeType.EndElement Then
                If LCase(xml.Name) = LCase(EndElementString) Then Exit Do
            End If
        Loop
    End Sub
End Class
