' Holds one MIDI channel's settings (patch, pan, volume, channel number, percussion flag, key) and
' its event list, and writes or reads them as XML, handing the event list to ChannelEventsClass.
' Setting patch, pan or volume stores the value and, when Midi has been assigned, sends it to that
' MIDI channel at once; without Midi the value is only kept.
Imports System.Xml

Public Class ChannelClass
    Public Midi As MidiApiClass
    Private wPatchN As Integer
    Private wPan As Integer
    Private wVolume As Integer
    Public Muted As Boolean
    Public MidiChannelN As Integer
    Public isPercussion As Boolean
    Public Events As New ChannelEventsClass

    Private ChannelKey As String

    Public Sub SaveToXML(ByVal xml As XmlTextWriter)

        xml.WriteElementString("PatchN", Str(wPatchN))
        xml.WriteElementString("Pan", Str(wPan))
        xml.WriteElementString("Volume", Str(wVolume))
        xml.WriteElementString("MidiChannelN", Str(MidiChannelN))
        ' CInt(True) is -1 in Visual Basic, so a percussion channel is saved as -1 and a normal
        ' one as 0; the load reverses this with CBool(CInt(...)).
        xml.WriteElementString("isPercussion", Str(CInt(isPercussion)))
        xml.WriteElementString("ChannelKey", ChannelKey)

        'Events
        xml.WriteStartElement("EventList")
        Events.SaveToXML(xml)
        xml.WriteEndElement() 'EventList

    End Sub

    ''' <summary>
    ''' Reads child elements in any order until an end tag named EndElementString, matching names
    ''' case-insensitively and skipping unknown ones; numbers are converted implicitly from text,
    ''' which accepts the leading space that Str writes.
    ''' </summary>
    Public Sub LoadFromXML(ByVal xml As XmlTextReader, ByVal EndElementString As String)
        Dim ElementName As String

        Do While xml.Read
            If xml.NodeType = XmlNodeType.Element Then
                'Get element name
                ElementName = LCase(xml.Name)
                'Read 
                If ElementName = LCase("PatchN") Then
                    wPatchN = xml.ReadString()
                ElseIf ElementName = LCase("Pan") Then
                    wPan = xml.ReadString()
                ElseIf ElementName = LCase("Volume") Then
                    wVolume = xml.ReadString()
                ElseIf ElementName = LCase("MidiChannelN") Then
                    MidiChannelN = xml.ReadString()
                ElseIf ElementName = LCase("isPercussion") Then
                    isPercussion = CBool(CInt(xml.ReadString()))
                ElseIf ElementName = LCase("ChannelKey") Then
                    ChannelKey = xml.ReadString()

                ElseIf ElementName = LCase("EventList") Then
                    ' The event list reader consumes up to its own EventList end tag, so this loop
                    ' resumes after it and never mistakes it for the outer end element.
                    Events.LoadFromXML(xml, "EventList")

                End If
                'Is current element the end element ?
            ElseIf xml.NodeType = XmlNodeType.EndElement Then
                If LCase(xml.Name) = LCase(EndElementString) Then Exit Do
            End If

        Loop
    End Sub

    Public ReadOnly Property Key As String
        Get
            Key = ChannelKey
        End Get
    End Property

    Public Sub New(ByVal wChannelKey As String)
        ChannelKey = wChannelKey
    End Sub

    ''' <summary>
    ''' Always returns an empty string.
    ''' </summary>
    Public ReadOnly Property PatchCaption() As String
        Get
            PatchCaption = ""
        End Get
    End Property

    ''' <summary>
    ''' Only this setter calls MuteChannel before sending the change; Pan and Volume send theirs
    ''' directly.
    ''' </summary>
    Public Property PatchN() As Integer
        Get
            PatchN = wPatchN
        End Get
        Set(ByVal value As Integer)
            wPatchN = value
            If Midi Is Nothing = False Then
                Midi.MuteChannel(MidiChannelN)
                Midi.SetChannelPatch(MidiChannelN, value)
            End If
        End Set
    End Property


    Public Property Pan() As Integer
        Get
            Pan = wPan
        End Get
        Set(ByVal value As Integer)
            wPan = value
            If Midi Is Nothing = False Then
                Midi.SetChannelPan(MidiChannelN, value)
            End If
        End Set
    End Property

    Public Property Volume() As Integer
        Get
            Volume = wVolume
        End Get
        Set(ByVal value As Integer)
            wVolume = value
            If Midi Is Nothing = False Then
                Midi.SetChannelVolume(MidiChannelN, value)
            End If
        End Set
    End Property

End Class
