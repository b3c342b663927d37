''' <summary>
''' Checks that the help file setting resolves to a page containing "Notes and Chords".
''' </summary>
<Collection("App")>
Public Class HelpTests
    <Fact>
    Public Sub HelpFileSettingNamesTheShippedPage()
        Dim HelpFile As String = Util_Class.GetAbsolutePath(MiniPiano.My.Settings.HelpFile).Replace("\", "/")
        Assert.Contains("Notes and Chords", File.ReadAllText(HelpFile))
    End Sub
End Class
