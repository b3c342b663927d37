''' <summary>
''' Parses a tagged preset text into a table of 256 key events and then freezes. Callers set the
''' properties, then call Lock to parse once, then read slots with GetKeyEvent. After Lock every
''' setter throws ObjectLockedException, and before Lock every slot is Nothing.
''' </summary>
Public Class KeyboardPresetClass
    Private KeyEvents() As Object = New Object(0 To 255) {}
    Private wPresetString As String
    Private wPresetName As String
    Private wAllowsChords As Boolean
    Dim Locked As Boolean

    ''' <summary>
    ''' Parses only on the first call, so calling Lock again cannot rebuild the table.
    ''' </summary>
    Public Sub Lock()
        If Locked = False Then
            Locked = True
            GenerateKeyEvents()
        End If
    End Sub

    ''' <summary>
    ''' Index must be 0 to 255, or the array throws.
    ''' </summary>
    Public Function GetKeyEvent(ByVal Index As Integer)
        Return KeyEvents(Index)
    End Function

    Private Sub GenerateKeyEvents()
        Dim StartNoteN As Integer
        Dim ST As New Stack
        Dim I As Integer
        Dim J As Integer
        Dim N As Integer
        Dim Temp() As String
        Dim Item As String
        'note: I hope+expect KeyEvents uses Object for all entries

        I = InStr(wPresetString, "<")
        ' Each opening tag pushes the position just after its '>', and a closing tag pops it to
        ' cut out the text in between: for '<keymap>1 2</keymap>' that is Mid(s, 9, 3) = '1 2'.
        ' Closing row tags pop nothing.
        Do While I > 0
            J = InStr(I, wPresetString, ">")
            Item = Mid(wPresetString, I + 1, J - I - 1)

            Item = Trim(Item)

            If InStr(Item, "/") > 0 Then
                Item = Replace(Item, "/", "")

                Select Case LCase(Item)
                    Case "row"
                    Case "startmidinote"
                        N = CInt(ST.Pop)
                        ' Non-numeric text fails the implicit Integer conversion here.
                        StartNoteN = Trim(Mid(wPresetString, N, I - N))

                    Case "keymap"
                        N = CInt(ST.Pop)
                        ' Numeric tokens are key indexes that get consecutive notes: start 60 with
                        ' '65 66 x 67' maps keys 65, 66, 67 to notes 60, 61, 62. StartNoteN
                        ' carries over to later keymaps.
                        Temp = Split(Trim(Mid(wPresetString, N, I - N)), " ")
                        For Each Item In Temp
                            If IsNumeric(Trim(Item)) = True Then
                                Dim EventObj As New ChEvent_Note_Class
                                EventObj.NoteN = StartNoteN
                                EventObj.Volume = 100

                                KeyEvents(CInt(Trim(Item))) = EventObj
                                StartNoteN = StartNoteN + 1
                            End If
                        Next

                End Select


            Else
                ST.Push(J + 1)

                Select Case LCase(Item)
                    Case "row"
                    Case "startmidinote"
                    Case "keymap"
                End Select
            End If


            ' Searching from I + 1 skips the current '<'.
            I = InStr(I + 1, wPresetString, "<")
        Loop

    End Sub

    Public Property PresetString() As String
        Get
            Return wPresetString
        End Get
        Set(ByVal value As String)
            ' Only Lock reads the text, so edits made after it could not reach the table.
            If Locked = True Then Throw New ObjectLockedException
            wPresetString = value
        End Set
    End Property

    Public Property PresetName() As String
        Get
            Return wPresetName
        End Get
        Set(ByVal value As String)
            If Locked = True Then Throw New ObjectLockedException
            wPresetName = value
        End Set
    End Property

    Public Property AllowsChords() As Boolean
        Get
            Return wAllowsChords
        End Get
        Set(ByVal value As Boolean)
            If Locked = True Then Throw New ObjectLockedException
            wAllowsChords = value
        End Set
    End Property


End Class

Public Class ObjectLockedException
    Inherits System.ApplicationException

    Public Sub New()
        MyBase.New("The object is locked")
    End Sub

    Public Sub New(ByVal wMessage As String)
        MyBase.New(wMessage)
    End Sub

    Public Sub New(ByVal wMessage As String, _
      ByVal inner_exception As System.Exception)
        MyBase.New(wMessage, inner_exception)
    End Sub
End Class
