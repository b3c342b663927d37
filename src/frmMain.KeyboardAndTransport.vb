' Binds the active project to the main form. It handles keyboard presets that fill the project's
' key-event table, chord slot menus, channel and octave buttons, a timer that polls key state, and
' the play, record, stop and seek transport. ActivateProject must run before the handlers that
' read ActiveProject, and DeActivateProject stops the transport and keyboard input in the reverse
' order. Changes to octave, chord or channel all end by calling SelectKeyboardPreset, which
' rebuilds the key table. Form-level state shared across methods includes isPlaying, isRecording,
' PrevKeyState, RecStartTime and ResumeDPatternAfterPlayback.
Imports System.Collections.ObjectModel
Imports System.IO
Imports SHDocVw

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "web browser"

    ''' <summary>
    ''' Every new browser window is cancelled, because Cancel is set on every path. Only absolute
    ''' http or https links are handed to the system's default handler through Process.Start. Other
    ''' schemes, relative URLs and unparsable URLs are dropped silently.
    ''' </summary>
    Private Sub wBrowser_NewWindow3(ByRef ppDisp As Object, ByRef Cancel As Boolean, ByVal dwFlags As UInteger, ByVal bstrUrlContext As String, ByVal bstrUrl As String)

        Dim X As String
        X = CType(wBrowserEvents, IWebBrowser2).Document.ActiveElement.GetAttribute("href")

        Dim LinkUri As Uri = Nothing
        If Uri.TryCreate(bstrUrl, UriKind.Absolute, LinkUri) AndAlso (LinkUri.Scheme = Uri.UriSchemeHttp OrElse LinkUri.Scheme = Uri.UriSchemeHttps) Then
            System.Diagnostics.Process.Start(LinkUri.AbsoluteUri)
        End If
        Cancel = True

    End Sub

#End Region


    Private Sub Update_DPatternsLISTBOX()
        ' Lists only the top level of the drum patterns folder, keeping files whose names end with
        ' the configured extension; the folder path is first resolved through
        ' Util_Class.GetAbsolutePath.
        Dim Files As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(Util_Class.GetAbsolutePath(My.Settings.DrumsPatternsPath), FileIO.SearchOption.SearchTopLevelOnly, "*" & My.Settings.DrumsPatternExtension)

        ' Clearing first keeps repeated refreshes from duplicating entries.
        ListBox2.Items.Clear()
        For Each myFile As String In Files
            ' Items are bare file names without extension, and ActivateProject selects an entry by
            ' matching ActiveProject.DrumPattern_FileName against them.
            ListBox2.Items.Add(Path.GetFileNameWithoutExtension(myFile))
        Next
    End Sub

    ''' <summary>
    ''' Builds a two-level menu with one submenu per chord type that has a non-empty Title, each
    ''' holding 12 root-note items; a Suffix, when present, is appended in parentheses.
    ''' </summary>
    Private Sub LoadChordSelectionMenu()
        For i As Integer = 0 To Util_Chords.Global_ChordType.GetUpperBound(0)
            If Util_Chords.Global_ChordType(i).Title <> "" Then
                Dim MenuCaption As String = Util_Chords.Global_ChordType(i).Title
                If Util_Chords.Global_ChordType(i).Suffix <> "" Then
                    MenuCaption &= " (" & Util_Chords.Global_ChordType(i).Suffix & ")"
                End If

                Dim MenuRoot As New MenuItem(MenuCaption)

                For k As Integer = 0 To 11
                    Dim m As New MenuItem(Util_Chords.Global_Notes(k), mnuChordEventHandler)
                    ' The tag encodes "type:root". Str puts a leading space before non-negative
                    ' numbers, so type 3 with root 5 gives " 3: 5". MenuChordSelection_Click
                    ' splits this on ":" and CInt accepts the spaces.
                    m.Tag = Str(i) & ":" & Str(k)
                    MenuRoot.MenuItems.Add(m)
                Next

                mnuChordSelection.MenuItems.Add(MenuRoot)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Registers two built-in presets in KeyboardPresetsCol, keyed by PresetName, which is the key
    ''' SelectKeyboardPreset later looks up.
    ''' </summary>
    Private Sub LoadKeyboardPresets()

        Dim m As New KeyboardPresetClass
        m.PresetName = DefaultKeyboardPreset
        ' AllowsChords True lets SelectKeyboardPreset bind the seven chord slots when the selected
        ' channel is not percussion.
        m.AllowsChords = True
        m.PresetString = "<Row><StartMidiNote>0</StartmidiNote><KeyMap> 16 3 17 4 18 - 19 6 20 7 21 8 22 - 23 10 24 11 25 - 26 13 27 </KeyMap></Row>"
        m.Lock()
        KeyboardPresetsCol.Add(m, m.PresetName)

        m = New KeyboardPresetClass
        m.PresetName = "Notes only (2 rows)"
        ' A preset with AllowsChords False makes SelectKeyboardPreset disable the chord buttons
        ' and skip binding chord keys.
        m.AllowsChords = False
        ' Two rows, starting at MIDI note offsets 0 and 12.
        m.PresetString = "<Row>   <StartMidiNote>0</StartmidiNote><KeyMap> 16 3 17 4 18 - 19 6 20 7 21 8 22 - 23 10 24 11 25 - 26 13 27 </KeyMap></Row><Row>   <StartMidiNote>12</StartmidiNote><KeyMap> 44 31 45 32 46 - 47 34 48 35 49 36 50 - 51 38 52 39 53 </KeyMap></Row>"
        m.Lock()
        KeyboardPresetsCol.Add(m, m.PresetName)

    End Sub

    ''' <summary>
    ''' Draws a separator line under the menu strip and an outline at the big-buttons panel's
    ''' position on the form's own surface.
    ''' </summary>
    Private Sub frmMain_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim MainMenuStrip_BorderPen As New System.Drawing.Pen(System.Drawing.SystemColors.ControlDark)
        e.Graphics.DrawLine(MainMenuStrip_BorderPen, 0, MenuStrip1.Height, Me.Width, MenuStrip1.Height)

        Dim BigButtonPen As System.Drawing.Pen
        Dim col As Drawing.Color = Drawing.Color.FromName("ControlDark")
        ' The outline colour is the named ControlDark lightened by 40, 40 and 30 on red, green and
        ' blue. For example, (160,160,160) would become (200,200,190).
        BigButtonPen = New System.Drawing.Pen(System.Drawing.Color.FromArgb(255, col.R + 40, col.G + 40, col.B + 30))

        e.Graphics.DrawRectangle(BigButtonPen, PanelBigButtons.Left + 1, PanelBigButtons.Top + 1, PanelBigButtons.ClientRectangle.Width - 1, PanelBigButtons.ClientRectangle.Height - 1)
        MainMenuStrip_BorderPen.Dispose()
        BigButtonPen.Dispose()

    End Sub


    ''' <summary>
    ''' Fills the panel with a horizontal gradient from ControlLight to white. The gradient spans
    ''' the form's client width, not the panel's, so a narrower panel shows only part of the ramp.
    ''' </summary>
    Private Sub PanelBigButtons_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PanelBigButtons.Paint

        Dim Col1 As System.Drawing.Color = Drawing.Color.FromName("ControlLight")

        Dim BorderPen As New System.Drawing.Pen(System.Drawing.SystemColors.ControlDark)

        Dim p As Panel = CType(sender, Panel)

        Using lgb As New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.Point(0, 0), New System.Drawing.Point(Me.ClientSize.Width, 0), System.Drawing.SystemColors.ControlLight, Drawing.Color.White)
            e.Graphics.FillRectangle(lgb, 0, 0, p.ClientRectangle.Width, p.ClientRectangle.Height)
        End Using

        ' Width and height are reduced by one so the right and bottom border lines fall inside the
        ' client area.
        e.Graphics.DrawRectangle(BorderPen, 0, 0, p.ClientRectangle.Width - 1, p.ClientRectangle.Height - 1)
        BorderPen.Dispose()


    End Sub

    ''' <summary>
    ''' Pushes the active project's state into every control, starts its keyboard input and live
    ''' player, loads its drum pattern, and then enables key polling.
    ''' </summary>
    Public Sub ActivateProject()

        Me.Text = AppTitle & " [" & System.IO.Path.GetFileNameWithoutExtension(ActiveProject.Filename) & "]"

        Dim w As ProjectClass = ActiveProject

        ' The project field is set here and cleared to Nothing in DeActivateProject.
        project = ActiveProject
        LabelTimePos.Text = Util_Class.Get_MMSS_Caption(w.Clock.CurTimeSECS, False)
        TrackBar3.Value = ActiveProject.MidiOutput.MasterVolume
        UpdateChannelsList(w.SelectedChannel, w)

        ' The combo's text is set directly and the preset is then applied with the explicit
        ' project, so the key table is rebuilt for this project.
        ComboKeyboarPresets.Text = w.KeyboardPreset
        SelectKeyboardPreset(w.KeyboardPreset, w)
        ChkRecOverwrite.Checked = w.Settings.Rec_Overwrite

        UpdateChordsCaption()
        UpdateNotesOctave()
        UpdateChordsOctave()

        UpdateChannelSettings()

        KeyInputObj = w.KeyboardInput

        ' Input and player start here; DeActivateProject stops the player first and then ends the
        ' input.
        w.KeyboardInput.StartInput()
        w.KeyboardInput_Player.Start()

        DPatternEditorControl1.Midi = ActiveProject.MidiOutput

        util_setDrumPatternEditor_State(True)

        ' An empty stored XML string means the project has no pattern, so a new one is created
        ' instead.
        If ActiveProject.DrumPattern_XMLString <> "" Then
            DPatternEditorControl1.LoadFromXMLString(ActiveProject.DrumPattern_XMLString)
        Else
            DPatternEditorControl1.CreateNewFile()
        End If

        ' Any exception from selecting the stored file name in the list is ignored.
        Try
            ListBox2.SelectedItem = ActiveProject.DrumPattern_FileName
        Catch ex As Exception

        End Try

        LabelTempo.Text = ActiveProject.BPM

        ' Polling is enabled only after keyboard input has started, because each tick reads key
        ' state from ActiveProject.KeyboardInput.
        TimerKeyPresses.Enabled = True

        project_Undo_UpdateLabels()

        ' Routes live keyboard notes to the selected channel's MIDI channel, as BtnChannel_Click
        ' also does.
        Dim X As ChannelClass = util_GetSelectedChannelOBJ()
        ActiveProject.KeyboardInput_Player.MidiChannelN = X.MidiChannelN

    End Sub

    Public Sub DeActivateProject()

        ' A running playback or recording is stopped through the Stop button's handler, so its
        ' cleanup runs before the keyboard input is torn down.
        If isPlaying Or isRecording Then
            BtnStop_Click(Nothing, Nothing)
        End If

        DPatternEditorControl1.StopPlayback()

        ' The timer is disabled before the input ends, so no tick polls a stopped input.
        TimerKeyPresses.Enabled = False

        KeyInputObj = Nothing

        ActiveProject.KeyboardInput_Player.Stop()
        ActiveProject.KeyboardInput.EndInput()

        project = Nothing

    End Sub

    ''' <summary>
    ''' Labels one channel button per project channel, in collection order, picking each button by
    ''' index from the "BtnChannel" control array; wProject defaults to ActiveProject.
    ''' </summary>
    Private Sub UpdateChannelsList(SelectedChannel As String, Optional wProject As ProjectClass = Nothing)

        If wProject Is Nothing Then
            wProject = ActiveProject
        End If

        Dim C As New Util_ControlArrayClass(TabPageChannels.Controls, "BtnChannel")
        Dim i As Integer = 0
        ' The -1000 sentinel cannot equal any patch number, so the first non-percussion channel
        ' always shows its patch name.
        Dim PrevPatchN As Integer = -1000
        For Each w As ChannelClass In wProject.Channels
            Dim BTN As Button = C.GetButton(i)

            If w.isPercussion Then
                BTN.Text = "Percussion"
            Else
                ' A run of consecutive channels on the same patch shows the name once. Keys 0 and
                ' 1 both on patch 0 give " 1: name" and then " 2: ...".
                If PrevPatchN <> w.PatchN Then
                    BTN.Text = Str(CInt(w.Key) + 1) & ": " & ActiveProject.MidiOutput.GetPatchCaption(False, w.PatchN)
                Else
                    BTN.Text = Str(CInt(w.Key) + 1) & ": ..." & ""
                End If
            End If

            ' Key is compared as a string against the selected channel, and the selected button is
            ' drawn flat on ControlLight.
            If w.Key = SelectedChannel Then
                BTN.FlatStyle = FlatStyle.Flat
                BTN.BackColor = Drawing.Color.FromName("ControlLight")
            Else
                BTN.FlatStyle = FlatStyle.System
                BTN.BackColor = Drawing.Color.FromName("Control")
            End If
            ' PrevPatchN is also updated after a percussion channel, so the next channel is
            ' compared with that percussion channel's PatchN.
            PrevPatchN = w.PatchN
            i += 1
        Next

    End Sub

#Region "key input"
    ''' <summary>
    ''' Suppresses every key from Space upward except the arrow keys (Left through Down). The preset
    ''' can then be changed only by arrows or the drop-down, while keys below Space such as Enter
    ''' and Tab still pass.
    ''' </summary>
    Private Sub ComboKeyboarPresets_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ComboKeyboarPresets.KeyDown
        If e.KeyCode >= Keys.Space And (e.KeyCode < Keys.Left Or e.KeyCode > Keys.Down) Then
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub ComboKeyboarPresets_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ComboKeyboarPresets.KeyUp
        If e.KeyCode >= Keys.Space And (e.KeyCode < Keys.Left Or e.KeyCode > Keys.Down) Then
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Applies the chosen preset and records its name on the project; nothing happens before a
    ''' project is active.
    ''' </summary>
    Private Sub ComboKeyboarPresets_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ComboKeyboarPresets.SelectedIndexChanged
        If ActiveProject Is Nothing Then Exit Sub

        With ComboKeyboarPresets
            If .SelectedIndex <> -1 Then
                Dim PresetName As String = .SelectedItem
                SelectKeyboardPreset(PresetName)
                ActiveProject.KeyboardPreset = PresetName
            Else
                ' With no selection the first item is forced. That re-raises this event, which
                ' then takes the first branch. On an empty list the resulting exception is
                ' swallowed.
                Try
                    ComboKeyboarPresets.SelectedIndex = 0
                Catch ex As Exception

                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the project's 256-entry key-event table from the named preset and relabels the
    ''' on-screen piano. It then overlays the chord keys 44–50 and the octave keys 59–68, so those
    ''' overlays win over the preset's own entries.
    ''' </summary>
    Private Sub SelectKeyboardPreset(wPreset As String, Optional wProject As ProjectClass = Nothing)

        If wProject Is Nothing Then
            wProject = ActiveProject
        End If

        ' The name is stored before the lookup, so an unknown name is still saved even though the
        ' table is left unchanged.
        wProject.KeyboardPreset = wPreset
        Dim KeyboardPreset As KeyboardPresetClass
        Try
            ' An unknown name makes the lookup throw; the user sees a message, and the key table
            ' and captions stay as they were.
            KeyboardPreset = KeyboardPresetsCol(wPreset)
        Catch ex As Exception
            MsgBox("Invalid keyboard preset")
            Exit Sub
        End Try

        ' Captions are cleared first so labels from the previous preset do not remain on piano
        ' keys.
        PianoLayoutCtrl.ClearKeysCaption()

        For i As Integer = 0 To 255
            Dim KeyDef = KeyboardPreset.GetKeyEvent(i)

            wProject.KeyboardSetup.CfgSetEvent(i, KeyDef)

            ' Only note events label the piano. The label goes on the event's MidiNoteN, and the
            ' caption is the PC key's own caption.
            If Util_EventsClass.GetEventType(KeyDef) = Util_EventsClass.EventTypeEnum.Note Then
                Dim w As ChEvent_Note_Class = wProject.KeyboardSetup.GetKeyEvent(i)
                PianoLayoutCtrl.SetKeyCaption(w.MidiNoteN, KeyboardInputClass.GetKeyCaption(i))
            End If

        Next

        Dim Channel As ChannelClass = util_GetSelectedChannelOBJ()

        ' Chords are bound only when the preset allows them and the selected channel is not
        ' percussion; otherwise keys 44–50 keep whatever the preset mapped.
        If KeyboardPreset.AllowsChords And Channel.isPercussion = False Then
            SetChordButtonsStatus(True)
            For i As Integer = 0 To 6
                ' Slot i goes to key 44+i, so slot 0 is key 44 and slot 6 is key 50.
                ' Chord_KeyPressHandler maps this back to button KeyN-44+1.
                wProject.KeyboardSetup.CfgSetEvent(44 + i, wProject.KeyboardChordSettings(i))
            Next
        Else
            SetChordButtonsStatus(False)
        End If

        For i As Integer = 0 To 4
            ' Keys 59–63 select notes octaves 0–4.
            wProject.KeyboardSetup.CfgSetOctaveChangeEvent(59 + i, MiscEvent_ChangeOctave.TargetEnum.Notes, i)
        Next

        For i As Integer = 0 To 4
            ' Keys 64–68 select chords octaves 0–4.
            wProject.KeyboardSetup.CfgSetOctaveChangeEvent(64 + i, MiscEvent_ChangeOctave.TargetEnum.Chords, i)
        Next

        PianoLayoutCtrl.Refresh()

    End Sub

    ''' <summary>
    ''' Returns the integer after the first colon, or -1 when there is no colon. For example,
    ''' "Btn:3" gives 3 and " 4: 7" gives 7, because CInt ignores the surrounding spaces.
    ''' </summary>
    Private Function Util_GetIndexFromTag(ByVal wTag As String) As Integer
        If InStr(wTag, ":") > 0 Then
            Return CInt(Split(wTag, ":")(1))
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Button tags hold 1-based indices stored as 0-based octaves, so a tag ending ":3" sets
    ''' NotesOctave to 2. The preset is then reapplied so the piano captions follow the new octave.
    ''' </summary>
    Private Sub BtnNotesOctave1_Click(sender As System.Object, e As System.EventArgs) Handles BtnNotesOctave2.Click, BtnNotesOctave1.Click, BtnNotesOctave5.Click, BtnNotesOctave4.Click, BtnNotesOctave3.Click
        Dim CtrlSender As Button = CType(sender, Button)
        ActiveProject.KeyboardSetup.NotesOctave = Util_GetIndexFromTag(CtrlSender.Tag) - 1
        UpdateNotesOctave()
        SelectKeyboardPreset(ActiveProject.KeyboardPreset)
    End Sub

    Private Sub UpdateNotesOctave()
        Dim C As New Util_ControlArrayClass(PanelPianoLayout.Controls, "BtnNotesOctave")
        For i As Integer = C.LBound To C.UBound
            Dim BTN As Button = C.GetObject(i)
            ' The button whose control-array index equals the octave plus one is highlighted; the
            ' others revert to system style.
            If ActiveProject.KeyboardSetup.NotesOctave + 1 = i Then
                BTN.BackColor = Drawing.Color.Orange
                BTN.FlatStyle = FlatStyle.Standard
            Else
                BTN.FlatStyle = FlatStyle.System
            End If
        Next
    End Sub

    Private Sub UpdateChordsCaption()
        Dim C As New Util_ControlArrayClass(PanelChordButtons.Controls, "LblChord")
        For i As Integer = C.LBound To C.UBound
            Dim Lbl As Label = C.GetObject(i)
            ' Control-array indices are 1-based while chord slots are 0-based, so label i shows
            ' slot i-1.
            Lbl.Text = ActiveProject.KeyboardChordSettings(i - 1).Caption
        Next
    End Sub

    Private Sub UpdateChordsOctave()
        Dim C As New Util_ControlArrayClass(TabPageChords.Controls, "BtnChordOctave")
        For i As Integer = C.LBound To C.UBound
            Dim BTN As Button = C.GetObject(i)
            ' Uses the same index-to-octave rule as UpdateNotesOctave, applied to the chords
            ' octave.
            If ActiveProject.KeyboardSetup.ChordsOctave + 1 = i Then
                BTN.BackColor = Drawing.Color.Orange
                BTN.FlatStyle = FlatStyle.Standard
            Else
                BTN.FlatStyle = FlatStyle.System
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads the selected channel's volume, pan and instrument list into the controls.
    ''' </summary>
    Private Sub UpdateChannelSettings()

        Dim Channel As ChannelClass = util_GetSelectedChannelOBJ()

        ' Volume on the 0–127 scale becomes a percentage: 127 becomes 100 and 100 becomes 79.
        ' Setting Value raises ValueChanged, which writes back CInt(79*1.27)=100. The round trip
        ' therefore leaves typical values unchanged.
        TrackBar1.Value = CInt(Channel.Volume / 1.27)
        ' Pan on the 0–127 scale maps to 0–200, where 64 becomes 101.
        TrackBar2.Value = CInt(Channel.Pan / 0.635)

        Dim InstrumentsList() As MidiApiClass.Midi_PatchList_Struct
        ActiveProject.MidiOutput.GetInstrumentList(Channel.isPercussion, InstrumentsList)

        ListBox1.Items.Clear()
        For i As Integer = 0 To InstrumentsList.GetUpperBound(0)
            ListBox1.Items.Add(InstrumentsList(i).PatchName)
        Next

        ' A patch number beyond the current list is reset to 0, for example after the list becomes
        ' a shorter percussion set.
        If Channel.PatchN > InstrumentsList.GetUpperBound(0) Then
            Channel.PatchN = 0
        End If

        ' The list's Tag reads "disable" only while this programmatic selection is made, and is
        ' cleared right after.
        ListBox1.Tag = "disable"
        ListBox1.SelectedIndex = Channel.PatchN
        ListBox1.Tag = ""

    End Sub

    ''' <summary>
    ''' A linear search by Key string returns the first match, or Nothing when no channel has the
    ''' selected key; callers use the result without checking.
    ''' </summary>
    Private Function util_GetSelectedChannelOBJ() As ChannelClass
        For Each w As ChannelClass In ActiveProject.Channels
            If w.Key = ActiveProject.SelectedChannel Then
                Return w
            End If
        Next
        Return Nothing
    End Function

    Private Sub TrackBar1_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar1.Scroll, TrackBar1.ValueChanged
        If ActiveProject Is Nothing Then Exit Sub
        ' Converts the percentage back to 0–127. CInt rounds half to even, so 50 gives 63.5 and
        ' becomes 64.
        util_GetSelectedChannelOBJ().Volume = CInt(TrackBar1.Value * 1.27)
        LabelChannelVolume.Text = Trim(Str(TrackBar1.Value)) & "%"
    End Sub
    Private Sub TrackBar2_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar2.Scroll, TrackBar2.ValueChanged
        If ActiveProject Is Nothing Then Exit Sub
        Dim w As ChannelClass = util_GetSelectedChannelOBJ()
        ' For example, 150 gives 95.25, which becomes 95. The display value is then 95/0.635−100,
        ' which rounds to 50, giving "50% Right". A pan of 64 (from 100) shows "Center", 0 shows
        ' "100% Left" and 127 shows "100% Right".
        w.Pan = CInt(TrackBar2.Value * 0.635)
        Dim v As Integer = CInt((w.Pan / 0.635) - 100)
        If w.Pan = 64 Then
            LabelChannelPan.Text = "Center"
        ElseIf v < 0 Then
            LabelChannelPan.Text = Trim(Str(Math.Abs(v))) & "% Left"
        Else
            LabelChannelPan.Text = Trim(Str(Math.Abs(v))) & "% Right"
        End If

    End Sub

    ''' <summary>
    ''' Enables or disables every button in the "BtnChord" control array together.
    ''' </summary>
    Private Sub SetChordButtonsStatus(Enabled As Boolean)
        Dim C As New Util_ControlArrayClass(PanelChordButtons.Controls, "BtnChord")
        For i As Integer = C.LBound To C.UBound
            C.GetButton(i).Enabled = Enabled
        Next
    End Sub

    Private Sub BtnChordOctave_Click(sender As System.Object, e As System.EventArgs) Handles BtnChordOctave5.Click, BtnChordOctave4.Click, BtnChordOctave3.Click, BtnChordOctave2.Click, BtnChordOctave1.Click
        Dim CtrlSender As Button = CType(sender, Button)
        ' Uses the same tag-to-octave rule as the notes octave buttons, then reapplies the preset.
        ActiveProject.KeyboardSetup.ChordsOctave = Util_GetIndexFromTag(CtrlSender.Tag) - 1
        UpdateChordsOctave()
        SelectKeyboardPreset(ActiveProject.KeyboardPreset)
    End Sub

    Private Sub BtnChannel_Click(sender As System.Object, e As System.EventArgs) Handles BtnChannel9.Click, BtnChannel8.Click, BtnChannel7.Click, BtnChannel6.Click, BtnChannel5.Click, BtnChannel1.Click, BtnChannel2.Click, BtnChannel3.Click, BtnChannel4.Click, BtnChannel10.Click

        Dim CtrlSender As Button = CType(sender, Button)

        Dim Channel_N As Integer = Util_GetIndexFromTag(CtrlSender.Tag)
        ' Trim removes the leading space that Str adds, so the key becomes "3" rather than " 3"
        ' and matches channel keys by string equality.
        ActiveProject.SelectedChannel = Trim(Str(Channel_N))
        UpdateChannelsList(ActiveProject.SelectedChannel)
        UpdateChannelSettings()
        ' The preset is reapplied because chord availability depends on whether the new channel is
        ' percussion.
        SelectKeyboardPreset(ActiveProject.KeyboardPreset)

        Dim X As ChannelClass = util_GetSelectedChannelOBJ()
        ActiveProject.KeyboardInput_Player.MidiChannelN = X.MidiChannelN

    End Sub

    Private Sub LblChord1_Click(sender As System.Object, e As System.EventArgs) Handles LblChord1.Click, LblChord7.Click, LblChord6.Click, LblChord5.Click, LblChord4.Click, LblChord3.Click, LblChord2.Click
        Dim CtrlSender As Label = CType(sender, Label)

        Dim P As Point
        Dim TextSize As SizeF
        Using G As Graphics = CtrlSender.CreateGraphics
            TextSize = G.MeasureString(CtrlSender.Text, CtrlSender.Font)
        End Using
        ' For centred text, half the label width plus half the text width is the text's right
        ' edge. A 100-pixel label with 40-pixel text places the menu at x=70.
        P.X = CInt(CtrlSender.Width / 2 + TextSize.Width / 2)
        P.Y = 0

        Dim w As New Util_TagSplitter(CtrlSender.Tag, ":", -1)

        ' The value taken from the label's tag becomes the menu's tag, and
        ' MenuChordSelection_Click uses it as a 1-based chord slot.
        mnuChordSelection.Tag = w.Par2
        mnuChordSelection.Show(sender, P)

    End Sub

    Private Sub LblChord1_MouseEnter(sender As System.Object, e As System.EventArgs) Handles LblChord1.MouseEnter, LblChord7.MouseEnter, LblChord6.MouseEnter, LblChord5.MouseEnter, LblChord4.MouseEnter, LblChord3.MouseEnter, LblChord2.MouseEnter
        Dim CtrlSender As Label = CType(sender, Label)

        ' On hover the caption is underlined; MouseLeave restores bold only.
        Dim F As New Font(CtrlSender.Font, FontStyle.Underline Or FontStyle.Bold)
        CtrlSender.Font = F

    End Sub

    Private Sub LblChord1_MouseLeave(sender As System.Object, e As System.EventArgs) Handles LblChord1.MouseLeave, LblChord7.MouseLeave, LblChord6.MouseLeave, LblChord5.MouseLeave, LblChord4.MouseLeave, LblChord3.MouseLeave, LblChord2.MouseLeave

        Dim CtrlSender As Label = CType(sender, Label)

        Dim F As New Font(CtrlSender.Font, FontStyle.Bold)
        CtrlSender.Font = F

    End Sub

    ''' <summary>
    ''' Turns a "type:root" menu tag into a chord event and stores it in the slot recorded on the
    ''' menu's tag.
    ''' </summary>
    Private Sub MenuChordSelection_Click(sender As System.Object, e As System.EventArgs)

        Dim CtrlSender As MenuItem = CType(sender, MenuItem)
        Dim Tokens() As String = Split(CtrlSender.Tag, ":")
        Dim Selection(1) As Integer
        Selection(0) = CInt(Tokens(0))
        Selection(1) = CInt(Tokens(1))

        Dim w As New ChEvent_Chord_Class(True)
        Dim Notes As String = "Fmt01:"

        w.Caption = Util_Chords.Get_SingleNote_Caption(Selection(1)) & Util_Chords.Global_ChordType(Selection(0)).Suffix
        w.Volume = 100

        With Util_Chords.Global_ChordType(Selection(0))

            Dim RootNote As Integer = Selection(1)
            For Each n As Integer In .Notes
                ' Each interval adds " 0.0: " plus the note number and " ,". If a type's intervals
                ' were 0, 4 and 7 with root 0, the result would be "Fmt01: 0.0:  0 , 0.0:  4 ,
                ' 0.0:  7 " once the trailing comma is cut.
                Notes &= " 0.0: " & Str(RootNote + n) & " ,"
            Next

        End With

        If Strings.Right(Notes, 1) = "," Then Notes = Strings.Left(Notes, Len(Notes) - 1)

        w.Notes = Notes

        ' The menu tag is 1-based, so slot tag 1 writes KeyboardChordSettings(0).
        ActiveProject.KeyboardChordSettings(CInt(mnuChordSelection.Tag) - 1) = w

        UpdateChordsCaption()
        ' Reapplying the preset rebinds keys 44–50, so the new chord takes effect on the keyboard
        ' immediately.
        SelectKeyboardPreset(ActiveProject.KeyboardPreset, ActiveProject)

    End Sub

    ''' <summary>
    ''' Opens the chord menu the same way as the chord labels do, anchored at the button's text
    ''' edge.
    ''' </summary>
    Private Sub BtnChord1_Click(sender As System.Object, e As System.EventArgs) Handles BtnChord7.Click, BtnChord6.Click, BtnChord5.Click, BtnChord4.Click, BtnChord3.Click, BtnChord2.Click, BtnChord1.Click
        Dim CtrlSender As Button = CType(sender, Button)

        Dim P As Point
        Dim TextSize As SizeF
        Using G As Graphics = CtrlSender.CreateGraphics
            TextSize = G.MeasureString(CtrlSender.Text, CtrlSender.Font)
        End Using
        P.X = CInt(CtrlSender.Width / 2 + TextSize.Width / 2)
        P.Y = 0

        Dim w As New Util_TagSplitter(CtrlSender.Tag, ":", -1)

        mnuChordSelection.Tag = w.Par2
        mnuChordSelection.Show(sender, P)

    End Sub
#End Region

    ''' <summary>
    ''' Polls all 256 key states on each tick and reacts only to changes against PrevKeyState. A
    ''' zero byte means released and any other value means pressed, so a held key fires once, not on
    ''' every tick.
    ''' </summary>
    Private Sub TimerKeyPresses_Tick(sender As System.Object, e As System.EventArgs) Handles TimerKeyPresses.Tick
        Dim NewKeyState(255) As Byte

        ActiveProject.KeyboardInput.GetKeysState(NewKeyState)

        For i As Integer = 0 To 255

            If NewKeyState(i) <> PrevKeyState(i) Then
                If NewKeyState(i) = 0 Then
                    PianoLayoutCtrl.keyInput_KeyReleased(i)
                    Chord_KeyPressHandler(i, False)
                Else
                    PianoLayoutCtrl.keyInput_KeyPressed(i)
                    Chord_KeyPressHandler(i, True)
                End If
            End If

            ' The snapshot is updated for every index, including unchanged ones, so the next tick
            ' compares against this tick.
            PrevKeyState(i) = NewKeyState(i)

        Next

    End Sub
    ''' <summary>
    ''' Gives visual feedback for key transitions and runs on both press and release. Chord keys
    ''' light their button, and octave keys refresh the highlights from the current KeyboardSetup
    ''' values.
    ''' </summary>
    Private Sub Chord_KeyPressHandler(KeyN As Integer, Pressed As Boolean)
        Dim KeyEvent = ActiveProject.KeyboardSetup.GetKeyEvent(KeyN)
        Dim EventType As Util_EventsClass.EventTypeEnum = Util_EventsClass.GetEventType(KeyEvent)

        Select Case EventType
            Case Util_EventsClass.EventTypeEnum.Chord
                If KeyN >= 44 And KeyN <= 50 Then 'chord button
                    Dim C As New Util_ControlArrayClass(PanelChordButtons.Controls, "BtnChord")
                    ' Keys 44–50 map to 1-based buttons 1–7, the inverse of the binding in
                    ' SelectKeyboardPreset.
                    Dim BTN As Button = C.GetButton(KeyN - 44 + 1)
                    If Pressed Then
                        BTN.FlatStyle = FlatStyle.Standard
                        BTN.BackColor = Drawing.Color.DodgerBlue
                    Else
                        BTN.FlatStyle = FlatStyle.System
                    End If
                End If
            Case Util_EventsClass.EventTypeEnum.Input_OctaveChange
                Dim w As MiscEvent_ChangeOctave = KeyEvent
                If w.Target = MiscEvent_ChangeOctave.TargetEnum.Notes Then
                    UpdateNotesOctave()
                    ' A notes-octave change also rebuilds the key table so the piano captions move
                    ' with the octave.
                    SelectKeyboardPreset(ActiveProject.KeyboardPreset)
                Else
                    UpdateChordsOctave()
                End If
        End Select

    End Sub

    Private Sub UpdateTimeDisplay()
        LabelTimePos.Text = Util_Class.Get_MMSS_Caption(ActiveProject.Clock.CurTimeSECS, False)
    End Sub

    Private Sub BtnRewind_Click(sender As System.Object, e As System.EventArgs) Handles BtnRewind.Click
        ' Seeks to the start and refreshes the time label straight away, without waiting for the
        ' player timer.
        ActiveProject.Seek(0)
        UpdateTimeDisplay()
    End Sub

    Private Sub BtnBack_Click(sender As System.Object, e As System.EventArgs) Handles BtnBack.Click
        ' The jump in seconds is converted to clock units before seeking.
        ActiveProject.Seek(ActiveProject.Clock.CurTime - ActiveProject.Clock.Util_SecsToBeats(PositionJumpSECS))
        UpdateTimeDisplay()

    End Sub

    Private Sub BtnForward_Click(sender As System.Object, e As System.EventArgs) Handles BtnForward.Click
        ' Moves forward by the same converted jump that BtnBack subtracts.
        ActiveProject.Seek(ActiveProject.Clock.CurTime + ActiveProject.Clock.Util_SecsToBeats(PositionJumpSECS))
        UpdateTimeDisplay()
    End Sub

    Private Sub ChkRecOverwrite_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkRecOverwrite.CheckedChanged
        ActiveProject.Settings.Rec_Overwrite = ChkRecOverwrite.Checked
    End Sub


    ''' <summary>
    ''' Starts playback when idle. Pressing it again during playback stops, and during recording it
    ''' does nothing.
    ''' </summary>
    Private Sub BtnPlay_Click(sender As System.Object, e As System.EventArgs) Handles BtnPlay.Click

        If isPlaying = False And isRecording = False Then

            Dim PlaybackTime As Double = ActiveProject.Clock.CurTime

            ' A position at or within one clock unit of the project's end restarts from 0. With a
            ' length of 100, a time of 99.5 plays from 0.
            If Math.Abs(PlaybackTime - ActiveProject.GetProjectLength) < 1 Or PlaybackTime >= ActiveProject.GetProjectLength Then
                PlaybackTime = 0
            End If

            ' InitPlayback runs before Seek so the seek applies to the prepared playback.
            ActiveProject.InitPlayback()
            ActiveProject.Seek(PlaybackTime)

            ' Remembers whether the drum pattern editor was playing, so BtnStop_Click can restart
            ' it afterwards.
            ResumeDPatternAfterPlayback = DPatternEditorControl1.isPlaying
            DPatternEditorControl1.StopPlayback()
            SetDrumPatternTab_Status(False)
            util_setDrumPatternEditor_State(False)

            BtnPlay.BackColor = Drawing.Color.LightGreen
            isPlaying = True
            TmrPlayer.Enabled = True

            ActiveProject.Play()

        Else
            If isPlaying Then
                BtnStop_Click(Nothing, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stops playback or recording and restores the controls; it does nothing when neither is
    ''' running.
    ''' </summary>
    Private Sub BtnStop_Click(sender As System.Object, e As System.EventArgs) Handles BtnStop.Click
        If isPlaying Or isRecording Then

            ActiveProject.Stop()
            TmrPlayer.Enabled = False

            ' After recording, the position returns to where the take began.
            If isRecording Then ActiveProject.Seek(RecStartTime)

            UpdateTimeDisplay()

            SetDrumPatternTab_Status(True)
            BtnPlay.BackColor = Drawing.Color.Transparent
            BtnRec.BackColor = Drawing.Color.Transparent
            util_setDrumPatternEditor_State(True)

            If ResumeDPatternAfterPlayback Then
                ' A drum pattern that was playing before the transport started is resumed from its
                ' beginning.
                DPatternEditorControl1.StartPlayback(0)
            End If

            isPlaying = False
            isRecording = False

        End If

    End Sub

    ''' <summary>
    ''' Refreshes the time label. The end check stops only playback, so recording continues past the
    ''' project's end.
    ''' </summary>
    Private Sub TmrPlayer_Tick(sender As System.Object, e As System.EventArgs) Handles TmrPlayer.Tick
        UpdateTimeDisplay()
        If isPlaying Then
            If ActiveProject.Player.EndReached Then
                BtnStop_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts recording at the current position when idle. Pressing it again during recording
    ''' stops, and during playback it does nothing.
    ''' </summary>
    Private Sub BtnRec_Click(sender As System.Object, e As System.EventArgs) Handles BtnRec.Click

        If isPlaying = False And isRecording = False Then

            ' RecStartTime is kept so BtnStop_Click can seek back to the start of the take.
            RecStartTime = ActiveProject.Clock.CurTime

            ActiveProject.InitRecorder()
            ActiveProject.Seek(ActiveProject.Clock.CurTime)

            ResumeDPatternAfterPlayback = DPatternEditorControl1.isPlaying
            DPatternEditorControl1.StopPlayback()
            SetDrumPatternTab_Status(False)
            util_setDrumPatternEditor_State(False)

            BtnRec.BackColor = Drawing.Color.DarkOrange
            isRecording = True
            TmrPlayer.Enabled = True

            ActiveProject.Record()

        Else
            If isRecording Then
                BtnStop_Click(Nothing, Nothing)
            End If
        End If

    End Sub

End Class
