' Draws a piano keyboard that highlights the keys for MIDI notes marked as pressed, with an
' optional caption for each note. The state lives in two 128-entry arrays indexed by MIDI note
' number, and the paint handler reads from them. Methods that change the arrays either refresh the
' control themselves or leave that to the caller. When a computer key is pressed, the control
' looks up that key's event in the active project's keyboard setup and records which notes the key
' lit, so the matching release clears exactly those notes.
Imports System.ComponentModel

Public Class PianoLayoutControl
	
	'Les boleen dels events dels teclas pitjades
	Private HasFocus As Boolean
	Private MidiNotesPressed(0 To 127) As Boolean
	Private MidiNotesCaption(0 To 127) As String
	''' <summary>
	''' Indexed by computer key number from 0 to 255. An entry is Nothing while the key is not
	''' holding any notes.
	''' </summary>
	Private KeyEvents(0 To 255) As Collection   'The notes associated with each computer key (up to 256)
	
	Const Background_R1 As Integer = 230
	Const Background_G1 As Integer = 230
	Const Background_B1 As Integer = 220
	Const Background_R2 As Integer = 255
	Const Background_G2 As Integer = 255
	Const Background_B2 As Integer = 255
	
	
	''' <summary>
	''' Changing this or the other layout properties does not repaint the control by itself.
	''' </summary>
	<Description("Number of octaves in the control"), Browsable(True)> Public Property TotalOctaves() As Integer
		Get
			Return vTotalOctaves
		End Get
		Set(ByVal value As Integer)
			vTotalOctaves = value
		End Set
	End Property
	Private vTotalOctaves As Integer = 4
	<Description("Midi note of the first note displayed on the control"), Browsable(True)> Public Property MidiStartNote() As Integer
		Get
			Return vMidiStartNote
		End Get
		Set(ByVal value As Integer)
			vMidiStartNote = value
		End Set
	End Property
	''' <summary>
	''' The key layout in the paint handler assumes this is a C. The default of 24 is C1. The shown
	''' notes, MidiStartNote through MidiStartNote + 12*TotalOctaves - 1, must fall within 0..127.
	''' </summary>
	Private vMidiStartNote As Integer = 24
	<Description("Height of the black piano keys (in % of the control height)"), Browsable(True)> Public Property BlackKeysHeight() As Integer
		Get
			Return vBlackKeysHeight
		End Get
		Set(ByVal value As Integer)
			vBlackKeysHeight = value
		End Set
	End Property
	Private vBlackKeysHeight As Integer = 25
	
	Private Sub PianoLayoutControl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
	Handles MyBase.GotFocus
		
		HasFocus = True
		Refresh()
		
	End Sub
	
	Private Sub PianoLayoutControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
	Handles MyBase.Load
		
	End Sub
	
	Private Sub PianoLayoutControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
	Handles MyBase.LostFocus
		
		HasFocus = False
		Refresh()
		
	End Sub
	
	Private Sub PianoLayoutControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) _
	Handles Me.Paint
		
		'Background Control
		Dim B As New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(ClientSize.Width, 0), Color.FromArgb(255, Background_R1, Background_G1, Background_B1), Color.FromArgb(255, Background_R2, Background_G2, Background_B2))
		Using B
			e.Graphics.FillRectangle(B, 0, 0, ClientSize.Width, ClientSize.Height)
		End Using
		
		'Dibuixat lines
		Dim BlackRectwidth As Double
		Dim Mybrush1 As Drawing2D.LinearGradientBrush
		Dim Mybrush2 As Drawing2D.LinearGradientBrush
		Dim MidiNoteN As Integer
		
		' Black keys use BlackKeysHeight percent of the height. For example, 25% of 100 pixels is
		' 25 pixels.
		Dim BlackRectHeight As Integer = CInt(ClientSize.Height * BlackKeysHeight / 100)
		Dim OneWhiteKeyWidth As Double = ClientSize.Width / (7 * TotalOctaves)
		BlackRectwidth = ClientSize.Width / (7 * TotalOctaves) - 2
		Mybrush1 = New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(ClientSize.Width, 0), Color.FromArgb(255, 80, 80, 80), Color.FromArgb(255, 180, 180, 180))
		Mybrush2 = New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(ClientSize.Width, 0), Color.FromArgb(255, 50, 152, 232), Color.FromArgb(255, 180, 200, 230))
		' White-key pass. MidiNoteN moves one semitone per white key, plus one more when a black
		' key follows. Starting from 24, the white keys are 24, 26, 28, 29, 31, 33, 35, 36 and so
		' on.
		MidiNoteN = MidiStartNote - 1
		For x As Integer = 1 To 7 * TotalOctaves
			MidiNoteN += 1
			If MidiNotesPressed(MidiNoteN) Then
				e.Graphics.FillRectangle(Mybrush2, CInt((x - 1) * OneWhiteKeyWidth) + 1, 1, CInt(OneWhiteKeyWidth) - 1, ClientSize.Height - 2)
			End If
			e.Graphics.DrawLine(Pens.Black, CInt(x * OneWhiteKeyWidth), 0, CInt(x * OneWhiteKeyWidth), ClientSize.Height)
			Dim cap As String = MidiNotesCaption(MidiNoteN)
			Dim CaptionSize As SizeF = e.Graphics.MeasureString(cap, Font)
			e.Graphics.DrawString(cap, Font, Brushes.Black, CSng(CInt((x - 1) * OneWhiteKeyWidth + OneWhiteKeyWidth / 2) - CaptionSize.Width / 2), CSng((ClientSize.Height * 0.8) - (CaptionSize.Height / 2)))
			' Only C notes get an octave label, computed as note/12 - 1, so 24 gives C1 and 60
			' gives C4.
			If MidiNoteN Mod 12 = 0 Then
				cap = "C" & CStr(MidiNoteN / 12 - 1)
				CaptionSize = e.Graphics.MeasureString(cap, Font)
				e.Graphics.DrawString(cap, Font, Brushes.Gray, CSng(CInt((x - 1) * OneWhiteKeyWidth + OneWhiteKeyWidth / 2) - CaptionSize.Width / 2), ClientSize.Height - (CaptionSize.Height + 5))
			End If
			' Positions 3 and 0 in each group of seven, E and B when starting on C, have no black
			' key after them.
			Select Case x Mod 7
				Case 3, 0
				Case Else
					MidiNoteN += 1
			End Select
		Next 
		
		' Black keys are drawn in a second pass so they cover the white keys and their divider
		' lines. Each one is centred on the boundary after its white key and is 2 pixels narrower
		' than a white key.
		MidiNoteN = MidiStartNote - 1
		For x As Integer = 1 To 7 * TotalOctaves
			MidiNoteN += 1
			Select Case x Mod 7
				Case 3, 0
				Case Else
					MidiNoteN += 1
					If MidiNotesPressed(MidiNoteN) Then
						e.Graphics.FillRectangle(Mybrush2, CInt(x * OneWhiteKeyWidth - BlackRectwidth / 2), 0, CInt(BlackRectwidth), BlackRectHeight)
					Else
						e.Graphics.FillRectangle(Mybrush1, CInt(x * OneWhiteKeyWidth - BlackRectwidth / 2), 0, CInt(BlackRectwidth), BlackRectHeight)
					End If
					e.Graphics.DrawRectangle(Pens.Black, CInt(x * OneWhiteKeyWidth - BlackRectwidth / 2), 0, CInt(BlackRectwidth), BlackRectHeight)
					Dim cap As String = MidiNotesCaption(MidiNoteN)
					Dim CaptionSize As SizeF = e.Graphics.MeasureString(cap, Font)
					e.Graphics.DrawString(cap, Font, Brushes.White, CSng(CInt(x * OneWhiteKeyWidth) - CaptionSize.Width / 2), CSng((BlackRectHeight * 0.5) - (CaptionSize.Height / 2)))
			End Select
		Next 
		' The blue border shows that the control has focus. The focus handlers call Refresh to
		' switch the border.
		If HasFocus Then
			e.Graphics.DrawRectangle(Pens.DodgerBlue, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
		Else
			e.Graphics.DrawRectangle(Pens.Black, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
		End If
		Mybrush1.Dispose()
		Mybrush2.Dispose()
	End Sub
	
	''' <summary>
	''' Does not repaint. Call Refresh to show the new caption.
	''' </summary>
	Public Sub SetKeyCaption(ByVal MidiNoteN As Integer, ByVal Caption As String)
		MidiNotesCaption(MidiNoteN) = Caption
	End Sub
	
	Public Sub ClearKeysCaption()
		' Recreates the array, so every caption becomes Nothing. Nothing is drawn as no text.
		MidiNotesCaption = Nothing
		ReDim MidiNotesCaption(0 To 127)
	End Sub
	
	Public Sub ResetKeyPresses()
		MidiNotesPressed = Nothing
		ReDim MidiNotesPressed(0 To 127)
		' Forgets every key-to-note mapping, so any later key releases do nothing.
		For x As Integer = 0 To KeyEvents.GetUpperBound(0)
			KeyEvents(x) = Nothing
		Next 
		Refresh()
	End Sub
	
	''' <summary>
	''' Both Test_ methods change the highlight state without repainting.
	''' </summary>
	Public Sub Test_KeyPressed(ByVal MidiKeyNoteN As Integer)
		MidiNotesPressed(MidiKeyNoteN) = True
	End Sub
	
	Public Sub Test_KeyReleased(ByVal MidiKeyNoteN As Integer)
		MidiNotesPressed(MidiKeyNoteN) = False
	End Sub
	
	Public Sub keyInput_KeyPressed(ByVal KeyN As Integer)
		Dim ev As Object = ActiveProject.KeyboardSetup.GetKeyEvent(KeyN) 'the event associated with the key-
		'-in the keyboard setup
		
		If Util_EventsClass.GetEventType(ev) = Util_EventsClass.EventTypeEnum.Note Then
			' Only note events light keys. Pressing the same key again replaces its stored
			' collection.
			Dim Notes As New Collection
			Dim n As ChEvent_Note_Class = CType(ev, ChEvent_Note_Class)
			MidiNotesPressed(n.MidiNoteN) = True
			Notes.Add(n.MidiNoteN)
			KeyEvents(KeyN) = Notes
			Me.Refresh()
		End If
		
	End Sub
	
	Public Sub keyInput_KeyReleased(ByVal KeyN As Integer)
		' Releases only the notes that this key recorded when it was pressed, then repaints.
		If Not KeyEvents(KeyN) Is Nothing Then
			For Each note As Integer In KeyEvents(KeyN)
				MidiNotesPressed(note) = False
			Next 
			KeyEvents(KeyN) = Nothing
			Me.Refresh()
		End If
	End Sub
	
End Class
