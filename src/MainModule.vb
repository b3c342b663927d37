' Holds the application-wide forms, the MIDI output and the active project, and swaps the active
' project. Every project is built on the one shared MIDI output, and the old project is
' deactivated before the new one is activated on the main form.
Imports System.Xml.Serialization
Module MainModule
    Public Const AppTitle As String = "Little Piano"
    Public Const ProjectsDescription As String = "Little Piano Project"
    Public Const ProjectsExtension As String = "*.lpiano"
    Public Const AppVersion As String = "1.3"
    Public frmMainObj As frmMain
    Public frmTestObj As frmTest
    Public Console As frmConsole
    Public App As New AppClass
    Public Global_MidiOutputObj As New MidiApiClass
    Public ActiveProject As ProjectClass

    Public Sub CreateNewProject()
        If ActiveProject IsNot Nothing Then
            ActiveProject.DeactivateProject(frmMainObj)
        End If
        ActiveProject = New ProjectClass(Global_MidiOutputObj)
        ActiveProject.KeyboardPreset = frmMain.DefaultKeyboardPreset
        ActiveProject.ActivateProject(frmMainObj)

        ' Only new projects re-point the test form's pattern editor.
        If frmTestObj IsNot Nothing Then
            frmTestObj.DPatternEditorControl1.Midi = ActiveProject.MidiOutput
        End If
    End Sub

    ''' <summary>
    ''' Loads into a temporary project first, so a failed load leaves the current project active and
    ''' untouched.
    ''' </summary>
    Public Sub LoadProject(ByVal Filename As String)
        Dim TmpProjectObj As New ProjectClass(Global_MidiOutputObj)
        If TmpProjectObj.LoadProject(Filename) = True Then
            If ActiveProject IsNot Nothing Then
                ActiveProject.DeactivateProject(frmMainObj)
            End If
            ActiveProject = TmpProjectObj
            ActiveProject.ActivateProject(frmMainObj)
        End If

    End Sub



End Module
