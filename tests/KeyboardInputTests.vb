''' <summary>
''' Drives the keyboard path with AppFixture.SendKey, which feeds raw key messages to the project's
''' keyboard filter. The MIDI log is then read back to check what was sent. The tests cover playing
''' a key, recording it with its held length, and collapsing auto-repeat into one press.
''' </summary>
<Collection("App")>
Public Class KeyboardInputTests
    Private Const KeyQ As Integer = 16

    <Fact>
    Public Sub KeyPressAndReleasePlayTheNoteAndRecordItWithItsLength()
        CreateNewProject()
        Dim Played = AppFixture.MidiSent(Sub()
                                             AppFixture.SendKey(KeyQ, True)
                                             AppFixture.SendKey(KeyQ, False)
                                         End Sub)
        ' In a new project, Q plays note 48 on channel 0 at velocity 100, and the release sends a
        ' note-off with velocity 0.
        Assert.Equal({"note-on ch 0 note 48 vel 100", "note-off ch 0 note 48 vel 0"}, Played)

        frmMainObj.BtnRec.PerformClick()
        AppFixture.SendKey(KeyQ, True)
        AppFixture.RunFor(0.6)
        AppFixture.SendKey(KeyQ, False)
        frmMainObj.BtnStop.PerformClick()

        Dim Channel As ChannelClass = ActiveProject.Util_GetChannelByKEY("0")
        Assert.Equal(1, Channel.Events.TotalEvents)
        Channel.Events.Seek(0)
        Dim Note As ChEvent_Note_Class = Channel.Events.GetNextEvent()
        Assert.Equal(48, Note.MidiNoteN)
        ' 0.6 s at 100 BPM is one beat.
        Assert.InRange(Note.Length, 0.9, 1.5)
    End Sub

    <Fact>
    Public Sub AutoRepeatGivesOnePress()
        CreateNewProject()
        Dim Played = AppFixture.MidiSent(Sub()
                                             ' Repeated key-down messages with no release between
                                             ' them, as the system sends while a key is held, must
                                             ' give one note-on and one note-off.
                                             AppFixture.SendKey(KeyQ, True)
                                             AppFixture.SendKey(KeyQ, True)
                                             AppFixture.SendKey(KeyQ, True)
                                             AppFixture.SendKey(KeyQ, False)
                                         End Sub)
        Assert.Equal(1, Played.LongCount(Function(l) l.StartsWith("note-on")))
        Assert.Equal(1, Played.LongCount(Function(l) l.StartsWith("note-off")))
    End Sub
End Class
