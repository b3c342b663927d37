''' <summary>
''' Declares the bassmix.dll entry points together with the constants and node structure they take,
''' so the program can create mixer streams, plug source channels into them and drive each source's
''' position, matrix, envelope and syncs. Every handle, flag, buffer address and callback travels as
''' a 32-bit Integer. Native calls that take a 64-bit position are declared with an extra "hi"
''' Integer for the upper half. The wrapper functions at the end call those declarations with the
''' upper half set to 0, so callers can pass one 32-bit position.
''' </summary>
Module BASSmix
    '
    ' See the BASSMIX.CHM file for more detailed documentation

#Region "Constants"
    'Additional attributes 
    Public Const BASS_CONFIG_MIXER_FILTER = &H10600    ' resampling quality (0=linear interpolation, 1=5 point sinc interpolation)
    Public Const BASS_CONFIG_MIXER_BUFFER = &H10601    ' default mixer buffer length

    'Additional flags 
    Public Const BASS_MIXER_END = &H10000        ' end the stream when there are no sources
    Public Const BASS_MIXER_NONSTOP = &H20000     ' don't stall when there are no sources
    Public Const BASS_MIXER_RESUME = &H1000        ' resume stalled mixer
    Public Const BASS_MIXER_FILTER = &H1000        ' resample
    Public Const BASS_MIXER_BUFFER = &H2000        ' buffer source data
    Public Const BASS_MIXER_MATRIX = &H10000       'Matrix mixing
    Public Const BASS_MIXER_PAUSE = &H20000       ' pause
    Public Const BASS_MIXER_DOWNMIX = &H400000      ' enable downmixing
    Public Const BASS_MIXER_NORAMPIN = &H800000      ' don't ramp-in at start/unpause

    'Envelope types 
    Public Const BASS_MIXER_ENV_FREQ As Short = 1
    Public Const BASS_MIXER_ENV_VOL As Short = 2
    Public Const BASS_MIXER_ENV_PAN As Short = 3
    Public Const BASS_MIXER_ENV_LOOP = &H10000      ' flag: with loop

    ''' <summary>
    ''' Sync type passed as type_ to BASS_Mixer_ChannelSetSync or its 64-bit form.
    ''' </summary>
    Public Const BASS_SYNC_MIXER_ENVELOPE = &H10200

    Public Const BASS_CTYPE_STREAM_MIXER = &H10800

#End Region

#Region "Structures"
    'Envelope node
    Public Structure BASS_MIXER_NODE
        ''' <summary>
        ''' Low 32 bits of the node's 64-bit position, with poshi holding the upper 32 bits; a VB
        ''' Structure is laid out sequentially, so the two fields must stay adjacent and in this
        ''' order to be read as one value.
        ''' </summary>
        Public pos As Integer                      'Node position
        Public poshi As Integer                      'Node position
        ''' <summary>
        ''' Level the envelope reaches at this node, in the units of the chosen envelope type.
        ''' </summary>
        Public value As Single
    End Structure

#End Region

#Region "Basic Interop"
    Declare Function BASS_Mixer_GetVersion Lib "bassmix.dll" Alias "BASS_Mixer_GetVersion" () As Integer
    Declare Function BASS_Mixer_StreamCreate Lib "bassmix.dll" Alias "BASS_Mixer_StreamCreate" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer) As Integer
    Declare Function BASS_Mixer_StreamAddChannel Lib "bassmix.dll" Alias "BASS_Mixer_StreamAddChannel" (ByVal handle As Integer, ByVal channel As Integer, ByVal flags As Integer) As Integer
    ''' <summary>
    ''' Maps to the native BASS_Mixer_StreamAddChannelEx, whose start and length are 64-bit, so each
    ''' is split into a low Integer followed by its hi Integer.
    ''' </summary>
    Declare Function BASS_Mixer_StreamAddChannelEx64 Lib "bassmix.dll" Alias "BASS_Mixer_StreamAddChannelEx" (ByVal handle As Integer, ByVal channel As Integer, ByVal flags As Integer, ByVal start As Integer, ByVal starthi As Integer, ByVal length As Integer, ByVal lengthhi As Integer) As Integer

    Declare Function BASS_Mixer_ChannelGetMixer Lib "bassmix.dll" Alias "BASS_Mixer_ChannelGetMixer" (ByVal handle As Integer) As Integer
    Declare Function BASS_Mixer_ChannelFlags Lib "bassmix.dll" Alias "BASS_Mixer_ChannelFlags" (ByVal handle As Integer, ByVal flags As Integer, ByVal mask As Integer) As Integer
    Declare Function BASS_Mixer_ChannelRemove Lib "bassmix.dll" Alias "BASS_Mixer_ChannelRemove" (ByVal handle As Integer) As Integer
    Declare Function BASS_Mixer_ChannelSetPosition64 Lib "bassmix.dll" Alias "BASS_Mixer_ChannelSetPosition" (ByVal handle As Integer, ByVal pos As Integer, ByVal poshi As Integer, ByVal mode As Integer) As Integer
    Declare Function BASS_Mixer_ChannelGetPosition Lib "bassmix.dll" Alias "BASS_Mixer_ChannelGetPosition" (ByVal handle As Integer, ByVal mode As Integer) As Integer
    Declare Function BASS_Mixer_ChannelGetLevel Lib "bassmix.dll" Alias "BASS_Mixer_ChannelGetLevel" (ByVal handle As Integer) As Integer
    ''' <summary>
    ''' Two overloads of one entry point: this one takes the destination as a raw address held in an
    ''' Integer, the next takes a Short array, and VB chooses between them by the argument's type.
    ''' </summary>
    Declare Function BASS_Mixer_ChannelGetData Lib "bassmix.dll" Alias "BASS_Mixer_ChannelGetData" (ByVal handle As Integer, ByVal buffer As Integer, ByVal length As Integer) As Integer
    Declare Function BASS_Mixer_ChannelGetData Lib "bassmix.dll" Alias "BASS_Mixer_ChannelGetData" (ByVal handle As Integer, ByVal buffer As Short(), ByVal length As Integer) As Integer
    ''' <summary>
    ''' The callback is passed as an Integer, and user is handed back to it unchanged.
    ''' </summary>
    Declare Function BASS_Mixer_ChannelSetSync64 Lib "bassmix.dll" Alias "BASS_Mixer_ChannelSetSync" (ByVal handle As Integer, ByVal type_ As Integer, ByVal param As Integer, ByVal paramhi As Integer, ByVal proc As Integer, ByVal user As Integer) As Integer
    Declare Function BASS_Mixer_ChannelRemoveSync Lib "bassmix.dll" Alias "BASS_Mixer_ChannelRemoveSync" (ByVal handle As Integer, ByVal sync As Integer) As Integer
    ''' <summary>
    ''' The matrix goes by reference to its first Single; ChannelGetMatrix has the same shape and
    ''' fills the values in.
    ''' </summary>
    Declare Function BASS_Mixer_ChannelSetMatrix Lib "bassmix.dll" Alias "BASS_Mixer_ChannelSetMatrix" (ByVal handle As Integer, ByRef matrix As Single) As Integer
    Declare Function BASS_Mixer_ChannelGetMatrix Lib "bassmix.dll" Alias "BASS_Mixer_ChannelGetMatrix" (ByVal handle As Integer, ByRef matrix As Single) As Integer
    ''' <summary>
    ''' nodes is passed by reference, and count tells the native side how many nodes to read.
    ''' </summary>
    Declare Function BASS_Mixer_ChannelSetEnvelope Lib "bassmix.dll" Alias "BASS_Mixer_ChannelSetEnvelope" (ByVal handle As Integer, ByVal type_ As Integer, ByRef nodes As BASS_MIXER_NODE, ByVal count As Integer) As Integer
    Declare Function BASS_Mixer_ChannelSetEnvelopePos64 Lib "bassmix.dll" Alias "BASS_Mixer_ChannelSetEnvelopePos" (ByVal handle As Integer, ByVal type_ As Integer, ByVal pos As Integer, ByVal poshi As Integer) As Integer
    Declare Function BASS_Mixer_ChannelGetEnvelopePos Lib "bassmix.dll" Alias "BASS_Mixer_ChannelGetEnvelopePos" (ByVal handle As Integer, ByVal type_ As Integer, ByRef value As Single) As Integer
#End Region

#Region "Supplemental Interop"
    ''' <summary>
    ''' Limits start and length to 32 bits by sending 0 as both high halves, e.g. start 44100 and
    ''' length 0 reach the native call as 44100, 0, 0, 0.
    ''' </summary>
    Public Function BASS_Mixer_StreamAddChannelEx(ByVal handle As Integer, ByVal channel As Integer, ByVal flags As Integer, ByVal start As Integer, ByVal length As Integer) As Integer
        Return BASS_Mixer_StreamAddChannelEx64(handle, channel, flags, start, 0, length, 0)
    End Function

    ''' <summary>
    ''' Same pattern for a single position: pos becomes the low half and the high half is 0.
    ''' </summary>
    Public Function BASS_Mixer_ChannelSetPosition(ByVal handle As Integer, ByVal pos As Integer, ByVal mode As Integer) As Integer
        Return BASS_Mixer_ChannelSetPosition64(handle, pos, 0, mode)
    End Function

    ''' <summary>
    ''' param becomes the low half of the 64-bit sync parameter and paramhi is 0.
    ''' </summary>
    Public Function BASS_Mixer_ChannelSetSync(ByVal handle As Integer, ByVal type_ As Integer, ByVal param As Integer, ByVal proc As Integer, ByVal user As Integer) As Integer
        Return BASS_Mixer_ChannelSetSync64(handle, type_, param, 0, proc, user)
    End Function

    ''' <summary>
    ''' Moves an envelope to a 32-bit position by passing 0 as its high half.
    ''' </summary>
    Public Function BASS_Mixer_ChannelSetEnvelopePos(ByVal handle As Integer, ByVal type_ As Integer, ByVal pos As Integer) As Integer
        Return BASS_Mixer_ChannelSetEnvelopePos64(handle, type_, pos, 0)
    End Function
#End Region

End Module
