' Decides whether the program runs as a time-limited trial or as a registered version. CheckTime
' reads a comma-separated installation record from the local-machine registry, decodes a day,
' month and year by dividing fields by a divisor held in the first field, checks them against a
' checksum field and accepts only if today falls within SharewareDays of that date.
' InitFullVersion loads a user name and key from a registration file into App and hands them to
' ValidKey. ValidKey accepts either a month-limited key checked by ValidTimeKey or a key whose
' digits must match a value computed from the user name. Each check returns False instead of
' throwing on malformed input.
Imports System.Math

Module Protection
    Public Const SharewareDays As Integer = 30 'Numero di giorni con la versione SHAREWARE

    Function CheckTime() As Boolean
        'Verifico che sul registro siano presenti le informazioni sull'ultima installazione
        Dim regist As Microsoft.Win32.RegistryKey
        regist = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Little Piano")
        If Not (regist Is Nothing) Then
            Dim txtInst As String = regist.GetValue("Installation")
            Dim vi As String() = Split(txtInst, ",")
            ' Only a record of exactly nine fields is decoded; fields 1, 3, 5 and 7 are never
            ' read.
            If vi.GetLength(0) = 9 Then
                Dim Al As Integer
                Dim M1 As Single
                Dim G1 As Single
                Dim A1 As Single
                Dim S2 As Single
                Try
                    'i valori codificati hanno un valore casuale nel numero di unità; l'ultima cifra rappresenta "l'unità"
                    Al = Left(vi(0), Len(vi(0)) - 1)
                    G1 = CInt(vi(2)) / Al
                    M1 = CInt(vi(4)) / Al
                    A1 = CInt(vi(6)) / Al + 2000
                    S2 = CInt(vi(8)) / Al
                    ' Each decoded value must divide evenly by the divisor, otherwise the record
                    ' is rejected.
                    If (G1 <> Int(G1)) Or (M1 <> Int(M1)) Or ((A1 <> Int(A1)) Or (S2 <> Int(S2))) Then
                        CheckTime = False
                        Exit Function
                    End If
                    ' Checksum: year offset plus day times 40 plus month times 500 must equal the
                    ' value decoded from the last field.
                    If A1 - 2000 + G1 * 40 + M1 * 500 <> S2 Then
                        CheckTime = False
                        Exit Function
                    End If
                    Dim DX As Date = Date.Today
                    Dim DI As Date = New Date(A1, M1, G1)
                    ' A stored date later than today is rejected; an impossible date already threw
                    ' in New Date and went to the Catch.
                    If DX < DI Then
                        CheckTime = False
                        Exit Function
                    End If
                    ' Example: stored date 1 March, SharewareDays 30. On 31 March, today minus 30
                    ' days is 1 March, not later, so it passes; on 1 April it is 2 March and the
                    ' check fails.
                    If DX.Subtract(New TimeSpan(SharewareDays, 0, 0, 0)) > DI Then
                        CheckTime = False
                        Exit Function
                    End If
                    CheckTime = True
                    Exit Function
                Catch ex As Exception
                    CheckTime = False
                    Exit Function
                End Try
            End If
        End If
        ' Reached when the registry key is absent or the record does not have nine fields.
        CheckTime = False
    End Function

    Public Function InitFullVersion() As Boolean
        Dim wNF As Integer = FreeFile() 'Numero di file da memorizzare
        Dim RegFile As String = Util_Class.GetAbsolutePath("{CommonApplicationData}\Little Piano\reg.dat")

        If My.Computer.FileSystem.FileExists(RegFile) Then
            Try
                'Il formato del file REG.DAT è il seguente:
                'Riga 1:     Nome utente
                'Riga 2:     Chiave
                FileOpen(wNF, RegFile, OpenMode.Input, OpenAccess.Read)
                App.Username = LineInput(wNF)
                App.Key = LineInput(wNF)
            Catch ex As Exception
            Finally
                ' Runs even if FileOpen failed.
                FileClose(wNF)
            End Try


            If ValidKey(App.Username, App.Key) Then
                Return True
            End If
        End If
        Return False
    End Function

    Function ValidKey(ByVal Username As String, ByVal key As String) As Boolean
        ' Upper-casing makes the prefix test case-insensitive; ValidTimeKey compares text
        ' case-insensitively, so it still finds its marker.
        key = UCase(key)

        ' Any conversion error below, such as a key with fewer than four digits, jumps to L0 and
        ' returns False.
        On Error GoTo L0

        If Left(key, Len("LP" & "-")) <> "LP" & "-" Then
            Return False
        End If

        If ValidTimeKey(key) Then
            Return True
        End If

        Dim wkey2 As String
        Dim KY As String
        Dim N As Integer
        Dim t As Integer

        ' Only the digits remain: the last four are the divisor N, the rest is divided by N, and a
        ' fractional quotient never matches.
        wkey2 = RemoveHex(key)
        N = Right(wkey2, 4)
        KY = Left(wkey2, Len(wkey2) - 4)
        KY = KY / N

        t = 0
        For i As Integer = 1 To Len(Username)
            t = t + CInt(Asc(Mid(Username, i, 1)))
        Next i

        ' Example: user name "AB" gives t = 65 + 66 = 131 and N = 131 mod 1000 times 2 = 262.
        N = (t Mod 1000) * Len(Username)
        If N <> KY Then
            Return False
        End If

        Return True
L0:
        Return False
    End Function
    Private Function ValidTimeKey(ByVal Key As String)
        On Error GoTo L0

        Dim bSplits() As String
        ' The key must contain "-mm-" and split into exactly three dash-separated parts.
        If InStr(1, Key, "-mm-", CompareMethod.Text) = 0 Then GoTo L0
        bSplits = Split(Key, "-")
        If UBound(bSplits) <> 2 Then GoTo L0
        Dim s As String = ""
        ' Collects the digits of the third part.
        For i As Integer = 1 To Len(bSplits(2))
            If IsNumeric(Mid(bSplits(2), i, 1)) Then
                s = s & Mid(bSplits(2), i, 1)
            End If
        Next

        ' The first three digits give W; the remaining digits divided by W give the last valid
        ' month. Too few digits or a zero W raise and land at L0.
        Dim W As Integer = Int(Val(Left(s, 3)))
        Dim iMonth As Integer = Int(Val(Right(s, Len(s) - 3)) / W)
        ' Months counted from 2005, e.g. March 2025 is 3 + 20 * 12 = 243; the key stays valid
        ' through that month.
        Dim CurMonth As Integer = Month(Today) + (Year(Today) - 2005) * 12

        If iMonth < CurMonth Then
            MsgBox("You key has expired, please request a new key (free of charge) at: " & vbCrLf & "support@vendor.example", MsgBoxStyle.Exclamation)
            ' Leaves the return value unset, which the If in ValidKey treats as False.
            Exit Function
        End If
        Return True
L0:
        Return False
    End Function
    ''' <summary>
    ''' Keeps only the characters IsNumeric accepts one at a time, dropping the key's letters and
    ''' dashes.
    ''' </summary>
    Private Function RemoveHex(ByVal wString) As String
        Dim wStr As String = ""
        For i As Integer = 1 To Len(wString)
            Dim c As String = Mid(wString, i, 1)
            If IsNumeric(c) Then wStr = wStr & c
        Next
        Return wStr
    End Function

End Module
