Imports System.Diagnostics

<Collection("App")>
Public Class ExportToAudioTests
    ''' <summary>
    ''' Decodes an audio file to 44100 Hz mono 16-bit samples with ffmpeg.
    ''' </summary>
    Private Function Decode(ByVal FileName As String) As Short()
        ' ffmpeg writes raw little-endian 16-bit mono PCM at 44100 Hz to standard output, which is
        ' read in full before WaitForExit so a full pipe cannot stall the process.
        Dim Info As New ProcessStartInfo("ffmpeg", "-loglevel error -i """ & FileName & """ -f s16le -ac 1 -ar 44100 -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(Info), Pcm As New MemoryStream
            p.StandardOutput.BaseStream.CopyTo(Pcm)
            p.WaitForExit()
            ' Each sample is two bytes, and an odd trailing byte is dropped by the integer
            ' division.
            Dim Samples(CInt(Pcm.Length \ 2) - 1) As Short
            Buffer.BlockCopy(Pcm.ToArray(), 0, Samples, 0, Samples.Length * 2)
            Return Samples
        End Using
    End Function

    <Fact>
    Public Sub ANoteAndADrumHitAtBeat4At120BPMSoundTwoSecondsIntoTheWMAFile()
        Dim Project As New ProjectClass(Global_MidiOutputObj)
        Project.BPM = 120
        ' By the MIDI standard, statuses 192 and 201 set programs on channels 0 and 9, while 144
        ' and 153 start note 60 and drum 36 at beat 4, and 128 ends note 60 at beat 5. At 120 BPM,
        ' beat 4 is two seconds in.
        Dim Events As New List(Of MidiEvent) From {
            New MidiEvent(1L, -3, 192, 0, 0, 0),
            New MidiEvent(4L, -3, 201, 0, 0, 0),
            New MidiEvent(2L, 4, 144, 60, 100, 0),
            New MidiEvent(5L, 4, 153, 36, 100, 0),
            New MidiEvent(3L, 5, 128, 60, 100, 0)}
        Dim FileName As String = Path.Combine(Path.GetTempPath(), "export.wma")
        File.Delete(FileName)

        Assert.True(New ExportToAudio().ExportToFile(FileName, Events, Project))

        Dim Samples As Short() = Decode(FileName)
        ' The first sample louder than 300 counts as the onset, so low-level noise is not taken
        ' for the sound.
        Dim FirstSound As Integer = Array.FindIndex(Samples, Function(s) Math.Abs(s) > 300)
        Assert.InRange(FirstSound / 44100, 1.95, 2.1)
        ' The note (half a second) and a tail to let it release.
        Assert.InRange(Samples.Length / 44100, 2.5, 5)
    End Sub

    <Fact>
    Public Sub LoudChordsClipInsteadOfWrappingAndANoSoundSynthTakesNotes()
        Dim DLSFile As String = Path.Combine(Util_Class.GetAbsolutePath(MiniPiano.My.Settings.DllPath), "gm.dls")
        Dim Synth As New DLS.DLS_Synth(16, DLS.DLS_Synth.SynthMode_ENUM.RenderInt16Array)
        Dim DLSID As Integer = Synth.Open_DLSFile(DLSFile)
        For Channel As Integer = 0 To 7
            Synth.msgSetInstrument(Channel, Synth.GetInstrument_ID_byPatchN(0, 80, False))
            Synth.msgNoteOn(Channel, 60, 127)
        Next
        ' The buffer holds two values for each of the 4409 frames requested from WriteToBuffer.
        Dim Buffer(4409 * 2 - 1) As Short
        Synth.WriteToBuffer(Buffer, 4409)
        Synth.Close_DLSFile(DLSID)
        ' Eight channels of patch 80 at velocity 127 sum beyond the 16-bit range. Wrapped sums
        ' would not pile up at both limits, so reaching 32767 and -32768 shows clipping.
        Assert.Equal(32767, Buffer.Max())
        Assert.Equal(-32768, Buffer.Min())

        ' In NoSound mode the synth must still accept the same messages without rendering, and
        ' this part passes if none of the calls throws.
        Dim Silent As New DLS.DLS_Synth(16, DLS.DLS_Synth.SynthMode_ENUM.NoSound)
        DLSID = Silent.Open_DLSFile(DLSFile)
        Silent.msgSetInstrument(0, Silent.GetInstrument_ID_byPatchN(0, 0, False))
        Silent.msgNoteOn(0, 60, 100)
        Silent.msgChannelAllNotesOff(0)
        Silent.Close_DLSFile(DLSID)
    End Sub

    <Fact>
    Public Sub AMissingDLSCollectionGivesFalse()
        Dim DataPath As String = MiniPiano.My.Settings.DllPath
        ' With the data folder pointed at a missing path, gm.dls cannot be found, and Finally
        ' restores the setting for the tests that follow.
        MiniPiano.My.Settings.DllPath = Path.Combine(Path.GetTempPath(), "no-such-folder")
        Try
            Assert.False(ActiveProject.ExportToAudioFile(Path.Combine(Path.GetTempPath(), "none.wma")))
        Finally
            MiniPiano.My.Settings.DllPath = DataPath
        End Try
    End Sub
End Class
