''' <summary>
''' Reads the computer keyboard for the program's main window. Keys are numbered by their scan code
''' (PC set 1: Q = 16, Z = 44, F1 = 59), the numbering of Util_Module's caption table. A key going
''' down raises KeyPressed once (auto-repeat raises nothing more), going up raises KeyReleased.
''' While input is started, the raisers in EventRaiserOBJsCollection are called on every tick.
''' </summary>
Public Class KeyboardInputClass
    Implements IMessageFilter

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Const WM_SYSKEYUP As Integer = &H105

    ''' <summary>
    ''' Under Mono on X11 lParam carries the X keycode, which is the scan code + 8.
    ''' </summary>
    Private Shared ReadOnly ScanCodeOffset As Integer = If(Type.GetType("Mono.Runtime") Is Nothing, 0, 8)
    Private Shared MainWindowHandle As Integer

    Public Event KeyPressed(ByVal KeyN As Integer)
    Public Event KeyReleased(ByVal KeyN As Integer)

    ''' <summary>
    ''' Util_EventRaiserClass objects whose RaiseEvent is called on every tick while input is started.
    ''' </summary>
    Public EventRaiserOBJsCollection As New Collection

    Private KeyState(255) As Byte
    Private WithEvents RaiserTimer As New Timer With {.Interval = 5}
    Private isStarted As Boolean

    ''' <summary>
    ''' Keys are read only from windows that belong to this one (the main window), so typing in a
    ''' dialog plays nothing.
    ''' </summary>
    Public Shared Sub Initialize(ByVal WindowHandle As Integer, ByVal Flags As Integer)
        MainWindowHandle = WindowHandle
    End Sub

    Public Shared Sub Free()
        MainWindowHandle = 0
    End Sub

    Public Shared Function GetKeyCaption(ByVal KeyN As Integer) As String
        Return Util_GetKeyboardCaption(KeyN)
    End Function

    Public Sub StartInput()
        If isStarted Then Exit Sub
        isStarted = True
        Application.AddMessageFilter(Me)
        RaiserTimer.Enabled = True
    End Sub

    Public Sub EndInput()
        If Not isStarted Then Exit Sub
        isStarted = False
        Application.RemoveMessageFilter(Me)
        RaiserTimer.Enabled = False
        Array.Clear(KeyState, 0, KeyState.Length)
    End Sub

    ''' <summary>
    ''' Copies the 256 key states: 0 is up, anything else is down.
    ''' </summary>
    Public Sub GetKeysState(ByRef States() As Byte)
        Array.Copy(KeyState, States, Math.Min(States.Length, KeyState.Length))
    End Sub

    ''' <summary>
    ''' Never consumes the message, so the focused control still gets the key.
    ''' </summary>
    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        If Not isStarted Or MainWindowHandle = 0 Then Return False
        Dim Down As Boolean = (m.Msg = WM_KEYDOWN Or m.Msg = WM_SYSKEYDOWN)
        If Not Down And m.Msg <> WM_KEYUP And m.Msg <> WM_SYSKEYUP Then Return False

        Dim Target As Control = Control.FromChildHandle(m.HWnd)
        If Target Is Nothing OrElse Target.TopLevelControl Is Nothing OrElse Target.TopLevelControl.Handle.ToInt32 <> MainWindowHandle Then Return False

        Dim KeyN As Integer = ((m.LParam.ToInt64 >> 16) And &HFF) - ScanCodeOffset
        If KeyN < 0 Or KeyN > 255 Then Return False

        If Down Then
            If KeyState(KeyN) = 0 Then
                KeyState(KeyN) = &H80
                RaiseEvent KeyPressed(KeyN)
            End If
        ElseIf KeyState(KeyN) <> 0 Then
            KeyState(KeyN) = 0
            RaiseEvent KeyReleased(KeyN)
        End If
        Return False
    End Function

    Private Sub RaiserTimer_Tick(sender As Object, e As EventArgs) Handles RaiserTimer.Tick
        For Each Raiser As Util_EventRaiserClass In EventRaiserOBJsCollection
            Raiser.RaiseEvent()
        Next
    End Sub
End Class
