' Sends MIDI output through one of two back ends: a native DLL reached by P/Invoke, or, when
' CompatibilityMode is True, module routines such as MidiOpenDevice, MidiNote and
' MidiSetChannelVolume. Initialize must run first, because it sets the master volume, fills
' OutputDeviceInfo and builds the patch tables that every later call reads. ActivateDevice then
' opens one entry of that list. NoteOn/NoteOff, SetChannelPatch, SetChannelVolume, SetChannelPan
' and MuteChannel send channel messages and share the per-channel note counters and stored
' volumes. CompatibilityMode is read on every call, so it must be set before Initialize and left
' unchanged afterwards.
Imports System.Runtime.InteropServices

''' <summary>
''' One instance holds device, volume, note-counter and patch state. The DLL's initialised flag is
''' Shared, so every instance shares it.
''' </summary>
Public Class MidiApiClass
    ''' <summary>Used for windows95/98/Me/NT compatibility mode. It uses MiniPiano.WinMM module functions instead of the DxMidi.dll functions. Since DxMidi relies on DirectX8, this is the compatibility mode for operating systems without DirectX (95/98/Me/NT). 
    '''Just use this to switch from DxMidi.dll and WinMM: if set to true, it will use WinMM. The DLL will never be called when this property is set to True.
    '''Just set this at the start of your program if you want to use compatibility mode, and don't bother anything more. The MidiApiClass will manage everything.</summary>
    Public CompatibilityMode As Boolean = False

    ''' <summary>Holds the instrument list (128 normal patches and 128 drum kits patches). The index of an array element matches with the Patch Number commonly used in all plug&play keyboards / synth / sound cards supporting MIDI sound.</summary>
    Private Midi_Patchlist(0 To 255) As Midi_PatchList_Struct
    ''' <summary>Holds the drum kits list.</summary>
    Private Midi_DrumsPatchlist(0 To 16) As Midi_PatchList_Struct

    ''' <summary>
    ''' One selectable instrument. Byte1 is the program number, and -1 marks a slot with no data.
    ''' Byte2 is sent as the bank MSB. LoadPatchList never sets Byte3, so it stays 0 and goes out as
    ''' the bank LSB.
    ''' </summary>
    Public Structure Midi_PatchList_Struct
        Public PatchName As String
        Public Byte1 As Integer 'Should be an Int16, but the DLL expects to find a 32bit value.
        Public Byte2 As Byte
        Public Byte3 As Integer
    End Structure

    ''' <summary>
    ''' In DLL mode, GUID holds the 16 bytes that ActivateDevice copies to native memory. In
    ''' compatibility mode, only GUID(0) is set, to the entry's own index. Index always equals the
    ''' entry's array position.
    ''' </summary>
    Public Structure OutputDeviceInfo_Struct
        Public Index As Integer
        Public Description As String
        Public GUID() As Byte
    End Structure
    ''' <summary>
    ''' Stays Nothing until Initialize calls LoadDeviceList. Until then, ActivateDevice and
    ''' ActivateDeviceByName fail with a null reference.
    ''' </summary>
    Public OutputDeviceInfo() As OutputDeviceInfo_Struct

    ''' <summary>Not used in compatibility mode. Set this to True if you experience "stuck on note a key is not mute" problems, caused by an uncompatible MIDI keyboard driver. This can happen when MidiApiClass calls midiOutShotMsg via DXML9 but the keyboard driver uses additional parts of MIDI protocoll other than 0x80/0x90 Note On / Note off.</summary>
    Public UseActiveNotes_Counter As Boolean = True


    ''' <summary>
    ''' Master volume as a percentage, used as a scale factor only on the DLL path. Initialize sets
    ''' it to 100. Before that it is 0, so any DLL volume sent earlier goes out as 0.
    ''' </summary>
    Private wMasterVolume As Integer
    ''' <summary>It is recommended that you set ChannelVolume with this property instead of using directly MidiApiClass.SetChannelVolume() in order to have fixed set to level with master volume.</summary>
    Public Property MasterVolume() As Integer
        Get
            Return wMasterVolume
        End Get
        Set(ByVal value As Integer)
            Dim c As Integer
            ' The value is stored first so that the SetChannelVolume calls below scale with the
            ' new master. For example, master 50 with a stored channel volume of 100 sends
            ' CInt(100 * 0.5) = 50.
            wMasterVolume = value
            ' Re-sends each channel's stored, unscaled volume. This lets a master change take
            ' effect without the caller remembering per-channel levels.
            For c = 0 To 15
                SetChannelVolume(c, ChannelVolume(c))
            Next
        End Set
    End Property
    ''' <summary>
    ''' Unscaled volumes last passed to SetChannelVolume. The MasterVolume setter re-applies them.
    ''' </summary>
    Private ChannelVolume(0 To 15) As Integer
    ''' <summary>Used to track the notes that are played per channel. The byte1 index is the channel number, while the byte2 index is the MIDI note number.</summary>
    Private ActiveNotes(0 To 15, 0 To 127) As Integer

    ''' <summary>
    ''' -1 until ActivateDevice succeeds. Any failed activation resets it to -1, even if another
    ''' device was active before.
    ''' </summary>
    Private CurActivatedDevice As Integer = -1
    ''' <summary>The index of the device.
    '''-1 = no device active
    '''Otherwise, it will hold the value of the latest MIDI device that was successfully passed to ActivateDevice.</summary>
    Public ReadOnly Property ActivatedDevice() As Integer
        Get
            Return CurActivatedDevice
        End Get
    End Property

#Region "DxMidi Initialization"
    ''' <summary>
    ''' Shared, so dllInit runs at most once per process however many instances call Initialize.
    ''' </summary>
    Private Shared dllInitialized As Boolean
    Public Shared Sub InitDLL()
        If dllInitialized = False Then
            dllInit()
            dllInitialized = True
        End If
    End Sub
    ''' <summary>
    ''' The master volume is set before anything can send a volume. LoadDeviceList branches on
    ''' CompatibilityMode, so that flag must already hold its final value here.
    ''' </summary>
    Public Sub Initialize()
        wMasterVolume = 100
        InitDLL()
        LoadDeviceList()
        LoadPatchList()
    End Sub
    ''' <summary>
    ''' dllInitialized is not reset here, so a later Initialize will not call dllInit again.
    ''' </summary>
    Public Sub Free()
        dllFree()
    End Sub

    ''' <summary>
    ''' Searches the device list of Global_MidiOutputObj rather than this instance's own list, then
    ''' activates through this instance using the index it found. Matching ignores case and
    ''' surrounding spaces.
    ''' </summary>
    Public Function ActivateDeviceByName(ByVal DeviceName As String) As Boolean
        Dim mDefault As Integer
        For Each OutputDev In Global_MidiOutputObj.OutputDeviceInfo
            ' Entries with an empty description are skipped, so they can neither match nor become
            ' the fallback.
            If OutputDev.Description = "" Then Continue For
            If LCase(Trim(DeviceName)) = LCase(Trim(OutputDev.Description)) Then Return ActivateDevice(OutputDev.Index)
            ' Remembers the last entry named "microsoft synthesizer" (case-insensitive, untrimmed)
            ' as the fallback. If there is none, mDefault stays 0 and device 0 is tried.
            If LCase(OutputDev.Description) = "microsoft synthesizer" Then mDefault = OutputDev.Index
        Next
        'Device not found by name
        Return ActivateDevice(mDefault)
    End Function

    Public Function ActivateDevice(ByVal deviceI As Integer) As Boolean
        ' Rejects indexes outside the loaded list. With an empty list (upper bound -1), every
        ' index is rejected.
        If (deviceI < OutputDeviceInfo.GetLowerBound(0)) Or (deviceI > OutputDeviceInfo.GetUpperBound(0)) Then Return False
        If CompatibilityMode = False Then
            Dim insBufAddress As IntPtr
            ' A 100-byte unmanaged block is allocated. It is released immediately after
            ' dllActivateDevice returns, whatever the result.
            insBufAddress = Marshal.AllocHGlobal(100)
            ' Only the 16 GUID bytes are copied into the buffer.
            Marshal.Copy(OutputDeviceInfo(deviceI).GUID, 0, insBufAddress, 16)
            ' A return of zero means the DLL could not open the device. Any nonzero value counts
            ' as success.
            Dim Activated As Integer = dllActivateDevice(insBufAddress)
            Marshal.FreeHGlobal(insBufAddress)
            If Activated = 0 Then
                CurActivatedDevice = -1
                Return False
            End If
            Dim c_i As Integer
            ' This also overwrites ChannelVolume with 127 for all channels, so earlier per-channel
            ' levels are lost on every successful DLL activation.
            For c_i = 0 To 15
                ' Every channel starts at full volume, 127. SetChannelVolume scales the value sent
                ' by the master volume, so at master 50 the value sent is CInt(127 * 0.5) = 64.
                SetChannelVolume(c_i, 127)
            Next
            ' Set only after the volume messages have gone out, so ActivatedDevice never names a
            ' device that failed to open.
            CurActivatedDevice = deviceI
            Return True
        Else
            ' In this branch, channel volumes are not reset. Clearing CurActivatedDevice first
            ' means that both a False result and an exception leave it at -1.
            Try
                'Windows 95 / 98 / Me / NT compatibility mode
                CurActivatedDevice = -1
                ' MidiOpenDevice receives Index minus one: entry 0 passes -1, and entry c passes c
                ' - 1.
                If MidiOpenDevice(OutputDeviceInfo(deviceI).Index - 1) = True Then
                    CurActivatedDevice = deviceI
                    Return True
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function
    Private Sub LoadDeviceList()
        ' MidiGetDevices fills MidiDeviceNum and MidiDeviceName. The array is bounded 0 To
        ' MidiDeviceNum inclusive, so it gets MidiDeviceNum + 1 entries.
        If CompatibilityMode = True Then
            Dim c As Integer
            MidiGetDevices()
            ReDim OutputDeviceInfo(0 To MidiDeviceNum)
            For c = 0 To MidiDeviceNum
                ReDim OutputDeviceInfo(c).GUID(0 To 15)
                OutputDeviceInfo(c).Description = MidiDeviceName(c)
                ' CByte raises OverflowException for an index above 255.
                OutputDeviceInfo(c).GUID(0) = CByte(c)
                OutputDeviceInfo(c).Index = c
            Next
            Exit Sub
        End If
        Dim mem1 As IntPtr
        ' Managed copy of the native block. Each device record is 216 bytes (8 * 27): 16 GUID
        ' bytes, then 100 UTF-16 code units. 10000 bytes hold 46 whole records (46 * 216 = 9936).
        Dim buf1(0 To 10000) As Byte
        Dim total_dev_n As Integer
        mem1 = Marshal.AllocHGlobal(10000)
        ' The DLL writes the records into mem1 and returns how many it wrote. A count of 0 gives
        ' ReDim (0 To -1), an empty array, and the decode loop is skipped.
        total_dev_n = dllGetDeviceInfo(mem1) 'Retrieve buffer information
        'We dimension the struct after retrieving
        ReDim OutputDeviceInfo(0 To total_dev_n - 1)
        ' The copy is made before the native block is freed, so the decode below reads only
        ' managed memory.
        Marshal.Copy(mem1, buf1, 0, 10000)
        Marshal.FreeHGlobal(mem1)
        '******* decode the buffer
        Dim devName As String
        Dim c_i As Integer
        Dim c_j As Integer
        For c_i = 0 To total_dev_n - 1
            ReDim OutputDeviceInfo(c_i).GUID(0 To 15)
            ' Start of record c_i. For example, device 2 begins at byte 432, and its name begins
            ' at byte 448 after the 16 GUID bytes.
            c_j = 0 + (c_i * 8 * 27)
            For sub_i = 0 To 15
                OutputDeviceInfo(c_i).GUID(sub_i) = buf1(c_j + sub_i)
            Next
            c_j = c_j + 16
            devName = ""
            ' Reads up to 100 two-byte units in little-endian order (low + high * 256). For
            ' example, bytes 0x41, 0x00 give 65, which is "A". The first zero unit ends the name.
            ' A name with no zero unit takes all 100 characters.
            For sub_i = 0 To (100 * 2) - 2 Step 2
                Dim AppendChar As Integer
                AppendChar = CInt(buf1(c_j + sub_i) + buf1(c_j + sub_i + 1) * 256)
                If AppendChar = 0 Then Exit For
                devName = devName + ChrW(AppendChar)
            Next
            ' Index mirrors the array position, which ActivateDevice uses both for the bounds
            ' check and for the GUID lookup.
            OutputDeviceInfo(c_i).Index = c_i
            OutputDeviceInfo(c_i).Description = devName
        Next
    End Sub

#End Region



    ''' <summary>MidiApiClass.ActiveNotes() is used internally to keep track of the number of notes actually playing, in this way MidiNoteOff() in conjunction with ActiveNotes() will silent only the notes that are not requested also by other timers.
    '''This means that although you may have 6 timers, each having a MidiPlayNote() called to start a certain note (even the same notes) it all the timer but one have finished, this will not call MidiMuteNote() thus the voice, although your timers likes to think so, still sounds. </summary>
    Public Sub NoteOn(ByVal Channel As Integer, ByVal MidiNoteN As Integer, ByVal Velocity As Integer)
        ' The note is sent before the counter is updated. A channel outside 0–15 or a note outside
        ' 0–127 therefore sounds first, and the counter increment then raises
        ' IndexOutOfRangeException. The counter is kept even when UseActiveNotes_Counter is False.
        If CompatibilityMode = True Then
            MidiNote(Channel, MidiNoteN, Velocity)
        Else
            dllmsgNoteOn(Channel, MidiNoteN, Velocity)
        End If
        ActiveNotes(Channel, MidiNoteN) += 1
    End Sub

    Public Sub NoteOff(ByVal Channel As Integer, ByVal MidiNoteN As Integer, ByVal Velocity As Integer)
        ' Decremented before any decision. For example, two NoteOn calls for the same note give
        ' count 2. The first NoteOff leaves 1 and sends nothing; the second reaches 0 and silences
        ' the note. An unmatched NoteOff drives the count to -1 and still sends.
        ActiveNotes(Channel, MidiNoteN) -= 1
        If UseActiveNotes_Counter = True Then
            If ActiveNotes(Channel, MidiNoteN) <= 0 Then
                If CompatibilityMode = True Then
                    MidiNoteOff(Channel, MidiNoteN, Velocity)
                Else
                    ' On the DLL path, note off is sent as a Note On with velocity 0, which MIDI
                    ' treats as Note Off. The Velocity argument is used only in compatibility
                    ' mode.
                    dllmsgNoteOn(Channel, MidiNoteN, 0)
                End If
            End If
        Else
            ' With the counter disabled, every call sends a note off, even while other NoteOn
            ' calls for the same note are still outstanding.
            If CompatibilityMode = True Then
                MidiNoteOff(Channel, MidiNoteN, Velocity)
            Else
                dllmsgNoteOn(Channel, MidiNoteN, 0)
            End If
        End If
    End Sub

    ''' <param name="Channel">Enter a value within 0 and 15 (Channel range). Channel 10 is always the Percussion channel.</param>
    Public Sub SetChannelPatch(ByVal Channel As Integer, ByVal PatchN As Integer)
        ' The index is zero-based, so channel 9 is the one routed to the drum-kit table. PatchN
        ' indexes the chosen table directly. Values outside 0–16 for drums, or 0–255 otherwise,
        ' raise IndexOutOfRangeException, and a slot marked -1 is sent with program -1.
        If CompatibilityMode = False Then
            If Channel = 9 Then
                dllmsgSetPatch(9, Midi_DrumsPatchlist(PatchN).Byte1, Midi_DrumsPatchlist(PatchN).Byte2, Midi_DrumsPatchlist(PatchN).Byte3)
            Else
                dllmsgSetPatch(Channel, Midi_Patchlist(PatchN).Byte1, Midi_Patchlist(PatchN).Byte2, Midi_Patchlist(PatchN).Byte3)
            End If
        Else
            ' Only Byte1 from the main table is sent, even on channel 9. An extended entry
            ' therefore plays its base program: entry 128 sends program 25, and its bank 8 is
            ' dropped.
            MidiSetChannelPatch(Channel, Midi_Patchlist(PatchN).Byte1)
        End If
    End Sub

    Public Sub MuteChannel(ByVal Channel As Integer)
        If CompatibilityMode = False Then
            ' All Sound Off is sent to this channel only.
            dllmsgChannelCustom(Channel, MidiEvent.MidiEvent_Type.Controller, MidiEvent.Controllers.All_Sound_Off, 0)
        Else
            MidiMuteChannel(Channel)
        End If
        ' The counter array is replaced with a zeroed one. A NoteOff for a note started before the
        ' mute then takes the count to -1, and the note-off is still sent.
        ActiveNotes = Nothing
        ReDim ActiveNotes(0 To 15, 0 To 127)
    End Sub

    Public Sub SetChannelVolume(ByVal Channel As Integer, ByVal Volume As Integer)
        'Values from 0 to 127
        ChannelVolume(Channel) = Volume
        If CompatibilityMode = False Then
            ' Scaled by the master percentage and rounded by CInt, which rounds halves to even.
            ' Volume 127 at master 80 sends CInt(101.6) = 102. There is no clamp, so master 150
            ' with volume 127 sends CInt(190.5) = 190.
            dllmsgChannelCustom(Channel, MidiEvent.MidiEvent_Type.Controller, MidiEvent.Controllers.Volume_COARSE, CInt(Volume * (wMasterVolume / 100)))
        Else
            ' The compatibility path sends the raw volume, so MasterVolume has no effect there.
            MidiSetChannelVolume(Channel, Volume)
        End If
    End Sub

    Public Sub SetChannelPan(ByVal Channel As Integer, ByVal Pan As Integer)
        'Values from 0 to 127
        If CompatibilityMode = False Then
            ' The pan value is sent as given, with no range check, and is not stored.
            dllmsgChannelCustom(Channel, MidiEvent.MidiEvent_Type.Controller, MidiEvent.Controllers.Pan_position_COARSE, Pan)
        Else
            MidiSetChannelPan(Channel, Pan)
        End If
    End Sub

    ''' <summary>
    ''' Indexes outside the array bounds return "Invalid patchN". In-range slots that were never
    ''' named (drums 8–16, main 226–255) return Nothing instead.
    ''' </summary>
    Public Function GetPatchCaption(ByVal isPercussionChannel As Boolean, ByVal PatchN As Integer) As String
        Try
            If isPercussionChannel = True Then
                Return Midi_DrumsPatchlist(PatchN).PatchName
            Else
                Return Midi_Patchlist(PatchN).PatchName
            End If
        Catch ex As Exception
            Return "Invalid patchN" 'Return the error string
        End Try
    End Function

    ''' <summary>Typically, PianoRoll wants the instrument "caption" (description) and bank selection. Since it has no control over it, it will ask to this class module everything it wants to control (play the sound).</summary>
    Public Sub GetInstrumentList(ByVal isPercussionChannel As Boolean, ByRef instArray() As Midi_PatchList_Struct)
        Dim parray_end, darray_end As Integer
        If CompatibilityMode = False Then
            ' A result of 0 selects the extended lists: 0 to &HE1 (225, which is 128 standard
            ' entries plus 98 bank variations) and drum kits 0 to 7. Any other result, and
            ' compatibility mode where the DLL is not asked, limits the lists to the 128 standard
            ' entries and the Standard kit alone.
            If dlluseStandardGMSet() = 0 Then
                parray_end = &HE1
                darray_end = 7
            Else
                parray_end = &H7F
                darray_end = &H0
            End If
        Else
            parray_end = &H7F
            darray_end = &H0
        End If
        If isPercussionChannel = False Then
            ' The caller's array is reallocated. Each element receives a copy of a structure, so
            ' changes the caller makes do not reach the internal tables.
            ReDim instArray(0 To parray_end)
            For c = 0 To parray_end
                instArray(c) = Midi_Patchlist(c)
            Next
        Else
            ReDim instArray(0 To darray_end)
            For c = 0 To darray_end
                instArray(c) = Midi_DrumsPatchlist(c)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns only the program and bank bytes, with Byte2 widened from Byte to Integer.
    ''' </summary>
    Public Sub util_GetPatchBytes(ByVal PatchN As Integer, ByVal isPercussion As Boolean, ByRef byte1 As Integer, ByRef byte2 As Integer)
        'Utility to quickly retrieve JUST the patch bytes
        On Error Resume Next
        If isPercussion = True Then
            byte1 = Midi_DrumsPatchlist(PatchN).Byte1
            byte2 = Midi_DrumsPatchlist(PatchN).Byte2
        Else
            byte1 = Midi_Patchlist(PatchN).Byte1
            byte2 = Midi_Patchlist(PatchN).Byte2
        End If
    End Sub

    ''' <summary>
    ''' Builds the final tables. Main entries 0–127 are named and map to programs 0–127 on bank 0.
    ''' Entries 128–225 are program/bank variations, and 226–255 stay unnamed with Byte1 -1. Drum
    ''' entries 0–7 are named kits, and 8–16 stay unnamed with Byte1 -1.
    ''' </summary>
    Private Sub LoadPatchList()
        Midi_Patchlist(0).PatchName = "Acoustic Grand Piano"
        Midi_Patchlist(1).PatchName = "Bright Acoustic Piano"
        Midi_Patchlist(2).PatchName = "Electric Grand Piano"
        Midi_Patchlist(3).PatchName = "Honky -tonk Piano"
        Midi_Patchlist(4).PatchName = "Rhodes Piano"
        Midi_Patchlist(5).PatchName = "Chorus Piano"
        Midi_Patchlist(6).PatchName = "Harpsi -chord"
        Midi_Patchlist(7).PatchName = "Clavinet"
        Midi_Patchlist(8).PatchName = "Celesta"
        Midi_Patchlist(9).PatchName = "Glocken -spiel"
        Midi_Patchlist(10).PatchName = "Music Box"
        Midi_Patchlist(11).PatchName = "Vibra -phone"
        Midi_Patchlist(12).PatchName = "Marimba"
        Midi_Patchlist(13).PatchName = "Xylo -phone"
        Midi_Patchlist(14).PatchName = "Tubular Bells"
        Midi_Patchlist(15).PatchName = "Dulcimer"
        Midi_Patchlist(16).PatchName = "Hammond Organ"
        Midi_Patchlist(17).PatchName = "Percuss. Organ"
        Midi_Patchlist(18).PatchName = "Rock Organ"
        Midi_Patchlist(19).PatchName = "Church Organ"
        Midi_Patchlist(20).PatchName = "Reed Organ"
        Midi_Patchlist(21).PatchName = "Accordion"
        Midi_Patchlist(22).PatchName = "Harmonica"
        Midi_Patchlist(23).PatchName = "Tango Accordion"
        Midi_Patchlist(24).PatchName = "Acoustic Guitar (nylon)"
        Midi_Patchlist(25).PatchName = "Acoustic Guitar (steel)"
        Midi_Patchlist(26).PatchName = "Electric Guitar (jazz)"
        Midi_Patchlist(27).PatchName = "Electric Guitar (clean)"
        Midi_Patchlist(28).PatchName = "Electric Guitar (muted)"
        Midi_Patchlist(29).PatchName = "Overdriven Guitar"
        Midi_Patchlist(30).PatchName = "Distortion Guitar"
        Midi_Patchlist(31).PatchName = "Guitar Harmonics"
        Midi_Patchlist(32).PatchName = "Acoustic Bass"
        Midi_Patchlist(33).PatchName = "Electric Bass (finger)"
        Midi_Patchlist(34).PatchName = "Electric Bass (pick)"
        Midi_Patchlist(35).PatchName = "Fretless Bass"
        Midi_Patchlist(36).PatchName = "Slap Bass 1"
        Midi_Patchlist(37).PatchName = "Slap Bass 2"
        Midi_Patchlist(38).PatchName = "Synth Bass 1"
        Midi_Patchlist(39).PatchName = "Synth Bass 2"
        Midi_Patchlist(40).PatchName = "Violin"
        Midi_Patchlist(41).PatchName = "Viola"
        Midi_Patchlist(42).PatchName = "Cello"
        Midi_Patchlist(43).PatchName = "Contra Bass"
        Midi_Patchlist(44).PatchName = "Tremolo Strings"
        Midi_Patchlist(45).PatchName = "Pizzicato Strings"
        Midi_Patchlist(46).PatchName = "Orchestral Harp"
        Midi_Patchlist(47).PatchName = "Timpani"
        Midi_Patchlist(48).PatchName = "String Ensemble 1"
        Midi_Patchlist(49).PatchName = "String Ensemble 2"
        Midi_Patchlist(50).PatchName = "Synth Strings 1"
        Midi_Patchlist(51).PatchName = "Synth Strings 2"
        Midi_Patchlist(52).PatchName = "Choir Aahs"
        Midi_Patchlist(53).PatchName = "Voice Oohs"
        Midi_Patchlist(54).PatchName = "Synth Voice"
        Midi_Patchlist(55).PatchName = "Orchestra Hit"
        Midi_Patchlist(56).PatchName = "Trumpet"
        Midi_Patchlist(57).PatchName = "Trombone "
        Midi_Patchlist(58).PatchName = "Tuba"
        Midi_Patchlist(59).PatchName = "Muted Trumpet"
        Midi_Patchlist(60).PatchName = "French Horn "
        Midi_Patchlist(61).PatchName = "Brass Section"
        Midi_Patchlist(62).PatchName = "Synth Brass 1"
        Midi_Patchlist(63).PatchName = "Synth Brass 2"
        Midi_Patchlist(64).PatchName = "Soprano Sax"
        Midi_Patchlist(65).PatchName = "Alto Sax"
        Midi_Patchlist(66).PatchName = "Tenor Sax"
        Midi_Patchlist(67).PatchName = "Baritone Sax"
        Midi_Patchlist(68).PatchName = "Oboe"
        Midi_Patchlist(69).PatchName = "English Horn"
        Midi_Patchlist(70).PatchName = "Bassoon"
        Midi_Patchlist(71).PatchName = "Clarinet"
        Midi_Patchlist(72).PatchName = "Piccolo"
        Midi_Patchlist(73).PatchName = "Flute"
        Midi_Patchlist(74).PatchName = "Recorder"
        Midi_Patchlist(75).PatchName = "Pan Flute"
        Midi_Patchlist(76).PatchName = "Bottle Blow"
        Midi_Patchlist(77).PatchName = "Shaku"
        Midi_Patchlist(78).PatchName = "Whistle"
        Midi_Patchlist(79).PatchName = "Ocarina"
        Midi_Patchlist(80).PatchName = "Lead 1 (square)"
        Midi_Patchlist(81).PatchName = "Lead 2 (saw tooth)"
        Midi_Patchlist(82).PatchName = "Lead 3 (calliope lead)"
        Midi_Patchlist(83).PatchName = "Lead 4 (chiff lead)"
        Midi_Patchlist(84).PatchName = "Lead 5 (charang)"
        Midi_Patchlist(85).PatchName = "Lead 6 (voice)"
        Midi_Patchlist(86).PatchName = "Lead 7 (fifths)"
        Midi_Patchlist(87).PatchName = "Lead 8 (bass + lead)"
        Midi_Patchlist(88).PatchName = "Pad 1 (new age)"
        Midi_Patchlist(89).PatchName = "Pad 2 (warm)"
        Midi_Patchlist(90).PatchName = "Pad 3 (poly synth)"
        Midi_Patchlist(91).PatchName = "Pad 4 (choir)"
        Midi_Patchlist(92).PatchName = "Pad 5 (bowed)"
        Midi_Patchlist(93).PatchName = "Pad 6 (metallic)"
        Midi_Patchlist(94).PatchName = "Pad 7 (halo)"
        Midi_Patchlist(95).PatchName = "Pad 8 (sweep)"
        Midi_Patchlist(96).PatchName = "FX 1 (rain)"
        Midi_Patchlist(97).PatchName = "FX 2 (sound track)"
        Midi_Patchlist(98).PatchName = "FX 3 (crystal)"
        Midi_Patchlist(99).PatchName = "FX 4 (atmo - sphere)"
        Midi_Patchlist(100).PatchName = "FX 5 (bright)"
        Midi_Patchlist(101).PatchName = "FX 6 (goblins)"
        Midi_Patchlist(102).PatchName = "FX 7 (echoes)"
        Midi_Patchlist(103).PatchName = "FX 8 (sci-fi)"
        Midi_Patchlist(104).PatchName = "Sitar"
        Midi_Patchlist(105).PatchName = "Banjo"
        Midi_Patchlist(106).PatchName = "Shamisen"
        Midi_Patchlist(107).PatchName = "Koto"
        Midi_Patchlist(108).PatchName = "Kalimba"
        Midi_Patchlist(109).PatchName = "Bagpipe"
        Midi_Patchlist(110).PatchName = "Fiddle"
        Midi_Patchlist(111).PatchName = "Shanai"
        Midi_Patchlist(112).PatchName = "Tinkle Bell"
        Midi_Patchlist(113).PatchName = "Agogo"
        Midi_Patchlist(114).PatchName = "Steel Drums"
        Midi_Patchlist(115).PatchName = "Wood block"
        Midi_Patchlist(116).PatchName = "Taiko Drum"
        Midi_Patchlist(117).PatchName = "Melodic Tom "
        Midi_Patchlist(118).PatchName = "Synth Drum "
        Midi_Patchlist(119).PatchName = "Reverse Cymbal"
        Midi_Patchlist(120).PatchName = "Guitar Fret Noise "
        Midi_Patchlist(121).PatchName = "Breath Noise"
        Midi_Patchlist(122).PatchName = "Seashore"
        Midi_Patchlist(123).PatchName = "Bird Tweet"
        Midi_Patchlist(124).PatchName = "Telephone Ring"
        Midi_Patchlist(125).PatchName = "Helicopter"
        Midi_Patchlist(126).PatchName = "Applause"
        Midi_Patchlist(127).PatchName = "Gunshot"
        Dim c As Integer
        ' For the standard set, the table index doubles as the program number, with bank byte 0.
        For c = 0 To 127
            Midi_Patchlist(c).Byte1 = c
            Midi_Patchlist(c).Byte2 = 0
        Next
        ' Marks every extended slot as empty first. The block below then overwrites 128 to 225,
        ' leaving only 226–255 marked.
        For c = 128 To UBound(Midi_Patchlist)
            Midi_Patchlist(c).Byte1 = -1
        Next

        Midi_DrumsPatchlist(0).PatchName = "Standard"
        Midi_DrumsPatchlist(0).Byte1 = 0
        Midi_DrumsPatchlist(0).Byte2 = 0
        ' Marks kits 1–16 empty. Kits 1–7 are overwritten further down.
        For c = 1 To UBound(Midi_DrumsPatchlist)
            Midi_DrumsPatchlist(c).Byte1 = -1
        Next

        'Load expanded patch arrays
        Midi_Patchlist(128).PatchName = "12-str.Gt"
        ' Each extended entry reuses a standard program number and differs only by the bank byte.
        ' This one shares program 25 with entry 25, "Acoustic Guitar (steel)", and adds Byte2 = 8.
        Midi_Patchlist(128).Byte1 = 25
        Midi_Patchlist(128).Byte2 = 8
        Midi_Patchlist(129).PatchName = "60's E.Piano"
        Midi_Patchlist(129).Byte1 = 4
        Midi_Patchlist(129).Byte2 = 24
        Midi_Patchlist(130).PatchName = "60's Organ 1"
        Midi_Patchlist(130).Byte1 = 16
        Midi_Patchlist(130).Byte2 = 16
        Midi_Patchlist(131).PatchName = "808 Tom"
        Midi_Patchlist(131).Byte1 = 118
        Midi_Patchlist(131).Byte2 = 8
        Midi_Patchlist(132).PatchName = "Accordion It"
        Midi_Patchlist(132).Byte1 = 21
        Midi_Patchlist(132).Byte2 = 8
        Midi_Patchlist(133).PatchName = "AnalogBrass1"
        Midi_Patchlist(133).Byte1 = 62
        Midi_Patchlist(133).Byte2 = 16
        Midi_Patchlist(134).PatchName = "AnalogBrass2"
        Midi_Patchlist(134).Byte1 = 63
        Midi_Patchlist(134).Byte2 = 16
        Midi_Patchlist(135).PatchName = "Bird 2"
        Midi_Patchlist(135).Byte1 = 123
        Midi_Patchlist(135).Byte2 = 3
        Midi_Patchlist(136).PatchName = "Brass 2"
        Midi_Patchlist(136).Byte1 = 61
        Midi_Patchlist(136).Byte2 = 8
        Midi_Patchlist(137).PatchName = "Bubble"
        Midi_Patchlist(137).Byte1 = 122
        Midi_Patchlist(137).Byte2 = 5
        Midi_Patchlist(138).PatchName = "Burst Noise"
        Midi_Patchlist(138).Byte1 = 125
        Midi_Patchlist(138).Byte2 = 9
        Midi_Patchlist(139).PatchName = "Car-Crash"
        Midi_Patchlist(139).Byte1 = 125
        Midi_Patchlist(139).Byte2 = 4
        Midi_Patchlist(140).PatchName = "Car-Engine"
        Midi_Patchlist(140).Byte1 = 125
        Midi_Patchlist(140).Byte2 = 1
        Midi_Patchlist(141).PatchName = "Carillon"
        Midi_Patchlist(141).Byte1 = 14
        Midi_Patchlist(141).Byte2 = 9
        Midi_Patchlist(142).PatchName = "Car-Pass"
        Midi_Patchlist(142).Byte1 = 125
        Midi_Patchlist(142).Byte2 = 3
        Midi_Patchlist(143).PatchName = "Car-Stop"
        Midi_Patchlist(143).Byte1 = 125
        Midi_Patchlist(143).Byte2 = 2
        Midi_Patchlist(144).PatchName = "Castanets"
        Midi_Patchlist(144).Byte1 = 115
        Midi_Patchlist(144).Byte2 = 8
        Midi_Patchlist(145).PatchName = "Choir Aahs 2"
        Midi_Patchlist(145).Byte1 = 52
        Midi_Patchlist(145).Byte2 = 32
        Midi_Patchlist(146).PatchName = "Chorus Gt."
        Midi_Patchlist(146).Byte1 = 27
        Midi_Patchlist(146).Byte2 = 8
        Midi_Patchlist(147).PatchName = "Church Bell"
        Midi_Patchlist(147).Byte1 = 14
        Midi_Patchlist(147).Byte2 = 8
        Midi_Patchlist(148).PatchName = "Church Org.2"
        Midi_Patchlist(148).Byte1 = 19
        Midi_Patchlist(148).Byte2 = 8
        Midi_Patchlist(149).PatchName = "Church Org.3"
        Midi_Patchlist(149).Byte1 = 19
        Midi_Patchlist(149).Byte2 = 16
        Midi_Patchlist(150).PatchName = "Concert BD"
        Midi_Patchlist(150).Byte1 = 116
        Midi_Patchlist(150).Byte2 = 8
        Midi_Patchlist(151).PatchName = "Coupled Hps."
        Midi_Patchlist(151).Byte1 = 6
        Midi_Patchlist(151).Byte2 = 8
        Midi_Patchlist(152).PatchName = "Detuned EP 1"
        Midi_Patchlist(152).Byte1 = 4
        Midi_Patchlist(152).Byte2 = 8
        Midi_Patchlist(153).PatchName = "Detuned EP 2"
        Midi_Patchlist(153).Byte1 = 5
        Midi_Patchlist(153).Byte2 = 8
        Midi_Patchlist(154).PatchName = "Detuned Or.1"
        Midi_Patchlist(154).Byte1 = 16
        Midi_Patchlist(154).Byte2 = 8
        Midi_Patchlist(155).PatchName = "Detuned Or.2"
        Midi_Patchlist(155).Byte1 = 17
        Midi_Patchlist(155).Byte2 = 8
        Midi_Patchlist(156).PatchName = "Doctor Solo"
        Midi_Patchlist(156).Byte1 = 81
        Midi_Patchlist(156).Byte2 = 8
        Midi_Patchlist(157).PatchName = "Dog"
        Midi_Patchlist(157).Byte1 = 123
        Midi_Patchlist(157).Byte2 = 1
        Midi_Patchlist(158).PatchName = "Door"
        Midi_Patchlist(158).Byte1 = 124
        Midi_Patchlist(158).Byte2 = 3
        Midi_Patchlist(159).PatchName = "DoorCreaking"
        Midi_Patchlist(159).Byte1 = 124
        Midi_Patchlist(159).Byte2 = 2
        Midi_Patchlist(160).PatchName = "E.Piano 1v"
        Midi_Patchlist(160).Byte1 = 4
        Midi_Patchlist(160).Byte2 = 16
        Midi_Patchlist(161).PatchName = "E.Piano 2v"
        Midi_Patchlist(161).Byte1 = 5
        Midi_Patchlist(161).Byte2 = 16
        Midi_Patchlist(162).PatchName = "Echo Bell"
        Midi_Patchlist(162).Byte1 = 102
        Midi_Patchlist(162).Byte2 = 1
        Midi_Patchlist(163).PatchName = "Echo Pan"
        Midi_Patchlist(163).Byte1 = 102
        Midi_Patchlist(163).Byte2 = 2
        Midi_Patchlist(164).PatchName = "Elec Perc."
        Midi_Patchlist(164).Byte1 = 118
        Midi_Patchlist(164).Byte2 = 9
        Midi_Patchlist(165).PatchName = "Explosion"
        Midi_Patchlist(165).Byte1 = 127
        Midi_Patchlist(165).Byte2 = 3
        Midi_Patchlist(166).PatchName = "Feedback Gt."
        Midi_Patchlist(166).Byte1 = 30
        Midi_Patchlist(166).Byte2 = 8
        Midi_Patchlist(167).PatchName = "Fl.Key Click"
        Midi_Patchlist(167).Byte1 = 121
        Midi_Patchlist(167).Byte2 = 1
        Midi_Patchlist(168).PatchName = "Footsteps"
        Midi_Patchlist(168).Byte1 = 126
        Midi_Patchlist(168).Byte2 = 5
        Midi_Patchlist(169).PatchName = "Fr.Horn 2"
        Midi_Patchlist(169).Byte1 = 60
        Midi_Patchlist(169).Byte2 = 1
        Midi_Patchlist(170).PatchName = "Funk Gt."
        Midi_Patchlist(170).Byte1 = 28
        Midi_Patchlist(170).Byte2 = 8
        Midi_Patchlist(171).PatchName = "Funk Gt.2"
        Midi_Patchlist(171).Byte1 = 28
        Midi_Patchlist(171).Byte2 = 16
        Midi_Patchlist(172).PatchName = "Gt. Feedback"
        Midi_Patchlist(172).Byte1 = 31
        Midi_Patchlist(172).Byte2 = 8
        Midi_Patchlist(173).PatchName = "Gt.Cut Noise"
        Midi_Patchlist(173).Byte1 = 120
        Midi_Patchlist(173).Byte2 = 1
        Midi_Patchlist(174).PatchName = "Harpsi.o"
        Midi_Patchlist(174).Byte1 = 6
        Midi_Patchlist(174).Byte2 = 24
        Midi_Patchlist(175).PatchName = "Harpsichord 2"
        Midi_Patchlist(175).Byte1 = 6
        Midi_Patchlist(175).Byte2 = 16
        Midi_Patchlist(176).PatchName = "Hawaiian Gt."
        Midi_Patchlist(176).Byte1 = 26
        Midi_Patchlist(176).Byte2 = 8
        Midi_Patchlist(177).PatchName = "Heart Beat"
        Midi_Patchlist(177).Byte1 = 126
        Midi_Patchlist(177).Byte2 = 4
        Midi_Patchlist(178).PatchName = "Honky-tonk 2"
        Midi_Patchlist(178).Byte1 = 3
        Midi_Patchlist(178).Byte2 = 8
        Midi_Patchlist(179).PatchName = "Horse-Gallop"
        Midi_Patchlist(179).Byte1 = 123
        Midi_Patchlist(179).Byte2 = 2
        Midi_Patchlist(180).PatchName = "Jetplane"
        Midi_Patchlist(180).Byte1 = 125
        Midi_Patchlist(180).Byte2 = 7
        Midi_Patchlist(181).PatchName = "Lasergun"
        Midi_Patchlist(181).Byte1 = 127
        Midi_Patchlist(181).Byte2 = 2
        Midi_Patchlist(182).PatchName = "Laughing"
        Midi_Patchlist(182).Byte1 = 126
        Midi_Patchlist(182).Byte2 = 1
        Midi_Patchlist(183).PatchName = "Machine Gun"
        Midi_Patchlist(183).Byte1 = 127
        Midi_Patchlist(183).Byte2 = 1
        Midi_Patchlist(184).PatchName = "Mandolin"
        Midi_Patchlist(184).Byte1 = 25
        Midi_Patchlist(184).Byte2 = 16
        Midi_Patchlist(185).PatchName = "Marimba 2"
        Midi_Patchlist(185).Byte1 = 12
        Midi_Patchlist(185).Byte2 = 8
        Midi_Patchlist(186).PatchName = "Melo. Tom 2"
        Midi_Patchlist(186).Byte1 = 117
        Midi_Patchlist(186).Byte2 = 8
        Midi_Patchlist(187).PatchName = "Nylon Gt.2"
        Midi_Patchlist(187).Byte1 = 24
        Midi_Patchlist(187).Byte2 = 32
        Midi_Patchlist(188).PatchName = "Nylon Gt.o"
        Midi_Patchlist(188).Byte1 = 24
        Midi_Patchlist(188).Byte2 = 16
        Midi_Patchlist(189).PatchName = "Orchestra"
        Midi_Patchlist(189).Byte1 = 48
        Midi_Patchlist(189).Byte2 = 8
        Midi_Patchlist(190).PatchName = "Organ 4"
        Midi_Patchlist(190).Byte1 = 16
        Midi_Patchlist(190).Byte2 = 32
        Midi_Patchlist(191).PatchName = "Organ 5"
        Midi_Patchlist(191).Byte1 = 17
        Midi_Patchlist(191).Byte2 = 32
        Midi_Patchlist(192).PatchName = "Piano 1d"
        Midi_Patchlist(192).Byte1 = 0
        Midi_Patchlist(192).Byte2 = 16
        Midi_Patchlist(193).PatchName = "Piano 2"
        Midi_Patchlist(193).Byte1 = 0
        Midi_Patchlist(193).Byte2 = 8
        Midi_Patchlist(194).PatchName = "Piano 4"
        Midi_Patchlist(194).Byte1 = 1
        Midi_Patchlist(194).Byte2 = 8
        Midi_Patchlist(195).PatchName = "Piano 6"
        Midi_Patchlist(195).Byte1 = 2
        Midi_Patchlist(195).Byte2 = 8
        Midi_Patchlist(196).PatchName = "Punch"
        Midi_Patchlist(196).Byte1 = 126
        Midi_Patchlist(196).Byte2 = 3
        Midi_Patchlist(197).PatchName = "Rain"
        Midi_Patchlist(197).Byte1 = 122
        Midi_Patchlist(197).Byte2 = 1
        Midi_Patchlist(198).PatchName = "Rubber Bass"
        Midi_Patchlist(198).Byte1 = 39
        Midi_Patchlist(198).Byte2 = 16
        Midi_Patchlist(199).PatchName = "Saw"
        Midi_Patchlist(199).Byte1 = 81
        Midi_Patchlist(199).Byte2 = 1
        Midi_Patchlist(200).PatchName = "Scratch"
        Midi_Patchlist(200).Byte1 = 124
        Midi_Patchlist(200).Byte2 = 4
        Midi_Patchlist(201).PatchName = "Screaming"
        Midi_Patchlist(201).Byte1 = 126
        Midi_Patchlist(201).Byte2 = 2
        Midi_Patchlist(202).PatchName = "Sine Wave"
        Midi_Patchlist(202).Byte1 = 80
        Midi_Patchlist(202).Byte2 = 8
        Midi_Patchlist(203).PatchName = "Siren"
        Midi_Patchlist(203).Byte1 = 125
        Midi_Patchlist(203).Byte2 = 5
        Midi_Patchlist(204).PatchName = "Sitar 2"
        Midi_Patchlist(204).Byte1 = 104
        Midi_Patchlist(204).Byte2 = 1
        Midi_Patchlist(205).PatchName = "Slow Violin"
        Midi_Patchlist(205).Byte1 = 40
        Midi_Patchlist(205).Byte2 = 8
        Midi_Patchlist(206).PatchName = "Square"
        Midi_Patchlist(206).Byte1 = 80
        Midi_Patchlist(206).Byte2 = 1
        Midi_Patchlist(207).PatchName = "Starship"
        Midi_Patchlist(207).Byte1 = 125
        Midi_Patchlist(207).Byte2 = 8
        Midi_Patchlist(208).PatchName = "Stream"
        Midi_Patchlist(208).Byte1 = 122
        Midi_Patchlist(208).Byte2 = 4
        Midi_Patchlist(209).PatchName = "String Slap"
        Midi_Patchlist(209).Byte1 = 120
        Midi_Patchlist(209).Byte2 = 2
        Midi_Patchlist(210).PatchName = "Syn Mallet"
        Midi_Patchlist(210).Byte1 = 98
        Midi_Patchlist(210).Byte2 = 1
        Midi_Patchlist(211).PatchName = "Syn.Strings3"
        Midi_Patchlist(211).Byte1 = 50
        Midi_Patchlist(211).Byte2 = 8
        Midi_Patchlist(212).PatchName = "Synth Bass 3"
        Midi_Patchlist(212).Byte1 = 38
        Midi_Patchlist(212).Byte2 = 8
        Midi_Patchlist(213).PatchName = "Synth Bass 4"
        Midi_Patchlist(213).Byte1 = 39
        Midi_Patchlist(213).Byte2 = 8
        Midi_Patchlist(214).PatchName = "Synth Brass3"
        Midi_Patchlist(214).Byte1 = 62
        Midi_Patchlist(214).Byte2 = 8
        Midi_Patchlist(215).PatchName = "Synth Brass4"
        Midi_Patchlist(215).Byte1 = 63
        Midi_Patchlist(215).Byte2 = 8
        Midi_Patchlist(216).PatchName = "SynthBass101"
        Midi_Patchlist(216).Byte1 = 38
        Midi_Patchlist(216).Byte2 = 1
        Midi_Patchlist(217).PatchName = "Taisho Koto"
        Midi_Patchlist(217).Byte1 = 107
        Midi_Patchlist(217).Byte2 = 8
        Midi_Patchlist(218).PatchName = "Telephone 2"
        Midi_Patchlist(218).Byte1 = 124
        Midi_Patchlist(218).Byte2 = 1
        Midi_Patchlist(219).PatchName = "Thunder"
        Midi_Patchlist(219).Byte1 = 122
        Midi_Patchlist(219).Byte2 = 2
        Midi_Patchlist(220).PatchName = "Train"
        Midi_Patchlist(220).Byte1 = 125
        Midi_Patchlist(220).Byte2 = 6
        Midi_Patchlist(221).PatchName = "Trombone 2"
        Midi_Patchlist(221).Byte1 = 57
        Midi_Patchlist(221).Byte2 = 1
        Midi_Patchlist(222).PatchName = "Ukulele"
        Midi_Patchlist(222).Byte1 = 24
        Midi_Patchlist(222).Byte2 = 8
        Midi_Patchlist(223).PatchName = "Vibraphone 2"
        Midi_Patchlist(223).Byte1 = 11
        Midi_Patchlist(223).Byte2 = 8
        Midi_Patchlist(224).PatchName = "Wind"
        Midi_Patchlist(224).Byte1 = 122
        Midi_Patchlist(224).Byte2 = 3
        Midi_Patchlist(225).PatchName = "Wind Chimes"
        Midi_Patchlist(225).Byte1 = 124
        Midi_Patchlist(225).Byte2 = 5


        'Drums Percussion data


        Midi_DrumsPatchlist(0).PatchName = "Standard"
        ' Kits are told apart by program number alone, with bank byte 0. On channel 9, "Room"
        ' sends program 8 and "Power" sends program 16.
        Midi_DrumsPatchlist(0).Byte1 = 0
        Midi_DrumsPatchlist(0).Byte2 = 0
        Midi_DrumsPatchlist(1).PatchName = "Room"
        Midi_DrumsPatchlist(1).Byte1 = 8
        Midi_DrumsPatchlist(1).Byte2 = 0
        Midi_DrumsPatchlist(2).PatchName = "Power"
        Midi_DrumsPatchlist(2).Byte1 = 16
        Midi_DrumsPatchlist(2).Byte2 = 0
        Midi_DrumsPatchlist(3).PatchName = "Electronic"
        Midi_DrumsPatchlist(3).Byte1 = 24
        Midi_DrumsPatchlist(3).Byte2 = 0
        Midi_DrumsPatchlist(4).PatchName = "Jazz"
        Midi_DrumsPatchlist(4).Byte1 = 32
        Midi_DrumsPatchlist(4).Byte2 = 0
        Midi_DrumsPatchlist(5).PatchName = "Brush"
        Midi_DrumsPatchlist(5).Byte1 = 40
        Midi_DrumsPatchlist(5).Byte2 = 0
        Midi_DrumsPatchlist(6).PatchName = "SFX"
        Midi_DrumsPatchlist(6).Byte1 = 56
        Midi_DrumsPatchlist(6).Byte2 = 0
        Midi_DrumsPatchlist(7).PatchName = "TR-808"
        Midi_DrumsPatchlist(7).Byte1 = 25
        Midi_DrumsPatchlist(7).Byte2 = 0
        ' Leaves kits 8–16 marked -1 and unnamed. GetInstrumentList never lists them (its drum
        ' range ends at 7), but SetChannelPatch and GetPatchCaption still accept those indexes.
        For c = 8 To UBound(Midi_DrumsPatchlist)
            Midi_DrumsPatchlist(c).Byte1 = -1
        Next

    End Sub

#Region "DLL Calls to DxMidi.DLL"
    'These are the only routines that actually use Direct Midi ML.
    'the DLL does not keep track of anything. no decisions are taken in this regard.
    ''' <summary>Initialized the dll. Must be called one time before the other calls.</summary>
    <System.Runtime.InteropServices.DllImport("dxmidi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="_Z4Initv@0", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Sub dllInit()
    End Sub

    ''' <summary>De-initializes the dll. Should be called one time at the termination of the host program.</summary>
    <System.Runtime.InteropServices.DllImport("dxmidi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="_Z4Freev@0", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Sub dllFree()
    End Sub

    ''' <param name="ArrayAddress">The output device information buffer(array of Structs). Buffer must be at least 216 * MaxDevices</param>
    <System.Runtime.InteropServices.DllImport("dxmidi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="_Z13GetDeviceInfoP17deviceInfo_Struct@4", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function dllGetDeviceInfo(ByVal ArrayAddress As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Receives a pointer to the 16 GUID bytes of the chosen device. ActivateDevice treats 0 as
    ''' failure and any other value as success. Each entry point is the exact decorated export name,
    ''' and ExactSpelling stops the runtime from trying name variants.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dxmidi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="_Z14ActivateDevicePi@4", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function dllActivateDevice(ByVal GUIDAddress As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Used for both note on and note off; note off is sent as velocity 0.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dxmidi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="_Z9msgNoteOniii@12", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Sub dllmsgNoteOn(ByVal channelN As Integer, ByVal noteN As Integer, ByVal Velocity As Integer)
    End Sub

    ''' <summary>
    ''' The arguments arrive in the order channel, program, bank MSB, bank LSB, taken from Byte1,
    ''' Byte2 and Byte3 of the chosen table entry.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dxmidi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="_Z11msgSetPatchiiii@16", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Sub dllmsgSetPatch(ByVal channelN As Integer, ByVal InstN As Integer, ByVal BankMSB As Integer, ByVal BankLSB As Integer)
    End Sub

    ''' <summary>
    ''' A generic three-part channel message: a MidiEvent type for the status, followed by two data
    ''' values. This class sends controller messages through it for volume, pan and All Sound Off.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dxmidi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="_Z16msgChannelCustomiiii@16", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Sub dllmsgChannelCustom(ByVal channelN As Integer, ByVal StatusByte As Integer, ByVal Byte1 As Integer, ByVal Byte2 As Integer)
    End Sub


    ''' <summary>
    ''' GetInstrumentList calls this only on the DLL path. A return of 0 exposes the extended patch
    ''' and drum lists.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dxmidi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="_Z16useStandardGMSetv@0", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function dlluseStandardGMSet() As Integer
    End Function

#End Region


End Class
