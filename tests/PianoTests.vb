Imports System.Reflection

''' <summary>
''' Keyboard presets, chords and channels, through frmMain as a user drives it.
''' </summary>
<Collection("App")>
Public Class PianoTests
    ''' <summary>
    ''' These are PC keyboard scan codes for the Q, Z and X keys, in the form AppFixture.SendKey
    ''' expects.
    ''' </summary>
    Private Const KeyQ As Integer = 16
    Private Const KeyZ As Integer = 44
    Private Const KeyX As Integer = 45

    ''' <summary>
    ''' Presses and releases one key and keeps only the note-on lines sent meanwhile, so release
    ''' messages do not affect the comparisons.
    ''' </summary>
    Private Function Press(ByVal ScanCode As Integer) As List(Of String)
        Return AppFixture.MidiSent(Sub()
                                       AppFixture.SendKey(ScanCode, True)
                                       AppFixture.SendKey(ScanCode, False)
                                   End Sub).Where(Function(l) l.StartsWith("note-on")).ToList()
    End Function

    <Fact>
    Public Sub PresetsMapTheRowsAndChordKeysAreOffForPercussion()
        CreateNewProject()
        ' Preset 1 maps the Q row from note 48 and the Z row from note 60, and it leaves the chord
        ' buttons disabled.
        frmMainObj.ComboKeyboarPresets.SelectedIndex = 1
        Assert.Equal("Notes only (2 rows)", ActiveProject.KeyboardPreset)
        Assert.Equal({"note-on ch 0 note 48 vel 100"}, Press(KeyQ))
        Assert.Equal({"note-on ch 0 note 60 vel 100"}, Press(KeyZ))
        Assert.False(frmMainObj.BtnChord1.Enabled)

        frmMainObj.ComboKeyboarPresets.SelectedIndex = 0
        ' With preset 0 the Z key triggers the first chord slot, a C major triad on notes 36, 40
        ' and 43.
        Assert.Equal({"note-on ch 0 note 36 vel 100", "note-on ch 0 note 40 vel 100", "note-on ch 0 note 43 vel 100"}, Press(KeyZ))
        frmMainObj.BtnChannel10.PerformClick()
        Assert.False(frmMainObj.BtnChord1.Enabled)
        ' On the percussion channel the chord key plays nothing, while Q still sends note 48 on
        ' channel index 9.
        Assert.Empty(Press(KeyZ))
        Assert.Equal({"note-on ch 9 note 48 vel 100"}, Press(KeyQ))
    End Sub

    <Fact>
    Public Sub ChoosingMinorOnDFromTheChordMenuSetsTheSlot()
        CreateNewProject()
        ' The chord menu is a private field of frmMain, so it is read through reflection.
        Dim Menu As ContextMenu = GetType(frmMain).GetField("mnuChordSelection", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmMainObj)
        ' The minor submenu is found by its (m) suffix, and its third item, index 2, is the D
        ' root.
        Dim Minor As MenuItem = Menu.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text.EndsWith("(m)"))
        ' What a click on the second chord button's label leaves on the menu.
        Menu.Tag = New Util_TagSplitter(frmMainObj.LblChord2.Tag, ":", -1).Par2
        Minor.MenuItems(2).PerformClick()
        Assert.Equal("Dm", frmMainObj.LblChord2.Text)
        ' X plays the second chord slot, which is now D minor: notes 38, 41 and 45.
        Assert.Equal({"note-on ch 0 note 38 vel 100", "note-on ch 0 note 41 vel 100", "note-on ch 0 note 45 vel 100"}, Press(KeyX))
    End Sub

    <Fact>
    Public Sub AChordKeepsPlayingUntilItsNotesAreMuted()
        ' Both notes start at offset 0.0, and the chord lasts one unit of time.
        Dim Chord As New ChEvent_Chord_Class(True) With {.Notes = "Fmt01: 0.0: 60 , 0.0: 64", .Length = 1, .Volume = 100}
        Dim Player As New ChordPlayerClass(Chord, Global_MidiOutputObj, 4) With {.wClock = New ClockClass}
        Player.Init(0)
        ' PlayFunction returns True while the chord is sounding.
        Assert.True(Player.PlayFunction())
        Assert.False(Player.Done)
        ' Once the clock reaches the chord's length, PlayFunction returns False and the player
        ' reports Done.
        Player.wClock.SetTime(1)
        Assert.False(Player.PlayFunction())
        Assert.True(Player.Done)
    End Sub

    <Fact>
    Public Sub PercussionChannelListsDrumKitsAndSlidersSendVolumeAndPan()
        CreateNewProject()
        Assert.Equal(" 1: Acoustic Grand Piano", frmMainObj.BtnChannel1.Text)
        frmMainObj.BtnChannel10.PerformClick()
        Assert.Equal("Percussion", frmMainObj.BtnChannel10.Text)
        Assert.Equal("Standard", frmMainObj.ListBox1.Items(0))
        Assert.Equal("TR-808", frmMainObj.ListBox1.Items(7))

        Dim Sent = AppFixture.MidiSent(Sub()
                                           ' Picking kit 7 first silences the channel with
                                           ' controller 120 and then sends program 25.
                                           frmMainObj.ListBox1.SelectedIndex = 7
                                           ' Volume slider value 50 is sent as controller 7 value
                                           ' 64, and pan 0 is sent as controller 10 value 0, shown
                                           ' as 100% Left.
                                           frmMainObj.TrackBar1.Value = 50
                                           frmMainObj.TrackBar2.Value = 0
                                       End Sub)
        ' Distinct drops repeated sends of the same message.
        Assert.Equal({"controller ch 9 num 120 value 0", "program ch 9 program 25 bank 0/0", "controller ch 9 num 7 value 64", "controller ch 9 num 10 value 0"}, Sent.Distinct())
        Assert.Equal("100% Left", frmMainObj.LabelChannelPan.Text)

        ' Setting the master volume slider to 50 halves every channel's sent volume: 64 becomes 32
        ' on the percussion channel, and channel 0 gets 50.
        Sent = AppFixture.MidiSent(Sub() frmMainObj.TrackBar3.Value = 50)
        Assert.Contains("controller ch 9 num 7 value 32", Sent)
        Assert.Contains("controller ch 0 num 7 value 50", Sent)
        ' Master volume is global, so it is restored for later tests.
        frmMainObj.TrackBar3.Value = 100
    End Sub
End Class
