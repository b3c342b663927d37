''' <summary>
''' A channel's note and chord objects in stored order, with a playback cursor. _NextEventPos is the
''' index GetNextEvent returns next; _CurEventPos is the index it returned last.
''' </summary>
Partial Public Class Util_EventsClass

#Region "Public Objects"
    'event objects
    Private _oEvents As New List(Of Object)
    Private _NextEventPos As Integer
    Private _CurEventPos As Integer

    'boolean flags
    Private _FlagSortParts As Boolean = False 'indicates that when eventupdated is true the parts need to be sorted
    Private _FlagEventUpdated As Boolean = False 'indicates that the channel events have been modified

    'events
    Event EventUpdated(ByVal EventData As Object) 'attach to this class event to detect when an event has been added or removed

    'functions
    Public Function AddObj(ByVal pData As Object) As Boolean
        'adds or modifies an obj in the object collection
        If Util_EventsClass.GetEventType(pData) <> EventTypeEnum.None Then
            'check if obj already belongs to oEvents
            For L_i As Integer = 0 To Me._oEvents.Count - 1
                ' Compares references. An event already in the list only raises EventUpdated, and
                ' _FlagEventUpdated is not set on this path.
                If Me._oEvents.Item(L_i) Is pData Then

                    RaiseEvent EventUpdated(pData)
                    Return True
                End If
            Next

            ' Appended at the end without sorting. Seek and GetNextEvent walk the list in stored
            ' order.
            Me._oEvents.Add(pData) 'else add it to the collection
            Me._FlagEventUpdated = True
            RaiseEvent EventUpdated(pData)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns False and raises nothing when pData is not in the list.
    ''' </summary>
    Public Function DeleteEvent(ByVal pData As Object) As Boolean
        If Me._oEvents.Remove(pData) = True Then
            Me._FlagEventUpdated = True
            Me.Seek(Util_EventsClass.GetEventStime(pData))
            RaiseEvent EventUpdated(pData)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets _NextEventPos to the index of the first event in stored order whose Stime is at least
    ''' pStime. If none qualifies it equals Count, and GetNextEvent returns Nothing.
    ''' </summary>
    Public Sub Seek(ByVal pStime As Double)
        Me._NextEventPos = 0
        Me._CurEventPos = 0
        For Each L_Obj In Me._oEvents
            If _NextEventPos > Me._oEvents.Count Then 'check if it gets the end of the list
                Exit For
            End If

            If Util_EventsClass.GetEventStime(L_Obj) >= pStime Then
                Exit For
            Else
                Me._NextEventPos += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' The cursors are left at -1 until Seek or InitPlayer sets them again.
    ''' </summary>
    Public Sub Clear()
        Me._oEvents.Clear()
        Me._NextEventPos = -1
        Me._CurEventPos = -1
    End Sub

    ''' <summary>
    ''' MemberwiseClone is shallow, so the copy refers to the same event list.
    ''' </summary>
    Function CreateExportData() As Util_EventsClass
        'clones the object
        Return Me.MemberwiseClone()
    End Function

    ''' <summary>
    ''' Largest Stime + Length, or 0 when empty; e.g. events ending at 4 and 6.5 give 6.5.
    ''' </summary>
    Function GetChannelLength() As Double
        'gets the end time of the latest element in the collection
        Dim retval As Double = 0
        For Each cEvent As Object In Me._oEvents
            retval = Math.Max(retval, util_GetEventLen(cEvent))
        Next

        Return retval
    End Function

    ''' <summary>
    ''' Unknown types report a start time of 0.
    ''' </summary>
    Public Shared Function GetEventStime(ByVal cEvent As Object) As Double
        Select Case Util_EventsClass.GetEventType(cEvent)
            Case Util_EventsClass.EventTypeEnum.Note
                Return CType(cEvent, ChEvent_Note_Class).Stime

            Case Util_EventsClass.EventTypeEnum.Chord
                Return CType(cEvent, ChEvent_Chord_Class).Stime

        End Select
        Return 0
    End Function

    Public Shared Function util_GetEventLen(ByVal cEvent As Object) As Double
        'return the length of the event
        Select Case Util_EventsClass.GetEventType(cEvent)
            Case Util_EventsClass.EventTypeEnum.Note
                With CType(cEvent, ChEvent_Note_Class)
                    Return .Stime + .Length
                End With
            Case Util_EventsClass.EventTypeEnum.Chord
                With CType(cEvent, ChEvent_Chord_Class)
                    Return .Stime + .Length
                End With
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Decides by start time only, with both ends included. For the range 4 to 8, events starting
    ''' at 4, 6 and 8 are removed, while one starting at 3.5 stays even if it lasts until 5.
    ''' </summary>
    Sub DeleteEvents(ByVal StartTime As Double, ByVal EndTime As Double)
        'deletes all events located between start time and end time
        Dim i As Integer 'counter
        Dim newE As New List(Of Object) 'stores events that will not be deleted
        For i = 0 To Me._oEvents.Count - 1
            Dim Stime As Double = Util_EventsClass.GetEventStime(Me._oEvents(i))
            If Not (Stime >= StartTime And Stime <= EndTime) Then 'check condition
                newE.Add(Me._oEvents(i))
            End If
        Next
        Me._oEvents.Clear() 'clear events
        Me._oEvents.AddRange(newE) 'add events not deleted

        Seek(StartTime)

        Me._FlagEventUpdated = True
        RaiseEvent EventUpdated(Nothing)
    End Sub
#End Region

#Region "Player Functions & Variables"
    Private PlayerMode_B As Boolean = False

    ''' <summary>
    ''' GetNextEvent returns Nothing unless pMode is True. The cursor goes back to the first event.
    ''' </summary>
    Sub InitPlayer(ByVal pMode As Boolean)
        Me.PlayerMode_B = pMode
        Me._NextEventPos = 0
    End Sub

    Function GetNextEvent() As Object
        If Me.PlayerMode_B = True Then
            While Me._NextEventPos < Me._oEvents.Count 'verifies that the position is not greater than the size of the recorded elements
                'return each element sequentially
                Dim curElement As Object = Me._oEvents(Me._NextEventPos)
                Me._CurEventPos = Me._NextEventPos
                Me._NextEventPos += 1
                Return curElement
            End While

            'return nothing when it gets to the end of the collection
            Return Nothing
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region "Properties"
    ReadOnly Property TotalEvents() As Integer
        'returns the number of events actually saved
        Get
            Return Me._oEvents.Count
        End Get
    End Property

    Property SortParts() As Boolean
        Get
            Return Me._FlagSortParts
        End Get
        Set(ByVal pSortPValue As Boolean)
            Me._FlagSortParts = pSortPValue
        End Set
    End Property

    ''' <summary>
    ''' Set by AddObj when a new item is added, by DeleteEvent and by DeleteEvents; nothing in this
    ''' class clears it.
    ''' </summary>
    ReadOnly Property _FlagUpdated() As Boolean
        Get
            Return Me._FlagEventUpdated
        End Get
    End Property
#End Region

#Region "Save & Load functions"
    ''' <summary>
    ''' Adds to the existing list without clearing it and stops at the end tag named XMLNodeName.
    ''' Failing to find the start element raises ArgumentException.
    ''' </summary>
    Public Sub LoadFromXml(ByVal xmlTextReader As System.Xml.XmlTextReader, ByVal XMLNodeName As String)
        Dim curEl As Object

        'start reading xml data
        Dim xmlerror As Exception
        Try
            Do Until xmlTextReader.IsStartElement(XMLNodeName) Or xmlTextReader.EOF
                xmlTextReader.Read()
            Loop
        Catch xmlerror
            Throw New ArgumentException("Error loading class object." & vbNewLine & XMLNodeName & " Element not found")
        End Try

        Dim curElementType As EventTypeEnum = EventTypeEnum.None
        Do While xmlTextReader.Read
            If xmlTextReader.NodeType = System.Xml.XmlNodeType.Element Then
                Select Case LCase(xmlTextReader.Name)
                    Case LCase("Event")
                        If xmlTextReader.MoveToAttribute("Item") Then 'get the attribute for the index
                            Dim pParts_Index As Integer = CInt(xmlTextReader.Value)
                            curElementType = IIf(LCase(xmlTextReader.GetAttribute("Type")) = "chord", EventTypeEnum.Chord, EventTypeEnum.Note)
                            Select Case curElementType
                                Case EventTypeEnum.Note
                                    curEl = New ChEvent_Note_Class(xmlTextReader, pParts_Index, "Event")
                                Case EventTypeEnum.Chord
                                    curEl = New ChEvent_Chord_Class(xmlTextReader, pParts_Index, "Event")
                            End Select

                            Me._oEvents.Add(curEl)
                        End If

                End Select
            ElseIf xmlTextReader.NodeType = System.Xml.XmlNodeType.EndElement Then
                If LCase(xmlTextReader.Name) = LCase(XMLNodeName) Then
                    Exit Do
                End If
            End If

        Loop

        RaiseEvent EventUpdated(Nothing)

    End Sub

    ''' <summary>
    ''' Writes each non-Nothing event as an Event element. Item counts only the events written, so
    ''' the indices run 0 to n-1 without gaps. The caller writes the enclosing element.
    ''' </summary>
    Public Sub SaveToXml(ByVal xmlTextWriter As System.Xml.XmlTextWriter)
        Dim curI As Integer = 0 'counter

        For Each cEvent As Object In Me._oEvents
            If Not cEvent Is Nothing Then
                xmlTextWriter.WriteStartElement("Event")
                xmlTextWriter.WriteAttributeString("Item", curI)
                Select Case Util_EventsClass.GetEventType(cEvent)
                    Case Util_EventsClass.EventTypeEnum.Note
                        xmlTextWriter.WriteAttributeString("Type", "note")
                        CType(cEvent, ChEvent_Note_Class).SaveToXml(xmlTextWriter)
                    Case Util_EventsClass.EventTypeEnum.Chord
                        xmlTextWriter.WriteAttributeString("Type", "chord")
                        CType(cEvent, ChEvent_Chord_Class).SaveToXml(xmlTextWriter)
                End Select
                xmlTextWriter.WriteEndElement()
                curI += 1
            End If
        Next

    End Sub

#End Region

End Class

#Region "Event Structures"


#End Region
