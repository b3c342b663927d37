' Benchmarks the DLS synth: each click rebuilds it from the GM sound bank, holds triads on fifteen
' channels, times fifteen renders into one buffer and shows the milliseconds.
Imports MiniPiano.DLS
Class frmSynthTest

    Dim Synth As DLS.DLS_Synth


    Private Sub BtnTestSpeed_Click(sender As Object, e As EventArgs) Handles btnTestSpeed.Click


        Static bOpen As Boolean = False

        If bOpen = False Then
            bOpen = True
        End If

        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.AboveNormal

        ' Stops any synth left from an earlier click before replacing it.
        If Synth IsNot Nothing Then
            Synth.StopSynth()
        End If

        Synth = New DLS.DLS_Synth(16, DLS.DLS_Synth.SynthMode_ENUM.RenderInt16Array)
        Synth.Open_DLSFile("C:\Windows\System32\drivers\gm.dls")

        For k As Integer = 0 To 15

            ' Channel 9 is General MIDI percussion, so it is skipped; the others take patch 26+k.
            If k <> 9 Then
                Synth.msgSetInstrument(k, Synth.GetInstrument_ID_byPatchN(0, 26 + k, False, "", False))

                For z = 0 To 2
                    ' Even channels play notes 48, 52 and 55, and odd ones an octave up (60, 64,
                    ' 67).
                    Synth.msgNoteOn(k, 48 + (k Mod 2) * 12, 120)
                    Synth.msgNoteOn(k, 52 + (k Mod 2) * 12, 110)
                    Synth.msgNoteOn(k, 55 + (k Mod 2) * 12, 100)
                Next

            End If
        Next

        Dim pcmData(200000) As Int16


        Dim sw As Stopwatch = Stopwatch.StartNew
        sw.Start()

        For rr As Integer = 0 To 14

            Synth.WriteToBuffer(pcmData, 3150)
        Next
        sw.Stop()

        Label1.Text = sw.ElapsedMilliseconds.ToString


        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Normal
    End Sub


    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Synth IsNot Nothing Then Synth.StopSynth()
    End Sub
End Class
