Imports System.IO
Imports System.Xml

''' <summary>
''' Drum pattern editor and player. The pattern is held by a DPatternPlayerClass, whose hit list the
''' grid edits (rows are General MIDI drum sounds, columns are sixteenths of the bar) and whose
''' PlayProc plays it on channel 9 of Midi. Files hold one DrumPattern element: BeatsPerBar, a
''' Soundlist and one HitEvent per hit.
''' </summary>
Public Class DPatternEditorControl
    Inherits UserControl

    ''' <summary>
    ''' Each grid column is one sixteenth. A step number splits into BeatN = StepN \ 4 and DivN =
    ''' StepN Mod 4, so step 6 is beat 1, division 2.
    ''' </summary>
    Private Const StepsPerBeat As Integer = 4
    Private Const CaptionWidth As Integer = 80
    ''' <summary>
    ''' These rows always come first and in this order. DefaultSoundNames holds the caption at the
    ''' same index, found in Grid_Paint by Array.IndexOf.
    ''' </summary>
    Private Shared ReadOnly DefaultSounds() As Integer = {36, 38, 42, 46, 45, 48, 49, 51}
    Private Shared ReadOnly DefaultSoundNames() As String = {"Bass Drum", "Snare", "Closed Hi-Hat", "Open Hi-Hat", "Low Tom", "Hi-Mid Tom", "Crash", "Ride"}

    Public Event CloseButton_CLICKED()
    Public Event FileChanged_Event()
    Public Event FileSaved()
    ''' <summary>
    ''' ByRef lets a handler replace the tempo. StartPlayback passes the clock's current BPM, so
    ''' with no handler the clock keeps it.
    ''' </summary>
    Public Event GetProjectBPM(ByRef wBPM As Single)
    Public Event PlaybackSTART()
    Public Event PlaybackSTOP()

    Public wClock As New ClockClass
    Public Midi As MidiApiClass
    Public SavePath As String = ""
    Public FileExtension As String = ".xml"
    Public AllowEdit As Boolean = True
    Public AllowPlayback As Boolean = True

    Private Pattern As New DPatternPlayerClass
    Private Sounds As New List(Of Integer)
    Private Changed As Boolean
    Private wDefaultName As String = ""

    Private WithEvents Grid As New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}
    Private TopBar As New Panel With {.Dock = DockStyle.Top, .Height = 30}
    Private LabelName As New Label With {.Location = New Point(0, 6), .AutoSize = True}
    Private VolumeSlider As New TrackBar With {.Location = New Point(180, 2), .Width = 130, .AutoSize = False, .Height = 26, .Minimum = 1, .Maximum = 127, .Value = 100, .TickStyle = TickStyle.None}
    Private WithEvents BtnSave As New Button With {.Text = "Save", .Location = New Point(320, 2), .Width = 70}
    Private WithEvents BtnClose As New Button With {.Text = "Close", .Location = New Point(395, 2), .Width = 70}
    ''' <summary>
    ''' Each tick calls Pattern.PlayProc while playback runs.
    ''' </summary>
    Private WithEvents PlayTimer As New Timer With {.Interval = 5}

    Public Sub New()
        TopBar.Controls.AddRange(New Control() {LabelName, VolumeSlider, BtnSave, BtnClose})
        ' Docking lays out the last-added control first, so TopBar takes the top strip and Grid,
        ' added first, fills only the space below it.
        Controls.AddRange(New Control() {Grid, TopBar})
    End Sub

    Public Property AllowSave As Boolean
        Get
            Return BtnSave.Enabled
        End Get
        Set(value As Boolean)
            BtnSave.Enabled = value
        End Set
    End Property

    Public Property CloseButtonVisible As Boolean
        Get
            Return BtnClose.Visible
        End Get
        Set(value As Boolean)
            BtnClose.Visible = value
        End Set
    End Property

    Public Property SliderBackcolor As Color
        Get
            Return VolumeSlider.BackColor
        End Get
        Set(value As Color)
            VolumeSlider.BackColor = value
        End Set
    End Property

    Public Property BPM As Single
        Get
            Return wClock.BPM
        End Get
        Set(value As Single)
            wClock.BPM = value
        End Set
    End Property

    ''' <summary>
    ''' The current pattern's name: its file name without folder and extension, "" for a new one.
    ''' </summary>
    Public Property DefaultName As String
        Get
            Return wDefaultName
        End Get
        Set(value As String)
            ' Nothing becomes "", so the label and Save treat a missing name as a new pattern.
            wDefaultName = If(value, "")
            LabelName.Text = "Pattern: " & If(wDefaultName = "", "(new)", wDefaultName)
        End Set
    End Property

    Public ReadOnly Property isPlaying As Boolean
        Get
            Return Pattern.isPlaying
        End Get
    End Property

    Public Sub InitControl()
        ' The player shares this control's clock before the first pattern is loaded.
        Pattern.wClock = wClock
        CreateNewFile()
    End Sub

    Public Sub CreateNewFile()
        ' This document has no hits, so only the eight default rows appear.
        LoadFromXMLString("<DrumPattern><BeatsPerBar>4</BeatsPerBar></DrumPattern>")
        DefaultName = ""
    End Sub

    Public Sub LoadFromFile(ByVal Name As String)
        ' DefaultName is set only after the read and load succeed, so a failing file keeps the
        ' previous name.
        LoadFromXMLString(File.ReadAllText(Path.Combine(SavePath, Name & FileExtension)))
        DefaultName = Name
    End Sub

    Public Sub LoadFromXMLString(ByVal XMLString As String)
        Dim xml As New XmlTextReader(New StringReader(XMLString))
        ' With no resolver, reading fetches no external DTD or entity.
        xml.XmlResolver = Nothing
        ' Skips forward to the DrumPattern element. If there is none, the reader stops at EOF and
        ' is handed over there.
        Do Until xml.IsStartElement("DrumPattern") Or xml.EOF
            xml.Read()
        Loop
        Pattern.LoadPatternFromXML(xml, "DrumPattern")

        ' Rows are rebuilt from the defaults plus, in list order, each new sound number found in
        ' the hits. A hit on note 56 adds a ninth row "Note 56"; a listed sound without hits gets
        ' no row here.
        Sounds = New List(Of Integer)(DefaultSounds)
        For Each Hit As HitEventClass In Pattern.GetHitEventList
            If Not Sounds.Contains(Hit.SoundN) Then Sounds.Add(Hit.SoundN)
        Next
        ' Freshly loaded content counts as unchanged, so Close won't prompt.
        Changed = False
        Grid.Invalidate()
    End Sub

    Public Function GetXMLString() As String
        Dim strWriter As New StringWriter
        Dim xml As New XmlTextWriter(strWriter)
        xml.Formatting = Formatting.Indented
        xml.WriteStartElement("DrumPattern")
        xml.WriteElementString("BeatsPerBar", Pattern.BeatsPerBar)
        xml.WriteStartElement("Soundlist")
        ' The current rows are written, including added sounds that no longer have hits.
        For Each SoundN As Integer In Sounds
            xml.WriteElementString("Sound", SoundN)
        Next
        xml.WriteEndElement()
        For Each Hit As HitEventClass In Pattern.GetHitEventList
            xml.WriteStartElement("HitEvent")
            Hit.SaveToXML(xml)
            xml.WriteEndElement()
        Next
        xml.WriteEndElement()
        ' Closing flushes the writer before the text is read back.
        xml.Close()
        Return strWriter.ToString
    End Function

    ''' <summary>
    ''' Asks for a name when the pattern has none. False when no name is given.
    ''' </summary>
    Public Function Save() As Boolean
        Dim Name As String = DefaultName
        ' An empty or cancelled InputBox gives "", which ends Save with False and writes nothing.
        If Name = "" Then Name = Trim(InputBox("Pattern name", "Save drum pattern"))
        If Name = "" Then Return False
        ' An existing file with the same name is overwritten without asking.
        File.WriteAllText(Path.Combine(SavePath, Name & FileExtension), GetXMLString())
        DefaultName = Name
        Changed = False
        RaiseEvent FileSaved()
        Return True
    End Function

    ''' <summary>
    ''' Lets the current pattern go, asking first when it has unsaved edits; Cancel keeps it and
    ''' raises nothing.
    ''' </summary>
    Public Sub Close()
        If Changed Then
            Select Case MsgBox("The drum pattern has changed, save changes ?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
                Case MsgBoxResult.Yes
                    ' A Save that gets no name aborts the close. No discards the edits.
                    If Not Save() Then Exit Sub
                Case MsgBoxResult.Cancel
                    Exit Sub
            End Select
            Changed = False
        End If
        RaiseEvent CloseButton_CLICKED()
    End Sub

    Public Sub StartPlayback(ByVal Time As Double)
        ' A second start while already playing does nothing.
        If Not AllowPlayback Or isPlaying Then Exit Sub
        Dim wBPM As Single = wClock.BPM
        RaiseEvent GetProjectBPM(wBPM)
        wClock.BPM = wBPM
        Pattern.Midi = Midi
        Pattern.wClock = wClock
        ' The clock is positioned at Time, and the pattern is timed from 0 on that clock.
        Pattern.StartTime = 0
        wClock.SetTime(Time)
        wClock.Start()
        Pattern.Start()
        ' The timer starts after Pattern.Start, so the first PlayProc tick finds a started
        ' pattern.
        PlayTimer.Enabled = True
        RaiseEvent PlaybackSTART()
    End Sub

    Public Sub StopPlayback()
        If Not isPlaying Then Exit Sub
        ' The timer goes off first so no tick calls PlayProc on a stopped pattern. The clock is
        ' paused, not reset.
        PlayTimer.Enabled = False
        Pattern.Stop()
        wClock.Pause()
        RaiseEvent PlaybackSTOP()
    End Sub

    Private Sub PlayTimer_Tick(sender As Object, e As EventArgs) Handles PlayTimer.Tick
        Pattern.PlayProc()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Save()
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    Private Function util_Steps() As Integer
        ' At least one beat keeps the column count above zero for the divisions in painting and
        ' clicking. BeatsPerBar 3 gives 12 steps; 0 gives 4.
        Return Math.Max(Pattern.BeatsPerBar, 1) * StepsPerBeat
    End Function

    Private Function util_FindHit(ByVal SoundN As Integer, ByVal StepN As Integer) As HitEventClass
        For Each Hit As HitEventClass In Pattern.GetHitEventList
            ' The step is turned into a fractional beat with "/", so step 6 looks for MidiBeatN
            ' 1.5.
            If Hit.SoundN = SoundN And Hit.MidiBeatN = StepN / StepsPerBeat Then Return Hit
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds or removes the hit of one cell; the list stays sorted by beat, as PlayProc needs.
    ''' </summary>
    Private Sub Grid_MouseClick(sender As Object, e As MouseEventArgs) Handles Grid.MouseClick
        If Not AllowEdit Or e.X < CaptionWidth Then Exit Sub
        ' Integer division maps Y to a row. With 8 rows and height 400, Y = 130 gives 1040 \ 400 =
        ' 2.
        Dim Row As Integer = e.Y * Sounds.Count \ Grid.Height
        ' With width 480, caption 80 and 16 steps, X = 180 gives 100 * 16 \ 400 = 4.
        Dim StepN As Integer = (e.X - CaptionWidth) * util_Steps() \ (Grid.Width - CaptionWidth)
        ' A click on the last pixel row or column can give Row = Count or StepN = Steps, which is
        ' ignored.
        If Row >= Sounds.Count Or StepN >= util_Steps() Then Exit Sub

        Dim Hit As HitEventClass = util_FindHit(Sounds(Row), StepN)
        If Hit Is Nothing Then
            ' The hit takes its volume from the slider (1–127) and is built from the step: step 6
            ' gives BeatN 1, DivN 2, DivFactor 4.
            Hit = New HitEventClass(Pattern.GetHitEventList.Count) With {.BeatN = StepN \ StepsPerBeat, .DivFactor = StepsPerBeat, .DivN = StepN Mod StepsPerBeat, .SoundN = Sounds(Row), .Volume = VolumeSlider.Value}
            Pattern.GetHitEventList.Add(Hit)
            Pattern.GetHitEventList.Sort()
        Else
            Pattern.GetHitEventList.Remove(Hit)
        End If
        Changed = True
        Grid.Invalidate()
        RaiseEvent FileChanged_Event()
    End Sub

    Private Sub Grid_Paint(sender As Object, e As PaintEventArgs) Handles Grid.Paint
        ' The Max guard keeps the row height finite even with no rows.
        Dim RowH As Single = Grid.Height / Math.Max(Sounds.Count, 1)
        Dim ColW As Single = (Grid.Width - CaptionWidth) / util_Steps()
        For Row As Integer = 0 To Sounds.Count - 1
            Dim i As Integer = Array.IndexOf(DefaultSounds, Sounds(Row))
            ' Sounds outside the defaults have no name and are labelled by note number.
            e.Graphics.DrawString(If(i >= 0, DefaultSoundNames(i), "Note " & Sounds(Row)), Font, Brushes.Black, 2, Row * RowH + 1)
            For StepN As Integer = 0 To util_Steps() - 1
                Dim Cell As New RectangleF(CaptionWidth + StepN * ColW, Row * RowH, ColW, RowH)
                ' Each cell scans the whole hit list, so painting costs rows × steps × hits.
                If util_FindHit(Sounds(Row), StepN) IsNot Nothing Then e.Graphics.FillRectangle(Brushes.DodgerBlue, Cell)
                ' The darker line marks the first sixteenth of each beat, every fourth column.
                e.Graphics.DrawRectangle(If(StepN Mod StepsPerBeat = 0, Pens.Gray, Pens.LightGray), Cell.X, Cell.Y, Cell.Width, Cell.Height)
            Next
        Next
    End Sub

    Private Sub Grid_Resize(sender As Object, e As EventArgs) Handles Grid.Resize
        ' Cell sizes follow Grid's size, so a resize repaints everything.
        Grid.Invalidate()
    End Sub
End Class
