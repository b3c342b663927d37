' Loads a whole RIFF file into a pinned byte array and indexes its chunks in place. ParseFile
' walks the chunk headers from the start, appends each to a flat ChunkList and records the
' enclosing RIFF or LIST chunk as its owner, using OrderList as a stack of containers still open.
' Lookup methods then search that list, the ReadData_ methods read from a cursor set by
' ReadData_SetPosition, and Write_Int16ArrayToChunk changes the in-memory bytes that SaveFile
' writes back. OpenFile must succeed before ParseFile, and CloseFile releases the pin.
Imports System.Runtime.InteropServices

Public Class RiffParserClass


    ''' <summary>
    ''' A copy of one chunk record, so changing it leaves the parser's list untouched.
    ''' </summary>
    Public Class ChunkInfoCLASS
        Public ID As String
        Public ExtraId As String
        Public OwnerChunkIndex As Integer
        Public DataSize As Integer

        Public OrderN As Integer
        Public DataOffset As Integer
    End Class

    ''' <summary>
    ''' AlignedDataSize rounds DataSize up to even because RIFF pads odd-sized chunks; Data_FilePos
    ''' is the offset just past the 8-byte header; order is the nesting depth when read, -1 at top
    ''' level.
    ''' </summary>
    Private Structure ChunkStruct
        Dim ID As String
        Dim ExtraData As String


        Dim DataSize As Integer
        Dim AlignedDataSize As Integer
        Dim Data_FilePos As Integer

        Dim order As Integer
        Dim OwnerChunkI As Integer
    End Structure

    'Orderlist tracks the hierarchy of nested chunks Like nested 'LIST'
    Private Structure OrderStruct
        Dim ChunkI As Integer
        ''' <summary>
        ''' Offset where the container's padded data ends; reaching it pops the container.
        ''' </summary>
        Dim EndPos As Integer
    End Structure


    Private FileNumber As Integer = -1
    Private ReadDataPosition As Long = 1

#Region "File Data"
    Private FileData() As Byte
    Private FileOpened As Boolean = False
    Private DataPtr As IntPtr
    Private gh As GCHandle
#End Region

    Private FilePos As Long = 0
    Private FileLength As Integer = 0

    ''' <summary>
    ''' Both lists grow in steps of 100; ChunkC and OrderI hold the last used index, -1 when empty,
    ''' and OrderI is also the top of the container stack.
    ''' </summary>
    Private ChunkList() As ChunkStruct
    Private ChunkC As Integer
    Private OrderList() As OrderStruct
    Private OrderI As Integer

    Default Public ReadOnly Property Chunk(ByVal Index As Integer) As ChunkInfoCLASS
        Get
            Try
                Chunk = New ChunkInfoCLASS With {.ID = ChunkList(Index).ID, .ExtraId = ChunkList(Index).ExtraData, .OwnerChunkIndex = ChunkList(Index).OwnerChunkI, .DataSize = ChunkList(Index).DataSize, .OrderN = ChunkList(Index).order, .DataOffset = ChunkList(Index).Data_FilePos}
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property TotalChunks() As Integer
        Get
            ' ChunkC is the highest used index, so 3 parsed chunks give 2 and none gives -1.
            TotalChunks = ChunkC
        End Get
    End Property


    Private Sub InitData()
        ReDim ChunkList(100)
        ReDim OrderList(100)
        ChunkC = -1
        OrderI = -1
    End Sub

    Public Function OpenFile(ByVal Filename As String) As Boolean
        If FileOpened Then Return False

        Try
            FileData = My.Computer.FileSystem.ReadAllBytes(Filename)
            ' UBound is the last index, so files of 8 bytes or fewer are rejected.
            If UBound(FileData) < 8 Then Return False
            gh = GCHandle.Alloc(FileData, GCHandleType.Pinned)
            DataPtr = gh.AddrOfPinnedObject
            FileLength = FileData.Length

            FileOpened = True

        Catch ex As Exception
            Return False
        End Try

        InitData()
        Return True
    End Function

    Public Sub CloseFile()
        If FileNumber <> -1 Then FileClose(FileNumber)
        If gh.IsAllocated Then gh.Free()
    End Sub

    ''' <summary>
    ''' Each pass pops finished containers, reads one header, attaches the chunk to the innermost
    ''' open container, then either descends into a RIFF or LIST or jumps past the data.
    ''' </summary>
    Public Sub ParseFile()
        FilePos = 0

        Dim FileEnd As Long = FileLength
        Do While FilePos < FileLength
            Dim StartPos = FilePos

            'Pop back in hierarchy
            Dim find As Long
            find = StartPos
            ' Pops every container ending at or before this position. For example a LIST with data
            ' at 12 and aligned size 20 has EndPos 32, so a header at 32 belongs to the LIST's
            ' parent.
            Do While find < FileEnd
                If OrderI <> -1 AndAlso find >= OrderList(OrderI).EndPos Then OrderI -= 1 Else Exit Do
            Loop


            Dim Nc As Integer = ReadNextChunk()
            If Nc = -1 Then Exit Do
            ' The first chunk must be RIFF; otherwise parsing stops with that one chunk listed.
            If Nc = 0 And ChunkList(Nc).ID <> "RIFF" Then Exit Do

            If OrderI <> -1 Then ChunkList(Nc).OwnerChunkI = OrderList(OrderI).ChunkI Else ChunkList(Nc).OwnerChunkI = -1

            Select Case ChunkList(Nc).ID
                Case "RIFF"

                    ' The placeholder only sets the length to 4, since util_ReadFile_ToString
                    ' reads as many bytes as the string holds; the result is the form or list
                    ' type.
                    ChunkList(Nc).ExtraData = "1234"
                    util_ReadFile_ToString(ChunkList(Nc).ExtraData)

                    ' FilePos stays just after the type field, so the next pass reads the
                    ' container's first child.
                    INC_OrderI()

                    OrderList(OrderI).ChunkI = Nc
                    OrderList(OrderI).EndPos = ChunkList(Nc).Data_FilePos + ChunkList(Nc).AlignedDataSize

                Case "LIST"

                    ChunkList(Nc).ExtraData = "1234"
                    util_ReadFile_ToString(ChunkList(Nc).ExtraData)

                    INC_OrderI()

                    OrderList(OrderI).ChunkI = Nc
                    OrderList(OrderI).EndPos = ChunkList(Nc).Data_FilePos + ChunkList(Nc).AlignedDataSize

                Case Else
                    'skip over chunk
                    Dim PostDataFilePos As Long = ChunkList(Nc).Data_FilePos + ChunkList(Nc).AlignedDataSize
                    FilePos = PostDataFilePos
            End Select

        Loop

    End Sub

    Public Sub Print_ParsedData(ByVal OutFileName As String, ByVal OrderPrintMode As Integer)
        Dim ExtraSpaces As String
        Dim Fout As Integer = FreeFile()
        Dim Order As Integer

        FileOpen(Fout, OutFileName, OpenMode.Output)

        For n As Integer = 0 To ChunkC
            ' Adding 1 makes top-level depth 0; mode 0 indents four spaces per level, so a chunk
            ' directly inside RIFF gets four, and other modes prefix the depth number.
            Order = ChunkList(n).order + 1
            If OrderPrintMode = 0 Then
                ExtraSpaces = Space(Order * 4)
            Else
                ExtraSpaces = Order & " "
            End If
            Select Case ChunkList(n).ID
                Case "RIFF", "LIST"
                    PrintLine(Fout, ExtraSpaces & ChunkList(n).ID & "   '" & ChunkList(n).ExtraData & "' ")
                Case Else
                    PrintLine(Fout, ExtraSpaces & "<" & ChunkList(n).ID & ">")
            End Select
        Next n


        FileClose()
    End Sub

    Private Function ReadNextChunk() As Integer
        Dim DataSize As Integer
        Dim Nc As Integer
        Dim ID As String = "1234"
        On Error GoTo ReadFailed
        ' Reads up to four ID characters and a 32-bit size in native byte order; a size that reads
        ' as negative returns -1 with no chunk added.
        util_ReadFile_ToString(ID)
        If util_ReadFile_ToInt(DataSize) = False Then GoTo ReadFailed
        If DataSize < 0 Then GoTo ReadFailed

        Nc = AddNewChunk()

        ChunkList(Nc).ID = ID
        ChunkList(Nc).DataSize = DataSize
        ChunkList(Nc).AlignedDataSize = DataSize
        If DataSize Mod 2 <> 0 Then ChunkList(Nc).AlignedDataSize = DataSize + 1

        ChunkList(Nc).order = OrderI
        ' For RIFF and LIST this offset is the start of the type field, which counts as part of
        ' their data.
        ChunkList(Nc).Data_FilePos = FilePos

        Return Nc

ReadFailed:
        Return -1
    End Function


    Private Sub INC_OrderI()
        OrderI = OrderI + 1

        If OrderI > UBound(OrderList) Then ReDim Preserve OrderList(OrderI + 100)   'get more order space
    End Sub

    Private Function AddNewChunk() As Integer
        ChunkC = ChunkC + 1

        If ChunkC > UBound(ChunkList) Then ReDim Preserve ChunkList(ChunkC + 100) 'get more index space

        AddNewChunk = ChunkC
    End Function

    ''' <summary>
    ''' Returns the first match at or after StartI, or -1; pass a previous result plus one to find
    ''' the next. ID is cut to four characters, an empty ExtraId matches any type, and -10 turns off
    ''' the parent filter. IsParent counts a chunk as its own parent, so the parent itself can be
    ''' returned.
    ''' </summary>
    Public Function FindChunk(ByVal StartI As Integer, ByVal ID As String, Optional ByVal ExtraId As String = "", Optional ByVal ParentChunkI As Integer = -10) As Integer
        FindChunk = -1

        ID = Left(ID, 4)

        For n As Integer = StartI To ChunkC
            If ChunkList(n).ID = ID AndAlso (ExtraId = "" Or ChunkList(n).ExtraData = ExtraId) Then
                If ParentChunkI <> -10 Then
                    If IsParent(n, ParentChunkI) Then
                        FindChunk = n
                        Exit Function
                    End If
                Else
                    FindChunk = n
                    Exit Function
                End If
            End If
        Next n
    End Function

    ''' <summary>
    ''' Walks the owner chain upward until an owner equals ParentI or the top level (-1) is reached.
    ''' </summary>
    Public Function IsParent(ByVal ChunkI As Integer, ByVal ParentI As Integer) As Boolean
        If ChunkI = ParentI Then Return True
        'Chunk i = chunk of possible child parameter1=parent

        Do While ChunkList(ChunkI).OwnerChunkI <> -1
            If ChunkList(ChunkI).OwnerChunkI = ParentI Then Return True
            ChunkI = ChunkList(ChunkI).OwnerChunkI

        Loop
        Return False    'not found in parent chain
    End Function

    Public Function ValidChunk(ByVal Index As Integer) As Boolean
        If Index <= ChunkC And Index >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetChunkInfo(ByVal index As Integer, ByRef ID As String, ByRef ExtraId As String, ByRef OwnerChunkI As Integer, ByRef DataSize As Integer) As Boolean
        Try
            ID = ChunkList(index).ID
            ExtraId = ChunkList(index).ExtraData
            OwnerChunkI = ChunkList(index).OwnerChunkI
            DataSize = ChunkList(index).DataSize
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetChunkDataPos(ByVal index As Integer) As Integer
        Return ChunkList(index).Data_FilePos
    End Function

    ''' <summary>
    ''' The sentinel -10000 means the full DataSize; WString is left unchanged when the size is 0 or
    ''' the range lies outside the file.
    ''' </summary>
    Public Sub ReadAllChunkData_ToString(ByVal ChunkI As Integer, ByRef WString As String, Optional ByVal DataSize As Integer = -10000)

        If DataSize = -10000 Then DataSize = ChunkList(ChunkI).DataSize

        If DataSize > 0 AndAlso InFileData(ChunkList(ChunkI).Data_FilePos, DataSize) Then
            WString = Marshal.PtrToStringAnsi(New IntPtr(DataPtr.ToInt64 + ChunkList(ChunkI).Data_FilePos), DataSize)
        End If

    End Sub

    ''' <summary>
    ''' Copies DataSizeBytes \ 2 values, dropping an odd trailing byte; the caller must size wArray
    ''' for at least that many.
    ''' </summary>
    Public Sub ReadAllChunkData_ToInt16Array(ByVal ChunkI As Integer, ByRef wArray() As Int16, Optional ByVal DataSizeBytes As Integer = -10000)
        If DataSizeBytes = -10000 Then DataSizeBytes = ChunkList(ChunkI).DataSize

        If DataSizeBytes > 0 AndAlso InFileData(ChunkList(ChunkI).Data_FilePos, DataSizeBytes) Then
            Marshal.Copy(New IntPtr(DataPtr.ToInt64 + ChunkList(ChunkI).Data_FilePos), wArray, 0, DataSizeBytes \ 2)
        End If
    End Sub

    ''' <summary>
    ''' Changes only the in-memory buffer; the file on disk changes when SaveFile runs.
    ''' </summary>
    Public Sub Write_Int16ArrayToChunk(ByVal ChunkI As Integer, ByRef wArray() As Int16, Optional ByVal DataSizeBytes As Integer = -10000)
        If DataSizeBytes = -10000 Then DataSizeBytes = ChunkList(ChunkI).DataSize

        If DataSizeBytes > 0 AndAlso InFileData(ChunkList(ChunkI).Data_FilePos, DataSizeBytes) Then
            Marshal.Copy(wArray, 0, New IntPtr(DataPtr.ToInt64 + ChunkList(ChunkI).Data_FilePos), DataSizeBytes \ 2)
        End If
    End Sub

    Private Function InFileData(ByVal Position As Long, ByVal ByteCount As Long) As Boolean
        ' With a 100-byte file, position 96 and 4 bytes passes, while 5 bytes fails.
        Return FileData IsNot Nothing AndAlso Position >= 0 AndAlso ByteCount >= 0 AndAlso Position + ByteCount <= FileData.Length
    End Function

    Public Sub SaveFile(ByVal Filename As String)
        My.Computer.FileSystem.WriteAllBytes(Filename, FileData, False)
    End Sub

    Public Function ReadData_SetPosition(ByVal ChunkI As Integer, Optional ByVal Offset As Integer = 0) As Boolean
        If ValidChunk(ChunkI) Then
            ReadDataPosition = ChunkList(ChunkI).Data_FilePos + Offset
            Return True
        Else
            Return False
        End If
    End Function

    Public Function ReadData_Int32(ByRef Value As Integer) As Boolean
        Try
            If Not InFileData(ReadDataPosition, 4) Then Return False
            Value = Marshal.ReadInt32(New IntPtr(DataPtr.ToInt64 + ReadDataPosition), 0)
            ' The cursor moves only after a successful read, so a failed call leaves it in place.
            ReadDataPosition += Marshal.SizeOf(Value)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ReadData_Structure(ByVal structureType As System.Type) As Object
        Try
            If Not InFileData(ReadDataPosition, Marshal.SizeOf(structureType)) Then Return Nothing
            Dim p As IntPtr = New IntPtr(DataPtr.ToInt64 + ReadDataPosition)
            ReadDataPosition += Marshal.SizeOf(structureType)
            ReadData_Structure = Marshal.PtrToStructure(p, structureType)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ReadData_Int32Array(ByRef wArray() As Integer, Optional ByVal CopySize As Integer = -1) As Boolean
        Try
            Dim p As IntPtr
            p = New IntPtr(DataPtr.ToInt64 + ReadDataPosition)
            ' -1 fills the whole array: UBound 9 reads 10 values, 40 bytes; CLng keeps the byte
            ' count from overflowing Integer.
            If CopySize = -1 Then CopySize = UBound(wArray) + 1
            If Not InFileData(ReadDataPosition, CLng(CopySize) * 4) Then Return False

            Marshal.Copy(p, wArray, 0, CopySize)
            ReadDataPosition += CopySize * 4

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ReadData_Int16(ByRef Value As Int16) As Boolean
        Try
            If Not InFileData(ReadDataPosition, 2) Then Return False
            Value = Marshal.ReadInt16(New IntPtr(DataPtr.ToInt64 + ReadDataPosition), 0)
            ReadDataPosition += Marshal.SizeOf(Value)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function util_ReadFile_ToString(ByRef wString As String) As Boolean
        Dim Size As Integer = Len(wString)

        ' Near the end the read is clamped to the remaining bytes, so an ID can come back shorter
        ' than 4; with nothing left it returns False and FilePos stays put.
        If FilePos + Size > FileLength Then Size = FileLength - FilePos

        If Size > 0 AndAlso InFileData(FilePos, Size) Then
            wString = Marshal.PtrToStringAnsi(New IntPtr(DataPtr.ToInt64 + FilePos), Size)
            FilePos += Size
            Return True
        Else
            Return False
        End If
    End Function

    Private Function util_ReadFile_ToInt(ByRef wInt As Integer) As Boolean
        Dim Size As Integer = 4

        ' FilePos is not advanced on failure, so ReadNextChunk returns -1 and ParseFile ends its
        ' loop.
        If FilePos + Size > FileLength Then Return False
        If Not InFileData(FilePos, Size) Then Return False

        wInt = Marshal.ReadInt32(New IntPtr(DataPtr.ToInt64 + FilePos), 0)

        FilePos += Size
        Return True
    End Function


End Class 'Parser
