' Defines fixed 16-bit codes for connection destinations, sources and source transforms, each enum
' backed by UShort, plus a structure holding a signed low and high bound.
Namespace DLS
    Public Enum art1_Destinations As UShort
        ' Destination, table 9.4 pg 60
        CONN_DST_NONE = &H0
        CONN_DST_ATTENUATION = &H1
        CONN_DST_RESERVED = &H2
        CONN_DST_PITCH = &H3
        CONN_DST_PAN = &H4

        ''' <summary>
        ''' Grouped destinations keep their block in the high byte (&amp;H1xx LFO, &amp;H2xx EG1,
        ''' &amp;H3xx EG2), while the low byte keeps counting across blocks, so EG2 starts at
        ''' &amp;H0A.
        ''' </summary>
        CONN_DST_LFO_FREQUENCY = &H104
        CONN_DST_LFO_STARTDELAY = &H105
        CONN_DST_EG1_ATTACKTIME = &H206
        CONN_DST_EG1_DECAYTIME = &H207
        CONN_DST_EG1_RESERVED = &H208
        CONN_DST_EG1_RELEASETIME = &H209
        CONN_DST_EG1_SUSTAINLEVEL = &H20A
        CONN_DST_EG2_ATTACKTIME = &H30A
        CONN_DST_EG2_DECAYTIME = &H30B
        CONN_DST_EG2_RESERVED = &H30C
        CONN_DST_EG2_RELEASETIME = &H30D
        CONN_DST_EG2_SUSTAINLEVEL = &H30E
    End Enum

    Public Enum art1_Sources As UShort
        ' Sources, table 9.6 pg 62 
        CONN_SRC_NONE = &H0
        CONN_SRC_LFO = &H1
        CONN_SRC_KEYONVELOCITY = &H2
        CONN_SRC_KEYNUMBER = &H3
        CONN_SRC_EG1 = &H4
        CONN_SRC_EG2 = &H5
        CONN_SRC_PITCHWHEEL = &H6

        ''' <summary>
        ''' Controller sources set bit &amp;H80 and put the controller number in the low bits, e.g.
        ''' CC10 gives &amp;H80 + 10 = &amp;H8A.
        ''' </summary>
        CONN_SRC_CC1 = &H81 'controllerCC 1 (modulation Wheel) 
        CONN_SRC_CC7 = &H87 'controllerCC 7 (volume) 
        CONN_SRC_CC10 = &H8A 'controllerCC 10 (pan) 
        CONN_SRC_CC11 = &H8B 'controllerCC 11 (expression) 
    End Enum

    Public Enum art1_Transforms As UShort
        ' Source Transforms, table 9.7 pg 63
        CONN_TRN_NONE = &H0
        CONN_TRN_CONCAVE = &H1
    End Enum

    Public Structure RangeStruct
        ' a range of values
        Dim Low As Short
        Dim High As Short
    End Structure

End Namespace
