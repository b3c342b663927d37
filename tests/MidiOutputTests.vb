''' <summary>
''' Drives the shared Global_MidiOutputObj and a separate compatibility-mode MidiApiClass, and
''' captures what they send through AppFixture.MidiSent and the MIDI log. The tests cover device
''' listing and selection, note-off counting, master volume scaling, the packed short-message path,
''' and how the configuration form stores the chosen device in the settings file. The output object
''' is shared by every test in the App collection, so any test here that changes the active device
''' or the master volume restores it in a Finally block.
''' </summary>
<Collection("App")>
Public Class MidiOutputTests
    <Fact>
    Public Sub DevicesAreListedAndActivatedByNameWithTheSynthesizerAsFallback()
        ' Two devices are listed, so the valid indexes are 0 and 1.
        Assert.Equal({"Microsoft Synthesizer", "Stand-in MIDI Port 2"}, Global_MidiOutputObj.OutputDeviceInfo.Select(Function(d) d.Description))
        Try
            ' Index 2 is past the end and is refused.
            Assert.False(Global_MidiOutputObj.ActivateDevice(2))
            ' Name matching ignores surrounding spaces and letter case.
            Assert.True(Global_MidiOutputObj.ActivateDeviceByName(" stand-in midi port 2 "))
            Assert.Equal(1, Global_MidiOutputObj.ActivatedDevice)
            ' An unknown name still reports success but falls back to device 0.
            Assert.True(Global_MidiOutputObj.ActivateDeviceByName("No such device"))
            Assert.Equal(0, Global_MidiOutputObj.ActivatedDevice)
        Finally
            Global_MidiOutputObj.ActivateDevice(0)
        End Try
    End Sub

    <Fact>
    Public Sub TwoNoteOnsNeedTwoNoteOffs()
        Dim First = AppFixture.MidiSent(Sub()
                                            Global_MidiOutputObj.NoteOn(3, 60, 90)
                                            ' The second note-on for the same channel and note is
                                            ' sent again, and the first note-off is held back
                                            ' until both note-ons are matched.
                                            Global_MidiOutputObj.NoteOn(3, 60, 90)
                                            Global_MidiOutputObj.NoteOff(3, 60, 100)
                                        End Sub)
        Assert.Equal({"note-on ch 3 note 60 vel 90", "note-on ch 3 note 60 vel 90"}, First)
        Dim Second = AppFixture.MidiSent(Sub() Global_MidiOutputObj.NoteOff(3, 60, 100))
        ' The velocity given to NoteOff is not passed on; the note-off goes out with velocity 0.
        Assert.Equal({"note-off ch 3 note 60 vel 0"}, Second)
    End Sub

    <Fact>
    Public Sub MasterVolumeScalesTheChannelVolumeSent()
        Try
            Dim Sent = AppFixture.MidiSent(Sub()
                                               Global_MidiOutputObj.MasterVolume = 50
                                               ' A channel volume of 101 at master volume 50 is
                                               ' sent as 50 on controller 7.
                                               Global_MidiOutputObj.SetChannelVolume(2, 101)
                                           End Sub)
            Assert.Equal("controller ch 2 num 7 value 50", Sent.Last())
        Finally
            Global_MidiOutputObj.MasterVolume = 100
        End Try
    End Sub

    <Fact>
    Public Sub CompatibilityModeSendsPackedShortMessagesThroughWinmm()
        ' A fresh instance is used instead of the shared one, so its device list and active device
        ' stay apart from the other tests.
        Dim Compat As New MidiApiClass With {.CompatibilityMode = True}
        Compat.Initialize()
        Assert.Equal({"Microsoft MIDI Mapper", "Microsoft GS Wavetable Synth", "Stand-in MIDI Port 2"}, Compat.OutputDeviceInfo.Select(Function(d) d.Description))
        Dim Sent = AppFixture.MidiSent(Sub()
                                           Assert.True(Compat.ActivateDevice(1))
                                           Compat.NoteOn(2, 60, 100)
                                       End Sub)
        ' The packed message puts the status in the low byte, the note in the next byte and the
        ' velocity in the third: 146 is 90 hex plus channel 2, giving 146 + 60 * 256 + 100 *
        ' 65536.
        Assert.Equal(146 + 60 * 256 + 100 * 65536, winMM.lMidiMessage)
        Assert.Equal("note-on ch 2 note 60 vel 100", Sent.Last())
        ' The compatibility path tags its log line with a winmm prefix.
        Assert.StartsWith("[winmm", File.ReadAllLines(AppFixture.MidiLog).Last())
    End Sub

    <Fact>
    Public Sub ChosenDeviceIsActivatedAndKeptInTheSettingsFile()
        Dim Config As New frmConfig
        Dim ConfigFile As String = Util_Class.GetAbsolutePath(MiniPiano.My.Settings.IniPath)
        Config.Show()
        Try
            Assert.Equal({"Microsoft Synthesizer", "Stand-in MIDI Port 2"}, Config.ListDevices.Items.Cast(Of String))
            ' Choosing index 1 and confirming activates that device at once.
            Config.ListDevices.SelectedIndex = 1
            Config.BtnOK.PerformClick()
            Assert.Equal(1, Global_MidiOutputObj.ActivatedDevice)
            App.Settings.MidiCompatibilityMode = True
            Assert.True(App.Settings.SaveSettings())

            ' A new settings object reads the saved file back, as on the next start, and must find
            ' the device by name and the compatibility flag.
            Dim NextStart As New AppClass.AppSettingsClass
            Assert.True(NextStart.LoadSettings())
            Assert.Equal("Stand-in MIDI Port 2", NextStart.MidiOutputDeviceNAME)
            Assert.True(NextStart.MidiCompatibilityMode)

            ' Cutting the file down to 60 characters leaves it unreadable, so the load fails; the
            ' dialog it shows is answered in advance.
            File.WriteAllText(ConfigFile, File.ReadAllText(ConfigFile).Substring(0, 60))
            AppFixture.AnswerDialog(DialogResult.OK)
            Assert.False(New AppClass.AppSettingsClass().LoadSettings())
        Finally
            ' Deleting the file and replacing App.Settings keeps the saved choice out of later
            ' tests.
            File.Delete(ConfigFile)
            Config.Close()
            App.Settings = New AppClass.AppSettingsClass
            Global_MidiOutputObj.ActivateDevice(0)
        End Try
    End Sub
End Class
