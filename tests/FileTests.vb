''' <summary>
''' Checks the project file cycle through the main form. A project is set up by clicking controls
''' and recording keys, then saved and reopened with LoadProject, and its settings, events and drum
''' pattern are compared with the saved one. Other tests cover event-list XML, the unsaved-changes
''' prompt on New, and a file that is not a project. Each test starts with CreateNewProject, and
''' modal prompts are answered ahead of time with AppFixture.AnswerDialog.
''' </summary>
<Collection("App")>
Public Class FileTests
    ''' <summary>
    ''' These are the scan codes of the Q and Z keys, as AppFixture.SendKey expects.
    ''' </summary>
    Private Const KeyQ As Integer = 16
    Private Const KeyZ As Integer = 44

    ''' <summary>
    ''' Keys are sent between the record and stop buttons, and each is held 0.3 s so the recorded
    ''' note gets a length.
    ''' </summary>
    Private Sub RecordKeys(ParamArray ScanCodes() As Integer)
        frmMainObj.BtnRec.PerformClick()
        For Each ScanCode In ScanCodes
            AppFixture.SendKey(ScanCode, True)
            AppFixture.RunFor(0.3)
            AppFixture.SendKey(ScanCode, False)
        Next
        frmMainObj.BtnStop.PerformClick()
    End Sub

    Private Function TempFile(ByVal Name As String) As String
        Return Path.Combine(Path.GetTempPath(), Name)
    End Function

    <Fact>
    Public Sub ASavedProjectOpensWithTheSameSettingsEventsAndPattern()
        CreateNewProject()
        frmMainObj.TabControl2.SelectedTab = frmMainObj.TabPageDrumPattern
        frmMainObj.ListBox2.SelectedItem = "Rock Beat"
        frmMainObj.btnDP_Play.PerformClick()
        ' Channel button 3 selects the channel keyed "2", as the assertions after the reload
        ' confirm.
        frmMainObj.BtnChannel3.PerformClick()
        ' In General MIDI numbering, patch 40 is the violin, which the channel button's caption
        ' shows after the reload.
        frmMainObj.ListBox1.SelectedIndex = 40
        frmMainObj.TrackBar1.Value = 50
        frmMainObj.TrackBar2.Value = 150
        RecordKeys(KeyQ, KeyZ)
        ActiveProject.BPM = 140
        ActiveProject.KeyboardChordSettings(0).Caption = "C!"
        frmMainObj.ComboKeyboarPresets.SelectedIndex = 1
        ' Cancel is armed for the Save As menu item, which is checked only for its default
        ' extension; the save itself goes through SaveProject.
        AppFixture.AnswerDialog(DialogResult.Cancel)
        frmMainObj.MnuSaveAs.PerformClick()
        ' A name typed without extension gets .lpiano.
        Assert.Equal("lpiano", frmMainObj.SaveFileDialog1.DefaultExt)
        Dim FileName As String = TempFile("roundtrip.lpiano")
        Assert.True(ActiveProject.SaveProject(FileName))
        Dim Saved As ProjectClass = ActiveProject

        LoadProject(FileName)
        ' Loading creates a new ProjectClass rather than refilling the saved one, so the checks
        ' below read values that came from the file.
        Assert.NotSame(Saved, ActiveProject)
        Assert.Equal(140, ActiveProject.BPM)
        Assert.Equal("Notes only (2 rows)", ActiveProject.KeyboardPreset)
        Assert.Equal("2", ActiveProject.SelectedChannel)
        Assert.Equal("C!", ActiveProject.KeyboardChordSettings(0).Caption)
        Assert.Equal(Saved.DrumPattern_XMLString, ActiveProject.DrumPattern_XMLString)
        Assert.Equal("Rock Beat", ActiveProject.DrumPattern_FileName)
        Dim Channel As ChannelClass = ActiveProject.Util_GetChannelByKEY("2")
        ' The two events are the notes from the Q and Z keys recorded above.
        Assert.Equal({40, 64, 95, 2}, {Channel.PatchN, Channel.Volume, Channel.Pan, Channel.Events.TotalEvents})
        ' Both channels are serialised with the same tag, so every saved field is compared at
        ' once, not only the ones listed above.
        Assert.Equal(Util_Class.GetXMLString_FromOBJ(Saved.Util_GetChannelByKEY("2"), "C"), Util_Class.GetXMLString_FromOBJ(Channel, "C"))
        Assert.Equal(" 3: Violin", frmMainObj.BtnChannel3.Text)
    End Sub

    <Fact>
    Public Sub AnOpenedProjectSavesBackToItsOwnFile()
        CreateNewProject()
        RecordKeys(KeyQ)
        Dim FileName As String = TempFile("reopened.lpiano")
        Assert.True(ActiveProject.SaveProject(FileName))
        LoadProject(FileName)
        ' Saving the reopened project back to its own file and reopening it must keep the single
        ' recorded note, neither losing nor doubling it.
        Assert.True(ActiveProject.SaveProject(FileName))
        LoadProject(FileName)
        Assert.Equal(1, ActiveProject.Util_GetChannelByKEY(ActiveProject.SelectedChannel).Events.TotalEvents)
    End Sub

    <Fact>
    Public Sub AnEventListSavesAndLoadsItsNotesAndChordsAndDeletingKeepsTheCursorInTime()
        Dim List As New Util_EventsClass
        For Each Stime In {10, 20, 30, 40}
            List.AddObj(New ChEvent_Note_Class With {.NoteN = Stime, .Stime = Stime})
        Next
        ' The chord uses the Fmt01 notes format, and the last assertion checks that it comes back
        ' as a chord object.
        List.AddObj(New ChEvent_Chord_Class(True) With {.Notes = "Fmt01: 0.0: 0", .Stime = 50})
        Dim Text As New StringWriter
        Using Writer As New Xml.XmlTextWriter(Text)
            Writer.WriteStartElement("EventList")
            List.SaveToXml(Writer)
            Writer.WriteEndElement()
        End Using
        Dim Loaded As New Util_EventsClass
        Loaded.LoadFromXml(New Xml.XmlTextReader(New StringReader(Text.ToString())), "EventList")
        Assert.Equal(5, Loaded.TotalEvents)

        ' After InitPlayer, GetNextEvent returns the events in time order, starting with Stime 10.
        Loaded.InitPlayer(True)
        Dim Played = {Loaded.GetNextEvent(), Loaded.GetNextEvent(), Loaded.GetNextEvent()}
        Assert.Equal({10.0, 20.0, 30.0}, Played.Select(Function(e) Util_EventsClass.GetEventStime(e)))
        ' The event just played is deleted, and the cursor must then return the one at 40 rather
        ' than skipping it or repeating one.
        Assert.True(Loaded.DeleteEvent(Played(2)))
        Assert.Equal(40.0, Util_EventsClass.GetEventStime(Loaded.GetNextEvent()))
        Assert.IsType(Of ChEvent_Chord_Class)(Loaded.GetNextEvent())
    End Sub

    <Fact>
    Public Sub UnsavedChangesAreAskedAboutOnNew()
        CreateNewProject()
        RecordKeys(KeyQ)
        Dim Changed As ProjectClass = ActiveProject
        ' Cancel on the unsaved-changes prompt must leave the changed project active.
        AppFixture.AnswerDialog(DialogResult.Cancel)
        frmMainObj.MnuNewFile.PerformClick()
        Assert.Same(Changed, ActiveProject)

        ' With a file name set, answering Yes saves the project there before the new one replaces
        ' it, so FileChanged is cleared and the file exists.
        Changed.Filename = TempFile("asked.lpiano")
        AppFixture.AnswerDialog(DialogResult.Yes)
        frmMainObj.MnuNewFile.PerformClick()
        Assert.NotSame(Changed, ActiveProject)
        Assert.False(Changed.FileChanged)
        Assert.True(File.Exists(Changed.Filename))
    End Sub

    <Fact>
    Public Sub AFileThatIsNotAProjectLeavesTheCurrentOneOpen()
        CreateNewProject()
        Dim Current As ProjectClass = ActiveProject
        Dim FileName As String = TempFile("not-a-project.lpiano")
        ' The file is well-formed XML but has a drum-pattern root rather than a project. The error
        ' message is answered with OK, and the current project must stay active.
        File.WriteAllText(FileName, "<DrumPattern><BeatsPerBar>4</BeatsPerBar></DrumPattern>")
        AppFixture.AnswerDialog(DialogResult.OK)
        LoadProject(FileName)
        Assert.Same(Current, ActiveProject)
        Assert.True(Current.Activated)
    End Sub
End Class
