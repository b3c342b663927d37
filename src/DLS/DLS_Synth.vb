' Plays note messages through instruments loaded from DLS collections and mixes them into 16-bit
' interleaved stereo at 44100 Hz. Output either goes to BASS streams fed by a background polling
' thread, or fills buffers when the caller asks for them. DLS_Synth owns the loaded collections,
' shared between instances through a reference-counted cache, and an array of ChannelClass
' objects. Each channel keeps one SamplePlayer_Class per sounding note, plus a list of players
' still releasing or fading. In the automatic modes a note message first renders the time elapsed
' since the last write, so the note starts at the matching offset of the next chunk. Option
' Compare Text makes every string = comparison here ignore case.
Option Compare Text
Imports System.Threading

Namespace DLS
Public Class DLS_Synth
    ''' <summary>
    ''' Every buffer size, stream rate and time conversion in DLS_Synth and ChannelClass assumes
    ''' this rate. SamplePlayer_Class keeps its own constant of the same value, so the two must
    ''' change together.
    ''' </summary>
    Public Const SynthFreq As Integer = 44100
    ''' <summary>
    ''' AutoGlobalMix and AutoSeparateStreamPerChannel are fed by the update thread, through one
    ''' shared stream or one playing stream per channel. SeparateStreamPerChannelDECODE and
    ''' RenderInt16Array are fed only by calls to WriteToBuffer. NoSound loads collections without
    ''' playing anything. WriteToBufferTHREAD treats every value below 10 as automatic.
    ''' </summary>
    Enum SynthMode_ENUM As Integer
        AutoGlobalMix
        AutoSeparateStreamPerChannel
        SeparateStreamPerChannelDECODE
        '-----Rendering
        RenderInt16Array = 10
        '--------------------------------
        NoSound = 11
    End Enum
    ''' <summary>
    ''' PrimaryBuffer completes a chunk and hands it on, then resets the write index.
    ''' SecondaryBuffer only renders the time elapsed since the previous write, so the next note
    ''' event starts at the right point of the coming chunk.
    ''' </summary>
    Enum WriteMode_ENUM
        PrimaryBuffer
        SecondaryBuffer
    End Enum
    '-Synth params
    Public BufferSizeMS As Integer = 150
    '-
    Private wThread As Thread
    ''' <summary>
    ''' Set by StopSynth. UpdateThreadPROC tests it once per polling pass and leaves its loop when
    ''' it is True.
    ''' </summary>
    Private Thread_EndFlag As Boolean = False
    ''' <summary>
    ''' Holds the highest channel index, one less than the count given to New. Loops outside New run
    ''' 0 To this value.
    ''' </summary>
    Private TotalChannels As Integer
    ''' <summary>
    ''' Only allocated in AutoGlobalMix. Every channel's wBuffer refers to this array, players add
    ''' into it, and it is cleared after each push to the stream.
    ''' </summary>
    Private GlobalBuffer() As Short
    Private Channels() As ChannelClass
    ''' <summary>
    ''' Fixed in New. It decides which streams exist and which write path runs.
    ''' </summary>
    Public ReadOnly SynthMode As SynthMode_ENUM
    '--BASS
    Public ReadOnly BassStreamHandle As Integer
    '-
    Private FreeDLS As Boolean = True
    '-
    Private Shared SHARED_DLSCollection As Collection
    ''' <summary>
    ''' Keyed by collection ID converted to text. Clone hands this same Collection object to the
    ''' copy, so the two synths see one list.
    ''' </summary>
    Private DLSCol As New Collection
    '-
    Private Shared threadLock As New Object
    '----------
    Private Class DlsCol_ContainerClass
        ''' <summary>
        ''' The same object can sit in several synths' DLSCol lists at once.
        ''' </summary>
        Public DLSObj As DLS_Collection_Class
        ''' <summary>
        ''' Number of DLS_Synth opens still holding this collection. Close_DLSFile drops the cache
        ''' entry when it reaches 0.
        ''' </summary>
        Public ReferenceCounter As Integer
    End Class
    ''' <summary>
    ''' Returns the live list, not a copy, so a caller adding or removing items changes what this
    ''' synth searches.
    ''' </summary>
    Public Function GetDLSList() As Collection
        Return DLSCol
    End Function
    ''' <summary>
    ''' The copy always runs in decode mode. It gets this synth's TotalChannels field, the highest
    ''' index, as its channel count. Assigning DLSCol shares the list object, so opening or closing
    ''' a file on either synth changes both lists.
    ''' </summary>
    Public Function Clone() As DLS_Synth
        Dim tmpSynth As New DLS_Synth(TotalChannels, SynthMode_ENUM.SeparateStreamPerChannelDECODE)
        tmpSynth.DLSCol = DLSCol
        tmpSynth.FreeDLS = False
        Return tmpSynth
    End Function
    ''' <summary>
    ''' No bounds check: an index outside Channels throws. The flag only takes effect when a channel
    ''' flushes a primary chunk to its own stream.
    ''' </summary>
    Public Property Channel_DoStereoImager(ByVal Index As Integer) As Boolean
        Get
            Return Channels(Index).FX_DoStereoImager
        End Get
        Set(ByVal Value As Boolean)
            Channels(Index).FX_DoStereoImager = Value
        End Set
    End Property
    ''' <summary>
    ''' Looks in this synth's list first (path compared ignoring case), then in the shared cache,
    ''' and loads from disk only if both miss. A cache hit adds one reference and puts the
    ''' already-loaded object in this list. The result is the collection ID, or 0 when loading
    ''' fails.
    ''' </summary>
    Public Function Open_DLSFile(ByVal Filepath As String) As Integer
        Dim tmpOBJ As DlsCol_ContainerClass
        For Each tmpcol As DLS_Collection_Class In DLSCol
            ' A second open of the same path on the same synth returns the existing ID without
            ' touching the reference count.
            If StrComp(tmpcol.FilePath, Filepath, vbTextCompare) = 0 Then Return tmpcol.ID
        Next
        '--
        Dim newCol As New DLS_Collection_Class
        '-
        If SHARED_DLSCollection Is Nothing Then SHARED_DLSCollection = New Collection
        '-Search loaded-collection
        For Each tmpcol As DlsCol_ContainerClass In SHARED_DLSCollection
            ' Under Option Compare Text this = also ignores case, matching the StrComp test on
            ' this synth's own list.
            If tmpcol.DLSObj.FilePath = Filepath Then
                ' Each synth that reaches a cached collection this way needs its own Close_DLSFile
                ' to release it.
                tmpcol.ReferenceCounter += 1
                DLSCol.Add(tmpcol.DLSObj, tmpcol.DLSObj.ID)
                Return tmpcol.DLSObj.ID
            End If
        Next
        '-
        Dim NoSoundLoad As Boolean = False
        ' In NoSound mode, True is passed as LoadDLSFile's second argument.
        If SynthMode = SynthMode_ENUM.NoSound Then NoSoundLoad = True
        '--
        If newCol.LoadDLSFile(Filepath, NoSoundLoad) Then
            '-Add to new collection
            tmpOBJ = New DlsCol_ContainerClass
            ' A fresh load starts with one reference, the one held by this synth.
            tmpOBJ.ReferenceCounter = 1
            tmpOBJ.DLSObj = newCol
            '-
            SHARED_DLSCollection.Add(tmpOBJ, newCol.ID)
            DLSCol.Add(newCol, newCol.ID)
            '-
            Return newCol.ID
        Else
            ' 0 is the failure value; on this path nothing is added to either list.
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Any channel whose instrument belongs to the closed collection is silenced and left without
    ''' an instrument, so later NoteOn calls on it return early until msgSetInstrument is called
    ''' again. The collection then leaves this synth's list and loses one shared reference.
    ''' </summary>
    Public Sub Close_DLSFile(ByVal ID As Integer)
        Dim I As Integer
        For I = 0 To TotalChannels
            If Channels(I).InstrumentOBJ IsNot Nothing Then
                ' OwnerID is matched against the collection ID, the same value used as the list
                ' key.
                If Channels(I).InstrumentOBJ.OwnerID = ID Then
                    ' StopAllNotes drops the active players at once; players already in the
                    ' channel's ending list keep their references.
                    Channels(I).StopAllNotes()
                    Channels(I).InstrumentOBJ = Nothing
                End If
            End If
        Next
        ' An ID this synth never opened changes nothing here, but the loop below still lowers the
        ' shared count if the ID is cached.
        If DLSCol.Contains(CStr(ID)) Then DLSCol.Remove(CStr(ID))
        For Each tmpcol As DlsCol_ContainerClass In SHARED_DLSCollection
            If tmpcol.DLSObj.ID = ID Then
                tmpcol.ReferenceCounter -= 1
                ' Exit For follows at once, since the collection may just have been changed inside
                ' the For Each.
                If tmpcol.ReferenceCounter = 0 Then SHARED_DLSCollection.Remove(CStr(ID))
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' One row of an instrument listing. DLS_FileName holds only the file name, without folder or
    ''' extension.
    ''' </summary>
    Public Structure InstrumentList_Struct
        Public ID As Integer
        Public Name As String
        Public IsDrums As Boolean
        '-
        Public DLS_FileName As String
        '-
        Public DLS_MidiInstrumentN As Integer
        Public DLS_MidiBankN As Integer
    End Structure
    ''' <summary>
    ''' List(0) is never filled; entries start at index 1. With two collections of 3 and 2
    ''' instruments, the first pass makes Counter 3 and fills 1 to 3. The second makes Counter 5 and
    ''' fills 4 to 5. An empty DLSCol leaves a one-element array.
    ''' </summary>
    Public Sub GetInstrumentList(ByRef List() As InstrumentList_Struct)
        ReDim List(0)
        Dim Counter As Integer
        Dim I, IX As Integer
        '--
        For Each tmpcol As DLS_Collection_Class In DLSCol
            Counter += tmpcol.TotalInstruments
            ' ReDim Preserve grows the array per collection, keeping the rows already written.
            ReDim Preserve List(Counter)
            For I = 1 To tmpcol.TotalInstruments
                Dim tmpInst As DLS_Instrument = tmpcol.GetInstrument(I)
                IX = Counter - tmpcol.TotalInstruments + I
                List(IX).ID = tmpInst.ID
                List(IX).IsDrums = tmpInst.isDrums
                List(IX).Name = tmpInst.Name
                List(IX).DLS_MidiInstrumentN = tmpInst.MidiInstrumentN
                List(IX).DLS_MidiBankN = tmpInst.MidiBank
                '-
                Dim loadedcol As DLS_Collection_Class = DLSCol(CStr(tmpInst.OwnerID))
                List(IX).DLS_FileName = IO.Path.GetFileNameWithoutExtension(loadedcol.FilePath)
                '--
            Next
        Next
    End Sub
    ''' <summary>
    ''' Searches collections in list order and fills Info from the first instrument with the given
    ''' ID. On False, Info is left as it was.
    ''' </summary>
    Public Function GetInstrument_INFO(ByVal InstID As Integer, ByRef Info As InstrumentList_Struct) As Boolean
        For Each tmpcol As DLS_Collection_Class In DLSCol
            Dim tmpInst As DLS_Instrument = tmpcol.GetInstrument_byID(InstID)
            If tmpInst IsNot Nothing Then
                Info.ID = tmpInst.ID
                Info.IsDrums = tmpInst.isDrums
                Info.Name = tmpInst.Name
                Info.DLS_MidiInstrumentN = tmpInst.MidiInstrumentN
                Info.DLS_MidiBankN = tmpInst.MidiBank
                '-
                Dim loadedcol As DLS_Collection_Class = DLSCol(CStr(tmpInst.OwnerID))
                Info.DLS_FileName = IO.Path.GetFileNameWithoutExtension(loadedcol.FilePath)
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the ID of the first instrument matching bank, patch and drum flag. Collections are
    ''' searched in list order, optionally only those whose file name equals DLSName.
    ''' </summary>
    Public Function GetInstrument_ID_byPatchN(ByVal BankN As Integer, ByVal PatchN As Integer, ByVal isDrums As Boolean, Optional ByVal DLSName As String = "", Optional ByVal Return0onError As Boolean = False) As Integer
        Dim tmpInst As DLS_Instrument
        Dim tmpCol As DLS_Collection_Class
        '-
        For Each tmpCol In DLSCol
            ' An empty DLSName accepts every collection; otherwise the name is compared, ignoring
            ' case, with the file name stripped of folder and extension.
            If DLSName = "" OrElse StrComp(DLSName, IO.Path.GetFileNameWithoutExtension(tmpCol.FilePath), vbTextCompare) = 0 Then
                tmpInst = tmpCol.GetInstrument_byPatch(PatchN, BankN, isDrums)
                If tmpInst IsNot Nothing Then Return tmpInst.ID
            End If
        Next
        If Return0onError Then
            Return 0
        Else
            ' &H80000000 is Integer.MinValue in VB, which lets callers tell a miss from a real ID
            ' when Return0onError is False.
            Return &H80000000
        End If
    End Function
    ''' <summary>
    ''' Any exception, such as an index outside Channels, gives 0. Channels created without their
    ''' own stream also report 0.
    ''' </summary>
    Public Function GetChannel_StreamHandle(ByVal ChannelN As Integer) As Integer
        Dim errv As Integer
        Try
            errv = Channels(ChannelN).BassStreamHandle
        Catch ex As Exception
            errv = 0
        End Try
        Return errv
    End Function
    ''' <summary>
    ''' Throws when TotalChannels is below 1. Streams are created, and in the automatic modes the
    ''' update thread started, before New returns.
    ''' </summary>
    Public Sub New(ByVal TotalChannels As Integer, ByVal Mode As SynthMode_ENUM)
        SynthMode = Mode
        If TotalChannels < 1 Then Throw New Exception("Invalid channel number")
        '-
        Me.TotalChannels = TotalChannels - 1
        ReDim Channels(TotalChannels)
        Dim I As Integer
        Dim saMOD, sprMOD As Boolean
        Select Case Mode
            Case SynthMode_ENUM.AutoGlobalMix
                ' With the default 150 ms, 150 × 44.1 × 4 = 26460, so the shared array starts with
                ' 26461 shorts.
                ReDim GlobalBuffer(BufferSizeMS * 44.1 * 4)
            Case SynthMode_ENUM.AutoSeparateStreamPerChannel
                ' Sets the channel's OutputToBassStream: each channel gets its own BASS stream.
                saMOD = True
            Case SynthMode_ENUM.SeparateStreamPerChannelDECODE
                saMOD = True
                ' Sets RenderWriteMode as well. The channel then writes into the array handed to
                ' WriteToBuffer and creates a decode stream.
                sprMOD = True
            Case SynthMode_ENUM.RenderInt16Array
                ' Sets render writing without a stream, so channels only add into the caller's
                ' array.
                sprMOD = True
        End Select
        For I = 0 To TotalChannels
            ' Index 9 gets drum mode, the percussion channel of General MIDI counted from zero.
            ' The secondary buffer holds BufferSizeMS + 100 ms, 250 ms by default.
            Channels(I) = New ChannelClass(IIf(I = 9, True, False), saMOD, BufferSizeMS + 100, sprMOD)
            ' Assigning the array makes every channel write into the same GlobalBuffer object.
            If Mode = SynthMode_ENUM.AutoGlobalMix Then Channels(I).wBuffer = GlobalBuffer
        Next
        '-Create BASS stream
        If Mode <= SynthMode_ENUM.AutoSeparateStreamPerChannel Then
            wThread = New Thread(AddressOf UpdateThreadPROC)
            If Mode = SynthMode_ENUM.AutoSeparateStreamPerChannel Then
                '-Start bass channel
                For I = 0 To TotalChannels
                    ' Every channel's push stream is started here. The synth's handle is channel
                    ' 0's stream, the one UpdateThreadPROC polls for every channel.
                    BASS_ChannelPlay(Channels(I).BassStreamHandle, 0)
                Next
                BassStreamHandle = Channels(0).BassStreamHandle
            Else
                ' One push stream (proc -1) for the whole mix, started at once so data pushed
                ' later plays immediately.
                BassStreamHandle = BASS_StreamCreate(SynthFreq, 2, 0, -1, 0)
                BASS_ChannelPlay(BassStreamHandle, 0)
            End If
            ' The thread must keep the stream fed every few milliseconds, so it runs above normal
            ' priority.
            wThread.Priority = ThreadPriority.AboveNormal
            wThread.Start()
        ElseIf Mode = SynthMode_ENUM.SeparateStreamPerChannelDECODE Then
            ' A decode mixer stream combines the channels' decode streams. Its output is pulled by
            ' whoever reads the mixer handle, not played to a device.
            BassStreamHandle = BASS_Mixer_StreamCreate(SynthFreq, 2, BASS_STREAM_DECODE)
            For I = 0 To TotalChannels
                BASS_Mixer_StreamAddChannel(BassStreamHandle, Channels(I).BassStreamHandle, 0)
            Next
            '-
            BASS_ChannelPlay(BassStreamHandle, 0)
        End If
    End Sub
    ''' <summary>
    ''' Called only by UpdateThreadPROC. SamplesToWrite is in stereo frames. Holding the shared lock
    ''' keeps note messages out while a chunk renders.
    ''' </summary>
    Private Sub WriteToBufferTHREAD(ByVal SamplesToWrite As Integer, ByVal WriteMode As WriteMode_ENUM, ByVal UseMultipleThreads As Boolean)
        SyncLock threadLock
            Dim I As Integer
            ' A secondary write only renders elapsed time on every channel, so it skips the chunk
            ' logic.
            If WriteMode = WriteMode_ENUM.SecondaryBuffer Then GoTo writesecelement
            '-GlobalMix Mode
            Dim lWritten As Integer
            ' WrittenSamples is how many frames a channel already rendered through secondary
            ' writes since its last flush.
            For I = 0 To TotalChannels
                If Channels(I).WrittenSamples > lWritten Then lWritten = Channels(I).WrittenSamples
            Next
            ' The chunk never ends before the furthest pre-rendered point. If a channel already
            ' rendered 5000 frames and 4115 were asked for, all channels fill to 5000.
            If lWritten > SamplesToWrite Then SamplesToWrite = lWritten
            '-
            If SynthMode < 10 Then
                '-Automatic Modes
                Dim Buff() As Short
                If SynthMode = SynthMode_ENUM.AutoSeparateStreamPerChannel Then
                    ' In this mode each channel writes into its own SecBuffer and ignores the
                    ' array it receives; this scratch array only fills the argument.
                    ReDim Buff(SamplesToWrite * 2 + 100)
                Else
                    '--AutoGlobalMixMode
                    If GlobalBuffer.GetUpperBound(0) < SamplesToWrite * 2 + 10 Then ReDim Preserve GlobalBuffer(SamplesToWrite * 2 + 10)
                    ' Buff and GlobalBuffer name the same array, so the push and clear below act
                    ' on what the channels mixed.
                    Buff = GlobalBuffer
                End If
                '--
                For I = 0 To TotalChannels
                    ' Each channel adds only the frames it has not yet rendered in this chunk,
                    ' then flushes.
                    Channels(I).WriteToBuffer(Buff, SamplesToWrite, WriteMode_ENUM.PrimaryBuffer)
                Next
                If SynthMode = SynthMode_ENUM.AutoGlobalMix Then
                    ' The length is in bytes: two channels of 2-byte samples, so 4 per frame.
                    BASS_StreamPutData(BassStreamHandle, Buff, SamplesToWrite * 4)
                    ' Players add onto existing values, so the array must be zero before the next
                    ' chunk.
                    Array.Clear(GlobalBuffer, 0, GlobalBuffer.GetLength(0))
                    Exit Sub
                End If
            End If
            ' SeparateStreamPerChannelDECODE has a value below 10 but reaches this exit after the
            ' maximum scan, with no rendering.
            Exit Sub
writesecelement:
            ' Every channel renders the time since its own last write, keeping all channels in
            ' step before a flush.
            For I = 0 To TotalChannels
                With Channels(I)
                    .WriteToBuffer(Nothing, 0, WriteMode_ENUM.SecondaryBuffer)
                End With
            Next
        End SyncLock
    End Sub
    ''' <summary>
    ''' Acts only in RenderInt16Array and SeparateStreamPerChannelDECODE; other modes return without
    ''' writing. Buffer must hold two shorts per frame. In RenderInt16Array the channels add into
    ''' Buffer without clearing it, so output mixes onto its contents. In decode mode each channel
    ''' clears Buffer, renders into it and pushes it to its own stream, leaving the last channel's
    ''' audio in Buffer.
    ''' </summary>
    Public Sub WriteToBuffer(ByRef Buffer() As Short, ByVal SamplesToWrite As Integer)
        SyncLock threadLock
            If SynthMode = SynthMode_ENUM.RenderInt16Array OrElse SynthMode = SynthMode_ENUM.SeparateStreamPerChannelDECODE Then
                For I As Integer = 0 To TotalChannels
                    Channels(I).WriteToBuffer(Buffer, SamplesToWrite, WriteMode_ENUM.PrimaryBuffer)
                Next
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Polls the stream every 2 ms and, when the buffered data falls below half the target, renders
    ''' enough frames to refill it to the target.
    ''' </summary>
    Private Sub UpdateThreadPROC()
        Dim SBufferMSsize As Integer = BufferSizeMS
        ' Target fill in bytes: CInt(150 × 44.1) = 6615 frames, times 4 bytes, gives 26460.
        Dim DefeatPoint As Integer = CInt(SBufferMSsize * 44.1) * 4
        ' Half the target, 13230 bytes, is the refill threshold.
        Dim CriticPoint As Integer = DefeatPoint / 2
        Dim WrittenChunk As Integer
        While Not Thread_EndFlag
            ' The channel is locked while its buffered byte count is read.
            BASS_ChannelLock(BassStreamHandle, 1)
            Dim length As Integer = BASS_ChannelGetData(BassStreamHandle, 0, BASS_DATA_AVAILABLE) 'Bytes available on buffer
            ' A negative count from the query is treated as an empty buffer, which triggers a full
            ' refill.
            If length < 0 Then length = 0
            '-
            BASS_ChannelLock(BassStreamHandle, 0)
            '-Check length
            If length < CriticPoint Then
                '--
                WrittenChunk = (DefeatPoint - length) / 4
                ' Bytes missing from the target become frames. With 10000 bytes buffered, (26460 −
                ' 10000) / 4 gives 4115 frames.
                WriteToBufferTHREAD(WrittenChunk, WriteMode_ENUM.PrimaryBuffer, True)
            End If
            '-
            Thread.Sleep(2)
        End While
    End Sub
    ''' <summary>
    ''' NoSound returns at once. In the other modes every channel's active notes stop.
    ''' </summary>
    Public Sub StopSynth()
        If SynthMode = SynthMode_ENUM.NoSound Then Exit Sub
        Dim I As Integer
        '--Stop all notes
        For I = 0 To TotalChannels
            Channels(I).StopAllNotes()
        Next
        '--
        If wThread Is Nothing Then Exit Sub
        Thread_EndFlag = True
        ' Waits at most one second for the polling loop to see the flag.
        wThread.Join(1000)
    End Sub
    '------------------Message Synth methods--------------------------
    Public Sub msgNoteOn(ByVal ChannelN As Integer, ByVal noteN As Integer, ByVal Velocity As Integer)
        ' Out-of-range channel numbers are ignored rather than raising an error.
        If ChannelN < 0 Or ChannelN > TotalChannels Then Exit Sub
        '--
        SyncLock threadLock
            ' A start offset of 0 means the note begins at the current write point with no
            ' pre-rendering.
            Channels(ChannelN).NoteOn(noteN, Velocity, 0)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Starts a note as if it had begun BufferTimeMS milliseconds ago: NoteOn plays the player
    ''' forward by that much and discards the output.
    ''' </summary>
    Public Sub msgPrevNoteOn(ByVal ChannelN As Integer, ByVal noteN As Integer, ByVal Velocity As Integer, ByVal BufferTimeMS As Integer)
        If ChannelN < 0 Or ChannelN > TotalChannels Then Exit Sub
        '--
        SyncLock threadLock
            Channels(ChannelN).NoteOn(noteN, Velocity, BufferTimeMS)
        End SyncLock
    End Sub
    Public Sub msgNoteOff(ByVal ChannelN As Integer, ByVal noteN As Integer)
        If ChannelN < 0 Or ChannelN > TotalChannels Then Exit Sub
        '--
        SyncLock threadLock
            ' Only releases a note that is active; otherwise nothing happens.
            Channels(ChannelN).NoteOff(noteN)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Unlike the note methods there is no range check, so a bad ChannelN throws.
    ''' </summary>
    Public Sub msgChannelAllNotesOff(ByVal ChannelN As Integer)
        SyncLock threadLock
            Channels(ChannelN).StopAllNotes()
        End SyncLock
    End Sub
    ''' <summary>
    ''' Takes the first collection in list order that knows the ID. An unknown ID leaves the
    ''' channel's instrument unchanged. Notes already sounding keep their players.
    ''' </summary>
    Public Sub msgSetInstrument(ByVal ChannelN As Integer, ByVal InstrumentID As Integer)
        For Each tmpcol As DLS_Collection_Class In DLSCol
            Dim tmpInst As DLS_Instrument = tmpcol.GetInstrument_byID(InstrumentID)
            If tmpInst IsNot Nothing Then
                Channels(ChannelN).InstrumentOBJ = tmpInst
                Exit For
            End If
        Next
    End Sub
    Public Sub msgSetChannelVolume(ByVal ChannelN As Integer, ByVal Volume As Integer)
        ' The channel clamps the value to 0..127 and applies it to its active players.
        Channels(ChannelN).Volume = Volume
    End Sub
    Public Sub msgSetChannelPan(ByVal ChannelN As Integer, ByVal Pan As Integer)
        ' The channel clamps to 0..127 and updates active players; 64 is centre.
        Channels(ChannelN).Pan = Pan
    End Sub
    '-----------------------------------------------------
    Private Class ChannelClass
        ''' <summary>
        ''' One slot per note number. KeyGroup is only set on the drum path.
        ''' </summary>
        Private Structure ActiveNote_Struct
            Dim Active As Boolean
            Dim SamplePlayer As SamplePlayer_Class
            Dim KeyGroup As Integer
        End Structure
        ''' <summary>
        ''' Indexed directly by note number. Slot 0 is never used, since NoteOn and NoteOff reject
        ''' note 0.
        ''' </summary>
        Private ActiveNotes(127) As ActiveNote_Struct 'ActiveNotes a midi nota number
        ''' <summary>
        ''' Players that were stopped but still render a release or fade. Each write removes those
        ''' whose Finished is True.
        ''' </summary>
        Private EndingNotesCOL As New Collection
        '-Channel params
        Private pVolume As Integer = 100
        ''' <summary>
        ''' Pan starts at 64, the centre of the 0..127 range.
        ''' </summary>
        Private pPan As Integer = 64
        Private pBassStreamHandle As Integer
        Private pIsDrums As Boolean
        Private pOutputToBassStream As Boolean
        Private pRenderWriteMode As Boolean
        '-
        Public wBuffer() As Short
        ''' <summary>
        ''' Shared mix target handed over by DLS_Synth in AutoGlobalMix; WriteToBuffer uses it as
        ''' SecBuffer when the channel has no stream.
        ''' </summary>
        Private pSecondaryBufferSizeMS As Integer
        ''' <summary>
        ''' Interleaved stereo: two shorts per frame, left first.
        ''' </summary>
        Private SecBuffer() As Short
        ''' <summary>
        ''' Counts shorts, not frames, in the automatic modes. In render mode it holds the frame
        ''' count of the last flush.
        ''' </summary>
        Private SecBufferWriteIndex As Integer 'For samples
        ''' <summary>
        ''' TickCount of the last automatic write. Secondary writes render the milliseconds elapsed
        ''' since then.
        ''' </summary>
        Private SecBufferPrevTimeMS As Integer 'Time in ms
        Public InstrumentOBJ As DLS_Instrument
        Public FX_DoStereoImager As Boolean = False
        Public Const FX_StereoImager_DelayRightSamples As Integer = 1024
        ''' <summary>
        ''' Used as a ring of 1024 entries, since indices are masked to 0..1023. The last element is
        ''' never reached.
        ''' </summary>
        Private DelayBuffer(1024) As Short
        Private DelayBuffer_WriteIndex As Integer = 0
        '---
        Private Shared threadLock As New Object
        '---
        Public ReadOnly Property WrittenSamples() As Integer
            Get
                ' Two shorts per frame, so integer division gives frames.
                Return SecBufferWriteIndex \ 2
            End Get
        End Property
        ''' <summary>
        ''' Returns the size given to New.
        ''' </summary>
        Public Property SecondaryBufferSizeMS() As Integer
            Set(ByVal Value As Integer)
            End Set
            Get
                Return pSecondaryBufferSizeMS
            End Get
        End Property
        Public ReadOnly Property IsDrums() As Boolean
            Get
                Return pIsDrums
            End Get
        End Property
        Public Property Volume() As Integer
            Set(ByVal value As Integer)
                ' The lock is shared by every channel, so a change here cannot interleave with any
                ' channel's rendering.
                SyncLock threadLock
                    '-Fix bounds
                    pVolume = FixBounds(value, 0, 127)
                    '-Audio param
                    For I As Integer = 0 To 127
                        ' Existing players take the new value; new players receive it through
                        ' their constructor.
                        If ActiveNotes(I).Active Then ActiveNotes(I).SamplePlayer.ChannelVolume = pVolume
                    Next
                End SyncLock
            End Set
            Get
                Return pVolume
            End Get
        End Property
        Public Property Pan() As Integer
            Set(ByVal value As Integer)
                SyncLock threadLock
                    '-Fix bounds
                    pPan = FixBounds(value, 0, 127)
                    '-Audio param
                    For I As Integer = 0 To 127
                        If ActiveNotes(I).Active Then ActiveNotes(I).SamplePlayer.ChannelPan = pPan
                    Next
                End SyncLock
            End Set
            Get
                Return pPan
            End Get
        End Property
        '---
        Public ReadOnly Property BassStreamHandle() As Integer
            Get
                Return pBassStreamHandle
            End Get
        End Property
        '---
        Private Function FixBounds(ByVal Value As Integer, ByVal MinValue As Integer, ByVal MaxValue As Integer) As Integer
            ' Clamps into MinValue..MaxValue, for example 200 becomes 127 and −5 becomes 0.
            If Value < MinValue Then Return MinValue
            If Value > MaxValue Then Return MaxValue
            Return Value
        End Function
        ''' <summary>
        ''' Renders the elapsed time first, so sound up to this moment is kept, then drops every
        ''' active player without release. Players already in EndingNotesCOL are left alone.
        ''' </summary>
        Public Sub StopAllNotes()
            SyncLock threadLock
                ' The Integer is tested as a Boolean: any non-zero tick count renders. Render-mode
                ' channels keep 0 and skip the catch-up.
                If SecBufferPrevTimeMS Then WriteToBuffer(Nothing, 0, WriteMode_ENUM.SecondaryBuffer)
                '-
                For I As Integer = 0 To 127
                    ActiveNotes(I).SamplePlayer = Nothing
                    ActiveNotes(I).Active = False
                Next
            End SyncLock
        End Sub
        ''' <summary>
        ''' Stops whatever already sounds on the note, then starts one player. Melodic channels
        ''' choose by key range; drum channels also cut notes in the same key group.
        ''' </summary>
        Public Sub NoteOn(ByVal NoteN As Integer, ByVal Velocity As Integer, ByVal BufferTimeMS As Integer)
            'Velocity 1..127
            If NoteN < 1 Or NoteN > 127 Then Exit Sub
            '---
            SyncLock threadLock
                ' With no instrument the channel is silent and note-ons are dropped.
                If InstrumentOBJ Is Nothing Then Exit Sub 'Audio output disabled
                ' Automatic modes catch up to now first, so the new note's samples begin after
                ' what was already due.
                If pRenderWriteMode = False Then WriteToBuffer(Nothing, 0, WriteMode_ENUM.SecondaryBuffer)
                ' A retriggered note fades out over the player's short linear fade instead of
                ' being cut, and keeps rendering from the ending list.
                If ActiveNotes(NoteN).Active Then
                    ActiveNotes(NoteN).SamplePlayer.Stop(True)
                    EndingNotesCOL.Add(ActiveNotes(NoteN).SamplePlayer)
                    ActiveNotes(NoteN).SamplePlayer = Nothing
                    ActiveNotes(NoteN).Active = False
                End If
                '-
                If pIsDrums = False Then
                    '-Normal-Mode
                    For Each tmp As DLS_Instrument_REGION In InstrumentOBJ.Regions
                        ' Every region whose key range holds the note creates a player in the same
                        ' slot, so the last matching region in the list is the one kept.
                        If NoteN >= tmp.RangeKey.Low And NoteN <= tmp.RangeKey.High Then
                            '--Playback sample (Normal Mode)
                            ActiveNotes(NoteN).SamplePlayer = New SamplePlayer_Class(tmp.SampleOBJ, tmp.SampleUsageInfo, InstrumentOBJ.art1, NoteN, Velocity, pPan, pVolume)
                            '-Buffer init
                            If BufferTimeMS > 0 Then
                                ' Frames to skip: 44.1 per millisecond. 1000 ms gives 44100
                                ' frames, pushed as two blocks of 20000 and a remainder of 4100.
                                Dim tmpSamplesToWrite As Integer = 44.1 * BufferTimeMS
                                ' 41001 shorts hold one 20000-frame stereo block. The rendered
                                ' data is discarded; only the player's position and envelope
                                ' advance.
                                Dim bufferSamples(41000) As Short
                                For I As Integer = 1 To tmpSamplesToWrite \ 20000
                                    ActiveNotes(NoteN).SamplePlayer.PushData(bufferSamples, 20000, 0, False)
                                Next
                                ActiveNotes(NoteN).SamplePlayer.PushData(bufferSamples, tmpSamplesToWrite Mod 20000, 0, False)
                            End If
                            '--
                            ActiveNotes(NoteN).Active = True
                        End If
                    Next
                    ' Melodic channels end here. The code below handles drum channels and throws
                    ' if their instrument is not flagged as drums.
                    Exit Sub
                End If
                '-
                If InstrumentOBJ.isDrums = False Then Throw New Exception("Instrument is not a percussion type")
                '-
                For Each tmp As DLS_Instrument_REGION In InstrumentOBJ.Regions
                    ' On a drum channel only the first matching region plays.
                    If NoteN >= tmp.RangeKey.Low And NoteN <= tmp.RangeKey.High Then
                        '--Percussion check KEYGROUPS--
                        If tmp.KeyGroup > 0 Then
                            ' Any active note with the same non-zero key group is faded out and
                            ' moved to the ending list, so only one member of a group sounds at a
                            ' time.
                            For I As Integer = 0 To 127
                                If ActiveNotes(I).Active And ActiveNotes(I).KeyGroup = tmp.KeyGroup Then
                                    '--Found, stop and add to ending
                                    ActiveNotes(I).SamplePlayer.Stop(True)
                                    EndingNotesCOL.Add(ActiveNotes(I).SamplePlayer)
                                    ActiveNotes(I).SamplePlayer = Nothing
                                    ActiveNotes(I).Active = False
                                End If
                            Next
                        End If
                        '--Playback sample
                        Dim tmpArt1 As Art1_Class = tmp.art1
                        ' Drum regions may carry their own articulation; without one the
                        ' instrument's articulation applies.
                        If tmpArt1 Is Nothing Then tmpArt1 = InstrumentOBJ.art1
                        ActiveNotes(NoteN).SamplePlayer = New SamplePlayer_Class(tmp.SampleOBJ, tmp.SampleUsageInfo, tmpArt1, NoteN, Velocity, pPan, pVolume)
                        ActiveNotes(NoteN).Active = True
                        ' Remembered so a later note in the same group can find and cut this one.
                        ActiveNotes(NoteN).KeyGroup = tmp.KeyGroup
                        Exit Sub
                    End If
                Next
            End SyncLock
        End Sub
        ''' <summary>
        ''' Moves the player to the ending list so its release keeps sounding until the envelope
        ''' finishes.
        ''' </summary>
        Public Sub NoteOff(ByVal NoteN As Integer)
            If NoteN < 1 Or NoteN > 127 Then Exit Sub
            '---
            SyncLock threadLock
                If ActiveNotes(NoteN).Active Then
                    ' In the automatic modes the elapsed time is rendered before the release
                    ' starts, so the release begins at the right offset.
                    If pRenderWriteMode = False Then WriteToBuffer(Nothing, 0, WriteMode_ENUM.SecondaryBuffer)
                    ' False asks for the envelope release rather than the short linear fade.
                    ActiveNotes(NoteN).SamplePlayer.Stop(False)
                    EndingNotesCOL.Add(ActiveNotes(NoteN).SamplePlayer)
                    ActiveNotes(NoteN).SamplePlayer = Nothing
                    ActiveNotes(NoteN).Active = False
                End If
            End SyncLock
        End Sub
        ''' <summary>
        ''' Automatic channels allocate a secondary buffer and start the elapsed-time clock. Render
        ''' channels write into the caller's array instead.
        ''' </summary>
        Public Sub New(ByVal IsDrums As Boolean, ByVal OutputToBassStream As Boolean, ByVal SecondaryBufferSizeMS As Integer, ByVal RenderWriteMode As Boolean)
            If RenderWriteMode = False Then
                SecBufferPrevTimeMS = Environment.TickCount
                pSecondaryBufferSizeMS = SecondaryBufferSizeMS
                ' With 250 ms: 250 × 44100 / 1000 × 2 = 22050, an array of 22051 shorts.
                ReDim SecBuffer(SecondaryBufferSizeMS * SynthFreq / 1000 * 2)
            Else
                ' Render mode keeps no clock; StopAllNotes skips its catch-up because
                ' SecBufferPrevTimeMS stays 0.
                SecBufferWriteIndex = 0
            End If
            '--
            pRenderWriteMode = RenderWriteMode
            pOutputToBassStream = OutputToBassStream
            pIsDrums = IsDrums
            '-Create HSTREAM
            If OutputToBassStream Then
                If RenderWriteMode Then
                    ' A decode stream is read by the mixer and not sent to the device. A proc of -1
                    ' makes it a push stream.
                    pBassStreamHandle = BASS_StreamCreate(SynthFreq, 2, BASS_STREAM_DECODE, -1, 0)
                Else
                    ' A playing push stream: data given to BASS_StreamPutData is sent to the
                    ' device.
                    pBassStreamHandle = BASS_StreamCreate(SynthFreq, 2, 0, -1, 0)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Renders either the time elapsed since the last write (secondary) or the rest of a chunk
        ''' (primary), adding every player's output into the target. A primary write then pushes the
        ''' result to the channel's stream if it has one and resets the index.
        ''' </summary>
        Public Sub WriteToBuffer(ByRef Buffer() As Short, ByVal SamplesToWrite As Integer, ByVal WriteMode As WriteMode_ENUM)
            SyncLock threadLock
                Dim pBufferStart As Integer
                Dim tmpTICK As Integer = Environment.TickCount
                ' Without an own stream the channel always writes into the shared array, which may
                ' be Nothing in NoSound mode.
                If pOutputToBassStream = False Then SecBuffer = wBuffer
                ' No shared array and no caller buffer (NoSound mode): there is nothing to write to.
                If SecBuffer Is Nothing And pRenderWriteMode = False Then Exit Sub
                '-
                If WriteMode = WriteMode_ENUM.PrimaryBuffer Then
                    ' Frames already rendered by secondary writes count toward the chunk. For 4115
                    ' requested with 882 rendered, 3233 remain.
                    If SamplesToWrite > SecBufferWriteIndex / 2 Then
                        SamplesToWrite -= SecBufferWriteIndex / 2
                    Else
                        SamplesToWrite = 0
                    End If
                Else
                    'SecondaryBuffer Mode
                    SamplesToWrite = (tmpTICK - SecBufferPrevTimeMS) * SynthFreq / 1000
                End If
                '-Check bounds for automatic buffers
                If pRenderWriteMode = False Then
                    ' Writes are cut to what fits. With an upper bound of 22050, index 20000 and
                    ' 2000 frames asked, 23999 exceeds it, so (22050 − 20000) \ 2 = 1025 frames
                    ' are written.
                    If SecBufferWriteIndex + SamplesToWrite * 2 - 1 > SecBuffer.GetUpperBound(0) Then SamplesToWrite = (SecBuffer.GetUpperBound(0) - SecBufferWriteIndex) \ 2
                    '-Clear Buffer
                    Dim TotalClearSamples As Integer = SecBufferWriteIndex + SamplesToWrite * 2 - 1
                    ' Only a channel with its own stream clears its region; the shared global
                    ' array holds other channels' mix and is cleared by DLS_Synth.
                    If pOutputToBassStream Then
                        For I As Integer = SecBufferWriteIndex To TotalClearSamples
                            SecBuffer(I) = 0
                        Next
                    End If
                    '-
                    pBufferStart = SecBufferWriteIndex
                    ' The index advances two shorts per frame, so the next write continues right
                    ' after this one.
                    SecBufferWriteIndex += SamplesToWrite * 2
                    SecBufferPrevTimeMS = tmpTICK
                Else
                    '-Render mode
                    SecBuffer = Buffer
                    pBufferStart = 0
                    If pOutputToBassStream Then
                        ' A decode channel clears the whole caller array before mixing its own
                        ' notes into it.
                        Array.Clear(SecBuffer, 0, Buffer.Length)
                    End If
                End If
                ' Every frame the index or the block has advanced over is rendered, however few.
                If SamplesToWrite > 0 Then
                    'GAME-OVER CPU Control...
                    For I As Integer = 0 To 127
                        If ActiveNotes(I).Active Then
                            ' Every active player adds its frames starting at pBufferStart, the
                            ' point this write began.
                            ActiveNotes(I).SamplePlayer.PushData(SecBuffer, SamplesToWrite, pBufferStart, False)
                        End If
                    Next
                    Dim EndFound As Boolean
                    ' Remove shifts the 1-based Collection indices, so the For loop is left and
                    ' the scan starts again from 1 until a pass removes nothing.
                    Do
                        EndFound = False
                        For I As Integer = 1 To EndingNotesCOL.Count
                            With DirectCast(EndingNotesCOL.Item(I), SamplePlayer_Class)
                                .PushData(SecBuffer, SamplesToWrite, pBufferStart, False)
                                If .Finished Then
                                    EndingNotesCOL.Remove(I)
                                    EndFound = True
                                    Exit For
                                End If
                            End With
                        Next
                    Loop Until EndFound = False
                End If
                If WriteMode = WriteMode_ENUM.PrimaryBuffer Then
                    If pOutputToBassStream Then
                        If pRenderWriteMode Then
                            ' In render mode the index holds the frame count, so the delay gets
                            ' frames × 2 shorts and the push frames × 4 bytes.
                            SecBufferWriteIndex = SamplesToWrite
                            If FX_DoStereoImager Then Buffer_AddRightDelay(SecBuffer, SecBufferWriteIndex * 2, FX_StereoImager_DelayRightSamples)
                            BASS_StreamPutData(pBassStreamHandle, SecBuffer, SecBufferWriteIndex * 4)
                        Else
                            ' In the automatic modes the index already counts shorts, so the push
                            ' length is shorts × 2 bytes.
                            If FX_DoStereoImager Then Buffer_AddRightDelay(SecBuffer, SecBufferWriteIndex, FX_StereoImager_DelayRightSamples)
                            BASS_StreamPutData(pBassStreamHandle, SecBuffer, SecBufferWriteIndex * 2)
                        End If
                    End If
                    ' A primary write always starts the next chunk at the beginning of the buffer.
                    SecBufferWriteIndex = 0
                End If
            End SyncLock
        End Sub
        '----
        Private Sub Buffer_AddRightDelay(ByRef Buffer() As Short, ByVal TotalSamples As Integer, ByVal DelayMS As Integer)
            ' Runs over even indices only, the left sample of each frame, and replaces it with the
            ' value stored 1023 frames earlier. The delay length comes from the 1024-entry mask,
            ' not from DelayMS. Ring state persists between calls, so the delay is continuous
            ' across chunks.
            TotalSamples -= 1
            ' &H3FF masks indices into 0..1023.
            Const FilterNdx As Integer = &H3FF
            For I As Integer = 0 To TotalSamples Step 2
                ' The current left value is stored before reading, and the read slot is one ahead
                ' of the write slot, the oldest entry in the ring.
                DelayBuffer(DelayBuffer_WriteIndex) = Buffer(I)
                '-
                Buffer(I) = DelayBuffer((DelayBuffer_WriteIndex + 1) And FilterNdx)
                DelayBuffer_WriteIndex = (DelayBuffer_WriteIndex + 1) And (FilterNdx)
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Renders one note from one DLS sample. It keeps a fractional read position, an
    ''' attack-decay-sustain-release volume envelope in dB, an optional LFO on volume and pitch, and
    ''' a linear fade for cut notes. PushData adds the result into an interleaved stereo buffer.
    ''' </summary>
    Private Class SamplePlayer_Class
        ''' <summary>
        ''' Must match DLS_Synth.SynthFreq; all sample and second conversions here use it.
        ''' </summary>
        Private Const SynthFreq As Integer = 44100
        Private Enum InterpolationType
            None
            Linear
            Hermite
        End Enum
        '-
        Private wInterpolationType As InterpolationType = InterpolationType.None
        ''' <summary>
        ''' Fractional read position in source sample frames. It advances by FreqRelation × playback
        ''' ratio per output frame.
        ''' </summary>
        Private CurSampleN As Double = 0
        ''' <summary>
        ''' Linear gain for the fade-out, 1 until Stop(True) starts a fade.
        ''' </summary>
        Private CurAttenuationFactor As Double = 1
        '-
        Private WrittenSamplesN As Integer = 0
        '----------
        Private wSampleOBJ As WaveSampleInfo_Class
        Private wSampleUsageOBJ As SampleUsageInfo_Class
        Private wNoteN As Integer
        Private wVelocity As Integer
        '---Attenuation
        Private AttenuationL_dB As Double
        Private AttenuationR_dB As Double
        ''''''---------//////////////---------
        Public ChannelPan As Integer
        Public ChannelVolume As Integer
        ''' <summary>
        ''' Also the control-rate interval: envelope, LFO and gains are recomputed every 44 output
        ''' frames, about 1 ms.
        ''' </summary>
        Private Const FadeInTotalSamples As Integer = 44
        Public DoFadeIn As Boolean = False
        ''' <summary>
        ''' Steps of the fade-in, which adds 70 dB at step 0 and none after 44 steps.
        ''' </summary>
        Public FadeInSampleCounter As Integer
        '--Sample playback
        Private EG1ContinuousAttack As Boolean = False
        ''' <summary>
        ''' Starts at 2^32 and is replaced in New by the loop end or the sample's end.
        ''' </summary>
        Private LoopEndSample As Double = 2 ^ 32
        Private LoopStartSample As Double
        Private TotalSamples As Double
        '--Info
        Private LoopedSample, MonoSample As Boolean
        '--Pitch
        Private PitchModulation_AddValue_PCENTS As Double
        ''' <summary>
        ''' Source rate over output rate. A 22050 Hz sample gives 0.5.
        ''' </summary>
        Private FreqRelation As Double
        '--------LFO
        Private Structure LFO_Struct
            Dim Freq As Double
            Dim StartDelayMS As Long
            ''' <summary>
            ''' Delay in output frames, StartDelayMS × 44.1.
            ''' </summary>
            Dim StartDelaySAMPLES As Double
            Dim AttenuationDB As Double
            Dim PitchScaleCENTS As Double 'Cents
            '--
            Dim SampleNDivValue As Double
            '-
            Sub InitDefaultValues()
                ' Used when the articulation has no matching connection; SampleNDivValue stays 0,
                ' so the LFO value is then always 0.
                Freq = 5
                StartDelayMS = 100
            End Sub
        End Structure
        Private LFO As LFO_Struct
        '---------EG1 / EG2
        Private Structure EG1_Struct
            '--Cache vals
            Dim Cache As EG1_Cache_Struct
            ''' <summary>
            ''' Tracks the envelope state as PushData updates it.
            ''' </summary>
            Dim StateINFO As EG1_StateINFO_Struct
            '-
            Dim AttackTime_TCENTS As Double
            Dim DecayTime_TCENTS As Double
            Dim SustainLevel_PERCENTAGE As Double
            ''' <summary>
            ''' Read only by Stop when the release starts.
            ''' </summary>
            Dim ReleaseTime_TCENTS As Integer
            '-Modulators
            Dim Velocity_toAttack_TCENTS As Double
            Dim KeyToDecay_TCENTS As Double
            Dim toAttenuation_dB As Double
            Dim toPitch_CENTS As Long
            '--Results
            Public ReadOnly Property result_AttackTime_SECS(ByVal NoteOnVelocity As Integer) As Double
                Get
                    If AttackTime_TCENTS = 0 And Velocity_toAttack_TCENTS = 0 Then Return 0
                    ' Time cents to seconds: 2^(value / 78643200), which is 65536 × 1200. 0 gives
                    ' 1 s and 78643200 gives 2 s. Velocity shifts the value in proportion to
                    ' velocity / 128.
                    Return 2 ^ ((AttackTime_TCENTS + (Velocity_toAttack_TCENTS * (NoteOnVelocity / 128))) / 78643200)
                End Get
            End Property
            Public ReadOnly Property result_DecayTime_SECS(ByVal KeyNumber As Integer) As Double
                Get
                    ' The same conversion, with the key number scaling the decay modulation.
                    If DecayTime_TCENTS = 0 And KeyToDecay_TCENTS = 0 Then Return 0
                    Return 2 ^ ((DecayTime_TCENTS + (KeyToDecay_TCENTS * (KeyNumber / 128))) / 78643200)
                End Get
            End Property
            '-
            Sub InitDefaultValues()
                ' Sustain at 100 % means the decay phase ends as soon as it starts.
                SustainLevel_PERCENTAGE = 100
                StateINFO.CurrentState = EG_State_Enum.Attack
            End Sub
        End Structure
        Private Structure EG1_Cache_Struct
            ''' <summary>
            ''' Set only by Stop, from ReleaseTime_TCENTS.
            ''' </summary>
            Dim Release_time_SAMPLES As Integer
            Dim Attack_time_SECS As Double
            Dim Decay_time_SECS As Double
        End Structure
        Private Enum EG_State_Enum
            Attack
            Decay
            Sustain
            Release
        End Enum
        Private Structure EG1_StateINFO_Struct
            Dim CurrentState As EG_State_Enum
            Dim State_StartSample As Integer
            ''' <summary>
            ''' Fraction of the 80 dB envelope range currently applied. 0 is full level and 1 is 80
            ''' dB down. Stop starts the release from this value.
            ''' </summary>
            Dim Last_VolumePercentage As Double
        End Structure
        '-------EG1
        Private EG1 As EG1_Struct
        Private EG2 As EG1_Struct
        '----
        Private pFinished As Boolean
        Public ReadOnly Property Finished() As Boolean
            Get
                Return pFinished
            End Get
        End Property
        '---Mode
        Private Enum PlaybackMode_ENUM
            Normal
            FadingOut
            NormalEnd
        End Enum
        ''' <summary>
        ''' FadingOut is set by Stop(True); PushData then applies the linear fade until the gain
        ''' reaches 0.
        ''' </summary>
        Private CurMode As PlaybackMode_ENUM = PlaybackMode_ENUM.Normal
        ''' <summary>
        ''' Value of WrittenSamplesN when the fade began.
        ''' </summary>
        Private Custom_FadeOut_StartSample As Integer 'Linear
        '----
        Public Sub New(ByVal SampleOBJ As WaveSampleInfo_Class, ByVal SampleUsageOBJ As SampleUsageInfo_Class, ByVal art1 As Art1_Class, ByVal NoteN As Integer, ByVal Velocity As Integer, Optional ByVal ChannelPan As Integer = 64, Optional ByVal ChannelVolume As Integer = 127)
            ' Stored before any early exit so the channel can update them while the note plays.
            Me.ChannelPan = ChannelPan
            Me.ChannelVolume = ChannelVolume
            LFO.InitDefaultValues()
            EG1.InitDefaultValues()
            EG2.InitDefaultValues()
            '-
            wSampleUsageOBJ = SampleUsageOBJ
            wSampleOBJ = SampleOBJ
            wNoteN = NoteN
            wVelocity = Velocity
            '---
            ' A sample loaded without its data (NoSound mode) has nothing to play either.
            If wSampleOBJ Is Nothing OrElse wSampleOBJ.Data Is Nothing Then
                ' With no sample or no data the player is finished at once and PushData writes
                ' nothing.
                pFinished = True
                Exit Sub
            End If
            ' MonoSample only changes the end position; every player writes the same value to both
            ' sides.
            MonoSample = (wSampleOBJ.WaveFormat.wChannels = 1)
            ' Exactly one loop record means the sample loops; otherwise it plays once to its end.
            LoopedSample = (wSampleUsageOBJ.cSampleLoops = 1)
            If MonoSample Then
                ' For mono data the end stops two short of the last index, so the J + 1 read stays
                ' inside the array.
                TotalSamples = wSampleOBJ.Data.GetUpperBound(0) - 2
            Else
                TotalSamples = wSampleOBJ.Data.GetUpperBound(0) \ 2
            End If
            If LoopedSample Then
                LoopStartSample = SampleOBJ.SampleUsageInfo.ulLoopStart
                LoopEndSample = LoopStartSample + SampleOBJ.SampleUsageInfo.ulLoopLength
                ' A loop running past the data is cut at the last usable position.
                If LoopEndSample > TotalSamples Then LoopEndSample = TotalSamples
            Else
                ' One-shot samples end when the position passes the last usable position.
                LoopEndSample = TotalSamples
            End If
            '-----Init ART1--------
            '-Samples and one vol and pan
            '--Base-Init
            CurSampleN = 3
            '-Volume
            AttenuationL_dB = Math.Abs(20 * Math.Log10((127 ^ 2) / (Velocity ^ 2)) + (wSampleUsageOBJ.lAttenuation / 655360))
            ' Both sides start from the velocity attenuation 40·log10(127 / velocity) plus the
            ' sample's attenuation. Velocity 64 gives about 11.9 dB; 127 gives 0.
            AttenuationR_dB = AttenuationL_dB
            '-Vel?
            For I As Integer = 1 To art1.cConnectionBlocks
                ' Only connections with a known source, control and destination combination are
                ' used; others are ignored, and a later duplicate overrides an earlier one.
                With art1.Connections(I)
                    'DestinationINFO--
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_LFO_FREQUENCY Then
                        ' Absolute pitch cents to hertz, with 6900 cents at 440 Hz. A scale of
                        ' about −851 cents gives about 5 Hz.
                        LFO.Freq = (2 ^ (((.lScale / 65536) - 6900) / 1200)) * 440
                        ' 2π × frequency / 44100. At 5 Hz about 0.000712 radians per output frame.
                        LFO.SampleNDivValue = LFO.Freq * 360 / SynthFreq * (Math.PI / 180)
                    End If
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_LFO_STARTDELAY Then
                        ' Time cents to milliseconds, with Integer.MinValue meaning no delay. 0
                        ' gives 1000 ms.
                        LFO.StartDelayMS = util_convert_TimeCents_to_MS(.lScale)
                        LFO.StartDelaySAMPLES = LFO.StartDelayMS * 44.1
                    End If
                    If .usSource = art1_Sources.CONN_SRC_LFO And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_ATTENUATION Then
                        ' Depth of the LFO's volume swing in dB. PushData uses the absolute value,
                        ' so it only ever lowers the level.
                        LFO.AttenuationDB = .lScale / 655360
                    End If
                    ' Vibrato depth in cents, scaled by the LFO's sine.
                    If .usSource = art1_Sources.CONN_SRC_LFO And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_PITCH Then LFO.PitchScaleCENTS = .lScale / 65536
                    '-PAN GLOBAL
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_PAN Then
                        Dim PanVal As Double = .lScale / 655360
                        ' A pan to the right lowers the left side, and a pan to the left the right side.
                        If PanVal > 0 Then
                            ' A pan value of 50 adds 6 dB to the left side.
                            AttenuationL_dB += (PanVal / 100 * 12)
                        ElseIf PanVal < 0 Then
                            AttenuationR_dB -= (PanVal / 100 * 12)
                        End If
                    End If
                    'EG1 GLOBAL
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG1_ATTACKTIME Then
                        ' Kept in raw time cents; InitEG_CacheData converts it to seconds.
                        EG1.AttackTime_TCENTS = .lScale
                    End If
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG1_DECAYTIME Then
                        EG1.DecayTime_TCENTS = .lScale
                    End If
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG1_SUSTAINLEVEL Then
                        ' Sustain as a percentage of full level, used by the decay and sustain
                        ' stages.
                        EG1.SustainLevel_PERCENTAGE = .lScale / 655360
                    End If
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG1_RELEASETIME Then
                        ' Kept raw until Stop converts it to output frames.
                        EG1.ReleaseTime_TCENTS = .lScale
                    End If
                    '--MODS
                    If .usSource = art1_Sources.CONN_SRC_KEYONVELOCITY And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG1_ATTACKTIME Then
                        ' Velocity adds to the attack time in proportion to velocity / 128.
                        EG1.Velocity_toAttack_TCENTS = .lScale
                    End If
                    If .usSource = art1_Sources.CONN_SRC_KEYNUMBER And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG1_DECAYTIME Then
                        ' Key number adds to the decay time in proportion to key / 128.
                        EG1.KeyToDecay_TCENTS = .lScale
                    End If
                    'EG2 GLOBAL
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG2_ATTACKTIME Then
                        EG2.AttackTime_TCENTS = .lScale
                    End If
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG2_DECAYTIME Then
                        EG2.DecayTime_TCENTS = .lScale
                    End If
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG2_SUSTAINLEVEL Then
                        EG2.SustainLevel_PERCENTAGE = .lScale / 655360
                    End If
                    If .usSource = art1_Sources.CONN_SRC_NONE And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG2_RELEASETIME Then
                        EG2.ReleaseTime_TCENTS = .lScale
                    End If
                    '--MODS
                    If .usSource = art1_Sources.CONN_SRC_KEYONVELOCITY And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG2_ATTACKTIME Then
                        EG2.Velocity_toAttack_TCENTS = .lScale
                    End If
                    If .usSource = art1_Sources.CONN_SRC_KEYNUMBER And .usControl = art1_Sources.CONN_SRC_NONE And .usDestination = art1_Destinations.CONN_DST_EG2_DECAYTIME Then
                        EG2.KeyToDecay_TCENTS = .lScale
                    End If
                End With
            Next
            '--EGCACHE-INIT
            InitEG_CacheData(EG1)
            ' Converts the envelope times once, so PushData reads only cached seconds. An attack
            ' under 20 ms then switches the control rate to every 4 frames.
            InitEG_CacheData(EG2)
            '-Fadein
            If EG1.Cache.Attack_time_SECS < 0.02 Then EG1ContinuousAttack = True
            '-Pitch
            PitchModulation_AddValue_PCENTS = (NoteN * 100 + wSampleUsageOBJ.sFineTune) - (wSampleUsageOBJ.usUnityNote * 100)
            ' A 22050 Hz sample gives 0.5, so it is read at half a source frame per output frame
            ' before pitch.
            FreqRelation = wSampleOBJ.WaveFormat.dwSamplesPerSec / SynthFreq
            ' Interpolation is skipped only when the two ratios multiply to exactly 1. Note 72 on
            ' unity note 60 gives 1200 cents, a factor of 2, and with a 22050 Hz sample 2 × 0.5 =
            ' 1.
            If Math.Pow(2, PitchModulation_AddValue_PCENTS / 1200) * FreqRelation = 1 Then
                wInterpolationType = InterpolationType.None
            Else
                wInterpolationType = InterpolationType.Hermite
            End If
        End Sub
        Private Sub Test_LFO()
            For I As Integer = 0 To 44100 Step 410
                WrittenSamplesN = I
            Next
        End Sub
        Private Function LFO_Value() As Double
            If WrittenSamplesN < LFO.StartDelaySAMPLES Then Return 0
            ' Sine of the phase since the delay ended, from −1 to 1; PushData multiplies it by the
            ' pitch and volume depths.
            Return Math.Sin((WrittenSamplesN - LFO.StartDelaySAMPLES) * LFO.SampleNDivValue)
        End Function
        ''' <summary>
        ''' Attack comes from wEG and the note's velocity; decay is computed from EG1's decay fields
        ''' and the note number.
        ''' </summary>
        Private Sub InitEG_CacheData(ByRef wEG As EG1_Struct)
            wEG.Cache.Attack_time_SECS = wEG.result_AttackTime_SECS(wVelocity)
            wEG.Cache.Decay_time_SECS = EG1.result_DecayTime_SECS(wNoteN)
        End Sub
        '--------------------
        Public Sub PushData(ByVal Buffer() As Short, ByVal SamplesToWrite As Integer, ByVal BufferStartI As Integer, ByVal InitBuffer As Boolean)
            ' Linear has no routine of its own and uses the Hermite path.
            Select Case wInterpolationType
                Case InterpolationType.None
                    PushData_NoInterpolation(Buffer, SamplesToWrite, BufferStartI, InitBuffer)
                Case InterpolationType.Linear, InterpolationType.Hermite
                    PushData_HermiteInterpolation(Buffer, SamplesToWrite, BufferStartI, InitBuffer)
            End Select
        End Sub
        '---------
        Private Shared pd_SampleValueL, pd_SampleValueR, pd_cWrittenSamples As Integer
        ''' <summary>
        ''' Working fields shared by every player. The calls in this document reach PushData only
        ''' under ChannelClass's shared lock, so one player renders at a time.
        ''' </summary>
        Private Shared pd_PrevSampleN, pd_NextSampleN As Double
        Private Shared pd_globalAttenuation_dB As Double
        Private Shared pd_globalPitchModulation_PCENTS As Double
        Private Shared pd_wAttenuationL_dB, pd_wAttenuationR_dB As Double
        Private Shared pd_channelAttenuation As Double
        Private Shared pd_LFOVal As Double
        Private Shared pd_PlaybackRatio As Double
        '--
        Private Shared pd_EG1_AttackTime, pd_EG1_DecayTime, pd_wAttenuation_FACTOR, pd_decimalPart As Double
        Private Shared pd_tmpint As Integer
        Private Shared pd_cur_AttenuationFactorL, pd_cur_AttenuationFactorR, pd_tmpvalL, pd_tmpvalR As Double
        ''' <summary>
        ''' Adds up to SamplesToWrite frames into Buffer from BufferStartI, interpolating between
        ''' source frames with a 4-point Hermite curve. It stops early when the envelope or fade
        ''' ends the note, and wraps or finishes at the loop end.
        ''' </summary>
        Public Sub PushData_HermiteInterpolation(ByVal Buffer() As Short, ByVal SamplesToWrite As Integer, ByVal BufferStartI As Integer, ByVal InitBuffer As Boolean)
            If InitBuffer Then ReDim Buffer(SamplesToWrite * 2)
            If pFinished Then Exit Sub
            ' A local reference avoids reading the field on every frame.
            Dim wSampleData() As Short = wSampleOBJ.Data 'To improve a little performances
            pd_cWrittenSamples = 0
            '-W-Atteunuation
            pd_wAttenuationL_dB = AttenuationL_dB + (20 * Math.Log10(Math.Sqrt(127 / (128 - ChannelPan))))
            ' Pan law of 10·log10(127 / side) per side. At 64 both sides add about 3 dB; at 127
            ' the left adds about 21 dB and the right none. At 0 the right divides by zero, gives
            ' Infinity and is capped below.
            pd_wAttenuationR_dB = AttenuationR_dB + (20 * Math.Log10(Math.Sqrt(127 / ChannelPan)))
            ' 96 dB caps the pan attenuation and turns an infinite value from a hard pan into a
            ' finite one.
            If pd_wAttenuationL_dB > 96 Then pd_wAttenuationL_dB = 96
            If pd_wAttenuationR_dB > 96 Then pd_wAttenuationR_dB = 96
            ' 40·log10(127 / volume): volume 100 gives about 4.2 dB, 127 gives 0.
            pd_channelAttenuation = (20 * Math.Log10(Math.Pow(127, 2) / Math.Pow(ChannelVolume, 2)))
            ' Samples are read at the previous position while CurSampleN runs one step ahead.
            pd_PrevSampleN = CurSampleN
            '-----
            Dim I, J As Integer
            ' Renders until the position passes the loop end or the block is full.
            Do While CurSampleN <= LoopEndSample And pd_cWrittenSamples < SamplesToWrite
' GoTo LC1 after a loop wrap re-enters here without testing the While condition. The block below
' runs every 44 frames, or every 4 during a fast attack or fade-in. And binds tighter than Or, so
' the 4-frame test applies to either flag.
LC1:
                '-Vol-Effects
                If pd_cWrittenSamples Mod FadeInTotalSamples = 0 OrElse (EG1ContinuousAttack Or DoFadeIn) And pd_cWrittenSamples Mod 4 = 0 Then
                    '-LFO
                    pd_LFOVal = LFO_Value()
                    ' Channel volume plus the LFO's volume swing form the base attenuation for
                    ' this step.
                    pd_globalAttenuation_dB = pd_channelAttenuation + Math.Abs(LFO.AttenuationDB * pd_LFOVal)
                    '-EG1
                    Select Case EG1.StateINFO.CurrentState
                        Case EG_State_Enum.Attack
                            pd_EG1_AttackTime = EG1.Cache.Attack_time_SECS
                            If pd_EG1_AttackTime Then
                                ' Attenuation falls linearly from 80 dB to 0 over the attack. With
                                ' a 0.5 s attack, 11025 frames in gives 0.5, so 40 dB.
                                EG1.StateINFO.Last_VolumePercentage = 1 - util_Samples_To_Secs(WrittenSamplesN) / pd_EG1_AttackTime
                                pd_globalAttenuation_dB += (TotalAttenuation_dB * EG1.StateINFO.Last_VolumePercentage)
                            End If
                            ' With a 0.5 s attack the decay begins at frame 22050. A zero attack
                            ' passes this test on the first step, so the note starts at full
                            ' level.
                            If WrittenSamplesN >= util_Secs_To_Samples(pd_EG1_AttackTime) Then
                                EG1.StateINFO.CurrentState = EG_State_Enum.Decay
                                EG1.StateINFO.State_StartSample = util_Secs_To_Samples(pd_EG1_AttackTime) + 1
                                EG1ContinuousAttack = False
                            End If
                        Case EG_State_Enum.Decay
                            pd_EG1_DecayTime = EG1.Cache.Decay_time_SECS
                            ' The applied fraction grows with time over the decay time. With a 1 s
                            ' decay it reaches 0.5 after 44100 × 0.5 frames.
                            EG1.StateINFO.Last_VolumePercentage = util_Samples_To_Secs(WrittenSamplesN - EG1.StateINFO.State_StartSample) / pd_EG1_DecayTime
                            If pd_EG1_DecayTime Then
                                pd_globalAttenuation_dB += (TotalAttenuation_dB * EG1.StateINFO.Last_VolumePercentage)
                            End If
                            ' Decay stops where the level meets sustain. A 50 % sustain ends it at
                            ' 0.5, that is 40 dB.
                            If EG1.StateINFO.Last_VolumePercentage >= 1 - (EG1.SustainLevel_PERCENTAGE / 100) Then
                                EG1.StateINFO.CurrentState = EG_State_Enum.Sustain
                                EG1.StateINFO.State_StartSample = WrittenSamplesN + 1
                                EG1.StateINFO.Last_VolumePercentage = 1 - (EG1.SustainLevel_PERCENTAGE / 100)
                            End If
                        Case EG_State_Enum.Sustain
                            ' A sustain below 1 % means the note ends once the decay is over.
                            If EG1.SustainLevel_PERCENTAGE < 1 Then
                                pFinished = True
                                Exit Do
                            End If
                            '-Default sustain
                            pd_globalAttenuation_dB += (TotalAttenuation_dB * (1 - (EG1.SustainLevel_PERCENTAGE / 100)))
                        Case EG_State_Enum.Release
                            '-Al calcolo del valore del releasetime va applicato moltiplicato l'attenuation factor
                            pd_wAttenuation_FACTOR = (WrittenSamplesN - EG1.StateINFO.State_StartSample) / EG1.Cache.Release_time_SAMPLES
                            '--
                            If pd_wAttenuation_FACTOR > 1 Then
                                ' Past the release time the note is finished and removed from the
                                ' ending list on the channel's next pass.
                                pFinished = True
                                Exit Do
                            End If
                            ' Attenuation rises linearly from the starting fraction to the full 80
                            ' dB.
                            pd_globalAttenuation_dB += TotalAttenuation_dB * pd_wAttenuation_FACTOR
                    End Select
                    '---POST EFFECT---
                    '-Fadein Vol
                    If DoFadeIn Then
                        ' Adds 70 dB at the first step, falling to 0 over 44 steps.
                        pd_globalAttenuation_dB += (70 * (1 - (FadeInSampleCounter / FadeInTotalSamples)))
                        FadeInSampleCounter += 1
                        If FadeInSampleCounter > FadeInTotalSamples Then DoFadeIn = False
                    End If
                    '-linear fadeout
                    If CurMode = PlaybackMode_ENUM.FadingOut Then
                        ' Gain drops by 1/441 per frame, so a fade from full gain takes 441
                        ' frames, 10 ms at 44100 Hz.
                        CurAttenuationFactor = 1 - ((WrittenSamplesN - Custom_FadeOut_StartSample) * AttenuationINC)
                        If CurAttenuationFactor <= 0 Then
                            CurAttenuationFactor = 0
                            pFinished = True
                            Exit Do
                        End If
                    End If
                    '-Pitch-Effect
                    pd_globalPitchModulation_PCENTS = (LFO.PitchScaleCENTS * pd_LFOVal) + PitchModulation_AddValue_PCENTS
                    ' Cents to a rate multiplier: +1200 cents doubles the step, −1200 halves it.
                    pd_PlaybackRatio = Math.Pow(2, pd_globalPitchModulation_PCENTS / 1200)
                    '--------
                    pd_cur_AttenuationFactorL = Math.Exp(Math.Log(2) * (-(pd_wAttenuationL_dB + pd_globalAttenuation_dB)) / 6) * CurAttenuationFactor
                    ' dB to linear gain as 2^(−dB / 6), halving every 6 dB; 12 dB gives 0.25. The
                    ' fade gain multiplies on top.
                    pd_cur_AttenuationFactorR = Math.Exp(Math.Log(2) * (-(pd_wAttenuationR_dB + pd_globalAttenuation_dB)) / 6) * CurAttenuationFactor
                End If
                '--------Hermite Interpolation
                pd_NextSampleN = CurSampleN + (FreqRelation * pd_PlaybackRatio)
                ' The four points around the position are consecutive: I is its whole part, J the
                ' next sample, and pd_decimalPart runs from 0 to 1. At a loop starting at 0 the
                ' point before I is the first sample.
                I = Int(pd_PrevSampleN)
                ' Reads reach J + 1 = I + 2, which the end position set in New keeps inside the
                ' data.
                J = I + 1
                '--
                Dim yn, ynm1, yn1, yn2, c0, c1, c2 As Double
                pd_decimalPart = pd_PrevSampleN - I
                yn = wSampleData(I) : yn1 = wSampleData(J)
                ynm1 = wSampleData(Math.Max(I - 1, 0)) : yn2 = wSampleData(J + 1)
                '-
                c0 = yn
                ' c0 and c1 are the value and slope at I; c2 and the inline cubic term shape the
                ' curve so it passes through yn and yn1.
                c1 = 0.5 * (yn1 - ynm1)
                c2 = ynm1 - 2.5 * yn + 2 * yn1 - 0.5 * yn2
                pd_SampleValueL = (((0.5 * (yn2 - ynm1) + (1.5) * (yn - yn1)) * pd_decimalPart + c2) * pd_decimalPart + c1) * pd_decimalPart + c0
                pd_SampleValueR = pd_SampleValueL
                ''''''---------//////////////---------
                'Buffer part
                pd_tmpint = BufferStartI + pd_cWrittenSamples * 2
                ' The current buffer contents are read so this note adds to what other notes
                ' already wrote.
                pd_tmpvalL = Buffer(pd_tmpint)
                pd_tmpvalR = Buffer(pd_tmpint + 1)
                ' Two counters advance: one for this call's block, one for the note's total, which
                ' drives the envelope and LFO.
                pd_cWrittenSamples += 1
                WrittenSamplesN += 1
                '-
                Buffer(pd_tmpint) = Util_CShort(pd_tmpvalL + (pd_SampleValueL * pd_cur_AttenuationFactorL))
                ' Util_CShort clamps the sum to the 16-bit range, so loud mixes clip instead of
                ' wrapping.
                Buffer(pd_tmpint + 1) = Util_CShort(pd_tmpvalR + (pd_SampleValueR * pd_cur_AttenuationFactorR))
                '--Next Sample N
                pd_PrevSampleN = CurSampleN
                ' The old position is kept for the next read and the new one becomes current.
                CurSampleN = pd_NextSampleN
            Loop
            '--EndCheck
            If pFinished OrElse pd_cWrittenSamples >= SamplesToWrite OrElse CurSampleN <= LoopEndSample Then Exit Sub
            ' The loop stopped because the position passed the loop end with room left in the
            ' block. A looped sample moves back by the loop length, keeping the fractional
            ' overshoot, and resumes at LC1. A one-shot sample is finished.
            If LoopedSample Then
                CurSampleN = CurSampleN - LoopEndSample + LoopStartSample
                GoTo LC1
            End If
            '-
            pFinished = True
        End Sub
        '------------------PushData-NoInterpolation------------------
        Public Sub PushData_NoInterpolation(ByVal Buffer() As Short, ByVal SamplesToWrite As Integer, ByVal BufferStartI As Integer, ByVal InitBuffer As Boolean)
            ' Same processing as the Hermite path, but each output frame takes the nearest source
            ' frame without interpolation.
            If InitBuffer Then ReDim Buffer(SamplesToWrite * 2)
            If pFinished Then Exit Sub
            Dim wSampleData() As Short = wSampleOBJ.Data 'To improve a little performances
            pd_cWrittenSamples = 0
            '-Stereo mod
            pd_wAttenuationL_dB = AttenuationL_dB + (20 * Math.Log10(Math.Sqrt(127 / (128 - ChannelPan))))
            pd_wAttenuationR_dB = AttenuationR_dB + (20 * Math.Log10(Math.Sqrt(127 / ChannelPan)))
            If pd_wAttenuationL_dB > 96 Then pd_wAttenuationL_dB = 96
            If pd_wAttenuationR_dB > 96 Then pd_wAttenuationR_dB = 96
            pd_channelAttenuation = (20 * Math.Log10(Math.Pow(127, 2) / Math.Pow(ChannelVolume, 2)))
            pd_PrevSampleN = CurSampleN
            '-----
            Do While CurSampleN <= LoopEndSample And pd_cWrittenSamples < SamplesToWrite
LC1:
                '-Vol-Effects
                If pd_cWrittenSamples Mod FadeInTotalSamples = 0 OrElse (EG1ContinuousAttack Or DoFadeIn) And pd_cWrittenSamples Mod 4 = 0 Then
                    '-LFO
                    pd_LFOVal = LFO_Value()
                    pd_globalAttenuation_dB = pd_channelAttenuation + Math.Abs(LFO.AttenuationDB * pd_LFOVal)
                    '-EG1
                    Select Case EG1.StateINFO.CurrentState
                        Case EG_State_Enum.Attack
                            pd_EG1_AttackTime = EG1.Cache.Attack_time_SECS
                            If pd_EG1_AttackTime Then
                                EG1.StateINFO.Last_VolumePercentage = 1 - util_Samples_To_Secs(WrittenSamplesN) / pd_EG1_AttackTime
                                pd_globalAttenuation_dB += (TotalAttenuation_dB * EG1.StateINFO.Last_VolumePercentage)
                            End If
                            If WrittenSamplesN >= util_Secs_To_Samples(pd_EG1_AttackTime) Then
                                EG1.StateINFO.CurrentState = EG_State_Enum.Decay
                                EG1.StateINFO.State_StartSample = util_Secs_To_Samples(pd_EG1_AttackTime) + 1
                                EG1ContinuousAttack = False
                            End If
                        Case EG_State_Enum.Decay
                            pd_EG1_DecayTime = EG1.Cache.Decay_time_SECS
                            EG1.StateINFO.Last_VolumePercentage = util_Samples_To_Secs(WrittenSamplesN - EG1.StateINFO.State_StartSample) / pd_EG1_DecayTime
                            If pd_EG1_DecayTime Then
                                pd_globalAttenuation_dB += (TotalAttenuation_dB * EG1.StateINFO.Last_VolumePercentage)
                            End If
                            If EG1.StateINFO.Last_VolumePercentage >= 1 - (EG1.SustainLevel_PERCENTAGE / 100) Then
                                EG1.StateINFO.CurrentState = EG_State_Enum.Sustain
                                EG1.StateINFO.State_StartSample = WrittenSamplesN + 1
                                EG1.StateINFO.Last_VolumePercentage = 1 - (EG1.SustainLevel_PERCENTAGE / 100)
                            End If
                        Case EG_State_Enum.Sustain
                            If EG1.SustainLevel_PERCENTAGE < 1 Then
                                pFinished = True
                                Exit Do
                            End If
                            '-
                            pd_globalAttenuation_dB += (TotalAttenuation_dB * (1 - (EG1.SustainLevel_PERCENTAGE / 100)))
                        Case EG_State_Enum.Release
                            '-Al calcolo del valore del releasetime va applicato moltiplicato l'attenuation factor
                            pd_wAttenuation_FACTOR = (WrittenSamplesN - EG1.StateINFO.State_StartSample) / EG1.Cache.Release_time_SAMPLES
                            '--
                            If pd_wAttenuation_FACTOR > 1 Then
                                pFinished = True
                                Exit Do
                            End If
                            pd_globalAttenuation_dB += TotalAttenuation_dB * pd_wAttenuation_FACTOR
                    End Select
                    '---POST EFFECT---
                    '-Fadein Vol
                    If DoFadeIn Then
                        pd_globalAttenuation_dB += (70 * (1 - (FadeInSampleCounter / FadeInTotalSamples)))
                        FadeInSampleCounter += 1
                        If FadeInSampleCounter > FadeInTotalSamples Then DoFadeIn = False
                    End If
                    '-linear fadeout
                    If CurMode = PlaybackMode_ENUM.FadingOut Then
                        CurAttenuationFactor = 1 - ((WrittenSamplesN - Custom_FadeOut_StartSample) * AttenuationINC)
                        If CurAttenuationFactor <= 0 Then
                            CurAttenuationFactor = 0
                            pFinished = True
                            Exit Do
                        End If
                    End If
                    '-Pitch-Effect
                    pd_globalPitchModulation_PCENTS = (LFO.PitchScaleCENTS * pd_LFOVal) + PitchModulation_AddValue_PCENTS
                    pd_PlaybackRatio = Math.Pow(2, pd_globalPitchModulation_PCENTS / 1200)
                    '--------
                    pd_cur_AttenuationFactorL = Math.Exp(Math.Log(2) * (-(pd_wAttenuationL_dB + pd_globalAttenuation_dB)) / 6) * CurAttenuationFactor
                    pd_cur_AttenuationFactorR = Math.Exp(Math.Log(2) * (-(pd_wAttenuationR_dB + pd_globalAttenuation_dB)) / 6) * CurAttenuationFactor
                End If
                '--------No-Interpolaiton
                pd_NextSampleN = CurSampleN + (FreqRelation * pd_PlaybackRatio)
                ' The Double position is converted to an Integer index, rounding to the nearest
                ' whole value.
                pd_SampleValueL = wSampleData(pd_PrevSampleN)
                pd_SampleValueR = pd_SampleValueL
                ''''''---------//////////////---------
                'Buffer part
                pd_tmpint = BufferStartI + pd_cWrittenSamples * 2
                ' Adds onto the existing mix, as in the Hermite path.
                pd_tmpvalL = Buffer(pd_tmpint)
                pd_tmpvalR = Buffer(pd_tmpint + 1)
                pd_cWrittenSamples += 1
                WrittenSamplesN += 1
                '-
                Buffer(pd_tmpint) = Util_CShort(pd_tmpvalL + (pd_SampleValueL * pd_cur_AttenuationFactorL))
                Buffer(pd_tmpint + 1) = Util_CShort(pd_tmpvalR + (pd_SampleValueR * pd_cur_AttenuationFactorR))
                '--Next Sample N
                pd_PrevSampleN = CurSampleN
                CurSampleN = pd_NextSampleN
            Loop
            '--EndCheck
            If pFinished OrElse pd_cWrittenSamples >= SamplesToWrite OrElse CurSampleN <= LoopEndSample Then Exit Sub
            ' Same loop wrap as the Hermite path: a looped sample continues at the loop start,
            ' others finish.
            If LoopedSample Then
                CurSampleN = CurSampleN - LoopEndSample + LoopStartSample
                GoTo LC1
            End If
            '-
            pFinished = True
        End Sub
        '---FUNCTIONS
        '#######################COMMON------------------------------------
        Public Sub [Stop](Optional ByVal FadeOut As Boolean = False)
            ' Stop(True) starts a 10 ms linear fade; Stop(False) starts the envelope release. A
            ' finished player ignores both.
            If pFinished Then Exit Sub
            If FadeOut Then
                CurMode = PlaybackMode_ENUM.FadingOut
                Custom_FadeOut_StartSample = WrittenSamplesN
                Exit Sub
            End If
            ' The release time in time cents is converted to output frames; Integer.MinValue
            ' counts as zero time.
            Dim rtSamples As Integer = util_Secs_To_Samples(util_convert_TimeCents_to_Secs(EG1.ReleaseTime_TCENTS))
            EG1.Cache.Release_time_SAMPLES = rtSamples
            EG1.StateINFO.CurrentState = EG_State_Enum.Release
            ' The release start is set back so it resumes from the current level. A 22050-frame
            ' release with 0.5 already applied starts 11025 frames back, begins at 40 dB and ends
            ' 11025 frames later.
            EG1.StateINFO.State_StartSample = WrittenSamplesN - CInt(rtSamples * EG1.StateINFO.Last_VolumePercentage)
        End Sub
        ''' <summary>
        ''' Values above 32767 give 32767 and values below −32768 give −32768. The Double argument
        ''' is converted to Integer on entry, rounding to nearest.
        ''' </summary>
        Private Function Util_CShort(ByVal val As Integer) As Short
            Dim Hi As Boolean = val < 32768
            Dim Lo As Boolean = val > -32769
            If Hi And Lo Then Return val
            If Hi Then Return -32768
            Return 32767
        End Function
        Private Function util_convert_TimeCents_to_MS(ByVal value As Integer) As Integer
            ' Integer.MinValue marks an unset time and gives 0. Otherwise 0 time cents give 1000
            ' ms.
            If value = &H80000000 Then Return 0
            Return (2 ^ (value / 78643200)) * 1000
        End Function
        Private Function util_convert_TimeCents_to_Secs(ByVal value As Integer) As Double
            If value = &H80000000 Then Return 0
            Return 2 ^ (value / 78643200)
        End Function
        Private Function util_Secs_To_Samples(ByVal value As Double) As Integer
            ' Assigning the Double product to Integer rounds to the nearest frame.
            Return (value * SynthFreq)
        End Function
        Private Function util_Samples_To_Secs(ByVal value As Integer) As Double
            Return value / SynthFreq
        End Function
        ''' <summary>
        ''' Linear fade step per frame: 441 frames from full gain to silence.
        ''' </summary>
        Private Const AttenuationINC As Double = 1 / 441
        ''' <summary>
        ''' Full envelope range: attack starts, and release ends, 80 dB below full level.
        ''' </summary>
        Private Const TotalAttenuation_dB As Double = 80
        '-
        Private Function Get_Factor_from_dB(ByVal dB As Double) As Double
            Return Math.Exp(Math.Log(2) * dB / 6)
        End Function
    End Class
End Class
End Namespace
