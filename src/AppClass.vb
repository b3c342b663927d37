''' <summary>
''' Holds application-wide state and runs startup and shutdown. InitializeApp loads the XML settings
''' and makes the resolved DLL path the working directory. It then starts BASS at 44100 Hz,
''' configures and opens the MIDI output device, builds the chord type list and hooks keyboard input
''' to the main form's handle. FreeApp saves the settings and then releases MIDI output, keyboard
''' input and BASS. The nested settings class reads and writes a flat Settings element in the file
''' that the IniPath setting names.
''' </summary>
Public Class AppClass

    Public Settings As New AppSettingsClass
    Public Username As String
    Public Key As String

    ''' <summary>
    ''' Starts True and is cleared only when BASS_Init returns 0, so it also reads True before
    ''' InitializeApp runs.
    ''' </summary>
    Public BassInitialized As Boolean = True

#Region "Free objects"
    Private Freed As Boolean = False
#End Region

#Region "Application Settings Class"
    Public Class AppSettingsClass
        Public MidiOutputDeviceNAME As String
        Public MidiCompatibilityMode As Boolean = False
        'if the board doesn't accept > 128 velocity value, then set midi compatibility mode to true

        Public Function SaveSettings() As Boolean
            Dim xwMidiSettings As Xml.XmlTextWriter
            Try
                xwMidiSettings = New Xml.XmlTextWriter(Util_Class.GetAbsolutePath(My.Settings.IniPath), System.Text.Encoding.UTF8)
            Catch ex As Exception
                MsgBox("Error saving INI file: " & Chr(13) & Chr(10) & ex.Message & Chr(13) & Chr(10) & My.Settings.IniPath)
                Return False
            End Try

            With xwMidiSettings
                .Formatting = Xml.Formatting.Indented
                .Indentation = 4


                'header document
                .WriteStartDocument()
                .WriteStartElement("Settings")
                .WriteElementString("MidiOutputDeviceNAME", MidiOutputDeviceNAME)
                ' Writes the literal strings "True" or "False", which LoadSettings compares
                ' against exactly.
                .WriteElementString("MidiCompatibilityMode", IIf(MidiCompatibilityMode, "True", "False"))
                'end header document
                .WriteEndDocument()

                'close file 
                .Close()
            End With
            Return True
        End Function

        Public Function LoadSettings() As Boolean
            Dim xrMidiSettings As Xml.XmlTextReader
            Dim tmp As String

            If My.Computer.FileSystem.FileExists(Util_Class.GetAbsolutePath(My.Settings.IniPath)) = False Then
                Return False
            End If

            Try
                xrMidiSettings = New Xml.XmlTextReader(Util_Class.GetAbsolutePath(My.Settings.IniPath))
                ' With no resolver, the reader does not fetch external resources such as DTDs
                ' referenced by the file.
                xrMidiSettings.XmlResolver = Nothing

                ' Skips forward to the Settings start element. If there is none, this loop stops
                ' at end of file and the Read loop below reads nothing.
                While xrMidiSettings.IsStartElement("Settings") = False And xrMidiSettings.EOF = False
                    xrMidiSettings.Read()
                End While

                While xrMidiSettings.Read()
                    'select element
                    If xrMidiSettings.NodeType = Xml.XmlNodeType.Element Then
                        ' Element names are lowercased on both sides, so tag case in the file does
                        ' not matter.
                        tmp = LCase(xrMidiSettings.Name)
                        Select Case tmp
                            Case LCase("MidiOutputDeviceNAME")
                                MidiOutputDeviceNAME = xrMidiSettings.ReadString
                            Case LCase("MidiCompatibilityMode")
                                ' Any value other than exactly "True" loads as False, for example
                                ' "true" or "1".
                                MidiCompatibilityMode = IIf(xrMidiSettings.ReadString = "True", True, False)
                        End Select
                    End If
                End While
            Catch ex As Exception
                MsgBox(ex.Message, , "LoadSettings error")
                If xrMidiSettings IsNot Nothing Then xrMidiSettings.Close()
                Return False
            End Try
            xrMidiSettings.Close()
            Return True
        End Function
    End Class
#End Region


    Public Sub InitializeApp()
        Dim dir As String = Util_Class.GetAbsolutePath(My.Settings.DllPath)

        ' The return value is ignored, so a missing or unreadable file leaves the defaults: an
        ' unset device name and compatibility mode off.
        Settings.LoadSettings()

        ' For a path such as "C:\...", the current drive is switched first so that ChDir acts on
        ' that drive.
        If Mid(dir, 2, 1) = ":" Then ChDrive(dir)
        ChDir(dir)

        Init_UtilModule()

        If BASS_Init(0, 44100, 0, 0, 0) = 0 Then
            BassInitialized = False
        End If

        Global_MidiOutputObj.CompatibilityMode = Settings.MidiCompatibilityMode
        Global_MidiOutputObj.Initialize()
        ' If the saved name cannot be activated, which includes an unset name on first run,
        ' activation is retried with an empty name.
        If Global_MidiOutputObj.ActivateDeviceByName(Settings.MidiOutputDeviceNAME) = False Then
            Global_MidiOutputObj.ActivateDeviceByName("")
        End If

        Util_Chords.Util_InitChordTypeList()
        KeyboardInputClass.Initialize(CInt(frmMainObj.Handle), 0)

    End Sub

    Public Sub FreeApp()
        'settings
        Settings.SaveSettings()


        Global_MidiOutputObj.Free()

        KeyboardInputClass.Free()

        BASS_Free()
    End Sub

End Class
