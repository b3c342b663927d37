' Handles the main form's actions for channel patches, drum pattern files, tempo, the project file
' menus, undo/redo, export, master volume and help. Picking a drum pattern in ListBox2 goes
' through the pattern editor control. The editor is asked to Close, and the new file is loaded
' only if its CloseButton_CLICKED event sets DPatternClosed; otherwise the list reverts to
' LastDPatternSelection. The ListBox2_Skip_SelectedIndexChanged flag is raised around selections
' made by code so they don't re-enter that load path. Events raised by the project (tempo, file
' name, undo labels) feed back into the labels, the window title and the menus.
Imports System.Timers
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices
Imports FastDelegate.FenroRix


Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A left-button release moves keyboard focus off the list to the piano layout control.
    ''' </summary>
    Private Sub ListBox1_MouseUp(sender As Object, e As MouseEventArgs) Handles ListBox1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then PianoLayoutCtrl.Focus()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged

        ' While the list's Tag is "disable", selection changes are ignored, so code can fill or
        ' select the list without touching the channel or the MIDI output.
        If ListBox1.Tag <> "disable" Then
            Dim n As Integer = ListBox1.SelectedIndex

            ' SelectedIndex is -1 when nothing is selected. The index itself is used as the patch
            ' number, so item 0 must be patch 0, item 1 patch 1, and so on.
            If n >= 0 Then
                Dim wChannel As ChannelClass = Me.util_GetSelectedChannelOBJ

                wChannel.PatchN = n
                ' The channel list is redrawn to show the new patch, then the patch is sent on the
                ' channel's own MIDI channel number and the project is marked as changed.
                UpdateChannelsList(ActiveProject.SelectedChannel, Nothing)

                ActiveProject.MidiOutput.SetChannelPatch(wChannel.MidiChannelN, n)
                ActiveProject.FileChanged = True
            End If

        End If


    End Sub

    ''' <summary>
    ''' Only the controls placed directly on the tab are set here; nested controls follow their
    ''' container's Enabled state.
    ''' </summary>
    Private Sub SetDrumPatternTab_Status(Enabled As Boolean)
        For Each c As Control In TabPageDrumPattern.Controls
            c.Enabled = Enabled
        Next

    End Sub

    ''' <summary>
    ''' Editing, playback and saving on the pattern editor are always switched together.
    ''' </summary>
    Private Sub util_setDrumPatternEditor_State(Enabled As Boolean)
        DPatternEditorControl1.AllowEdit = Enabled
        DPatternEditorControl1.AllowPlayback = Enabled
        DPatternEditorControl1.AllowSave = Enabled
    End Sub

    Private Sub ListBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox2.SelectedIndexChanged
        ' The flag is True while code changes the selection (the revert below, or the refresh
        ' after a save), so those changes don't close and reload the editor.
        If Not ListBox2_Skip_SelectedIndexChanged Then
            Dim f As String = CType(ListBox2.SelectedItem, String)

            ' In VB a Nothing string equals "", so a cleared selection does nothing here.
            If f <> "" Then

                ' Reset before Close(). The editor's CloseButton_CLICKED handler sets it back to
                ' True when the file may close; if that event isn't raised, the flag stays False
                ' and the selection is reverted.
                DPatternClosed = False

                ' attempt to close the previous file ...
                DPatternEditorControl1.Close()

                If DPatternClosed Then
                    ' load the file
                    DPatternEditorControl1.LoadFromFile(f)

                    ' The pattern is restarted only when the main playback is stopped and
                    ' CheckBox1 is ticked. StopPlayback comes first so the restart begins at 0
                    ' even if the old pattern was running.
                    If Not isPlaying Then
                        If CheckBox1.Checked Then
                            ' restart playback from zero, with the new file loaded
                            DPatternEditorControl1.StopPlayback()
                            DPatternEditorControl1.StartPlayback(0)
                        End If
                    End If

                    ' The project keeps both the pattern's file name and its XML content.
                    ActiveProject.DrumPattern_FileName = f
                    ActiveProject.DrumPattern_XMLString = DPatternEditorControl1.GetXMLString
                Else
                    ' Revert path: the previous item is put back while the skip flag is raised, so
                    ' this handler doesn't run again for the revert.
                    ListBox2_Skip_SelectedIndexChanged = True
                    ListBox2.SelectedItem = LastDPatternSelection
                    ListBox2_Skip_SelectedIndexChanged = False
                End If


                ' After a revert this sets the selection to the item it already held.
                LastDPatternSelection = ListBox2.SelectedItem

            End If
        End If
    End Sub


    ''' <summary>
    ''' Raised by the editor when it lets its file close; ListBox2_SelectedIndexChanged reads the
    ''' flag right after calling Close().
    ''' </summary>
    Private Sub DPatternEditorControl1_CloseButton_CLICKED() Handles DPatternEditorControl1.CloseButton_CLICKED
        ' allow changes
        DPatternClosed = True
    End Sub

    ''' <summary>
    ''' Keeps the project's copy of the pattern XML in step with each edit.
    ''' </summary>
    Private Sub DPatternEditorControl1_FileChanged_Event() Handles DPatternEditorControl1.FileChanged_Event
        'refresh the patterns xml string
        ActiveProject.DrumPattern_XMLString = DPatternEditorControl1.GetXMLString
    End Sub

    Private Sub DPatternEditorControl1_FileSaved() Handles DPatternEditorControl1.FileSaved
        ' After a save, the list is rebuilt and the saved name is selected under the skip flag, so
        ' the editor isn't closed and reloaded. Any error during this refresh is swallowed.
        Try
            ListBox2_Skip_SelectedIndexChanged = True
            ' refresh the patterns list
            Me.Update_DPatternsLISTBOX()
            ' select
            ListBox2.SelectedItem = DPatternEditorControl1.DefaultName
            ListBox2_Skip_SelectedIndexChanged = False
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' The editor asks for the tempo through this ByRef argument; the project's BPM is written into
    ''' it.
    ''' </summary>
    Private Sub DPatternEditorControl1_GetProjectBPM(ByRef wBPM As Single) Handles DPatternEditorControl1.GetProjectBPM
        wBPM = ActiveProject.BPM
    End Sub

    ''' <summary>
    ''' The button text also serves as the play state: btnDP_Play_Click compares it with "Play", so
    ''' these texts must match that string exactly.
    ''' </summary>
    Private Sub DPatternEditorControl1_PlaybackSTART() Handles DPatternEditorControl1.PlaybackSTART
        btnDP_Play.Image = My.Resources.stopICON
        btnDP_Play.Text = "Stop"
    End Sub

    Private Sub DPatternEditorControl1_PlaybackSTOP() Handles DPatternEditorControl1.PlaybackSTOP
        btnDP_Play.Image = My.Resources.PlayICON
        btnDP_Play.Text = "Play"
    End Sub

    Private Sub btnDP_Play_Click(sender As Object, e As EventArgs) Handles btnDP_Play.Click
        ' Playback always starts from position 0.
        If btnDP_Play.Text = "Play" Then
            DPatternEditorControl1.StartPlayback(0)
        Else
            DPatternEditorControl1.StopPlayback()
        End If
    End Sub

    ''' <summary>
    ''' Playback is stopped before the editor discards its file for a new one. The view then
    ''' switches to the editor tab.
    ''' </summary>
    Private Sub btnDP_CreateNew_Click(sender As Object, e As EventArgs) Handles btnDP_CreateNew.Click
        DPatternEditorControl1.StopPlayback()

        DPatternEditorControl1.CreateNewFile()

        TabControl2.SelectedTab = TabPagePatternEditor
    End Sub

    Private Sub btnDP_Edit_Click(sender As Object, e As EventArgs) Handles btnDP_Edit.Click
        TabControl2.SelectedTab = TabPagePatternEditor
    End Sub

    ''' <summary>
    ''' List items hold bare names. The full path is SavePath &amp; "\" &amp; name &amp;
    ''' FileExtension; for example, item Beat1 with SavePath C:\Patterns and FileExtension .dp gives
    ''' C:\Patterns\Beat1.dp.
    ''' </summary>
    Private Sub btnDP_Delete_Click(sender As Object, e As EventArgs) Handles btnDP_Delete.Click
        Dim wFileName As String

        wFileName = CType(ListBox2.SelectedItem, String)

        If wFileName <> "" Then
            DPatternEditorControl1.StopPlayback()

            ' The editor is reset to a new file before the delete, so it is no longer showing the
            ' pattern being removed.
            DPatternEditorControl1.CreateNewFile()

            ' delete file
            wFileName = DPatternEditorControl1.SavePath & "\" & wFileName & DPatternEditorControl1.FileExtension

            Try
                ' A failed delete only shows a message; the list is refreshed either way.
                My.Computer.FileSystem.DeleteFile(wFileName)
            Catch ex As Exception
                MsgBox("Error deleting file")
            End Try

            Me.Update_DPatternsLISTBOX()
        End If
    End Sub

    ''' <summary>
    ''' Both tempo buttons share this handler, and each button's Tag holds its signed step. For
    ''' example, a Tag of -1 at 120 BPM gives 119.
    ''' </summary>
    Private Sub BtnINCTempo_Click(sender As Object, e As EventArgs) Handles BtnINCTempo.Click, BtnDECTempo.Click
        Dim wIncrement As Single
        wIncrement = CType(CType(sender, Button).Tag, Double)

        ActiveProject.BPM = ActiveProject.BPM + wIncrement
    End Sub

    Private Sub LabelTempo_DoubleClick(sender As Object, e As EventArgs) Handles LabelTempo.DoubleClick
        Dim wRes As String
        wRes = InputBox("Please insert the new tempo", "Change tempo", ActiveProject.BPM)

        ' InputBox returns an empty string on Cancel, which, like any text that is not a number,
        ' leaves the tempo unchanged.
        If IsNumeric(wRes) Then
            ' CSng parses with the current culture, so the decimal separator follows the system
            ' settings.
            ActiveProject.BPM = CSng(wRes)
        End If
    End Sub

    ''' <summary>
    ''' For example, a Filename of C:\songs\demo.ext gives the title AppTitle &amp; " [demo]".
    ''' </summary>
    Private Sub project_FileNameChanged() Handles project.FileNameChanged
        Me.Text = AppTitle & " [" & System.IO.Path.GetFileNameWithoutExtension(ActiveProject.Filename) & "]"
    End Sub

    ''' <summary>
    ''' The pattern editor's clock takes the project tempo, so patterns play at the song's speed.
    ''' </summary>
    Private Sub project_TempoChanged() Handles project.TempoChanged
        LabelTempo.Text = ActiveProject.BPM
        DPatternEditorControl1.wClock.BPM = ActiveProject.BPM
    End Sub

    ''' <summary>
    ''' The output device is set up again after the dialog closes, whatever the dialog returned.
    ''' </summary>
    Private Sub mnuSelectMidiDevice_Click(sender As Object, e As EventArgs) Handles mnuSelectMidiDevice.Click
        ' set the midi device ...
        frmConfig.ShowDialog(Me)

        ActiveProject.SetupMidiOutputDevice()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' The toolbar Save button reuses the menu handler, including the fallback to Save As.
        MnuSave_Click(Nothing, Nothing)
    End Sub

    Private Sub MnuOpenFile_Click(sender As Object, e As EventArgs) Handles MnuOpenFile.Click

        ' Playback is stopped only after the user agrees to go on.
        If Util_ConfirmIfChanged() Then

            BtnStop_Click(Nothing, Nothing)

            OpenFileDialog1.FileName = ""
            OpenFileDialog1.AddExtension = True
            ' DefaultExt takes a bare extension, so any "*." prefix is removed from
            ' ProjectsExtension.
            OpenFileDialog1.DefaultExt = Replace(ProjectsExtension, "*.", "")
            OpenFileDialog1.Filter = ProjectsDescription & "|*" & ProjectsExtension
            OpenFileDialog1.RestoreDirectory = True
            OpenFileDialog1.CheckFileExists = True
            OpenFileDialog1.CheckPathExists = True
            OpenFileDialog1.Multiselect = False

            ' ask for filename
            If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' load project
                LoadProject(OpenFileDialog1.FileName)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the caller may go ahead (project unchanged, or Yes or No chosen) and False
    ''' only for Cancel. Any other button result falls through to True.
    ''' </summary>
    Private Function Util_ConfirmIfChanged() As Boolean
        Dim wRes As MsgBoxResult

        If ActiveProject.FileChanged Then
            wRes = MsgBox("The project has changed, save changes ?", MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question)
            Select Case wRes

                Case MsgBoxResult.Yes
                    Me.MnuSave_Click(Nothing, Nothing)
                    Return True

                Case MsgBoxResult.No
                    Return True

                Case MsgBoxResult.Cancel
                    Return False
            End Select
        End If
        Return True

    End Function

    Private Sub MnuSave_Click(sender As Object, e As EventArgs) Handles MnuSave.Click
        ' A project that was never saved has no Filename, so Save goes through Save As to ask for
        ' one.
        If ActiveProject.Filename = "" Then
            MnuSaveAs_Click(Nothing, Nothing)
        Else
            If ActiveProject.SaveProject(ActiveProject.Filename) = False Then
                MsgBox("Error saving project", vbCritical)
            End If
        End If
    End Sub

    Private Sub MnuSaveAs_Click(sender As Object, e As EventArgs) Handles MnuSaveAs.Click
        ' Playback is stopped before the dialog opens.
        BtnStop_Click(Nothing, Nothing)

        SaveFileDialog1.Title = "Save As..."
        SaveFileDialog1.AddExtension = True
        SaveFileDialog1.DefaultExt = Replace(ProjectsExtension, "*.", "")
        SaveFileDialog1.Filter = ProjectsDescription & "|*" & ProjectsExtension
        SaveFileDialog1.RestoreDirectory = True


        ' ask for filename
        If SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' save project
            If ActiveProject.SaveProject(SaveFileDialog1.FileName) = False Then
                MsgBox("Error saving project", vbCritical)
            End If
        End If

    End Sub

    Private Sub MnuNewFile_Click(sender As Object, e As EventArgs) Handles MnuNewFile.Click
        ' A new project is created only if unsaved changes were dealt with or the user chose not
        ' to keep them.
        If Util_ConfirmIfChanged() Then
            CreateNewProject()
        End If


    End Sub

    Private Sub MnuExit_Click(sender As Object, e As EventArgs) Handles MnuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' An empty caption means there is nothing to undo or redo, and the item is disabled. Otherwise
    ''' the text reads, for example, "Undo clear channel".
    ''' </summary>
    Private Sub project_Undo_UpdateLabels() Handles project.Undo_UpdateLabels
        mnuUndo.Text = "Undo " & project.undo_UNDOCaption
        mnuRedo.Text = "Redo " & project.undo_REDOCaption

        If project.undo_UNDOCaption = "" Then
            mnuUndo.Enabled = False
        Else
            mnuUndo.Enabled = True
        End If

        If project.undo_REDOCaption = "" Then
            mnuRedo.Enabled = False
        Else
            mnuRedo.Enabled = True
        End If


    End Sub

    Private Sub mnuUndo_Click(sender As Object, e As EventArgs) Handles mnuUndo.Click
        project.undo_UNDO()
    End Sub

    Private Sub mnuRedo_Click(sender As Object, e As EventArgs) Handles mnuRedo.Click
        project.undo_REDO()
    End Sub


    ''' <summary>
    ''' After an undo or redo is applied, the time display is refreshed; undoType is not used.
    ''' </summary>
    Private Sub project_Undo_UpdateProject(undoType As ProjectClass.UndoClass.UndoType_Enum) Handles project.Undo_UpdateProject
        Me.UpdateTimeDisplay()
    End Sub

    Private Sub mnuClearChannel_Click(sender As Object, e As EventArgs) Handles mnuClearChannel.Click
        Dim wChannel As ChannelClass = Me.util_GetSelectedChannelOBJ

        ' undo event
        ActiveProject.undo_AddUNDO(ProjectClass.UndoClass.UndoType_Enum.ChannelEventChange, "clear channel", ActiveProject.SelectedChannel)

        wChannel.Events.ClearEvents()
        ' update clock
        ActiveProject.util_UpdateClock_by_Length()

        'update time display
        Me.UpdateTimeDisplay()


        MsgBox("Channel is now empty", vbOKOnly)

    End Sub

    ''' <summary>
    ''' Unlike the audio export, this gives no success or failure message.
    ''' </summary>
    Private Sub MnuExportToMidi_Click(sender As Object, e As EventArgs) Handles MnuExportToMidi.Click
        SaveFileDialog1.Title = "Export to midi..."
        SaveFileDialog1.AddExtension = True
        SaveFileDialog1.DefaultExt = "mid"
        SaveFileDialog1.Filter = "Midi file|*.mid"

        SaveFileDialog1.RestoreDirectory = True


        ' ask for filename
        If SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' save project
            ActiveProject.ExportToMidiFile(SaveFileDialog1.FileName)
        End If
    End Sub

    Private Sub TrackBar3_Scroll(sender As Object, e As EventArgs) Handles TrackBar3.Scroll
        ' ValueChanged can fire before a project exists, so nothing happens until ActiveProject is
        ' set. The trackbar value is used directly as a percentage.
        If Not ActiveProject Is Nothing Then
            ActiveProject.MidiOutput.MasterVolume = TrackBar3.Value
            Label8.Text = CStr(TrackBar3.Value) & "%"
        End If
    End Sub

    Private Sub TrackBar3_ValueChanged(sender As Object, e As EventArgs) Handles TrackBar3.ValueChanged
        ' ValueChanged also covers changes made by code, which Scroll would miss.
        TrackBar3_Scroll(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Only octave-change key events are handled here; any other event type is ignored. A Notes
    ''' target sets the notes octave, and any other target sets the chords octave.
    ''' </summary>
    Private Sub KeyInputObj_KeyPressed(KeyN As Integer) Handles KeyInputObj.KeyPressed
        Dim wEvent As Object = ActiveProject.KeyboardSetup.GetKeyEvent(KeyN)
        Dim wType As Util_EventsClass.EventTypeEnum = Util_EventsClass.GetEventType(wEvent)

        If (wType = Util_EventsClass.EventTypeEnum.Input_OctaveChange) Then
            Dim wEvent2 As MiscEvent_ChangeOctave = wEvent

            If wEvent2.Target = MiscEvent_ChangeOctave.TargetEnum.Notes Then
                ActiveProject.KeyboardSetup.NotesOctave = wEvent2.Octave
            Else
                ActiveProject.KeyboardSetup.ChordsOctave = wEvent2.Octave
            End If
        End If

    End Sub

    ''' <summary>
    ''' Paints the panel from the system "Control" colour: the border is 25 darker per channel and
    ''' the fill 10 lighter. For example, 240,240,240 gives a 215 border and a 250 fill.
    ''' </summary>
    Private Sub PanelPianoLayout_Paint(sender As Object, e As PaintEventArgs) Handles PanelPianoLayout.Paint
        Dim BorderColor, BackColor As Color
        Dim wPen As Pen
        Dim wBrush As SolidBrush

        BackColor = Color.FromName("Control")

        BorderColor = Color.FromArgb(255,
                                     BackColor.R - 25,
                                     BackColor.G - 25,
                                     BackColor.B - 25)


        BackColor = Color.FromArgb(255,
                                   BackColor.R + 10,
                                   BackColor.G + 10,
                                   BackColor.B + 10)


        wBrush = New SolidBrush(BackColor)
        wPen = New Pen(BorderColor)

        e.Graphics.FillRectangle(wBrush, 0, 0, Me.PanelPianoLayout.Width, Me.PanelPianoLayout.Height)

        With Me.PanelPianoLayout
            ' Width - 1 and Height - 1 keep the right and bottom border lines inside the panel.
            e.Graphics.DrawRectangle(wPen, 0, 0, .Width - 1, .Height - 1)
        End With
        ' The brush and pen are disposed because one of each is created on every paint.
        wBrush.Dispose()
        wPen.Dispose()

    End Sub

    Private Sub DPatternEditorControl1_Load(sender As Object, e As EventArgs) Handles DPatternEditorControl1.Load

    End Sub

    Private Sub ContentsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ContentsToolStripMenuItem.Click
        ' The help file path from settings is turned into an absolute path before it is opened.
        Help.ShowHelp(Me, Util_Class.GetAbsolutePath(My.Settings.HelpFile))
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Any error from opening the page is ignored.
        Try
            System.Diagnostics.Process.Start("http://www.software-vendor.example/registerLittlePiano")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        ' Shows the application name, version and the registered user name.
        MsgBox(AppTitle & " v" & AppVersion & "  Full version" & vbCrLf & vbCrLf &
               "Registered to: " & App.Username & vbCrLf & vbCrLf &
               "Copyright © 2009-2022 John Doe", MsgBoxStyle.Information, "About")

    End Sub


    Private Sub TimerDialog_Tick(sender As Object, e As EventArgs) Handles TimerDialog.Tick
        ' The timer is disabled first, so the dialog appears only once. ShowDialog keeps
        ' processing messages while it is open, so a still-running timer could tick again.
        Me.TimerDialog.Enabled = False


        wSharewareDialog = New frmSharewareDialog

        wSharewareDialog.ShowDialog(Me)
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged

    End Sub

    Private Sub mnuExportToWMA_Click(sender As Object, e As EventArgs) Handles mnuExportToWMA.Click
        SaveFileDialog1.Title = "Export to WMA..."
        SaveFileDialog1.AddExtension = True
        SaveFileDialog1.DefaultExt = "wma"
        SaveFileDialog1.Filter = "Windows Media Audio file|*.wma"

        SaveFileDialog1.RestoreDirectory = True


        ' ask for filename
        If SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' save project
            If ActiveProject.ExportToAudioFile(SaveFileDialog1.FileName) = False Then
                MsgBox("Error exporting file", vbCritical, "Error")
            Else
                MsgBox("File exported successfully", vbInformation, "Export")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The designer components are disposed only when disposing is True. The Finally block always
    ''' calls the base Dispose, even if disposing the components throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
