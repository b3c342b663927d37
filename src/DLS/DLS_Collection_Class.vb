' Loads a DLS file through RiffParserClass and keeps its instruments, wave samples and text
' metadata for lookup. LoadDLSFile walks the chunks under the root RIFF "DLS " chunk once. It
' builds DLS_Instrument and WaveSampleInfo_Class objects and reads the pool table. Then it links
' them in two passes: each pool-table offset is matched to a sample, and each instrument region is
' pointed at the sample its table index selects. Instrument IDs come from a shared counter, so
' they stay unique across every collection loaded in the process.
Namespace DLS
Public Class DLS_Collection_Class
 
        Public Const FirstInstrumentID As Integer = Int32.MinValue
        Private pTotalInstruments As Integer = 0
 
        ''' <summary>
        ''' Shared by all collections and never reset, so the first instrument ever loaded gets
        ''' FirstInstrumentID and each later one the next value.
        ''' </summary>
        Private Shared InstIDCounter As Integer = Int32.MinValue
        Private Shared IDCounter As Integer = 0

        Private Instruments As New Collection
        Private Samples As New System.Collections.Generic.List(Of WaveSampleInfo_Class)
 
        Private pName As String
        Private pDescription As String
        Private pCopyright As String
        Private pFilePath As String
        Private pID As Integer
 
        Private PoolTable() As Integer
        Private PoolTable_ToSample() As WaveSampleInfo_Class
 
        ''' <summary>
        ''' Starts at the largest Integer so that the first sample's DataOffset always replaces it;
        ''' after loading, it holds the lowest sample data offset.
        ''' </summary>
        Private WaveData_StartOffset As Integer = Int32.MaxValue
 
        Public ReadOnly Property TotalInstruments As Integer
            Get
                Return pTotalInstruments
            End Get
        End Property

        Public ReadOnly Property ID As Integer
            Get
                Return pID
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return pName
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return pDescription
            End Get
        End Property

        Public ReadOnly Property Copyright As String
            Get
                Return pCopyright
            End Get
        End Property

        Public ReadOnly Property FilePath As String
            Get
                Return pFilePath
            End Get
        End Property

        Public Function GetInstrument_byID(ID As Integer) As DLS_Instrument
            Try
                ' Contains and Item both receive the ID as a string key, so this looks up the key
                ' given at load time, not a position in the Collection.
                If Instruments.Contains(ID) Then
                    Return Instruments.Item(CStr(ID))
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function GetInstrument_byPatch(InstN As Integer, BankN As Integer, isDrums As Boolean) As DLS_Instrument
            ' Returns the first match in load order; the bank is masked with &H7FFFFFFF to drop
            ' the drum bit, so a stored bank of &H80000000 compares as bank 0, while drums are
            ' matched through isDrums.
            For Each Item As DLS_Instrument In Instruments
                'Finds the Instrument with the same type and patch number
                If (Item.MidiBank And &H7FFFFFFF) = BankN And Item.MidiInstrumentN = InstN And Item.isDrums = isDrums Then Return Item
            Next
            Return Nothing
        End Function

        Public Function GetInstrument(Index As Integer) As DLS_Instrument
            Try
                ' An Integer argument makes Collection.Item look up by 1-based position; a
                ' position out of range returns Nothing.
                Return Instruments.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Default Public ReadOnly Property PoolTable_Sample(Index As Integer) As WaveSampleInfo_Class
            Get
                ' Zero-based, with one slot per pool-table entry; a slot is Nothing when no sample
                ' matched its offset.
                Return PoolTable_ToSample(Index)
            End Get
        End Property

        Public Function LoadDLSFile(FilePath As String, SkipSamplesData As Boolean) As Boolean
 
            Dim f As New RiffParserClass

            If f.OpenFile(FilePath) = False Then
                Return False
            End If
            f.ParseFile()

            Dim wI, tmp As Integer
            'Search for "RIFF".."DLS "
            wI = f.FindChunk(0, "RIFF", "DLS ", -10)
            tmp = wI
            If wI = -1 Then
                'Not found
                Return False
            End If

            pFilePath = FilePath

            ' Walks every chunk that lies under the root, in file order.
            While f.ValidChunk(wI) And f.IsParent(wI, tmp)
                Select Case f(wI).ID
                    Case "colh"
                        f.ReadData_SetPosition(wI)
                        ' The instrument count comes from the file header, not from the number of
                        ' instruments actually parsed.
                        f.ReadData_Int32(pTotalInstruments)
                    Case "LIST"
                        Select Case f(wI).ExtraId
                            Case "ins "
                                ' The "ins " and "wave" branches skip the wI += 1 below, because
                                ' their constructors take wI and are relied on to move it past the
                                ' whole list.
                                Dim newins As New DLS_Instrument(f, wI, InstIDCounter, pID)
                                Instruments.Add(newins, InstIDCounter)
                                InstIDCounter += 1
                                Continue While
                            Case "wave"
                                Dim newsmp As New WaveSampleInfo_Class(f, wI, SkipSamplesData)
                                Samples.Add(newsmp)
                                If newsmp.DataOffset < WaveData_StartOffset Then WaveData_StartOffset = newsmp.DataOffset
                                Continue While

                        End Select
                    Case "ptbl"
                        Dim x, NumCues As Integer
                        f.ReadData_SetPosition(wI)
                        f.ReadData_Int32(x)
                        f.ReadData_Int32(NumCues)
                        ' The sizes are checked in Long so that the multiply cannot overflow; e.g.
                        ' with DataSize 48 and header size x = 8, at most 10 four-byte cues fit.
                        If x < 0 OrElse NumCues < 0 OrElse CLng(NumCues) * 4 > CLng(f(wI).DataSize) - x Then
                            Return False
                        End If
                        f.ReadData_SetPosition(wI, x)
                        ' A cue count of 0 gives an empty array whose upper bound is -1; then any
                        ' region index fails the range check further down.
                        ReDim PoolTable(NumCues - 1)
                        f.ReadData_Int32Array(PoolTable)
                    Case "INAM"
                        ' Reads one byte fewer than the chunk size, which leaves out the string
                        ' terminator stored in the chunk.
                        f.ReadAllChunkData_ToString(wI, pName, f(wI).DataSize - 1)
                    Case "ISBJ"
                        f.ReadAllChunkData_ToString(wI, pDescription, f(wI).DataSize - 1)
                    Case "ICOP"
                        f.ReadAllChunkData_ToString(wI, pCopyright, f(wI).DataSize - 1)
                End Select

                'in this way I will scan every chunk

                wI += 1
            End While



        'Maps a PoolTable Index to a Sample: PoolTable_ToSample()
        If PoolTable Is Nothing Then Return False
        ReDim PoolTable_ToSample(PoolTable.GetUpperBound(0))
        For x As Integer = 0 To PoolTable.GetUpperBound(0)

            Dim DataPosition As Integer = PoolTable(x)

            For Each item As WaveSampleInfo_Class In Samples
                ' Pool-table entries are offsets counted from the first wave data, and up to 31
                ' bytes of slack are allowed; e.g. start 1000, DataOffset 5020 and entry 4000 give
                ' a difference of 20, so they match.
                If Math.Abs(item.DataOffset - WaveData_StartOffset - DataPosition) < 32 Then
                    PoolTable_ToSample(x) = item
                    If SkipSamplesData Then
                        Exit For
                    Else
                        'Prepares data that will be used for interpolation
                        item.PrepareDataForInterpolation()
                        Exit For
                    End If
                End If
            Next

        Next

        'For each Instrument Region, I set POINTER (handled by DLS_Instrument_REGION_Class) to a specific sample
        For Each item As DLS_Instrument In Instruments
            For Each ItemRGN As DLS_Instrument_REGION In item.Regions
                Dim TableIndex As Long = CLng(ItemRGN.Sample_ulTableIndex)
                ' Converted to Long before the range check; a single region index outside the
                ' table fails the whole load.
                If TableIndex < 0 OrElse TableIndex > PoolTable_ToSample.GetUpperBound(0) Then Return False
                ItemRGN.SampleOBJ = PoolTable_ToSample(ItemRGN.Sample_ulTableIndex)
            Next
        Next

        ' The samples hold copies of their data, so the file buffer is released.
        f.CloseFile()
        Return True
    End Function
 
    Sub New()
            ' Shared counter, so the first collection created gets ID 1 and each later one the
            ' next number.
            IDCounter += 1
            pID = IDCounter
        End Sub
End Class
End Namespace
