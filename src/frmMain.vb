' Main window of a music program. It sets up the drum pattern editor, the application core, the
' keyboard preset list, the chord menu and the pattern list, then starts an empty project and
' opens a project file passed on the command line. When the form closes, it asks about unsaved
' changes and can cancel the close. After the form has closed, it releases the project and the
' application unless ForceShutDown is set.
Imports System

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Const DefaultKeyboardPreset = "Notes and Chords"
    Public Const PositionJumpSECS As Double = 5
    Dim BuyDialogShown As Boolean = False
    Public WithEvents KeyInputObj As KeyboardInputClass
    Private WithEvents project As ProjectClass
    Dim DPatternClosed As Boolean
    Dim LastDPatternSelection As Object

    Dim wSharewareDialog As frmSharewareDialog
    Dim isPlaying As Boolean
    Dim isRecording As Boolean
    Dim ResumeDPatternAfterPlayback As Boolean

    Dim mnuChordSelection As New ContextMenu
    Dim mnuChordEventHandler As New EventHandler(AddressOf MenuChordSelection_Click)
    Dim KeyboardPresetsCol As New Collection
    ' 0-Based: KeyChordSetting(Key)
    ' When it is Nothing means that the keys is regular (Not a chord type key)
    Dim KeyChordSetting(7) As ChEvent_Chord_Class
    Dim ListBox2_Skip_SelectedIndexChanged As Boolean

    Dim ForceShutDown As Boolean = False

    ''' <summary>
    ''' Declared with upper bound 255, so it holds 256 bytes, indexed 0 through 255.
    ''' </summary>
    Dim PrevKeyState(255) As Byte
    Dim RecStartTime As Double
    Dim wBrowser As System.Windows.Forms.WebBrowser
    Private WithEvents wBrowserEvents As SHDocVw.WebBrowser

    Private components As System.ComponentModel.IContainer
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuClearChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnSave As System.Windows.Forms.Button
    Friend WithEvents BtnDECTempo As System.Windows.Forms.Button
    Friend WithEvents BtnINCTempo As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents LabelTempo As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents TimerDialog As System.Windows.Forms.Timer
    Friend WithEvents mnuExportToWMA As System.Windows.Forms.ToolStripMenuItem

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' When ForceShutDown is True, deactivating the project and freeing the application are
        ' both skipped.
        If Not ForceShutDown Then
            DeActivateProject()
            App.FreeApp()
        End If
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The unsaved-changes check runs only when a project is active; with none, closing goes
        ' ahead.
        If Not ActiveProject Is Nothing Then
            ' A False result from the confirmation sets e.Cancel, which keeps the form open and
            ' prevents FormClosed from running.
            If Util_ConfirmIfChanged() = False Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub frmMain_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim CommandLineFileName As String
        Me.Height = Me.Height - 20 'ExtraHeight
        App.Username = "Freeware user"
        DPatternEditorControl1.InitControl()
        DPatternEditorControl1.FileExtension = My.Settings.DrumsPatternExtension
        DPatternEditorControl1.SavePath = Util_Class.GetAbsolutePath(My.Settings.DrumsPatternsPath)
        ' Load Keyboard Presets CONFIG PER SE
        frmMainObj = Me
        App.InitializeApp()
        ' WMA export is disabled whenever App.InitializeApp leaves the Bass library uninitialized.
        If Not App.BassInitialized Then mnuExportToWMA.Enabled = False
        LoadKeyboardPresets()
        ' The combo box lists preset names in the order LoadKeyboardPresets added them to
        ' KeyboardPresetsCol.
        For Each iKeyboardPreset As KeyboardPresetClass In KeyboardPresetsCol
            ComboKeyboarPresets.Items.Add(iKeyboardPreset.PresetName)
        Next iKeyboardPreset
        LoadChordSelectionMenu()
        Update_DPatternsLISTBOX()
        ' A new empty project is created first, so one exists even when no usable file is passed
        ' on the command line.
        CreateNewProject()

        ' Load a project if the file name has been passed as command line argument from Windows
        CommandLineFileName = ""
        ' Only the first argument is kept; for example, with the arguments a.prj and b.prj, only
        ' a.prj is considered and b.prj is ignored.
        For Each iCommandLineArg As String In My.Application.CommandLineArgs
            If CommandLineFileName = "" Then CommandLineFileName = iCommandLineArg
        Next
        ' The project is loaded only if the named file exists; otherwise the new empty project
        ' stays open.
        If FileIO.FileSystem.FileExists(CommandLineFileName) Then LoadProject(CommandLineFileName)
    End Sub

End Class
