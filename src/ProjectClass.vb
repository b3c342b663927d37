' Holds a song project: a collection of MIDI channels (ten by default) of note and chord events, a
' clock, a tempo, keyboard chord presets, a drum pattern and an undo/redo history, and drives
' playback, recording, saving and export. The constructor builds the default channels and chords.
' InitPlayback or InitRecorder must run before Play or Record, because they create the drum player
' that those methods start. Stop shuts down the drum thread and, after a recording, snapshots the
' target channel for undo before merging the take. Projects round-trip through an XML "Project"
' element, and both exports walk each channel's events with Seek and GetNextEvent.
Imports System.Xml
Public Class ProjectClass

#Region "Project Properties and Variables"
    'default limits
    Const Def_MinBPM As Single = 32
    Const Def_MaxBPM As Single = 248
    'Structures
    Public Structure ProjectSettings_Struct
        ''' <summary>
        ''' When True, Record mutes the target channel and Stop deletes the recorded time span
        ''' before merging; the constructor sets it to True.
        ''' </summary>
        Dim Rec_Overwrite As Boolean 'overwrite events when recording
    End Structure
    'Classes
    Class UndoClass
        Enum UndoType_Enum
            ChannelEventChange
            Other
        End Enum
        Public UndoType As UndoType_Enum
        Public ChannelKey As String
        Public Caption As String
        Public StateXMLString As String
    End Class

    ''' <summary>
    ''' Shared with Player, every channel and the keyboard player; SetupMidiOutputDevice pushes each
    ''' channel's pan, volume and patch into it.
    ''' </summary>
    Public MidiOutput As MidiApiClass 'reference to midi output device
    ''' <summary>
    ''' Items are ChannelClass; lookups in this class match each item's Key property rather than the
    ''' Collection key (see Util_GetChannelByKEY).
    ''' </summary>
    Public Channels As New Collection 'collection of channelclass
    ''' <summary>
    ''' The same clock instance goes to Player, the drum player and the recorder, so pausing or
    ''' setting it moves all of them together.
    ''' </summary>
    Public Clock As New ClockClass 'Project clock
    'player
    Public WithEvents Player As New PlayerClass

    'Undo
    Dim UndoCol As New Stack
    ''' <summary>
    ''' Both stacks hold UndoClass items; the newest entry is on top and is what the caption
    ''' properties peek at.
    ''' </summary>
    Dim RedoCol As New Stack

    ''' <summary>
    ''' Raised after undo or redo restores a snapshot, so listeners can reload the affected kind of
    ''' data.
    ''' </summary>
    Event Undo_UpdateProject(ByVal undoType As UndoClass.UndoType_Enum)
    ''' <summary>
    ''' Raised on every undo_AddUNDO call, so listeners can refresh the captions from
    ''' undo_UNDOCaption and undo_REDOCaption.
    ''' </summary>
    Event Undo_UpdateLabels()

    Event TempoChanged()
    Event FileNameChanged()

    ''' <summary>
    ''' Public field; assigning it directly skips the FileNameChanged event that the Filename
    ''' property raises.
    ''' </summary>
    Public wFilename As String 'filename of project
    Private wActivated As Boolean 'project activated
    Private wFileChanged As Boolean 'file changed, need save?

    ''' <summary>
    ''' isPlaying and isRecording are never both set: Play, Record, InitPlayback and InitRecorder
    ''' exit if either is True, and Stop clears them.
    ''' </summary>
    Private isPlaying As Boolean
    Private isRecording As Boolean
    ''' <summary>
    ''' Copied from SelectedChannel in InitRecorder, so Stop merges the take into the channel that
    ''' was selected when recording began.
    ''' </summary>
    Private RecChannel As String
    ''' <summary>
    ''' Clock time when Record started; with overwrite on, Stop deletes events from this time up to
    ''' the clock time at stop.
    ''' </summary>
    Private RecStime As Double

    'Drum Player
    Public DrumPattern_XMLString As String
    Public DrumPattern_FileName As String
    ''' <summary>
    ''' Replaced by every util_InitDrumPlayer call, so any earlier pattern state is discarded.
    ''' </summary>
    Private DrumPlayer As DPatternPlayerClass
    Private DrumPlayerThread As Threading.Thread
    ''' <summary>
    ''' Polled by DrumPlayer_ThreadPROC; setting it True ends that loop after its current pass.
    ''' </summary>
    Private DrumPlayerThread_StopFlag As Boolean

    'ProjectSettings
    Public Settings As ProjectSettings_Struct

    'Keyboard Input
    Public KeyboardChordSettings(10) As ChEvent_Chord_Class 'stores the predefined chords of the keyboard
    Public KeyboardInput As New KeyboardInputClass 'detects and handles the users inputs
    Public KeyboardInput_Player As KeyboardInput_PlayerClass
    Public KeyboardInput_Recorder As KeyboardInput_RecorderClass
    Public KeyboardSetup As New KeyboardSetupClass 'stores the keyboard setup

    Private wKeyboardPreset As String 'preset of key & chords setup
    ''' <summary>
    ''' "0" matches the Key of the first channel the constructor creates.
    ''' </summary>
    Public SelectedChannel As String = "0" 'tracks which channel to record when recording

    Property FileChanged() As Boolean
        Get
            Return Me.wFileChanged
        End Get
        Set(ByVal value As Boolean)
            Me.wFileChanged = value
        End Set
    End Property
    Public Property Filename As String
        Get
            Return Me.wFilename
        End Get
        Set(ByVal value As String)
            Me.wFilename = value
            RaiseEvent FileNameChanged()
        End Set
    End Property

    Private wBPM As Single
    Public Property BPM As Single
        Get
            Return Me.wBPM
        End Get
        Set(ByVal Value As Single)
            ' For example, 20 becomes 32 and 300 becomes 248; the clamped value is then passed to
            ' both clocks.
            If Value < Def_MinBPM Then
                Value = Def_MinBPM
            End If

            If Value > Def_MaxBPM Then
                Value = Def_MaxBPM
            End If

            Me.wBPM = Value
            'update the clock
            Me.Clock.BPM = Value
            'update the KeyboardInput_Player internal clock BPM
            Me.KeyboardInput_Player.wClock.BPM = Value
            'notifies the tempo change
            RaiseEvent TempoChanged()
        End Set
    End Property

#End Region

#Region "New class constructor"
    ''' <summary>
    ''' The order matters: KeyboardInput_Player must exist before BPM is assigned at the end,
    ''' because the BPM setter writes that player's clock.
    ''' </summary>
    Public Sub New(ByVal MidiOutput_Obj As MidiApiClass)
        Me.MidiOutput = MidiOutput_Obj

        ' The player gets the project's clock rather than its own, so seeking the project clock
        ' also moves playback.
        Me.Player.Midi = MidiOutput_Obj
        Me.Player.wClock = Me.Clock

        Me.KeyboardSetup.ChordsOctave = 1
        Me.KeyboardSetup.NotesOctave = 2

        'Create Keyboard Input Players
        Me.KeyboardInput_Player = New KeyboardInput_PlayerClass(Me.KeyboardInput, Me.KeyboardSetup)
        ' This recorder is replaced by a fresh one in each InitRecorder call.
        Me.KeyboardInput_Recorder = New KeyboardInput_RecorderClass(Me.KeyboardInput, Me.KeyboardSetup)


        'define the Key listener for the Keyboard Player object
        Me.KeyboardInput_Player.Midi = MidiOutput_Obj
        Me.KeyboardInput_Player.PlayEventOBJ = New Util_EventRaiserClass
        ' Adds the keyboard player's event raiser to KeyboardInput's collection under the key
        ' "KeyInput_Player OBJ".
        Me.KeyboardInput.EventRaiserOBJsCollection.Add(Me.KeyboardInput_Player.PlayEventOBJ, "KeyInput_Player OBJ")

        'Project
        Me.Settings.Rec_Overwrite = True 'initialize the ProjectSettings

        Dim curChannel As ChannelClass
        For i As Integer = 0 To 8 'do not redim midi channel 9 = percussion channel
            ' For non-negative numbers Str adds a leading space, so Trim gives channel keys "0" to
            ' "8"; the Collection key on the Add line keeps the space, e.g. " 3".
            curChannel = New ChannelClass(Trim(Str(i)))
            curChannel.Midi = MidiOutput_Obj
            curChannel.MidiChannelN = i
            curChannel.Volume = 100
            curChannel.Pan = 64
            curChannel.isPercussion = False
            Me.Channels.Add(curChannel, Str(i))
        Next

        ' MIDI channel 9 is the General MIDI percussion channel; it is built separately so it can
        ' be flagged isPercussion, which Stop and both exports treat differently.
        curChannel = New ChannelClass(Trim(Str(9)))
        curChannel.Midi = MidiOutput_Obj
        curChannel.Volume = 100
        curChannel.Pan = 64
        curChannel.MidiChannelN = 9
        curChannel.isPercussion = True
        Me.Channels.Add(curChannel, Str(9))

        ' Set through the property so the clamp runs and both clocks and TempoChanged get the
        ' tempo.
        Me.BPM = 100

        ' Fills chord presets 0 to 6; slots 7 to 10 stay Nothing until a project loads them.
        New_LoadKeysChords()
    End Sub
#End Region

#Region "Keyboard setup functions"
    ''' <summary>
    ''' Each entry is a root note and an optional suffix separated by one space. The root becomes a
    ''' note number through Util_GetNoteN_From_Caption; the suffix is matched, ignoring case,
    ''' against Global_ChordType; and the chord type's note offsets are written as text in the
    ''' "Fmt01:" format.
    ''' </summary>
    Private Sub New_LoadKeysChords()
        ' The suffix "°" is matched like any other suffix against the chord types.
        Dim CMajor() As String = {"C", "D m", "E m", "F", "G", "A m", "B °"}
        Dim ChordFmt As String

        'Load Major keys as chords
        For i As Integer = 0 To 6
            Dim ChEvObj As New ChEvent_Chord_Class(True)
            ChordFmt = "Fmt01:"

            ChEvObj.Caption = Replace(CMajor(i), " ", "")
            ChEvObj.Volume = 100
            Dim ChordParts() As String = Split(CMajor(i), " ") 'split the string

            ' An entry with two or more spaces gives an upper bound of 2 or more and ends in the
            ' exception in the Else branch.
            If ChordParts.GetUpperBound(0) = 1 Or ChordParts.GetUpperBound(0) = 0 Then
                ' For a bare root such as "C", ReDim Preserve leaves ChordParts(1) as Nothing,
                ' which Trim turns into "", so it matches a chord type whose Suffix is empty, if
                ' one exists.
                If ChordParts.GetUpperBound(0) = 0 Then ReDim Preserve ChordParts(2)

                Dim KeyNoteBase As Integer = Util_Chords.Util_GetNoteN_From_Caption(Trim(ChordParts(0)))

                ' -1 means the root caption was not recognized.
                If KeyNoteBase = -1 Then Throw New ArgumentException("Invalid chord string: " & CMajor(i))

                'find the matching chord type
                For j1 As Integer = 0 To Util_Chords.Global_ChordType.Length - 1
                    If LCase(Util_Chords.Global_ChordType(j1).Suffix) = LCase(Trim(ChordParts(1))) Then
                        For Each n As Integer In Util_Chords.Global_ChordType(j1).Notes
                            ' Each tone is " 0.0: " plus Str of the note number plus " ,", so a
                            ' root of 0 with offsets 0, 4, 7 gives "Fmt01: 0.0:  0 , 0.0:  4 ,
                            ' 0.0:  7 ,", and the trailing comma is then cut; every tone starts at
                            ' 0.0.
                            ChordFmt &= " 0.0: " & Str(KeyNoteBase + n) & " ,"
                        Next

                        If Microsoft.VisualBasic.Right(ChordFmt, 1) = "," Then
                            ChordFmt = Microsoft.VisualBasic.Left(ChordFmt, Len(ChordFmt) - 1)
                        End If

                        ' Only the first matching chord type is used; if none matches, Notes stays
                        ' "Fmt01:" with no tones.
                        Exit For
                    End If
                Next

                ChEvObj.Notes = ChordFmt
                Me.KeyboardChordSettings(i) = ChEvObj
            Else
                Throw New ArgumentException("Invalid chord string: " & CMajor(i))
            End If
        Next


    End Sub

    Public Property KeyboardPreset() As String
        Get
            Return Me.wKeyboardPreset
        End Get
        Set(ByVal value As String)
            Me.wKeyboardPreset = value
        End Set
    End Property
#End Region

#Region "DrumPlayer Init"
    ''' <summary>
    ''' Called by InitPlayback, InitRecorder and the drum export. It resets the stop flag, builds a
    ''' drum player on the project clock starting at time 0, loads the pattern XML and starts a
    ''' background thread to drive it.
    ''' </summary>
    Private Sub util_InitDrumPlayer()
        Me.DrumPlayerThread_StopFlag = False
        Me.DrumPlayer = New DPatternPlayerClass(Me.MidiOutput, Me.Clock)
        Me.DrumPlayer.StartTime = 0

        ' Exits with a drum player but no thread; Stop and the export both allow DrumPlayerThread
        ' to be Nothing.
        If Me.DrumPattern_XMLString = "" Then Exit Sub
        Dim xmlStream As New System.IO.StringReader(Me.DrumPattern_XMLString)
        Dim xmlTextReader As New XmlTextReader(xmlStream)
        ' With no resolver, the reader does not fetch external resources such as DTDs.
        xmlTextReader.XmlResolver = Nothing
        Dim xmlerror As Exception
        Try
            ' Moves forward until the reader is on the DrumPattern start element or reaches the
            ' end of input; only an exception thrown while reading goes to the Catch.
            Do Until xmlTextReader.IsStartElement("DrumPattern") Or xmlTextReader.EOF
                xmlTextReader.Read()
            Loop
        Catch xmlerror
            MsgBox("Error: DrumPattern element not found")
            Exit Sub
        End Try
        'LoadPatterFromXML should halt on the element after "DrumPattern"
        If Me.DrumPlayer.LoadPatternFromXML(xmlTextReader, "DrumPattern") = False Then
            ' A load failure is reported, but the thread below is still started.
            MsgBox("Error loading pattern")
        End If

        'Start the thread
        Me.DrumPlayerThread = New Threading.Thread(AddressOf DrumPlayer_ThreadPROC)
        ' The thread runs until Stop or the drum export sets DrumPlayerThread_StopFlag.
        Me.DrumPlayerThread.Start()
    End Sub

    ''' <summary>
    ''' Calls PlayProc, then sleeps about 2 ms, repeating until the stop flag is set.
    ''' </summary>
    Private Sub DrumPlayer_ThreadPROC()
        Do While Me.DrumPlayerThread_StopFlag = False
            Me.DrumPlayer.PlayProc()
            Threading.Thread.Sleep(2)
        Loop
    End Sub

#End Region

#Region "Project Playback Functions"
    ''' <summary>
    ''' Must run before Play, because Play calls DrumPlayer.Start on the drum player built here.
    ''' </summary>
    Sub InitPlayback()
        If Me.isPlaying = True Or Me.isRecording = True Then Exit Sub
        Me.Player.Init(Channels)

        Me.util_InitDrumPlayer()
    End Sub

    Public Sub InitRecorder()
        'init recording
        If Me.isPlaying = True Or Me.isRecording = True Then Exit Sub
        ' A new recorder for each take, so events from an earlier take are not merged again.
        Me.KeyboardInput_Recorder = New KeyboardInput_RecorderClass(Me.KeyboardInput, Me.KeyboardSetup)
        Me.KeyboardInput_Recorder.wClock = Me.Clock
        Me.RecChannel = Me.SelectedChannel

        Me.Player.Init(Me.Channels)
        ' Muting keeps the channel's old events from sounding under the new take; Stop unmutes the
        ' channel after merging.
        If Settings.Rec_Overwrite = True Then
            Util_GetChannelByKEY(Me.SelectedChannel).Muted = True
        End If

        Me.util_InitDrumPlayer()
    End Sub

    Sub Seek(ByVal TimePos As Double)
        'seek to a moment in time position
        If TimePos > Me.GetProjectLength Then TimePos = Me.GetProjectLength()
        If TimePos < 0 Then TimePos = 0

        ' Stop shuts down the drum thread and clears isPlaying, which lets InitPlayback and Play
        ' run again from the new position.
        If Me.isPlaying = True Then
            Me.Stop()
            Me.Clock.SetTime(TimePos)

            Me.InitPlayback()
            Me.Player.Seek(TimePos)

            Me.Play()
        ElseIf Me.isRecording = False Then
            Me.Clock.SetTime(TimePos)
            Me.Player.Seek(TimePos)
        End If
    End Sub

    ''' <summary>
    ''' Starts the player, the drum player and then the clock; InitPlayback must have run first.
    ''' </summary>
    Sub Play()
        If Me.isPlaying = True Or Me.isRecording = True Then Exit Sub
        Me.Player.Play()
        Me.DrumPlayer.Start()
        Me.Clock.Start()
        Me.isPlaying = True
    End Sub

    Sub Record()
        If Me.isPlaying = True Or Me.isRecording = True Then Exit Sub
        ' Read before the clock starts, so it is the exact start time of the take.
        Me.RecStime = Me.Clock.CurTime
        Me.KeyboardInput_Recorder.Start()

        Me.Player.Play()
        Me.DrumPlayer.Start()
        Me.Clock.Start()
        Me.isRecording = True
    End Sub

    Sub [Stop]()
        ' Pausing first freezes CurTime, which the overwrite deletion below uses as the end of the
        ' take; this also runs when nothing is playing.
        Me.Clock.Pause()

        'Stop the drumplayer thread
        If Not Me.DrumPlayer Is Nothing Then
            Me.DrumPlayer.Stop()
            Me.DrumPlayerThread_StopFlag = True
            If Not Me.DrumPlayerThread Is Nothing Then
                If Me.DrumPlayerThread.IsAlive = True Then
                    ' Waits at most 1000 ms; if the thread has not ended by then, Stop continues
                    ' anyway.
                    Me.DrumPlayerThread.Join(1000)
                End If
            End If
        End If

        ' Silences every non-percussion channel on the output device so no notes are left
        ' sounding.
        If isPlaying = True Or isRecording = True Then
            'make sure to stop all the channels
            For Each curChannel As ChannelClass In Channels
                If curChannel.isPercussion = False Then
                    Me.MidiOutput.MuteChannel(curChannel.MidiChannelN)
                End If
            Next
        End If

        If isPlaying = True Then
            Player.Stop()
            Me.isPlaying = False
        End If

        If isRecording = True Then
            Me.KeyboardInput_Recorder.Stop()
            Me.Player.Stop()

            ' Merging also runs on an empty take when overwrite is on, because overwrite still
            ' deletes the recorded span.
            If Me.KeyboardInput_Recorder.TotalRecordedEvents > 0 Or Settings.Rec_Overwrite = True Then
                ' The snapshot is taken before deleting and merging, so undo restores the channel
                ' as it was before the take.
                undo_AddUNDO(UndoClass.UndoType_Enum.ChannelEventChange, "recording", RecChannel)
                Dim curChannel As ChannelClass = Util_GetChannelByKEY(RecChannel)
                If Settings.Rec_Overwrite = True Then
                    ' Deletes events whose start time lies in [RecStime, CurTime], with both ends
                    ' included.
                    curChannel.Events.DeleteEvents(Me.RecStime, Me.Clock.CurTime)
                End If
                Me.KeyboardInput_Recorder.AddEventsToChannel(curChannel)
                curChannel.Muted = False
            End If
            ' Marked as changed after any recording, even one that merged nothing.
            Me.wFileChanged = True
            Me.isRecording = False
        End If
    End Sub

    ''' <summary>
    ''' Largest end time (start plus length) over all channels, or 0 with no events; channels ending
    ''' at 6 and 9.5 give 9.5.
    ''' </summary>
    Function GetProjectLength() As Double
        Dim cLength As Double = 0
        For Each curChannel As ChannelClass In Channels
            If curChannel.Events.GetChannelLength > cLength Then
                cLength = curChannel.Events.GetChannelLength
            End If
        Next
        Return cLength
    End Function

#End Region

#Region "Project Activate/Deactivate/Save/Load Functions"
    ''' <summary>
    ''' Runs only while not activated; it calls the form first, then resends every channel's pan,
    ''' volume and patch to the output device.
    ''' </summary>
    Public Sub ActivateProject(ByVal frmMainObj As frmMain)
        If Me.Activated = False Then
            'activates this project
            frmMainObj.ActivateProject()
            Me.SetupMidiOutputDevice()

            Me.wActivated = True
        End If

    End Sub

    Public Sub SetupMidiOutputDevice()
        For Each curChannel As ChannelClass In Me.Channels
            Me.MidiOutput.SetChannelPan(curChannel.MidiChannelN, curChannel.Pan)
            Me.MidiOutput.SetChannelVolume(curChannel.MidiChannelN, curChannel.Volume)
            Me.MidiOutput.SetChannelPatch(curChannel.MidiChannelN, curChannel.PatchN)
        Next
    End Sub

    Public ReadOnly Property Activated() As Boolean
        Get
            Return Me.wActivated
        End Get
    End Property

    ''' <summary>
    ''' Stops any playback or recording so the drum thread does not keep running after deactivation.
    ''' </summary>
    Public Sub DeactivateProject(ByVal frmMainObj As frmMain)
        If Activated = True Then
            frmMainObj.DeActivateProject()

            If Me.isPlaying = True Or Me.isRecording = True Then
                Me.Stop()
            End If

            Me.wActivated = False
        End If
    End Sub

    ''' <summary>
    ''' The XML is fully written to a temporary file before the target is touched; the temporary
    ''' file is deleted in Finally whether or not the copy worked. Filename and FileChanged change
    ''' only on success.
    ''' </summary>
    Public Function SaveProject(ByVal Filename As String) As Boolean
        Dim retval As Boolean = True

        Dim TfileName As String = System.IO.Path.GetTempFileName()
        Me.SaveToXML_String(TfileName)
        Try
            My.Computer.FileSystem.CopyFile(TfileName, Filename, True)
        Catch ex As Exception
            retval = False
        Finally
            My.Computer.FileSystem.DeleteFile(TfileName)
        End Try

        If retval = True Then
            Me.Filename = Filename
            Me.wFileChanged = False
        End If

        Return retval
    End Function

    Public Function LoadProject(ByVal Filename As String) As Boolean
        Dim retval As Boolean
        ' An empty XMLString makes LoadFromXml read from the file.
        retval = Me.LoadFromXml(Filename, "")
        If retval = True Then
            Me.Filename = Filename
            Me.wFileChanged = False
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Reads from the file when Filename is not empty, otherwise from XMLString; returns False only
    ''' when no Project element is found.
    ''' </summary>
    Private Function LoadFromXml(ByVal Filename As String, ByVal XMLString As String) As Boolean
        Dim xmlTextReader As XmlTextReader
        If Not Filename = "" Then
            'Create an XML reader for this file.
            xmlTextReader = New XmlTextReader(Filename)
        Else
            Dim xmlStream As New System.IO.StringReader(XMLString)
            xmlTextReader = New XmlTextReader(xmlStream)
        End If
        xmlTextReader.XmlResolver = Nothing

        'start reading xml data
        Dim xmlerror As Exception
        Try 'test if the desired node "Project" is found
            Do Until xmlTextReader.IsStartElement("Project") Or xmlTextReader.EOF
                xmlTextReader.Read()
            Loop
            ' Throwing here sends the not-found case into the same Catch as read errors.
            If xmlTextReader.EOF Then Throw New XmlException("Project element not found")
        Catch xmlerror
            MsgBox("Error loading file" & vbNewLine & "Project element not found", MsgBoxStyle.Critical)
            xmlTextReader.Close()
            Return False
        End Try

        'Parse
        Me.Channels.Clear()
        ' Elements are matched by name, ignoring case; parsing stops at the closing Project tag
        ' through EXIT_DO, or at end of input.
        Do While xmlTextReader.Read
            If xmlTextReader.NodeType = XmlNodeType.Element Then
                Select Case LCase(xmlTextReader.Name)
                    Case LCase("BPM")
                        ' Val reads the leading number, then the setter clamps it, so "300"
                        ' becomes 248.
                        Me.BPM = Val(xmlTextReader.ReadString())
                    Case LCase("KeyboardPreset")
                        Me.KeyboardPreset = xmlTextReader.ReadString
                    Case LCase("DrumPattern_XMLString")
                        Me.DrumPattern_XMLString = xmlTextReader.ReadString()
                    Case LCase("DrumPattern_FileName")
                        Me.DrumPattern_FileName = xmlTextReader.ReadString()
                    Case LCase("SelectedChannel")
                        Me.SelectedChannel = xmlTextReader.ReadString()

                    Case LCase("ProjectSettings_RecOverwrite")
                        ' Saved as Str(CInt(value)), i.e. " -1" for True and " 0" for False; CInt
                        ' turns these back into -1 or 0, which become True or False.
                        Me.Settings.Rec_Overwrite = CInt(xmlTextReader.ReadString)
                    Case LCase("KeyChordSetting")
                        If xmlTextReader.MoveToAttribute("Item") Then 'moves the reader to the attribute containing the channel key
                            'read channel key
                            Dim KeyChordN As Integer
                            Try
                                KeyChordN = CInt(xmlTextReader.Value)
                            Catch ex As Exception
                                KeyChordN = -1
                            End Try
                            ' Only slots 0 to 10 are accepted; a non-numeric Item gives -1 and is
                            ' skipped.
                            If KeyChordN >= Me.KeyboardChordSettings.GetLowerBound(0) And KeyChordN <= Me.KeyboardChordSettings.GetUpperBound(0) Then
                                Me.KeyboardChordSettings(KeyChordN) = New ChEvent_Chord_Class(xmlTextReader, KeyChordN, "KeyChordSetting")
                            End If
                        End If
                    Case LCase("Channel")
                        If xmlTextReader.MoveToAttribute("Item") Then 'moves the reader to the attribute containing the channel key
                            'reading channel data
                            'read channel key
                            Dim tchKey As Integer
                            Dim tchStr As String
                            Try
                                ' A non-numeric Item becomes key 0. SaveToXML_String writes each
                                ' channel's position (0, 1, 2...) as Item, so reloaded keys follow
                                ' collection order.
                                tchKey = CInt(xmlTextReader.Value)
                            Catch ex As Exception
                                tchKey = 0
                            End Try
                            tchStr = Trim(Str(tchKey))
                            For Each CurChannel As ChannelClass In Me.Channels
                                If CurChannel.Key = tchStr Then
                                    ' On a duplicate key, Count + 1 is used instead, e.g. with 3
                                    ' channels already loaded the key becomes "4".
                                    tchStr = Trim(Str(Me.Channels.Count + 1)) 'reassign an available key #
                                    MsgBox("Duplicated channel key: " & tchStr & vbNewLine & "Key will be replaced")
                                    Exit For
                                End If
                            Next
                            'create channel
                            Dim newChannel As New ChannelClass(tchStr)
                            ' LoadFromXML reads the channel's content from the reader; the output
                            ' device is attached afterwards.
                            newChannel.LoadFromXML(xmlTextReader, "Channel")
                            newChannel.Midi = Me.MidiOutput
                            Me.Channels.Add(newChannel, tchStr)
                        End If
                End Select
            ElseIf xmlTextReader.NodeType = XmlNodeType.EndElement Then
                If LCase(xmlTextReader.Name) = LCase("Project") Then
                    GoTo EXIT_DO
                End If
            End If
        Loop
EXIT_DO:
        xmlTextReader.Close()

        Return True
    End Function

    ''' <summary>
    ''' With a Filename, writes to that file and returns ""; without one, returns the XML text.
    ''' Element names match those LoadFromXml reads.
    ''' </summary>
    Private Function SaveToXML_String(Optional ByVal Filename As String = "") As String
        'creates a string with the project in XML format, also saves to a file

        Dim strWriter As System.IO.StringWriter 'string writer for the xml data
        Dim xmlTextWriter As XmlTextWriter

        If Not Filename = "" Then
            'Create an XML writer for this file.
            xmlTextWriter = New XmlTextWriter(Filename, Nothing)
        Else
            strWriter = New System.IO.StringWriter
            xmlTextWriter = New XmlTextWriter(strWriter)
        End If
        xmlTextWriter.Formatting = Xml.Formatting.Indented

        'start writing xml data
        xmlTextWriter.WriteStartDocument()
        xmlTextWriter.WriteStartElement("Project")

        ' Str adds a leading space, e.g. " 100"; Val ignores it on load.
        xmlTextWriter.WriteElementString("BPM", Str(Me.wBPM))
        xmlTextWriter.WriteElementString("KeyboardPreset", Me.wKeyboardPreset)
        xmlTextWriter.WriteElementString("DrumPattern_XMLString", Me.DrumPattern_XMLString)
        xmlTextWriter.WriteElementString("DrumPattern_FileName", Me.DrumPattern_FileName)
        xmlTextWriter.WriteElementString("SelectedChannel", Me.SelectedChannel) 'which channel is it selected

        'Write project settings
        xmlTextWriter.WriteElementString("ProjectSettings_RecOverwrite", Str(CInt(Me.Settings.Rec_Overwrite = True))) 'Save whether to overwrite when recording

        Dim CurI As Integer = 0
        ' Only slots that are not Nothing are written, each with its slot index as Item, which
        ' LoadFromXml uses to put it back.
        For CurI = 0 To Me.KeyboardChordSettings.GetUpperBound(0)
            If Not Me.KeyboardChordSettings(CurI) Is Nothing Then
                xmlTextWriter.WriteStartElement("KeyChordSetting")
                xmlTextWriter.WriteAttributeString("Item", CurI)
                Me.KeyboardChordSettings(CurI).SaveToXML(xmlTextWriter)
                xmlTextWriter.WriteEndElement()
            End If
        Next

        CurI = 0
        For Each curChannel As ChannelClass In Me.Channels
            xmlTextWriter.WriteStartElement("Channel")
            ' Item is the running position, not the channel's Key.
            xmlTextWriter.WriteAttributeString("Item", CurI)
            curChannel.SaveToXML(xmlTextWriter)
            xmlTextWriter.WriteEndElement()
            CurI += 1
        Next

        xmlTextWriter.WriteEndDocument()
        xmlTextWriter.Close()

        If Filename = "" Then
            ' strWriter is assigned only on the string branch, which is also the only branch that
            ' reads it.
            Return strWriter.ToString()
        Else
            Return ""
        End If
    End Function
#End Region

#Region "Project Export XML & Sound file"
    ''' <summary>
    ''' Linear search on each channel's Key; returns Nothing if no channel matches.
    ''' </summary>
    Function Util_GetChannelByKEY(ByVal Key As String) As ChannelClass
        For Each curChannel As ChannelClass In Channels
            If curChannel.Key = Key Then
                Return curChannel
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects MidiEvents for every channel that has events or is percussion, sorts them, and
    ''' passes the list and this project to ExportToAudio.
    ''' </summary>
    Public Function ExportToAudioFile(ByVal FileName As String) As Boolean
        Dim AllEvents As New List(Of MidiEvent)
        Dim UniqueID As New ExportToAudio.IDCounter

        For Each curChannel As ChannelClass In Me.Channels
            If curChannel.Events.TotalEvents > 0 Or curChannel.isPercussion = True Then

                'Add Channel Midi commands
                Dim MidiChannelN As Integer = curChannel.MidiChannelN
                Dim MidiPatch_B1 As Integer
                Dim MidiPatch_B2 As Integer
                ' Outputs two patch bytes through ByRef arguments; the MIDI export sends the
                ' second as a bank change and the first as a patch change.
                Me.MidiOutput.util_GetPatchBytes(curChannel.PatchN, curChannel.isPercussion, MidiPatch_B1, MidiPatch_B2)
                ' Setup events are timed at -4 and -3, earlier than time 0.
                AllEvents.Add(New MidiEvent(UniqueID.CurID, -4, MidiEvent.MidiEvent_Type.Controller + MidiChannelN, MidiEvent.Controllers.Pan_position_COARSE, curChannel.Pan, 0)) 'pan
                AllEvents.Add(New MidiEvent(UniqueID.CurID, -3, MidiEvent.MidiEvent_Type.Controller + MidiChannelN, MidiEvent.Controllers.Volume_COARSE, curChannel.Volume, 0)) 'volume
                AllEvents.Add(New MidiEvent(UniqueID.CurID, -3, MidiEvent.MidiEvent_Type.Controller + MidiChannelN, MidiEvent.Controllers.Volume_COARSE, curChannel.Volume, 0)) 'volume
                AllEvents.Add(New MidiEvent(UniqueID.CurID, -3, MidiEvent.MidiEvent_Type.Patch + MidiChannelN, MidiPatch_B2, MidiPatch_B1, 0)) 'Patch

                'Add Events
                curChannel.Events.Seek(0) 'reset position of channel events to 0
                Dim cEvent As Object = curChannel.Events.GetNextEvent
                Do Until cEvent Is Nothing
                    Select Case Util_EventsClass.GetEventType(cEvent)
                        Case Util_EventsClass.EventTypeEnum.Note
                            With CType(cEvent, ChEvent_Note_Class)
                                ' Note-off velocity is always 100.
                                AllEvents.Add(New MidiEvent(UniqueID.CurID, .Stime, MidiEvent.MidiEvent_Type.NoteOn + MidiChannelN, .MidiNoteN, .Volume, 0)) 'note on
                                ' The note-off is placed at start plus length.
                                AllEvents.Add(New MidiEvent(UniqueID.CurID, .Stime + .Length, MidiEvent.MidiEvent_Type.NoteOff + MidiChannelN, .MidiNoteN, 100, 0)) 'note off
                            End With

                        Case Util_EventsClass.EventTypeEnum.Chord
                            With CType(cEvent, ChEvent_Chord_Class)
                                Dim cNotes() As ChEvent_Note_Class
                                .GetMidiNotes(cNotes)
                                For Each cNote As ChEvent_Note_Class In cNotes
                                    If Not cNote Is Nothing Then
                                        ' Chord note times are relative to the chord: a chord at 8
                                        ' with a note at 0.5 lasting 1 gives note-on at 8.5 and
                                        ' note-off at 9.5.
                                        AllEvents.Add(New MidiEvent(UniqueID.CurID, cNote.Stime + .Stime, MidiEvent.MidiEvent_Type.NoteOn + MidiChannelN, cNote.MidiNoteN, cNote.Volume, 0)) 'note on
                                        AllEvents.Add(New MidiEvent(UniqueID.CurID, cNote.Stime + cNote.Length + .Stime, MidiEvent.MidiEvent_Type.NoteOff + MidiChannelN, cNote.MidiNoteN, 100, 0)) 'note off
                                    End If
                                Next
                            End With
                    End Select

                    cEvent = curChannel.Events.GetNextEvent
                Loop

                If curChannel.isPercussion = True Then
                    ' Passing Nothing as the MIDI writer sends the drum hits into AllEvents.
                    ExportToMidi_AddDrumPattern(Nothing, AllEvents, UniqueID)
                End If
            End If
        Next
        ' The order comes from MidiEvent's own comparison.
        AllEvents.Sort()

        Dim ExportToAudioOBJ As New ExportToAudio
        Return ExportToAudioOBJ.ExportToFile(FileName, AllEvents, Me)
    End Function

    ''' <summary>
    ''' Writes one track per exported channel: setup events at times -4 to -1, then the channel's
    ''' notes, then drum hits for the percussion channel.
    ''' </summary>
    Public Function ExportToMidiFile(ByVal FileName As String) As Boolean
        'export project to a MIDI file
        Dim curMidif As New MidiFileWritterClass(Me.BPM)
        Dim MidiChannelN As Integer
        Dim MidiPatch_B1 As Integer
        Dim MidiPatch_B2 As Integer

        For Each curChannel As ChannelClass In Me.Channels
            If curChannel.Events.TotalEvents > 0 Or curChannel.isPercussion = True Then
                MidiChannelN = curChannel.MidiChannelN

                Me.MidiOutput.util_GetPatchBytes(curChannel.PatchN, curChannel.isPercussion, MidiPatch_B1, MidiPatch_B2)

                curMidif.AddNewTrack()
                With curMidif.CurrentTrack
                    .wPan(-4, MidiChannelN, curChannel.Pan, True)
                    .wVolume(-3, MidiChannelN, curChannel.Volume, True)
                    ' B2 goes out as the bank change and B1 as the patch change.
                    .wBankChange(-2, MidiChannelN, MidiPatch_B2, False)
                    .wPatchChange(-1, MidiChannelN, MidiPatch_B1, False)
                End With

                curChannel.Events.Seek(0) 'set position in channel events to 0
                Dim cEvent As Object = curChannel.Events.GetNextEvent
                Do Until cEvent Is Nothing
                    Select Case Util_EventsClass.GetEventType(cEvent)
                        Case Util_EventsClass.EventTypeEnum.Note
                            With CType(cEvent, ChEvent_Note_Class)
                                curMidif.CurrentTrack.wNoteOn(.Stime, MidiChannelN, .MidiNoteN, .Volume, False)
                                curMidif.CurrentTrack.wNoteOff(.Stime + .Length, MidiChannelN, .MidiNoteN, 100, False)
                            End With

                        Case Util_EventsClass.EventTypeEnum.Chord
                            With CType(cEvent, ChEvent_Chord_Class)
                                Dim cNotes() As ChEvent_Note_Class
                                .GetMidiNotes(cNotes)
                                For Each cNote As ChEvent_Note_Class In cNotes
                                    If Not cNote Is Nothing Then
                                        curMidif.CurrentTrack.wNoteOn(cNote.Stime + .Stime, MidiChannelN, cNote.MidiNoteN, cNote.Volume, False)
                                        curMidif.CurrentTrack.wNoteOff(cNote.Stime + cNote.Length + .Stime, MidiChannelN, cNote.MidiNoteN, 100, False)
                                    End If
                                Next
                            End With
                    End Select

                    cEvent = curChannel.Events.GetNextEvent
                Loop

                'check if it contains percussion events
                If curChannel.isPercussion = True Then
                    ' Drum hits go into the current track, which is the percussion channel's
                    ' track.
                    Me.ExportToMidi_AddDrumPattern(curMidif, Nothing, Nothing)
                End If
            End If
        Next

        curMidif.Filename = FileName
        ' The Filename must be set before SaveToFile, whose result is returned.
        Return curMidif.SaveToFile
    End Function


    ''' <summary>
    ''' Repeats the drum pattern bar by bar over the project length; exactly one of midif and events
    ''' is given and receives the output.
    ''' </summary>
    Private Sub ExportToMidi_AddDrumPattern(ByVal midif As MidiFileWritterClass, ByVal events As List(Of MidiEvent), ByVal ID As ExportToAudio.IDCounter)
        ' Skipped during playback or recording, because it rebuilds the drum player that is in
        ' use.
        If Me.isPlaying = True Or Me.isRecording = True Then Exit Sub
        Me.util_InitDrumPlayer()

        ' A BeatsPerBar of 0 would divide by zero below, so it jumps straight to cleanup.
        If Me.DrumPlayer.BeatsPerBar = 0 Then GoTo STOP_DRUMPLAYER

        ' The assignment to Integer rounds: a length of 10 with 4 beats per bar gives 2.5, which
        ' rounds half to even to 2, so bars 0 to 2 are written.
        Dim curDrumLength As Integer = Me.GetProjectLength / Me.DrumPlayer.BeatsPerBar 'drumpattern length in bars
        Dim soundsInUse(127) As Boolean

        For i As Integer = 0 To curDrumLength
            ' With 4 beats per bar the offsets are 0, 4 and 8.
            Dim globalOffset As Double = i * Me.DrumPlayer.BeatsPerBar
            Dim eventlist As ArrayList = Me.DrumPlayer.GetHitEventList
            For Each cEvent As HitEventClass In eventlist
                If events Is Nothing Then
                    midif.CurrentTrack.wNoteOn(globalOffset + cEvent.MidiBeatN, 9, cEvent.SoundN, cEvent.Volume, False)
                Else
                    events.Add(New MidiEvent(ID.CurID, 
                                                globalOffset + cEvent.MidiBeatN, 
                                                MidiEvent.MidiEvent_Type.NoteOn + 9, 
                                                cEvent.SoundN, 
                                                cEvent.Volume, 0)) '9 = channel 9 (percussion) 
                End If
                ' Marks each drum sound used, so it gets exactly one note-off below.
                soundsInUse(cEvent.SoundN) = True
            Next
        Next
        ' For example, 2 bars evaluated with 4 beats per bar give (2 + 1) * 4 + 1 = 13.
        Dim StopOffset As Integer = (curDrumLength + 1) * Me.DrumPlayer.BeatsPerBar + 1 'move to next bar after the last evaluated
        For i As Integer = 0 To 127
            If soundsInUse(i) = True Then
                If events Is Nothing Then
                    midif.CurrentTrack.wNoteOff(StopOffset, 9, i, 100, False)
                Else
                    events.Add(New MidiEvent(ID.CurID, StopOffset, MidiEvent.MidiEvent_Type.NoteOff + 9, i, 100, 0))
                End If
            End If
        Next

' Also reached from the BeatsPerBar guard; stops the thread started by util_InitDrumPlayer.
STOP_DRUMPLAYER:
        Me.DrumPlayer.Stop()
        Me.DrumPlayerThread_StopFlag = True
        If Not Me.DrumPlayerThread Is Nothing Then
            If Me.DrumPlayerThread.IsAlive = True Then
                Me.DrumPlayerThread.Join(1000)
            End If
        End If
    End Sub

#End Region

#Region "Undo & Redo"

    ''' <summary>
    ''' Stores the channel's current events as XML before a change. For an unknown channel key or
    ''' for type Other nothing is pushed, but Undo_UpdateLabels is still raised. A new change clears
    ''' the redo stack; undo and redo keep it.
    ''' </summary>
    Public Sub undo_AddUNDO(ByVal UndoType As UndoClass.UndoType_Enum, ByVal Caption As String, ByVal ChannelKey As String, Optional ByVal ClearRedo As Boolean = True)
        Dim curUndo As UndoClass
        Select Case UndoType
            Case UndoClass.UndoType_Enum.ChannelEventChange
                Dim curChannel As ChannelClass = Me.Util_GetChannelByKEY(ChannelKey)
                If Not curChannel Is Nothing Then
                    'create the new undo class and assign necessary values
                    curUndo = New UndoClass
                    With curUndo
                        .Caption = Caption
                        .ChannelKey = ChannelKey
                        .UndoType = UndoType
                        ' The snapshot uses node name "Undo", the same name undo_RestoreState
                        ' loads with.
                        .StateXMLString = Util_Class.GetXMLString_FromOBJ(curChannel.Events, "Undo")

                        'add to the undo collection
                        Me.UndoCol.Push(curUndo)
                        ' undo_UNDO and undo_REDO pass False, so their own snapshots keep the redo
                        ' stack.
                        If ClearRedo Then Me.RedoCol.Clear()
                    End With
                End If
        End Select

        RaiseEvent Undo_UpdateLabels()
    End Sub

    ''' <summary>
    ''' Pops the target, snapshots the current state through undo_AddUNDO (which pushes it onto
    ''' UndoCol), and moves that snapshot to RedoCol before restoring the target.
    ''' </summary>
    Public Sub undo_UNDO()
        If Me.UndoCol.Count <= 0 Then Exit Sub
        Dim LastUndo As UndoClass = Me.UndoCol.Pop
        Me.undo_AddUNDO(LastUndo.UndoType, LastUndo.Caption, LastUndo.ChannelKey, False)

        ' This Pop returns the snapshot undo_AddUNDO has just pushed, not an older entry.
        Me.RedoCol.Push(Me.UndoCol.Pop)
        Me.undo_RestoreState(LastUndo)

        RaiseEvent Undo_UpdateLabels()
        RaiseEvent Undo_UpdateProject(LastUndo.UndoType)
    End Sub

    ''' <summary>
    ''' Saves the current state onto UndoCol through undo_AddUNDO, and then restores the redo
    ''' snapshot.
    ''' </summary>
    Public Sub undo_REDO()
        If Me.RedoCol.Count <= 0 Then Exit Sub
        Dim LastRedo As UndoClass = Me.RedoCol.Pop
        ' The snapshot pushed here lets the redo itself be undone; ClearRedo False keeps the
        ' remaining redo entries.
        Me.undo_AddUNDO(LastRedo.UndoType, LastRedo.Caption, LastRedo.ChannelKey, False)

        Me.undo_RestoreState(LastRedo)

        ' Undo_UpdateLabels has already been raised by undo_AddUNDO above.
        RaiseEvent Undo_UpdateProject(LastRedo.UndoType)
    End Sub

    ''' <summary>
    ''' Replaces the channel's events with the stored XML, then moves the clock back if it is now
    ''' past the end.
    ''' </summary>
    Private Sub undo_RestoreState(ByVal UndoOBJ As UndoClass)
        Select Case UndoOBJ.UndoType
            Case UndoClass.UndoType_Enum.ChannelEventChange
                Util_Class.LoadXMLString_ToOBJ(Me.Util_GetChannelByKEY(UndoOBJ.ChannelKey).Events, "Undo", UndoOBJ.StateXMLString)
                Me.util_UpdateClock_by_Length()
        End Select
    End Sub

    Sub util_UpdateClock_by_Length()
        If Me.isPlaying = True Or Me.isRecording = True Then Exit Sub
        ' For example, a clock at 12 with a new length of 9 is set to 9.
        If Me.Clock.CurTime > Me.GetProjectLength Then Me.Clock.SetTime(Me.GetProjectLength)
    End Sub

    ''' <summary>
    ''' Returns "" when there is nothing to undo; undo_REDOCaption does the same for redo.
    ''' </summary>
    ReadOnly Property undo_UNDOCaption() As String
        Get
            If Me.UndoCol.Count > 0 Then
                Return DirectCast(Me.UndoCol.Peek(), UndoClass).Caption
            Else
                Return ""
            End If
        End Get
    End Property

    ReadOnly Property undo_REDOCaption() As String
        Get
            If Me.RedoCol.Count > 0 Then
                Return DirectCast(Me.RedoCol.Peek(), UndoClass).Caption
            Else
                Return ""
            End If
        End Get
    End Property

#End Region

#Region "Playback End detection"
    ''' <summary>
    ''' Stops only during playback, so a recording continues past the end of the existing material.
    ''' </summary>
    Private Sub Player_Event_EndReached() Handles Player.Event_EndReached
        'playback has reached its end
        If Me.isPlaying = True Then
            Me.Stop()
        End If
    End Sub
#End Region
End Class
