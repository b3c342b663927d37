''' <summary>
''' Exports a project to a Standard MIDI File, parses the bytes back with a small reader, and checks
''' the tempo, melody and drum tracks; a second test checks how track events are ordered. ReadTracks
''' walks the header and each track chunk, turning variable-length delta times into absolute ticks,
''' and uses BigEndian for the fixed-width fields. The export test depends on shared state in the
''' App collection: it builds a new project, starts a drum pattern and adds one note before writing
''' the file.
''' </summary>
<Collection("App")>
Public Class MidiFileTests
    ''' <summary>
    ''' One event of a track read back: absolute time in ticks, status and data bytes.
    ''' </summary>
    Private Structure ReadEvent
        Dim Tick As Integer
        Dim Bytes() As Byte
    End Structure

    ''' <summary>
    ''' Folds Count bytes together, most significant first; for example, bytes 01 E0 give 1 * 256 +
    ''' 224 = 480.
    ''' </summary>
    Private Function BigEndian(ByVal Data() As Byte, ByVal At As Integer, ByVal Count As Integer) As Integer
        Dim Value As Integer = 0
        For i As Integer = 0 To Count - 1
            Value = Value * 256 + Data(At + i)
        Next
        Return Value
    End Function

    ''' <summary>
    ''' Reads a Standard MIDI File's tracks; fails the test where the layout is wrong.
    ''' </summary>
    Private Function ReadTracks(ByVal Data() As Byte, ByRef Division As Integer) As List(Of List(Of ReadEvent))
        ' The header chunk must have length 6. The format word at offsets 8-9 is not read, the
        ' track count sits at offset 10 and the ticks-per-quarter division at offset 12, so the
        ' track chunks start at byte 14.
        Assert.Equal("MThd", Text.Encoding.ASCII.GetString(Data, 0, 4))
        Assert.Equal(6, BigEndian(Data, 4, 4))
        Dim TrackCount As Integer = BigEndian(Data, 10, 2)
        Division = BigEndian(Data, 12, 2)
        Dim Tracks As New List(Of List(Of ReadEvent))
        Dim Pos As Integer = 14
        For t As Integer = 1 To TrackCount
            Assert.Equal("MTrk", Text.Encoding.ASCII.GetString(Data, Pos, 4))
            ' TrackEnd is computed before the 8-byte chunk header is skipped, so the later
            ' assertion checks that the events used up exactly the declared chunk length.
            Dim TrackEnd As Integer = Pos + 8 + BigEndian(Data, Pos + 4, 4)
            Pos += 8
            Dim Tick As Integer = 0
            Dim Events As New List(Of ReadEvent)
            Do
                Dim Delta As Integer = 0
                Do
                    ' A variable-length delta holds 7 bits per byte and continues while the high
                    ' bit is set; for example, bytes 81 00 give 1 * 128 + 0 = 128 ticks.
                    Delta = Delta * 128 + (Data(Pos) And &H7F)
                    Pos += 1
                Loop While (Data(Pos - 1) And &H80) <> 0
                Tick += Delta
                ' Meta events (FF type len) take 3 bytes plus a one-byte length, program changes
                ' (Cx) take 2, and all other events are read as 3, so every event must carry its
                ' own status byte.
                Dim Length As Integer = If(Data(Pos) = &HFF, 3 + Data(Pos + 2), If((Data(Pos) And &HF0) = &HC0, 2, 3))
                Events.Add(New ReadEvent With {.Tick = Tick, .Bytes = Data.Skip(Pos).Take(Length).ToArray()})
                Pos += Length
            Loop Until Events.Last.Bytes(0) = &HFF AndAlso Events.Last.Bytes(1) = &H2F
            Assert.Equal(TrackEnd, Pos)
            Tracks.Add(Events)
        Next
        ' Every byte of the file must belong to a chunk.
        Assert.Equal(Data.Length, Pos)
        Return Tracks
    End Function

    <Fact>
    Public Sub ExportedMidiFileHoldsTheTempoTheNotesAndThePatternHits()
        CreateNewProject()
        ActiveProject.BPM = 120
        frmMainObj.TabControl2.SelectedTab = frmMainObj.TabPageDrumPattern
        frmMainObj.ListBox2.SelectedItem = "Rock Beat"
        frmMainObj.btnDP_Play.PerformClick()
        ' Stime and Length count beats, so with Division ticks per quarter note this note should
        ' start at 2 * Division and end at 3 * Division.
        Dim Note As New ChEvent_Note_Class With {.NoteN = 60, .Volume = 90, .Stime = 2, .Length = 1}
        ActiveProject.Util_GetChannelByKEY("0").Events.AddEvent(Note)

        Dim FileName As String = Path.Combine(Path.GetTempPath(), "export.mid")
        Assert.True(ActiveProject.ExportToMidiFile(FileName))
        Dim Division As Integer
        Dim Tracks = ReadTracks(File.ReadAllBytes(FileName), Division)

        Assert.Equal(3, Tracks.Count)
        ' The first event of the first track must be a Set Tempo meta event whose three data bytes
        ' match the 120 BPM set above.
        Assert.Equal({&HFF, &H51, 3, &H7, &HA1, &H20}, Tracks(0)(0).Bytes.Select(Function(b) CInt(b)))
        ' The mask E0 keeps status bytes 80 through 9F, so both the note-on and the note-off of
        ' the melody note pass.
        Dim Melody = Tracks(1).Where(Function(e) (e.Bytes(0) And &HE0) = &H80).ToList()
        Assert.Equal({2 * Division, 3 * Division}, Melody.Select(Function(e) e.Tick))
        Assert.Equal({&H90, 60, 90}, Melody(0).Bytes.Select(Function(b) CInt(b)))
        ' Status 99 is a note-on on channel index 9, and note 36 is expected on every second beat
        ' of the pattern.
        Dim Kicks = Tracks(2).Where(Function(e) e.Bytes(0) = &H99 AndAlso e.Bytes(1) = 36).Select(Function(e) e.Tick)
        Assert.Equal({0, 2 * Division, 4 * Division, 6 * Division}, Kicks)
    End Sub

    <Fact>
    Public Sub AHighPriorityEventSortsBeforeANormalOneAtTheSameTime()
        ' Both events have the same Stime, so HighPriority alone decides their order.
        Dim Normal As New MidiFileWritterClass.TrackWriterClass.TrackEventClass(3) With {.Stime = 1}
        Dim High As New MidiFileWritterClass.TrackWriterClass.TrackEventClass(3) With {.Stime = 1, .HighPriority = True}
        Assert.Equal(-1, High.CompareTo(Normal))
        Assert.Equal(1, Normal.CompareTo(High))
    End Sub
End Class
