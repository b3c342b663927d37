''' <summary>
''' WMA file encoder of basswma.dll: 16-bit PCM in, a .wma file out.
''' </summary>
Module BASSwma
    Declare Function BASS_WMA_EncodeOpenFile Lib "basswma.dll" Alias "BASS_WMA_EncodeOpenFile" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal bitrate As Integer, ByVal file As String) As Integer
    Declare Function BASS_WMA_EncodeWrite Lib "basswma.dll" Alias "BASS_WMA_EncodeWrite" (ByVal handle As Integer, ByVal buffer As Short(), ByVal length As Integer) As Integer
    Declare Function BASS_WMA_EncodeClose Lib "basswma.dll" Alias "BASS_WMA_EncodeClose" (ByVal handle As Integer) As Integer
End Module
