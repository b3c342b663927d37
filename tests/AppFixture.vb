Imports System.Diagnostics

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

    ''' <summary>
    ''' Answers the next modal dialog (a message box, an input box) the way a user would: types Text
    ''' into its text box when one is given, then closes it with Answer.
    ''' </summary>
    Public Shared Sub AnswerDialog(ByVal Answer As DialogResult, Optional ByVal Text As String = Nothing)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.Modal Then
                                       t.Stop()
                                       If Text IsNot Nothing Then f.Controls.OfType(Of TextBox).First.Text = Text
                                       f.DialogResult = Answer
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' Sends a key to the program as the window system does, by its scan code (Q is 16).
    ''' </summary>
    Public Shared Sub SendKey(ByVal ScanCode As Integer, ByVal Down As Boolean)
        Dim XOffset As Integer = If(Type.GetType("Mono.Runtime") Is Nothing, 0, 8)
        Dim m As Message = Message.Create(frmMainObj.Handle, If(Down, &H100, &H101), IntPtr.Zero, New IntPtr((ScanCode + XOffset) << 16))
        ActiveProject.KeyboardInput.PreFilterMessage(m)
    End Sub

    ''' <summary>
    ''' Lets the program's timers run for the given time.
    ''' </summary>
    Public Shared Sub RunFor(ByVal Seconds As Double)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do While sw.Elapsed.TotalSeconds < Seconds
            Application.DoEvents()
            Threading.Thread.Sleep(2)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ActiveProject.FileChanged = False
        frmMainObj.Close()
    End Sub
End Class

<CollectionDefinition("App")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class
