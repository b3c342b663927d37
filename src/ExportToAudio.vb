''' <summary>
''' Renders a project's MIDI events with the project's own DLS synthesizer (General MIDI collection
''' gm.dls in the data folder) and encodes the sound to a WMA file.
''' </summary>
Public Class ExportToAudio
    ''' <summary>
    ''' Events are applied at the start of the block they fall in: 441 frames, 10 ms.
    ''' </summary>
    Private Const BlockFrames As Integer = 441
    Private Const TailSecs As Double = 2

    ''' <summary>
    ''' Each read of CurID gives the next number, starting at 1.
    ''' </summary>
    Public Class IDCounter
        Private LastID As Integer
        Public ReadOnly Property CurID As Integer
            Get
                LastID += 1
                Return LastID
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Events must be sorted by BeatN. Beats become seconds at Project.BPM; setup events at negative
    ''' beats are applied at 0. False when the DLS collection or the encoder can't be opened.
    ''' </summary>
    Public Function ExportToFile(ByVal FileName As String, ByVal Events As List(Of MidiEvent), ByVal Project As ProjectClass) As Boolean
        Dim Synth As New DLS.DLS_Synth(16, DLS.DLS_Synth.SynthMode_ENUM.RenderInt16Array)
        Dim DLSID As Integer = Synth.Open_DLSFile(IO.Path.Combine(Util_Class.GetAbsolutePath(My.Settings.DllPath), "gm.dls"))
        If DLSID = 0 Then Return False

        Dim Encoder As Integer = BASS_WMA_EncodeOpenFile(DLS.DLS_Synth.SynthFreq, 2, 0, 128000, FileName)
        If Encoder = 0 Then
            Synth.Close_DLSFile(DLSID)
            Return False
        End If

        Dim FramesPerBeat As Double = 60 / Project.BPM * DLS.DLS_Synth.SynthFreq
        Dim Buffer(BlockFrames * 2 - 1) As Short
        Dim BlockStart As Long = 0
        Dim EndFrame As Long = 0
        Dim NextI As Integer = 0
        Do
            Do While NextI < Events.Count AndAlso Math.Max(Events(NextI).BeatN, 0) * FramesPerBeat < BlockStart + BlockFrames
                util_SendEvent(Synth, Events(NextI))
                EndFrame = CLng(Math.Max(Events(NextI).BeatN, 0) * FramesPerBeat + TailSecs * DLS.DLS_Synth.SynthFreq)
                NextI += 1
            Loop
            If NextI >= Events.Count And BlockStart >= EndFrame Then Exit Do

            Array.Clear(Buffer, 0, Buffer.Length)
            Synth.WriteToBuffer(Buffer, BlockFrames)
            BASS_WMA_EncodeWrite(Encoder, Buffer, Buffer.Length * 2)
            BlockStart += BlockFrames
        Loop

        BASS_WMA_EncodeClose(Encoder)
        Synth.StopSynth()
        Synth.Close_DLSFile(DLSID)
        Return True
    End Function

    Private Sub util_SendEvent(ByVal Synth As DLS.DLS_Synth, ByVal wEvent As MidiEvent)
        Dim ChannelN As Integer = wEvent.MidiChannel
        Select Case wEvent.EventType
            Case MidiEvent.MidiEvent_Type.Controller
                If wEvent.Data(1) = MidiEvent.Controllers.Volume_COARSE Then Synth.msgSetChannelVolume(ChannelN, wEvent.Data(2))
                If wEvent.Data(1) = MidiEvent.Controllers.Pan_position_COARSE Then Synth.msgSetChannelPan(ChannelN, wEvent.Data(2))
            Case MidiEvent.MidiEvent_Type.Patch
                ' Data(1) is the bank and Data(2) the program. A bank the collection lacks falls
                ' back to the General MIDI instrument on bank 0.
                Dim InstID As Integer = Synth.GetInstrument_ID_byPatchN(wEvent.Data(1), wEvent.Data(2), ChannelN = 9)
                If InstID = &H80000000 Then InstID = Synth.GetInstrument_ID_byPatchN(0, wEvent.Data(2), ChannelN = 9)
                Synth.msgSetInstrument(ChannelN, InstID)
            Case MidiEvent.MidiEvent_Type.NoteOn, MidiEvent.MidiEvent_Type.NoteOff
                If wEvent.IsNoteOnEvent Then
                    Synth.msgNoteOn(ChannelN, wEvent.Data(1), wEvent.Data(2))
                Else
                    Synth.msgNoteOff(ChannelN, wEvent.Data(1))
                End If
        End Select
    End Sub
End Class
