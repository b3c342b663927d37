''' <summary>
''' Holds the twelve note names and a table of chord types, each made of a title, a suffix and
''' semitone offsets, and converts between note indices and captions. Util_InitChordTypeList must
''' run before Global_ChordType is read; captions with two spellings are resolved by
''' SingleNote_Mode.
''' </summary>
Module Util_Chords
    Public Global_Notes() As String = {"C", "C#/Db", "D", "D#/Eb", "E", "F", "F#/Gb", "G", "G#/Ab", "A", "A#/Bb", "B"}
    ''' <summary>
    ''' Each entry is "title: suffix: offsets"; a colon inside a title or suffix would shift the
    ''' fields. Major has an empty suffix.
    ''' </summary>
    Private Init_ChordTypeList() As String = {"Major: : 0, 4, 7", _
                                              "Minor: m :0, 3, 7", _
                                              "Diminished: ° : 0, 3, 6"}
    Structure ChordType_Struct
        Dim Title As String
        Dim Suffix As String
        Dim Notes() As Integer
    End Structure
    ''' <summary>
    ''' 31 slots, of which the initializer fills only as many as Init_ChordTypeList has entries; the
    ''' rest keep Notes as Nothing.
    ''' </summary>
    Public Global_ChordType(30) As ChordType_Struct

    Enum SingleNote_Mode_ENUM
        Sharp
        Flat
    End Enum
    Public SingleNote_Mode As SingleNote_Mode_ENUM = SingleNote_Mode_ENUM.Sharp

    Function Get_SingleNote_Caption(ByVal NoteN As Integer) As String
        Dim wStr As String = Global_Notes(NoteN)
        Dim wChar As String
        If InStr(wStr, "/") > 0 Then
            ' The enum value indexes the split: Sharp (0) picks the first spelling, Flat (1) the
            ' second, so note 1 gives "C#" or "Db".
            wChar = Split(wStr, "/")(SingleNote_Mode)
        Else
            wChar = wStr
        End If
        Return wChar
    End Function

    Public Sub Util_InitChordTypeList()
        Dim str As String
        Dim Cont As Integer = 0
        For Each str In Init_ChordTypeList
            Dim splits() As String = Split(str, ":")
            Global_ChordType(Cont).Title = Trim(splits(0))
            Global_ChordType(Cont).Suffix = Trim(splits(1))
            Dim splits2() As String = Split(splits(2), ",")
            ReDim Global_ChordType(Cont).Notes(splits2.GetUpperBound(0))
            For i As Integer = 0 To splits2.GetUpperBound(0)
                ' Strings such as " 4" are converted implicitly to Integer.
                Global_ChordType(Cont).Notes(i) = splits2(i)
            Next
            Cont = Cont + 1
        Next
    End Sub


    ''' <summary>
    ''' Compares every spelling of the caption with every spelling of each note, ignoring case and
    ''' spaces; "db" and "C#" both give 1, and no match gives -1.
    ''' </summary>
    Function Util_GetNoteN_From_Caption(ByVal NoteCaption As String) As Integer
        Dim sNC() As String = Split(LCase(NoteCaption), "/")
        Dim wStr() As String
        For i As Integer = 0 To Global_Notes.GetUpperBound(0)
            wStr = Split(LCase(Global_Notes(i)), "/")
            For i1 As Integer = 0 To sNC.GetUpperBound(0)
                For i2 As Integer = 0 To wStr.GetUpperBound(0)
                    If Trim(sNC(i1)) = Trim(wStr(i2)) Then
                        Return i
                    End If
                Next
            Next
        Next
        Return -1
    End Function

End Module
