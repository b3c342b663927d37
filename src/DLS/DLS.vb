Imports System.Runtime.InteropServices


Namespace DLS

	Public Structure Art1_ConnectionBlock_Struct

		Public usSource As art1_Sources
		Public usControl As art1_Sources
		Public usDestination As art1_Destinations
		Public usTransform As art1_Transforms
		Public lScale As Int32


		Function isEmpty() As Boolean

			' True for an all-default block, which is what index 0 and any entry whose read
			' returned Nothing hold.
			If Me.usSource = art1_Sources.CONN_SRC_NONE And Me.usControl = art1_Sources.CONN_SRC_NONE And Me.usDestination = art1_Destinations.CONN_DST_NONE And Me.usTransform = art1_Transforms.CONN_TRN_NONE And Me.lScale = 0 Then Return True
			Return False

		End Function


		Public Overrides Function ToString() As String

			Return "Source     : " & System.Enum.GetName(Me.usSource.GetType, Me.usSource) & vbCrLf & _
												"Control    : " & System.Enum.GetName(Me.usControl.GetType, Me.usControl) & vbCrLf & _
												"Destination: " & System.Enum.GetName(Me.usDestination.GetType, Me.usDestination) & vbCrLf & _
												"Transform  : " & System.Enum.GetName(Me.usTransform.GetType, Me.usTransform) & vbCrLf & _
												"lScale     : " & Me.lScale

		End Function


	End Structure


	Public Class Art1_Class

		Public cConnectionBlocks As Int32
		Public Connections() As Art1_ConnectionBlock_Struct


		Sub New(ByVal Parent As RiffParserClass, wI As Integer)

			Dim HeaderSize As Int32

			'--
			Parent.ReadData_SetPosition(wI, Nothing)
			' This first value is used below as the offset of the first connection block within
			' the chunk; negative values count as 0 in the bound.
			Parent.ReadData_Int32(HeaderSize)
			Parent.ReadData_Int32(Me.cConnectionBlocks)

			'--
			Dim maxBlocks As Long = (CLng(Parent(wI).DataSize) - Math.Max(0, HeaderSize)) \ Marshal.SizeOf(GetType(Art1_ConnectionBlock_Struct))
			' Limits the count to what fits in the chunk after that offset, so a corrupt header
			' cannot cause over-long allocation or reads past the chunk.
			If Me.cConnectionBlocks < 0 OrElse Me.cConnectionBlocks > maxBlocks Then Me.cConnectionBlocks = CInt(Math.Max(0L, maxBlocks))

			'--
			ReDim Me.Connections(0 + Me.cConnectionBlocks)

			'--
			Parent.ReadData_SetPosition(wI, HeaderSize)

			'--
			For c As Integer = 1 To Me.cConnectionBlocks

				Dim o = Parent.ReadData_Structure(GetType(Art1_ConnectionBlock_Struct))
				' Connections are stored from index 1; index 0 stays empty.
				If o IsNot Nothing Then Me.Connections(c) = o

			Next

		End Sub

	End Class


	Public Class WaveFormatInfo_Class

		''' <summary>
		''' Waveform-audio format type.
		''' Format tags are registered with Microsoft Corporation for many compression algorithms. For a complete list of format tags, see the Multimedia Reference in the platform SDK. 
		''' </summary>
		''' <remarks>
		''' 2 B. Assumes 0x0001.
		''' </remarks>
		Public wFormatTag As Int16

		''' <summary>
		''' 2 B. Assumes 0x0001.
		''' </summary>
		''' <remarks>
		''' Number of channels in the waveform-audio data. Monaural data uses one channel and stereo data uses two channels. 
		''' </remarks>
		Public wChannels As Int16

		''' <summary>
		''' Sample rate, in samples per second (Hertz). If wFormatTag is WAVE_FORMAT_PCM, then common values for nSamplesPerSec are 8.0 kHz, 11.025 kHz, 22.05 kHz, and 44.1 kHz. For non-PCM formats, this member must be computed according to the manufacturer's specification of the format tag. 
		''' </summary>
		''' <remarks>
		''' 4 B. Assumes 0x00008000 (32 kHz)
		''' </remarks>
		Public dwSamplesPerSec As Int32

		''' <summary>
		''' Required average data-transfer rate, in bytes per second. For example, for PCM data, this member is the product of the sample rate and the block alignment 
		''' </summary>
		''' <remarks>
		''' 4 B. Assumes 0x0001
		''' </remarks>
		Public dwAvgBytesPerSec As Int32

		''' <summary>
		''' Block alignment, in bytes. Block alignment is defined as the minimum atomic unit of data. For example, for PCM data, the block alignment is the number of bytes used by a single sample, including data for both channels if the data is stereo. For non-PCM formats, this member must be computed according to the manufacturer's specification of the format tag. 
		''' </summary>
		''' <remarks>
		''' 2 B. Assumes 0x0002
		''' </remarks>
		Public wBlockAlign As Int16

		''' <summary>
		''' Bits per sample for the wFormatTag format type. If wFormatTag is WAVE_FORMAT_PCM, then wBitsPerSample should be equal to 8 or 16. For non-PCM formats, this member must be set according to the manufacturer's specification of the format tag. 
		''' </summary>
		''' <remarks>
		''' 2 B. Assumes 0x0010
		''' </remarks>
		Public wBitsPerSample As Int16


		Sub New(Parent As RiffParserClass, wIndex As Integer)

			'--
			Parent.ReadData_SetPosition(wIndex, Nothing)
			Parent.ReadData_Int16(Me.wFormatTag)
			Parent.ReadData_Int16(Me.wChannels)
			Parent.ReadData_Int32(Me.dwSamplesPerSec)
			Parent.ReadData_Int32(Me.dwAvgBytesPerSec)
			Parent.ReadData_Int16(Me.wBlockAlign)
			Parent.ReadData_Int16(Me.wBitsPerSample)

		End Sub


		Sub New()

		End Sub

	End Class


	Public Class WaveSampleInfo_Class

		Public WaveFormat As WaveFormatInfo_Class

		Public SampleUsageInfo As New SampleUsageInfo_Class

		Public Data() As Short

		Public DataOffset As Integer = -1

		Public Name As String

		Private Handle As GCHandle
		Private Locked As Boolean = False


		''' <summary>
		''' Nejdrive nacist SampleUsageInfo_Class
		''' </summary>
		Public Sub PrepareDataForInterpolation()

			'--
			If Me.SampleUsageInfo Is Nothing OrElse Me.SampleUsageInfo.cSampleLoops = 0 Then Exit Sub
			If Me.Data Is Nothing Then Exit Sub

			'--
			With Me.SampleUsageInfo

				' Ensures every index written below, up to ulLoopStart + 4 + ulLoopLength + 3, is
				' inside Data. Loops with only one sample region are left unchanged.
				If .ulLoopStart < 0 OrElse .ulLoopLength < 0 OrElse CLng(.ulLoopStart) + .ulLoopLength + 4 + 3 > Me.Data.GetUpperBound(0) Then Exit Sub

				'-- Aby se předešlo podteku

				.ulLoopStart += 4

				'--
				For i As Integer = 0 To 3

					' ulLoopStart was just increased by 4 in place, so calling this twice shifts
					' it twice. The first 4 loop samples are copied past the loop end; e.g. start
					' 100 and length 50 become start 104, and 104..107 are copied to 154..157.
					Me.Data(.ulLoopStart + .ulLoopLength + i) = Me.Data(.ulLoopStart + i)

				Next

			End With

		End Sub


		Sub New(ByVal Parent As RiffParserClass, ByRef wI As Integer, Optional ByVal SkipSampleData As Boolean = False)

			'--
			Dim p1 = wI

			'--
			Do While Parent.ValidChunk(wI) And Parent.IsParent(wI, p1)

				'--
				With Parent(wI)

					Select Case .ID

						Case "fmt "

							Me.WaveFormat = New WaveFormatInfo_Class(Parent, wI)

						Case "wsmp"

							Me.SampleUsageInfo = New SampleUsageInfo_Class(Parent, wI)

						Case "data"

							Me.DataOffset = .DataOffset

							'--
							If Me.WaveFormat.wFormatTag = 1 AndAlso (Me.WaveFormat.wBitsPerSample = 16 And (SkipSampleData = False)) Then

								'--
								ReDim Me.Data(.DataSize \ 2)

								'--
								Parent.ReadAllChunkData_ToInt16Array(wI, Me.Data, -10000)

								'--
								Dim u = Me.Data.GetUpperBound(0)
								' Adds 3 zero samples before the data and at least 5 after. For
								' example u = 1000 gives d(0..1008) with samples at 3..1003.
								Dim d(0 + u + 8) As Short

								'--
								For i As Integer = 0 To u
									d(i + 3) = Me.Data(i)
								Next
								Me.Data = d


							End If

						Case "INAM"

							' DataSize - 1 leaves out the terminating zero byte of the RIFF
							' string.
							Parent.ReadAllChunkData_ToString(wI, Me.Name, .DataSize - 1)

					End Select

				End With

				'--
				wI += 1

			Loop

		End Sub


		Public Sub Lock()

			If Me.Locked = False Then
				' Pins the array Data refers to now. Locked prevents a second pin, so a Data array
				' assigned later is not pinned.
				Me.Handle = GCHandle.Alloc(Me.Data, GCHandleType.Pinned)
				Me.Locked = True
			End If

		End Sub


	End Class


	Public Class SampleUsageInfo_Class

		Public usUnityNote As Int16

		Public sFineTune As Int16

		Public lAttenuation As Int32

		Public fulOptions As Int32

		Public cSampleLoops As Int32 = 0

		Public ulLoopStart As Int32

		Public ulLoopLength As Int32


		Public Sub New(ByVal Parent As RiffParserClass, wIndex As Integer)

			'--
			Parent.ReadData_SetPosition(wIndex, Nothing)

			'-- StructSize
			Dim Pos_BACK As Int32
			' The structure size read here is also the offset of the loop records. Loop values are
			' read only when cSampleLoops is exactly 1; otherwise they stay 0.
			Parent.ReadData_Int32(Pos_BACK)

			'-- usUnityNote
			Parent.ReadData_Int16(Me.usUnityNote)

			'-- sFineTune
			Parent.ReadData_Int16(Me.sFineTune)

			'-- Attenuation
			Parent.ReadData_Int32(Me.lAttenuation)

			'-- Sample Options (NoTruncation, NoCompression)
			Parent.ReadData_Int32(Me.fulOptions)

			'-- Loops
			Parent.ReadData_Int32(Me.cSampleLoops)

			'-- 
			If Me.cSampleLoops = 1 Then

				'-- Loops
				Parent.ReadData_SetPosition(wIndex, Pos_BACK)

				'-- StructSize
				Parent.ReadData_Int32(Nothing)

				'-- Loop Type
				Parent.ReadData_Int32(Nothing)

				'-- Loop Start (in samples)
				Parent.ReadData_Int32(Me.ulLoopStart)

				'-- Loop Lenght (in samples)
				Parent.ReadData_Int32(Me.ulLoopLength)

			End If

		End Sub


		Sub New()

			' Used when no "wsmp" chunk is read. Note 60 is middle C in MIDI numbering.
			Me.usUnityNote = 60

		End Sub

	End Class


	Public Class DLS_Instrument_REGION


		Public art1 As Art1_Class

		Public RangeKey As RangeStruct
		Public RangeVelocity As RangeStruct

		'--
		Public KeyGroup As Int16

		'--
		Public SampleUsageInfo As SampleUsageInfo_Class


		'-- Sample Options - F_WSMP_NO_TRUNCATION	0x0001 - Don't truncate
		'-- F_WSMP_NO_COMPRESSION	0x0002 - Don't compress
		Public Sample_fusOptions As Int16

		'--
		Public Sample_usPhaseGroup As Int16

		'--
		Public Sample_ulChannel As UInt32

		'--
		Public Sample_ulTableIndex As Int32


		Public SampleOBJ As WaveSampleInfo_Class


		Sub New(Parent As RiffParserClass, ByRef wI As Int32)

			Dim TMP As Int32
			Dim p1 = wI

			'--
			Do While Parent.ValidChunk(wI) And Parent.IsParent(wI, p1)

				'--
				Select Case Parent(wI).ID

					Case "art1"

						Me.art1 = New Art1_Class(Parent, wI)

					Case "wlnk"

						Parent.ReadData_SetPosition(wI, Nothing)

						'--
						Parent.ReadData_Int16(Me.Sample_fusOptions)
						Parent.ReadData_Int16(Me.Sample_usPhaseGroup)
						Parent.ReadData_Int32(TMP)
						Parent.ReadData_Int32(Me.Sample_ulTableIndex)

						If TMP < 0 Then
							' Reinterprets the signed value as unsigned, e.g. -1 becomes
							' 4294967295.
							Me.Sample_ulChannel = (2 ^ 32) + TMP
						Else
							Me.Sample_ulChannel = TMP
						End If


					Case "rgnh"

						Parent.ReadData_SetPosition(wI, Nothing)

						'--
						Parent.ReadData_Int16(Me.RangeKey.Low)
						Parent.ReadData_Int16(Me.RangeKey.High)

						'--
						Parent.ReadData_Int16(Me.RangeVelocity.Low)
						Parent.ReadData_Int16(Me.RangeVelocity.High)

						'--
						Parent.ReadData_Int16(Nothing)
						' The Int16 read just before is skipped, so KeyGroup is the sixth Int16 of
						' the chunk.
						Parent.ReadData_Int16(Me.KeyGroup)

					Case "wsmp"

						Me.SampleUsageInfo = New SampleUsageInfo_Class(Parent, wI)

				End Select

				'--
				wI += 1

			Loop

		End Sub

	End Class


End Namespace
