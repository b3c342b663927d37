''' <summary>
''' Records one note, clears the channel, and then steps back and forth through the undo and redo
''' history, checking the event count and the menu captions after each step. The history works as a
''' stack: undo takes back the latest action first, redo reapplies actions in their original order,
''' and each menu is disabled once its side is empty.
''' </summary>
<Collection("App")>
Public Class UndoTests
    <Fact>
    Public Sub ARecordingAndAClearedChannelAreUndoneAndRedone()
        CreateNewProject()
        Dim Events As ChannelEventsClass = ActiveProject.Util_GetChannelByKEY("0").Events
        Assert.False(frmMainObj.mnuUndo.Enabled)
        frmMainObj.BtnRec.PerformClick()
        ' Scan code 16 is the Q key.
        AppFixture.SendKey(16, True)
        AppFixture.RunFor(0.2)
        AppFixture.SendKey(16, False)
        frmMainObj.BtnStop.PerformClick()
        Assert.Equal("Undo recording", frmMainObj.mnuUndo.Text)

        ' The clear-channel confirmation is answered in advance.
        AppFixture.AnswerDialog(DialogResult.OK)
        frmMainObj.mnuClearChannel.PerformClick()
        Assert.Equal(0, Events.TotalEvents)
        Assert.Equal("Undo clear channel", frmMainObj.mnuUndo.Text)

        frmMainObj.mnuUndo.PerformClick()
        Assert.Equal(1, Events.TotalEvents)
        Assert.Equal("Redo clear channel", frmMainObj.mnuRedo.Text)
        frmMainObj.mnuUndo.PerformClick()
        Assert.Equal(0, Events.TotalEvents)
        Assert.False(frmMainObj.mnuUndo.Enabled)

        frmMainObj.mnuRedo.PerformClick()
        Assert.Equal(1, Events.TotalEvents)
        Assert.Equal("Undo recording", frmMainObj.mnuUndo.Text)
        Assert.Equal("Redo clear channel", frmMainObj.mnuRedo.Text)
        frmMainObj.mnuRedo.PerformClick()
        Assert.Equal(0, Events.TotalEvents)
        Assert.False(frmMainObj.mnuRedo.Enabled)
    End Sub
End Class
