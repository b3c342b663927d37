' Times filling a 16-bit or a 32-bit integer array with random values, reading
' Environment.TickCount before and after the loop.
Imports MiniPiano.DLS
Module DLS_Synth_Module

    Public Sub TestWrite16(wSize As Integer)

        Dim Values(wSize) As Int16, StartTick As Integer
        StartTick = Environment.TickCount

        ' Indexes 0 to wSize cover all wSize+1 elements, and values below 20000 fit Int16.
        For d As Integer = 0 To wSize
            Values(d) = CDbl(Rnd() * 20000)
        Next

        Dim ElapsedMS As Integer = Environment.TickCount - StartTick

    End Sub

    Public Sub TestWrite32(wSize As Integer)

        Dim Values(wSize) As Int32, StartTick As Integer
        StartTick = Environment.TickCount

        For d As Integer = 0 To wSize
            Values(d) = CDbl(Rnd() * 20000)
        Next

        Dim ElapsedMS As Integer = Environment.TickCount - StartTick

    End Sub

End Module
