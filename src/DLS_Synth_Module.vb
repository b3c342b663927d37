Imports MiniPiano.DLS
Module DLS_Synth_Module

    ''' <summary>
    ''' Bounds are inclusive, so wSize + 1 elements are written; values stay below 20000, within
    ''' Int16 range.
    ''' </summary>
    Public Sub TestWrite16(wSize As Integer)

        Dim asd(wSize) As Int16, t As Integer
        t = Environment.TickCount

        For d As Integer = 0 To wSize
            asd(d) = CDbl(Rnd() * 20000)
        Next

        Dim tt As Integer = Environment.TickCount - t

    End Sub

    Public Sub TestWrite32(wSize As Integer)

        Dim asd(wSize) As Int32, t As Integer
        t = Environment.TickCount

        For d As Integer = 0 To wSize
            asd(d) = CDbl(Rnd() * 20000)
        Next

        Dim tt As Integer = Environment.TickCount - t

    End Sub

End Module
