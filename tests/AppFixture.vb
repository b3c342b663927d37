''' <summary>
''' Starts the program once for all tests, as My.Application does: frmMain is shown, its Load runs
''' InitializeApp and creates a new project. The MIDI stand-in logs to a file the tests read.
''' </summary>
Public Class AppFixture
    Implements IDisposable

    Public Shared ReadOnly MidiLog As String = Path.GetTempFileName()

    Public Sub New()
        Environment.SetEnvironmentVariable("MIDI_STUB_LOG", MidiLog)
        Dim f As New frmMain
        f.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The MIDI messages the stand-in logged while Action ran, without the "[dxmidi n ms] device: " prefix.
    ''' </summary>
    Public Shared Function MidiSent(ByVal Action As Action) As List(Of String)
        Dim Before As Integer = File.ReadAllLines(MidiLog).Length
        Action()
        Return File.ReadAllLines(MidiLog).Skip(Before).Select(Function(l) l.Substring(l.IndexOf(": ") + 2)).ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ActiveProject.FileChanged = False
        frmMainObj.Close()
    End Sub
End Class

<CollectionDefinition("App")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class
