Module winMM
    Structure midioutcaps
        Public wMid As Short
        Public wPid As Short
        Public version As Integer
        <VBFixedString(60), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=60)> Public szPname() As Char
    End Structure

    Private Declare Function midiOutClose Lib "winmm.dll" (ByVal hMidiOut As IntPtr) As Integer
    Private Declare Function midiOutOpen Lib "winmm.dll" (ByRef lphMidiOut As IntPtr, ByVal uDeviceID As Integer, ByVal dwCallback As Integer, ByVal dwInstance As Integer, ByVal dwFlags As Integer) As Integer
    Private Declare Function midiOutShortMsg Lib "winmm.dll" (ByVal hMidiOut As IntPtr, ByVal dwMsg As Integer) As Integer

    Private Declare Function midiOutGetNumDevs Lib "winmm.dll" () As Integer
    Private Declare Function midiOutSetVolume Lib "winmm.dll" (ByVal uDeviceID As Integer, ByVal vol As Integer) As Integer
    Private Declare Function midiOutGetVolume Lib "winmm.dll" (ByVal uDeviceID As Integer, ByRef vol As Integer) As Integer
    Private Declare Function midiOutGetDevCaps Lib "winmm.dll" Alias "midiOutGetDevCapsA" (ByVal uDeviceID As Integer, ByRef lcaps As midioutcaps, ByVal wSize As Integer) As Integer
    Private MidiEventOut As Integer
    Private MidiNoteOut As Integer
    Private MidiVelOut As Integer
    Private hMidiOut As IntPtr

    ''' <summary>
    ''' Every message send and MidiCloseDevice use this handle, so a device must be opened
    ''' first.
    ''' </summary>
    Public hMidiOutCopy As IntPtr
    ''' <summary>
    ''' -1000 means no device is open; MidiOpenDevice checks it before closing a device.
    ''' </summary>
    Public CurMididevice As Integer = -1000
    Public lMidiMessage As Integer
    Public MidiDeviceNum As Integer
    Public MidiDeviceName(20) As String

    ''' <summary>
    ''' Closes any device already open, then opens mdev. A nonzero midiOutOpen result is an
    ''' error and returns False. Only on success are the device number and handle recorded.
    ''' </summary>
    Public Function MidiOpenDevice(ByRef mdev As Integer) As Boolean
        ' deviceID = 0 dovrebbe essere quello MIDI mapper (per es.: Roland SCP-55).
        ' In esadecimale, il Messaggio Midi sarà Al Canale 1 NoteVelocitÓ (0-FF)
        ' Note events have values from 0x80 to 0xEF. The first byte, from 80H through EFH, 
        ' specifies both the type of note event and the channel number on which the note event 
        ' occurs. The channel number determines which note events a device will respond to. 
        ' It's represented here as a hexadecimalnumber in the rage 0 to F.
        Dim mit As Short
        Dim s As Integer
        If CurMididevice <> -1000 Then
            MidiCloseDevice()
            CurMididevice = -1000
        End If

        s = mdev
        mit = midiOutOpen(hMidiOut, s, 0, 0, 0)

        s = Str(mit)
        If mit Then
            MidiOpenDevice = 0
        Else
            CurMididevice = mdev
            hMidiOutCopy = hMidiOut
            MidiOpenDevice = 1
        End If
    End Function

    ''' <summary>
    ''' Packs status into the low byte, data1 into byte 1 and data2 into byte 2. Example:
    ''' channel 0, note 60, velocity 100 gives 144 + 60*256 + 100*65536 = 6569104.
    ''' </summary>
    Private Sub SendMidiMsg()
        ' Questa sub completa i Byte alti del messaggio.
        Dim lMidiNote As Integer 'note o controllo del messaggio
        Dim lMidiVel As Integer 'velocity dalla nota o del valore di controllo
        Dim mit As Short
        lMidiNote = MidiNoteOut * 256 + MidiEventOut

        lMidiVel = MidiVelOut * 256 * 256
        lMidiMessage = lMidiNote + lMidiVel
        mit = (midiOutShortMsg(hMidiOutCopy, lMidiMessage))
    End Sub

    Public Sub MidiCloseDevice()
        midiOutClose(hMidiOutCopy)
    End Sub

    ''' <summary>
    ''' MidiChannelOut is 0 to 15 and is added to the status byte. n and MidiVelocity must stay
    ''' within 0 to 127 so they do not spill into the next byte.
    ''' </summary>
    Public Sub MidiNote(ByVal MidiChannelOut As Integer, ByVal n As Integer, ByVal MidiVelocity As Integer)

        ' Ñ 144 = &H90 = Note On id for channel 1
        ' Ñ Channel in range 0 to 15 (0H 0 E0 E0H)

        MidiEventOut = 144 + MidiChannelOut
        MidiVelOut = MidiVelocity
        MidiNoteOut = n
        SendMidiMsg()
    End Sub

    ''' <summary>
    ''' Same layout as MidiNote, with status &amp;H80.
    ''' </summary>
    Public Sub MidiNoteOff(ByVal MidiChannelOut As Integer, ByVal n As Integer, ByVal MidiVelocity As Integer)
        ' Ñ 128 = &H80 = note Off id for channell
        MidiEventOut = 128 + MidiChannelOut
        MidiVelOut = MidiVelocity
        MidiNoteOut = n
        SendMidiMsg()
    End Sub

    Public Sub MidiSetChannelPatch(ByVal MidiChannelOut As Integer, ByVal newpatch As Integer)
        ' Ñ &HC0= program change
        MidiEventOut = 192 + MidiChannelOut
        MidiNoteOut = newpatch
        MidiVelOut = 0 ' because unused
        SendMidiMsg()
    End Sub

    'ControlChange
    Public Sub MidiSetChannelPan(ByVal MidiChannelOut As Integer, ByVal value As Integer)
        ' ==pan control change
        MidiEventOut = &HB0 + MidiChannelOut
        MidiVelOut = value
        ' Controller 10 is pan: 0 to 127, with 64 centred.
        MidiNoteOut = 10
        SendMidiMsg()
    End Sub

    Public Sub MidiSetChannelVolume(ByVal MidiChannelOut As Integer, ByVal value As Integer)
        ' Ñ &HB0 = change control
        ' Ñ &H07 = volume id
        ' value = volume value 0 to 127
        MidiEventOut = &HB0 + MidiChannelOut 'B0
        MidiVelOut = value
        MidiNoteOut = 7
        SendMidiMsg()
    End Sub

    ''' <summary>
    ''' Masking with &amp;HF keeps the status within &amp;HB0 to &amp;HBF for any ChannelN.
    ''' Controller &amp;H78 is All Sound Off in the MIDI standard.
    ''' </summary>
    Public Sub MidiMuteChannel(ByVal ChannelN As Integer)
        '&H78 = Mute channel
        '  Ñ &HB0 = change control
        '   And &HF keeps bits 0..3
        MidiEventOut = &HB0 + (ChannelN And &HF)
        MidiVelOut = &H0
        MidiNoteOut = &H78
        SendMidiMsg()
    End Sub

    Public Sub MidiAllNotesOff()
        Dim B As Integer
        ' mute all channel
        For B = 0 To &H10 - 1
            MidiEventOut = &HB0 + B
            MidiVelOut = &H0
            MidiNoteOut = &H78
            SendMidiMsg()
        Next B

    End Sub

    ''' <summary>
    ''' Index 0 holds device ID -1, the MIDI mapper, so device ID d lands at index d + 1. With
    ''' 21 slots, at most 20 devices fit.
    ''' </summary>
    Public Sub MidiGetDevices()

        Dim DeviceName As String

        Dim mout As midioutcaps
        Dim mit As Integer

        Dim s As Integer

        Array.Clear(MidiDeviceName, 0, MidiDeviceName.Length)

        ' This count excludes the mapper entry added by the loop.
        MidiDeviceNum = midiOutGetNumDevs()

        For mit = -1 To MidiDeviceNum - 1
            s = midiOutGetDevCaps(mit, mout, 60)

            DeviceName = New String(mout.szPname)

            ' Trimming spaces leaves any trailing nulls, hence the cut at the first Chr(0)
            ' below.
            MidiDeviceName(mit + 1) = (LTrim(RTrim(DeviceName)))
            ' elimina i caratteri null
            s = (InStr(MidiDeviceName(mit + 1), Chr(0)))
            If s > 0 Then
                MidiDeviceName(mit + 1) = Mid(MidiDeviceName(mit + 1), 1, s - 1)
            End If
        Next mit
    End Sub
End Module
