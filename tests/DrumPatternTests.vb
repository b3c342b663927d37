Imports System.Reflection

<Collection("App")>
Public Class DrumPatternTests
    ''' <summary>
    ''' Each test uses the editor hosted on the main form that the shared fixture opened, not a
    ''' separate instance.
    ''' </summary>
    Private ReadOnly Editor As DPatternEditorControl = frmMainObj.DPatternEditorControl1

    ''' <summary>
    ''' Clicks a cell of the editor's grid (8 sound rows, 16 steps) as the mouse does.
    ''' </summary>
    Private Sub ClickCell(ByVal Row As Integer, ByVal StepN As Integer)
        Dim Grid As PictureBox = Editor.Controls.OfType(Of PictureBox).Single
        ' The first 80 pixels of the grid are left of the steps; the rest splits into 16 equal
        ' step columns and 8 equal rows, and the click aims at the cell centre. For a 400 by 160
        ' grid, step 4 of row 1 gives x = 80 + 4.5 × 20 = 170 and y = 1.5 × 20 = 30.
        Dim x As Integer = CInt(80 + (StepN + 0.5) * (Grid.Width - 80) / 16)
        Dim y As Integer = CInt((Row + 0.5) * Grid.Height / 8)
        ' OnMouseClick is protected, so reflection invokes it, and the grid runs its own click
        ' handling without a real mouse.
        GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Grid, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    Private Sub SelectPattern(ByVal Name As String)
        frmMainObj.TabControl2.SelectedTab = frmMainObj.TabPageDrumPattern
        frmMainObj.ListBox2.SelectedItem = Name
    End Sub

    <Fact>
    Public Sub EditedPatternIsSavedListedAndLoadsBackWithTheSameHits()
        CreateNewProject()
        frmMainObj.TabControl2.SelectedTab = frmMainObj.TabPageDrumPattern
        frmMainObj.btnDP_CreateNew.PerformClick()
        ClickCell(0, 0)
        ClickCell(1, 4)
        ' Row 2, step 6 is clicked twice and ends empty, since the assertions below expect only
        ' the two hits from rows 0 and 1.
        ClickCell(2, 6)
        ClickCell(2, 6)
        Dim Edited As String = Editor.GetXMLString()
        Assert.Equal(Edited, ActiveProject.DrumPattern_XMLString)

        ' The answer is armed before Save is clicked because the name prompt is modal and blocks
        ' until the timer types the name and closes it.
        AppFixture.AnswerDialog(DialogResult.OK, "Test Pattern")
        Editor.Controls.OfType(Of Panel).Single.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
        Dim FileName As String = Path.Combine(Editor.SavePath, "Test Pattern.xml")
        Try
            Assert.Equal("Test Pattern", frmMainObj.ListBox2.SelectedItem)
            Editor.CreateNewFile()
            Editor.LoadFromFile("Test Pattern")
            Assert.Equal(Edited, Editor.GetXMLString())

            Dim Player As New DPatternPlayerClass
            Dim xml As New Xml.XmlTextReader(New StringReader(File.ReadAllText(FileName)))
            xml.Read()
            Player.LoadPatternFromXML(xml, "DrumPattern")
            ' Step 4 lands on beat 1, so the grid holds four steps per beat, and rows 0 and 1 play
            ' MIDI notes 36 and 38.
            Assert.Equal({0.0, 1.0}, Player.GetHitEventList.Cast(Of HitEventClass).Select(Function(h) h.MidiBeatN))
            Assert.Equal({36, 38}, Player.GetHitEventList.Cast(Of HitEventClass).Select(Function(h) h.SoundN))
        Finally
            ' The pattern file is deleted even when an assertion fails, so later runs do not find
            ' it.
            File.Delete(FileName)
        End Try
    End Sub

    <Fact>
    Public Sub SelectedPatternPlaysItsHitsOnChannel9UntilStopped()
        CreateNewProject()
        Dim Played = AppFixture.MidiSent(Sub()
                                             SelectPattern("Rock Beat")
                                             Assert.Equal("Stop", frmMainObj.btnDP_Play.Text)
                                             AppFixture.RunFor(0.8)
                                             frmMainObj.btnDP_Play.PerformClick()
                                         End Sub)
        Assert.Equal("Play", frmMainObj.btnDP_Play.Text)
        Assert.False(Editor.isPlaying)
        ' 0.8 s at 100 BPM: the kick on beat 0, the snare on beat 1, hi-hats every half beat.
        Dim Expected = {"note-on ch 9 note 42 vel 80", "note-on ch 9 note 36 vel 110", "note-on ch 9 note 42 vel 80", "note-on ch 9 note 42 vel 80", "note-on ch 9 note 38 vel 100"}
        ' Both lists are sorted before comparing because hits that share a beat may be sent in
        ' either order.
        Assert.Equal(Expected.OrderBy(Function(l) l), Played.Take(5).OrderBy(Function(l) l))
        Assert.Contains(ActiveProject.DrumPattern_XMLString, Editor.GetXMLString())
    End Sub

    <Fact>
    Public Sub CancelOnUnsavedEditsKeepsThePattern()
        CreateNewProject()
        SelectPattern("Rock Beat")
        frmMainObj.btnDP_Play.PerformClick()
        frmMainObj.btnDP_CreateNew.PerformClick()
        ClickCell(0, 0)
        Dim Edited As String = Editor.GetXMLString()

        ' Clearing the selection first means selecting Rock Beat again is a real change of the
        ' list's selection.
        frmMainObj.ListBox2.SelectedIndex = -1
        ' Cancel answers the prompt about the unsaved grid, and the assertion then checks the
        ' edited pattern is still shown.
        AppFixture.AnswerDialog(DialogResult.Cancel)
        SelectPattern("Rock Beat")
        Assert.Equal(Edited, Editor.GetXMLString())
    End Sub
End Class
