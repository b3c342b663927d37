' Builds a multi-track MIDI file in memory and writes it to disk. The outer class keeps the tracks
' in the order they were added and exposes the most recently added one through CurrentTrack. On
' save it writes a fixed header followed by each track's bytes. Each track collects timed events
' whose times are in beats; GetTrackArray sorts them, turns the gaps between them into ticks using
' PPQN, puts a variable-length delta before each event and closes the track with an end marker.
Option Strict Off
Option Explicit On
Public Class MidiFileWritterClass
	
	''' <summary>
	''' Tracks are written to the file in the order they were added here.
	''' </summary>
	Dim TrackCol As New Collection
	Dim wCurrentTrack As TrackWriterClass
	
	Public Filename As String
	''' <summary>
	''' Ticks per quarter note. Each track copies this value when it is added, but the header reads
	''' it at save time, so set it before adding any tracks.
	''' </summary>
	Public PPQN As Integer = 192
	
	Public Sub New()
		
	End Sub
	
	''' <summary>
	''' Creates a first track holding only a tempo event at time 0, then clears the current track,
	''' so callers must call AddNewTrack before they use CurrentTrack.
	''' </summary>
	Public Sub New(ByVal TempoBPM As Single)
		AddNewTrack()
		wCurrentTrack.wTempo(0, TempoBPM)
		wCurrentTrack = Nothing
	End Sub
	
	Public ReadOnly Property CurrentTrack() As  TrackWriterClass
		Get
			CurrentTrack = wCurrentTrack
		End Get
	End Property
	
	Public Sub AddNewTrack()
		wCurrentTrack = New TrackWriterClass
		wCurrentTrack.PPQN = PPQN
		TrackCol.Add(wCurrentTrack)
	End Sub
	
	Public Function SaveToFile() As Boolean
		
		' Both failure paths show a message box and return False instead of throwing.
		If Filename = "" Then
			MsgBox("SaveToFile: Invalid filename")
			SaveToFile = False
			Exit Function
		End If
		
		' The 14-byte header is a four-byte tag, a big-endian length of 6, format 1, then the
		' track count and PPQN as big-endian 16-bit values.
		Dim S(13) As Byte
		S(0) = &H4D
		S(1) = &H54
		S(2) = &H68
		S(3) = &H64
		S(4) = 0
		S(5) = 0
		S(6) = 0
		S(7) = 6
		S(8) = 0
		S(9) = 1
		Dim TrackCount As Integer = TrackCol.Count
		S(10) = util_Getbyte_from_Int(TrackCount, 2)
		S(11) = util_Getbyte_from_Int(TrackCount, 1)
		' For the default PPQN of 192, byte 2 is 0 and byte 1 is 192.
		S(12) = util_Getbyte_from_Int(PPQN, 2)
		S(13) = util_Getbyte_from_Int(PPQN, 1)
		
		Dim Nfile As Integer = FreeFile
		Try
			
			' The file is opened in Output mode and closed again so that it is emptied first,
			' because Binary mode would leave old bytes past the new end in place.
			FileSystem.FileOpen(Nfile, Filename, OpenMode.Output, OpenAccess.Write)
			FileSystem.FileClose(Nfile)
			FileSystem.FileOpen(Nfile, Filename, OpenMode.Binary, OpenAccess.Write)
			
		Catch ex As Exception
			MsgBox("Error creating file: " & vbCrLf & Filename)
			SaveToFile = False
			Exit Function
		End Try
		FileSystem.FilePut(Nfile, S)
		
		Dim TW As TrackWriterClass
		Dim TrackArray() As Byte
		' Each track is serialised on demand, so events added to a track before saving all end up
		' in the file.
		For Each TW In TrackCol
			TW.GetTrackArray(TrackArray)
			FilePut(Nfile, TrackArray)
		Next
		
		FileSystem.FileClose(Nfile)
		
		SaveToFile = True
	End Function
	
	''' <summary>
	''' Returns one byte of an integer, counting from 1 for the lowest byte. For example, byte 2 of
	''' 500000 is 500000 And &amp;HFF00 = 0xA100, divided by 256 = 0xA1. Any other Bytenum returns
	''' 0.
	''' </summary>
	Public Shared Function util_Getbyte_from_Int(ByVal longValue As Integer, ByVal Bytenum As Integer) As Byte
		Select Case Bytenum
			Case 1
				util_Getbyte_from_Int = CByte(longValue And &HFF)
			Case 2
				util_Getbyte_from_Int = CByte((longValue And &HFF00) \ &H100)
			Case 3
				util_Getbyte_from_Int = CByte((longValue And &HFF0000) \ &H10000)
			Case 4
				util_Getbyte_from_Int = CByte((longValue And &HFF000000) \ &H1000000)
		End Select
	End Function
	
	
	Class TrackWriterClass
		
		''' <summary>
		''' Holds TrackEventClass items in insertion order until GetTrackArray sorts them.
		''' </summary>
		Dim EventList As New ArrayList(1000)
		''' <summary>
		''' Upper bound on the serialised size. Each event adds its data bytes plus 4, the longest
		''' delta this writer expects.
		''' </summary>
		Dim SizeCounter As Integer = 0
		Public PPQN As Integer
		
		Public Sub wNoteOn(ByVal Stime As Double, ByVal ChannelN As Integer, ByVal NoteN As Integer, ByVal Velocity As Integer, Optional ByVal HighPriority As Boolean = False)
			Dim e As New TrackEventClass(3)
			e.Stime = Stime
			e.HighPriority = HighPriority
			e.DataBytes(0) = CByte(&H90 + ChannelN)
			e.DataBytes(1) = CByte(NoteN)
			e.DataBytes(2) = CByte(Velocity)
			EventList.Add(e)
			' 3 data bytes plus up to 4 delta bytes.
			SizeCounter += 7
		End Sub
		
		Public Sub wNoteOff(ByVal Stime As Double, ByVal ChannelN As Integer, ByVal NoteN As Integer, ByVal Velocity As Integer, Optional ByVal HighPriority As Boolean = False)
			Dim e As New TrackEventClass(3)
			e.Stime = Stime
			e.HighPriority = HighPriority
			e.DataBytes(0) = CByte(&H80 + ChannelN)
			e.DataBytes(1) = CByte(NoteN)
			e.DataBytes(2) = CByte(Velocity)
			EventList.Add(e)
			SizeCounter += 7
		End Sub
		
		Public Sub wPatchChange(ByVal Stime As Double, ByVal ChannelN As Integer, ByVal PatchN As Integer, Optional ByVal HighPriority As Boolean = False)
			Dim e As New TrackEventClass(2)
			e.Stime = Stime
			e.HighPriority = HighPriority
			e.DataBytes(0) = CByte(&HC0 + ChannelN)
			e.DataBytes(1) = CByte(PatchN)
			EventList.Add(e)
			SizeCounter += 6
		End Sub
		
		Public Sub wVolume(ByVal Stime As Double, ByVal ChannelN As Integer, ByVal Volume As Integer, Optional ByVal HighPriority As Boolean = False)
			Dim e As New TrackEventClass(3)
			e.Stime = Stime
			e.HighPriority = HighPriority
			e.DataBytes(0) = CByte(&HB0 + ChannelN)
			e.DataBytes(1) = 7
			e.DataBytes(2) = CByte(Volume)
			EventList.Add(e)
			SizeCounter += 7
		End Sub
		
		Public Sub wBankChange(ByVal Stime As Double, ByVal ChannelN As Integer, ByVal Bank As Integer, Optional ByVal HighPriority As Boolean = False)
			Dim e As New TrackEventClass(3)
			e.Stime = Stime
			e.HighPriority = HighPriority
			e.DataBytes(0) = CByte(&HB0 + ChannelN)
			e.DataBytes(1) = 0
			e.DataBytes(2) = CByte(Bank)
			EventList.Add(e)
			SizeCounter += 7
		End Sub
		
		Public Sub wPan(ByVal Stime As Double, ByVal ChannelN As Integer, ByVal Pan As Integer, Optional ByVal HighPriority As Boolean = False)
			Dim e As New TrackEventClass(3)
			e.Stime = Stime
			e.HighPriority = HighPriority
			e.DataBytes(0) = CByte(&HB0 + ChannelN)
			e.DataBytes(1) = 10
			e.DataBytes(2) = CByte(Pan)
			EventList.Add(e)
			SizeCounter += 7
		End Sub
		
		Public Sub wText(ByVal Stime As Double, ByVal Text As String, Optional ByVal HighPriority As Boolean = False)
			' The text length is written as a single byte, which is a valid one-byte
			' variable-length value only below 128.
			If Len(Text) > 127 Then
				MsgBox("Midi file writer: Text must be smaller than 128 bytes")
				Exit Sub
			End If
			Dim e As New TrackEventClass(3 + Len(Text))
			e.Stime = Stime
			e.HighPriority = HighPriority
			e.DataBytes(0) = &HFF
			e.DataBytes(1) = 1
			e.DataBytes(2) = CByte(Len(Text))
			Try
				Dim im As Integer
				For im = 1 To Len(Text)
					e.DataBytes(2 + im) = CByte(Asc(Mid(Text, im, 1)))
				Next 
				EventList.Add(e)
				SizeCounter += 7 + Len(Text)
			Catch ex As Exception
				Beep()
			End Try
		End Sub
		
		Public Sub wCopyright(ByVal Stime As Double, ByVal Text As String, Optional ByVal HighPriority As Boolean = False)
			If Len(Text) > 127 Then
				MsgBox("Midi file writer: Copyright text must be smaller than 128 bytes")
				Exit Sub
			End If
			Dim e As New TrackEventClass(3 + Len(Text))
			e.Stime = Stime
			e.HighPriority = HighPriority
			e.DataBytes(0) = &HFF
			e.DataBytes(1) = 2
			e.DataBytes(2) = CByte(Len(Text))
			Try
				Dim im As Integer
				For im = 1 To Len(Text)
					e.DataBytes(2 + im) = CByte(Asc(Mid(Text, im, 1)))
				Next 
				EventList.Add(e)
				SizeCounter += 7 + Len(Text)
			Catch ex As Exception
				Beep()
			End Try
		End Sub
		
		Public Sub wTempo(ByVal Stime As Double, ByVal TempoBPM As Single, Optional ByVal HighPriority As Boolean = False)
			Dim e As New TrackEventClass(6)
			' Converts beats per minute to microseconds per quarter note. For example, 120 BPM
			' gives 60000000 / 120 = 500000, which is stored as three big-endian bytes.
			Dim Tempo_us As Integer = CInt(60000000 / TempoBPM)
			e.Stime = Stime
			e.HighPriority = HighPriority
			e.DataBytes(0) = &HFF
			e.DataBytes(1) = &H51
			e.DataBytes(2) = &H3
			e.DataBytes(3) = util_Getbyte_from_Int(Tempo_us, 3)
			e.DataBytes(4) = util_Getbyte_from_Int(Tempo_us, 2)
			e.DataBytes(5) = util_Getbyte_from_Int(Tempo_us, 1)
			EventList.Add(e)
			SizeCounter += 10
		End Sub
		
		Public Sub GetTrackArray(ByRef wArray() As Byte)
			' Sorts with CompareTo. ArrayList.Sort is not stable, so events with equal time and
			' priority may come out in any order.
			EventList.Sort()   'Sort the events in time order
			' The extra 100 bytes cover the 8-byte chunk header and the 4-byte end marker. The
			' array is trimmed at the end.
			ReDim wArray(SizeCounter + 100)
			wArray(0) = &H4D
			wArray(1) = &H54
			wArray(2) = &H72
			wArray(3) = &H6B
			
			' Events start after the 4-byte tag and the 4-byte length. The length is filled in
			' once the end is known.
			Dim wIndex As Integer = 8
			Dim LastEventStime As Double = 0
			Dim DeltaTime As Integer
			Dim ie As Integer
			For ie = 0 To EventList.Count - 1
				Dim e As TrackEventClass = EventList(ie)
				' Negative times are clamped, and this changes the stored event.
				If e.Stime < 0 Then e.Stime = 0
				' Times are in beats, so the gap is scaled by PPQN. With PPQN 192, an event at 1.5
				' beats after one at 1.0 gives a delta of 96 ticks.
				DeltaTime = CInt((e.Stime - LastEventStime) * PPQN)
				
				wIndex += WriteVLengthValue(DeltaTime, wArray, wIndex)
				Dim im As Integer
				' DataBytesLength is the upper bound, so this loop covers every data byte.
				For im = 0 To e.DataBytesLength
					wArray(wIndex) = e.DataBytes(im)
					wIndex += 1
				Next 
				LastEventStime = e.Stime
			Next 
			' Delta 0 followed by the end-of-track meta event.
			wArray(wIndex) = 0
			wArray(wIndex + 1) = &HFF
			wArray(wIndex + 2) = &H2F
			wArray(wIndex + 3) = 0
			' After this, wIndex is the index of the last byte written rather than the next free
			' one.
			wIndex += 3
			' The chunk length counts the bytes from index 8 through wIndex, which is wIndex - 7.
			wArray(4) = util_Getbyte_from_Int(wIndex - 7, 4)
			wArray(5) = util_Getbyte_from_Int(wIndex - 7, 3)
			wArray(6) = util_Getbyte_from_Int(wIndex - 7, 2)
			wArray(7) = util_Getbyte_from_Int(wIndex - 7, 1)
			
			ReDim Preserve wArray(wIndex)
		End Sub
		
		''' <summary>
		''' Writes Value as a variable-length quantity: 7 bits per byte, most significant group
		''' first, with the high bit set on all but the last byte. It returns the number of bytes
		''' written. For example, 200 gives 0x81 0x48 (2 bytes), and 0 gives a single 0.
		''' </summary>
		Private Function WriteVLengthValue(ByVal Value As Integer, ByRef wArray() As Byte, Optional ByVal wIndex As Integer = 0) As Integer
			Dim First As Integer = 0
			' Packs the groups into Result with the least significant group in the lowest byte and
			' the continuation flag on every higher byte.
			Dim Result As Integer = Value And &H7F
			Value = Value \ &H80
			Do While Value > 0
				Result *= &H100
				Result = Result Or (Value And &H7F) Or &H80
				Value = Value \ &H80
			Loop 
			' Reads bytes from the low end of Result, which puts them in output order, and stops
			' after the first byte without the flag.
			Do 
				Dim b As Byte = CByte(Result And &HFF)
				wArray(wIndex + First) = b
				First += 1
				If (Result And &H80) <> 0 Then
					Result \= &H100
				Else
					Exit Do
				End If
			Loop 
			WriteVLengthValue = First
		End Function
		
		Public Class TrackEventClass : Implements IComparable
			Public Stime As Double   'Event time in beats (quarter notes)
			Public HighPriority As Boolean   'If simultaneous events exist, the HighPriority events go first.
			Public DataBytes() As Byte
			Public Sub New(ByVal DataBytesN As Integer)
				ReDim DataBytes(0 To DataBytesN - 1)
			End Sub
			Public ReadOnly Property DataBytesLength() As Integer
				Get
					DataBytesLength = DataBytes.GetUpperBound(0)
				End Get
			End Property
			
			''' <summary>
			''' Orders events by time, and at equal time puts HighPriority events before others.
			''' </summary>
			Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
				'This is the function that is used to sort the events (implemented IComparable)
				Dim eTo As TrackEventClass = CType(obj, TrackEventClass)
				If eTo.Stime > Stime Then
					CompareTo = -1
				ElseIf eTo.Stime < Stime Then 
					CompareTo = 1
				ElseIf HighPriority And Not eTo.HighPriority Then 
					CompareTo = -1
				ElseIf eTo.HighPriority And Not HighPriority Then 
					CompareTo = 1
				Else
					CompareTo = 0
				End If
			End Function
		End Class
		
	End Class
End Class
