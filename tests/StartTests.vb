''' <summary>
''' Checks the state the application starts in, then saves the project, opens a new one and loads
''' the file back. The loaded project must be a separate, activated object with the saved tempo
''' shown in the tempo label, and the old project must be deactivated.
''' </summary>
<Collection("App")>
Public Class StartTests
    <Fact>
    Public Sub StartOpensANewProjectAndLoadProjectActivatesASavedOne()
        Assert.NotNull(ActiveProject)
        Assert.True(ActiveProject.Activated)
        Assert.Equal(10, ActiveProject.Channels.Count)
        Assert.Equal("Notes and Chords", frmMainObj.ComboKeyboarPresets.Text)

        Dim FileName As String = Path.Combine(Path.GetTempPath(), "start.lpiano")
        ActiveProject.BPM = 90
        Assert.True(ActiveProject.SaveProject(FileName))
        Dim Saved As ProjectClass = ActiveProject
        CreateNewProject()
        LoadProject(FileName)
        Assert.NotSame(Saved, ActiveProject)
        Assert.True(ActiveProject.Activated)
        Assert.False(Saved.Activated)
        Assert.Equal(90, ActiveProject.BPM)
        Assert.Equal("90", frmMainObj.LabelTempo.Text)
    End Sub
End Class
