Imports System.Reflection

<Collection("App")>
Public Class TransportTests
    ''' <summary>
    ''' These are the scan codes for the Q and W keys.
    ''' </summary>
    Private Const KeyQ As Integer = 16
    Private Const KeyW As Integer = 17

    ''' <summary>
    ''' Records one key held from Start to Start + Length seconds into the selected channel.
    ''' </summary>
    Private Sub RecordKey(ByVal ScanCode As Integer, ByVal Start As Double, ByVal Length As Double)
        ' Each recording starts at time 0, so Start is the delay before the key goes down.
        frmMainObj.BtnRec.PerformClick()
        AppFixture.RunFor(Start)
        AppFixture.SendKey(ScanCode, True)
        AppFixture.RunFor(Length)
        AppFixture.SendKey(ScanCode, False)
        frmMainObj.BtnStop.PerformClick()
    End Sub

    Private Function Milliseconds(ByVal LogLine As String) As Integer
        ' Reads the second space-separated field of a log line as its time in milliseconds.
        Return CInt(LogLine.Split(" "c)(1))
    End Function

    <Fact>
    Public Sub ARecordedTakePlaysBackInTimeWithTheDrumsAndStopsAtTheEnd()
        CreateNewProject()
        ActiveProject.BPM = 120
        frmMainObj.TabControl2.SelectedTab = frmMainObj.TabPageDrumPattern
        frmMainObj.ListBox2.SelectedItem = "Rock Beat"
        ' The drum pattern is started so its hits play along with the recorded take.
        frmMainObj.btnDP_Play.PerformClick()

        RecordKey(KeyQ, 0.3, 0.5)
        ' Lines already in the log are skipped, so only playback output is examined.
        Dim Before As Integer = File.ReadAllLines(AppFixture.MidiLog).Length
        frmMainObj.BtnPlay.PerformClick()
        AppFixture.RunFor(1.5)
        ' The take ends at 0.8 s, so 1.5 s of playback runs past the end; the player stops by
        ' itself and the play button's colour returns to Transparent.
        Assert.True(ActiveProject.Player.EndReached)
        Assert.Equal(Drawing.Color.Transparent, frmMainObj.BtnPlay.BackColor)

        Dim Played = File.ReadAllLines(AppFixture.MidiLog).Skip(Before).ToList()
        Dim NoteOn As String = Played.First(Function(l) l.EndsWith("note-on ch 0 note 48 vel 100"))
        Dim NoteOff As String = Played.First(Function(l) l.EndsWith("note-off ch 0 note 48 vel 0"))
        ' The key was held for 0.5 s, so the played note must last between 400 and 800 ms.
        Assert.InRange(Milliseconds(NoteOff) - Milliseconds(NoteOn), 400, 800)
        ' Note 36 at velocity 110 on channel index 9 is the pattern's kick.
        Assert.Contains(Played, Function(l) l.EndsWith("note-on ch 9 note 36 vel 110"))
    End Sub

    <Fact>
    Public Sub RecordingOverATakeWithOverwriteReplacesIt()
        CreateNewProject()
        RecordKey(KeyQ, 0.2, 0.3)
        ' The W take, from 0.1 to 0.7 s, covers the Q note at 0.2 to 0.5 s, so with overwrite on
        ' only the W note remains.
        RecordKey(KeyW, 0.1, 0.6)
        Dim Events As ChannelEventsClass = ActiveProject.Util_GetChannelByKEY("0").Events
        Assert.Equal(1, Events.TotalEvents)
        Events.Seek(0)
        Assert.Equal(50, CType(Events.GetNextEvent(), ChEvent_Note_Class).MidiNoteN)

        frmMainObj.ChkRecOverwrite.Checked = False
        ' With overwrite off, the same take is added beside the existing one.
        RecordKey(KeyQ, 0.2, 0.3)
        Assert.Equal(2, Events.TotalEvents)
        ' The checkbox is restored for later tests.
        frmMainObj.ChkRecOverwrite.Checked = True
    End Sub

    <Fact>
    Public Sub ForwardBackAndRewindMoveWithinTheSong()
        CreateNewProject()
        ActiveProject.BPM = 32
        RecordKey(KeyQ, 0.1, 2.5)
        ' The take ends about 1.4 beats in: 2.6 s at 32 BPM.
        frmMainObj.BtnForward.PerformClick()
        Assert.Equal(ActiveProject.GetProjectLength, ActiveProject.Clock.CurTime)
        ' The label truncates seconds: about 2.6 s shows as 00:02, and 59.6 s shows as 00:59.
        Assert.Equal("00:02", frmMainObj.LabelTimePos.Text)
        frmMainObj.BtnBack.PerformClick()
        ' For this short take, Back from the end lands on time 0.
        Assert.Equal(0, ActiveProject.Clock.CurTime)
        frmMainObj.BtnForward.PerformClick()
        frmMainObj.BtnRewind.PerformClick()
        Assert.Equal("00:00", frmMainObj.LabelTimePos.Text)
        Assert.Equal("00:59", Util_Class.Get_MMSS_Caption(59.6))
    End Sub

    <Fact>
    Public Sub TempoButtonsStepAndTypedTemposAreClamped()
        CreateNewProject()
        frmMainObj.BtnINCTempo.PerformClick()
        ' Each press changes BPM by the step stored in the button's Tag, starting from the new
        ' project's 100.
        Assert.Equal(100 + CSng(frmMainObj.BtnINCTempo.Tag), ActiveProject.BPM)
        frmMainObj.BtnDECTempo.PerformClick()
        Assert.Equal(100, ActiveProject.BPM)

        AppFixture.AnswerDialog(DialogResult.OK, "300")
        ' OnDoubleClick is protected, so reflection raises the double click that opens the tempo
        ' prompt.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmMainObj.LabelTempo, {EventArgs.Empty})
        ' A typed tempo above the maximum is clamped to 248, and the clock follows the project's
        ' tempo.
        Assert.Equal(248, ActiveProject.BPM)
        Assert.Equal("248", frmMainObj.LabelTempo.Text)
        Assert.Equal(248, ActiveProject.Clock.BPM)
        AppFixture.AnswerDialog(DialogResult.OK, "fast")
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmMainObj.LabelTempo, {EventArgs.Empty})
        ' Text that is not a number leaves the tempo unchanged.
        Assert.Equal(248, ActiveProject.BPM)
        ActiveProject.BPM = 10
        ' Setting BPM below the minimum clamps it to 32.
        Assert.Equal(32, ActiveProject.BPM)
    End Sub
End Class
