' Builds one instrument from a DLS "ins " list, reading its name, its MIDI bank and program, its
' articulation block and its regions. The constructor takes the chunk index by reference and walks
' the chunks under the list. When it returns, the caller's index points past them, which is what
' lets the collection loader skip its own increment.
Namespace DLS
Public Class DLS_Instrument
        ''' <summary>
        ''' The drum flag is the top bit of the bank field, so a bank that reads as a negative
        ''' Integer carries it.
        ''' </summary>
        Private Const F_INSTRUMENT_DRUMS = &H80000000UI

        Public Regions As New Collection
        Private pName As String
        Private pIsDrums As Boolean = False
        Private pMidiBank As Integer
        Private pMidiInstrumentN As Integer
        Public art1 As Art1_Class 'Articulation Parameters
        Private pID As Integer
        Private pOwnerID As Integer
 
        Public ReadOnly Property OwnerID As Integer
            Get
                Return pOwnerID
            End Get
        End Property

        Public ReadOnly Property ID As Integer
            Get
                Return pID
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return pName
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return pName
        End Function

        Public ReadOnly Property isDrums As Boolean
            Get
                Return pIsDrums
            End Get
        End Property

        Public ReadOnly Property MidiBank As Integer
            Get
                Return pMidiBank
            End Get
        End Property

        Public ReadOnly Property MidiInstrumentN As Integer
            Get
                Return pMidiInstrumentN
            End Get
        End Property
 
        Sub New(f As RiffParserClass, ByRef wI As Integer, wID As Integer, OwnerID As Integer)
            pID = wID
            pOwnerID = OwnerID
            Dim ParentChunk As Integer = wI
            While (f.ValidChunk(wI) And f.IsParent(wI, ParentChunk))

                Select Case f(wI).ID
                    Case "INAM"
                        f.ReadAllChunkData_ToString(wI, pName, f(wI).DataSize - 1)
                    Case "LIST"
                        If f(wI).ExtraId = "rgn " Then
                            ' The region constructor receives wI by reference and is relied on to
                            ' move it past the "rgn " list; that is why Continue While skips the
                            ' increment. Regions are added without keys, so they are reached only
                            ' by position or enumeration.
                            Regions.Add(New DLS_Instrument_REGION(f, wI), , , )
                            Continue While
                        End If
                    Case "insh"
                        f.ReadData_SetPosition(wI)
                        ' Discards the first field of the header, which comes before the bank and
                        ' instrument fields in the DLS layout.
                        f.ReadData_Int32(Nothing)
                        f.ReadData_Int32(pMidiBank)
                        f.ReadData_Int32(pMidiInstrumentN)
                        If (pMidiBank And F_INSTRUMENT_DRUMS) <> 0 Then pIsDrums = True
                    Case "art1"
                        ' When more than one art1 chunk is present, only the last one is kept.
                        art1 = New Art1_Class(f, wI)
                    Case Else
                        'Unknown Chunk
                End Select
                wI += 1
            End While

            ' VB treats Nothing as equal to "", so this also covers an instrument that has no INAM
            ' chunk.
            If pName = "" Then pName = "Unknown"
 
        End Sub

    End Class
End Namespace
