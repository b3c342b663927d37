''' <summary>
''' Entry points of bass.dll; handles, flags and return values are all passed as Integer.
''' </summary>
Module BASS
    Public Const BASS_DATA_AVAILABLE = 0        ' ChannelGetData length: query how much data is buffered
    Public Const BASS_STREAM_DECODE = &H200000  ' decode only: the stream is read, not played

    Declare Function BASS_Init Lib "bass.dll" Alias "BASS_Init" (ByVal device As Integer, ByVal freq As Integer, ByVal flags As Integer, ByVal win As Integer, ByVal clsid As Integer) As Integer
    Declare Function BASS_Free Lib "bass.dll" Alias "BASS_Free" () As Integer
    Declare Function BASS_ChannelPlay Lib "bass.dll" Alias "BASS_ChannelPlay" (ByVal handle As Integer, ByVal restart As Integer) As Integer
    Declare Function BASS_StreamCreate Lib "bass.dll" Alias "BASS_StreamCreate" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal proc As Integer, ByVal user As Integer) As Integer
    Declare Function BASS_StreamPutData Lib "bass.dll" Alias "BASS_StreamPutData" (ByVal handle As Integer, ByVal buffer As Short(), ByVal length As Integer) As Integer
    Declare Function BASS_ChannelGetData Lib "bass.dll" Alias "BASS_ChannelGetData" (ByVal handle As Integer, ByVal buffer As Integer, ByVal length As Integer) As Integer
    Declare Function BASS_ChannelLock Lib "bass.dll" Alias "BASS_ChannelLock" (ByVal handle As Integer, ByVal lock As Integer) As Integer
    Declare Function BASS_ChannelSetFX Lib "bass.dll" Alias "BASS_ChannelSetFX" (ByVal handle As Integer, ByVal type_ As Integer, ByVal priority As Integer) As Integer
    Declare Function BASS_ChannelRemoveFX Lib "bass.dll" Alias "BASS_ChannelRemoveFX" (ByVal handle As Integer, ByVal fx As Integer) As Integer
End Module
