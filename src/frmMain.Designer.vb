Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.TimerKeyPresses = New System.Windows.Forms.Timer(Me.components)
        Me.PanelPianoLayout = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtnNotesOctave5 = New System.Windows.Forms.Button()
        Me.BtnNotesOctave4 = New System.Windows.Forms.Button()
        Me.BtnNotesOctave3 = New System.Windows.Forms.Button()
        Me.BtnNotesOctave2 = New System.Windows.Forms.Button()
        Me.BtnNotesOctave1 = New System.Windows.Forms.Button()
        Me.ComboKeyboarPresets = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageChannels = New System.Windows.Forms.TabPage()
        Me.BtnChannel10 = New System.Windows.Forms.Button()
        Me.BtnChannel9 = New System.Windows.Forms.Button()
        Me.BtnChannel8 = New System.Windows.Forms.Button()
        Me.BtnChannel7 = New System.Windows.Forms.Button()
        Me.BtnChannel6 = New System.Windows.Forms.Button()
        Me.BtnChannel1 = New System.Windows.Forms.Button()
        Me.BtnChannel2 = New System.Windows.Forms.Button()
        Me.BtnChannel3 = New System.Windows.Forms.Button()
        Me.BtnChannel5 = New System.Windows.Forms.Button()
        Me.BtnChannel4 = New System.Windows.Forms.Button()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPageChords = New System.Windows.Forms.TabPage()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.BtnChordOctave5 = New System.Windows.Forms.Button()
        Me.BtnChordOctave4 = New System.Windows.Forms.Button()
        Me.BtnChordOctave3 = New System.Windows.Forms.Button()
        Me.BtnChordOctave2 = New System.Windows.Forms.Button()
        Me.BtnChordOctave1 = New System.Windows.Forms.Button()
        Me.PanelChordButtons = New System.Windows.Forms.Panel()
        Me.LblChord7 = New System.Windows.Forms.Label()
        Me.LblChord6 = New System.Windows.Forms.Label()
        Me.LblChord5 = New System.Windows.Forms.Label()
        Me.LblChord4 = New System.Windows.Forms.Label()
        Me.LblChord3 = New System.Windows.Forms.Label()
        Me.LblChord2 = New System.Windows.Forms.Label()
        Me.LblChord1 = New System.Windows.Forms.Label()
        Me.BtnChord7 = New System.Windows.Forms.Button()
        Me.BtnChord6 = New System.Windows.Forms.Button()
        Me.BtnChord5 = New System.Windows.Forms.Button()
        Me.BtnChord4 = New System.Windows.Forms.Button()
        Me.BtnChord3 = New System.Windows.Forms.Button()
        Me.BtnChord2 = New System.Windows.Forms.Button()
        Me.BtnChord1 = New System.Windows.Forms.Button()
        Me.TabPageDrumPattern = New System.Windows.Forms.TabPage()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.btnDP_Delete = New System.Windows.Forms.Button()
        Me.btnDP_Edit = New System.Windows.Forms.Button()
        Me.btnDP_CreateNew = New System.Windows.Forms.Button()
        Me.btnDP_Play = New System.Windows.Forms.Button()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.TabPagePatternEditor = New System.Windows.Forms.TabPage()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LabelChannelPan = New System.Windows.Forms.Label()
        Me.LabelChannelVolume = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TrackBar2 = New System.Windows.Forms.TrackBar()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TrackBar3 = New System.Windows.Forms.TrackBar()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.PanelBigButtons = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.LabelTempo = New System.Windows.Forms.Label()
        Me.BtnDECTempo = New System.Windows.Forms.Button()
        Me.BtnINCTempo = New System.Windows.Forms.Button()
        Me.ChkRecOverwrite = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LabelTimePos = New System.Windows.Forms.Label()
        Me.BtnRec = New System.Windows.Forms.Button()
        Me.BtnForward = New System.Windows.Forms.Button()
        Me.BtnBack = New System.Windows.Forms.Button()
        Me.BtnRewind = New System.Windows.Forms.Button()
        Me.BtnStop = New System.Windows.Forms.Button()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.BtnPlay = New System.Windows.Forms.Button()
        Me.TmrPlayer = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuNewFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuOpenFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuExportToMidi = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportToWMA = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRedo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuClearChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectMidiDevice = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.TimerDialog = New System.Windows.Forms.Timer(Me.components)
        Me.DPatternEditorControl1 = New MiniPiano.DPatternEditorControl()
        Me.PianoLayoutCtrl = New MiniPiano.PianoLayoutControl()
        Me.PanelPianoLayout.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageChannels.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPageChords.SuspendLayout()
        Me.PanelChordButtons.SuspendLayout()
        Me.TabPageDrumPattern.SuspendLayout()
        Me.TabPagePatternEditor.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.TrackBar2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.TrackBar3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBigButtons.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelPianoLayout
        '
        Me.PanelPianoLayout.BackColor = System.Drawing.Color.Transparent
        Me.PanelPianoLayout.Controls.Add(Me.Label3)
        Me.PanelPianoLayout.Controls.Add(Me.BtnNotesOctave5)
        Me.PanelPianoLayout.Controls.Add(Me.BtnNotesOctave4)
        Me.PanelPianoLayout.Controls.Add(Me.BtnNotesOctave3)
        Me.PanelPianoLayout.Controls.Add(Me.BtnNotesOctave2)
        Me.PanelPianoLayout.Controls.Add(Me.BtnNotesOctave1)
        Me.PanelPianoLayout.Controls.Add(Me.ComboKeyboarPresets)
        Me.PanelPianoLayout.Controls.Add(Me.PianoLayoutCtrl)
        Me.PanelPianoLayout.Controls.Add(Me.Label1)
        Me.PanelPianoLayout.Location = New System.Drawing.Point(148, 168)
        Me.PanelPianoLayout.Name = "PanelPianoLayout"
        Me.PanelPianoLayout.Size = New System.Drawing.Size(715, 173)
        Me.PanelPianoLayout.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(506, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Octave:"
        '
        'BtnNotesOctave5
        '
        Me.BtnNotesOctave5.Location = New System.Drawing.Point(674, 5)
        Me.BtnNotesOctave5.Name = "BtnNotesOctave5"
        Me.BtnNotesOctave5.Size = New System.Drawing.Size(28, 21)
        Me.BtnNotesOctave5.TabIndex = 5
        Me.BtnNotesOctave5.Tag = "BtnNotesOctave: 5"
        Me.BtnNotesOctave5.Text = "5"
        Me.BtnNotesOctave5.UseVisualStyleBackColor = True
        '
        'BtnNotesOctave4
        '
        Me.BtnNotesOctave4.Location = New System.Drawing.Point(644, 5)
        Me.BtnNotesOctave4.Name = "BtnNotesOctave4"
        Me.BtnNotesOctave4.Size = New System.Drawing.Size(28, 21)
        Me.BtnNotesOctave4.TabIndex = 4
        Me.BtnNotesOctave4.Tag = "BtnNotesOctave: 4"
        Me.BtnNotesOctave4.Text = "4"
        Me.BtnNotesOctave4.UseVisualStyleBackColor = True
        '
        'BtnNotesOctave3
        '
        Me.BtnNotesOctave3.Location = New System.Drawing.Point(614, 5)
        Me.BtnNotesOctave3.Name = "BtnNotesOctave3"
        Me.BtnNotesOctave3.Size = New System.Drawing.Size(28, 21)
        Me.BtnNotesOctave3.TabIndex = 3
        Me.BtnNotesOctave3.Tag = "BtnNotesOctave: 3"
        Me.BtnNotesOctave3.Text = "3"
        Me.BtnNotesOctave3.UseVisualStyleBackColor = True
        '
        'BtnNotesOctave2
        '
        Me.BtnNotesOctave2.Location = New System.Drawing.Point(584, 5)
        Me.BtnNotesOctave2.Name = "BtnNotesOctave2"
        Me.BtnNotesOctave2.Size = New System.Drawing.Size(28, 21)
        Me.BtnNotesOctave2.TabIndex = 2
        Me.BtnNotesOctave2.Tag = "BtnNotesOctave: 2"
        Me.BtnNotesOctave2.Text = "2"
        Me.BtnNotesOctave2.UseVisualStyleBackColor = True
        '
        'BtnNotesOctave1
        '
        Me.BtnNotesOctave1.Location = New System.Drawing.Point(554, 5)
        Me.BtnNotesOctave1.Name = "BtnNotesOctave1"
        Me.BtnNotesOctave1.Size = New System.Drawing.Size(28, 21)
        Me.BtnNotesOctave1.TabIndex = 1
        Me.BtnNotesOctave1.Tag = "BtnNotesOctave: 1"
        Me.BtnNotesOctave1.Text = "1"
        Me.BtnNotesOctave1.UseVisualStyleBackColor = True
        '
        'ComboKeyboarPresets
        '
        Me.ComboKeyboarPresets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboKeyboarPresets.FormattingEnabled = True
        Me.ComboKeyboarPresets.Location = New System.Drawing.Point(98, 5)
        Me.ComboKeyboarPresets.MaxLength = 30
        Me.ComboKeyboarPresets.Name = "ComboKeyboarPresets"
        Me.ComboKeyboarPresets.Size = New System.Drawing.Size(168, 21)
        Me.ComboKeyboarPresets.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Keyboard Mode:"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageChannels)
        Me.TabControl1.Location = New System.Drawing.Point(2, 109)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(142, 464)
        Me.TabControl1.TabIndex = 11
        '
        'TabPageChannels
        '
        Me.TabPageChannels.Controls.Add(Me.BtnChannel10)
        Me.TabPageChannels.Controls.Add(Me.BtnChannel9)
        Me.TabPageChannels.Controls.Add(Me.BtnChannel8)
        Me.TabPageChannels.Controls.Add(Me.BtnChannel7)
        Me.TabPageChannels.Controls.Add(Me.BtnChannel6)
        Me.TabPageChannels.Controls.Add(Me.BtnChannel1)
        Me.TabPageChannels.Controls.Add(Me.BtnChannel2)
        Me.TabPageChannels.Controls.Add(Me.BtnChannel3)
        Me.TabPageChannels.Controls.Add(Me.BtnChannel5)
        Me.TabPageChannels.Controls.Add(Me.BtnChannel4)
        Me.TabPageChannels.Location = New System.Drawing.Point(4, 22)
        Me.TabPageChannels.Name = "TabPageChannels"
        Me.TabPageChannels.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageChannels.Size = New System.Drawing.Size(134, 438)
        Me.TabPageChannels.TabIndex = 0
        Me.TabPageChannels.Text = "Channels"
        Me.TabPageChannels.UseVisualStyleBackColor = True
        '
        'BtnChannel10
        '
        Me.BtnChannel10.BackColor = System.Drawing.SystemColors.Control
        Me.BtnChannel10.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BtnChannel10.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChannel10.Location = New System.Drawing.Point(7, 375)
        Me.BtnChannel10.Name = "BtnChannel10"
        Me.BtnChannel10.Size = New System.Drawing.Size(121, 38)
        Me.BtnChannel10.TabIndex = 30
        Me.BtnChannel10.Tag = "BtnChannel: 9"
        Me.BtnChannel10.Text = "Percussion"
        Me.BtnChannel10.UseVisualStyleBackColor = False
        '
        'BtnChannel9
        '
        Me.BtnChannel9.BackColor = System.Drawing.SystemColors.Control
        Me.BtnChannel9.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BtnChannel9.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChannel9.Location = New System.Drawing.Point(7, 334)
        Me.BtnChannel9.Name = "BtnChannel9"
        Me.BtnChannel9.Size = New System.Drawing.Size(121, 38)
        Me.BtnChannel9.TabIndex = 29
        Me.BtnChannel9.Tag = "BtnChannel: 8"
        Me.BtnChannel9.Text = "1: Piano"
        Me.BtnChannel9.UseVisualStyleBackColor = False
        '
        'BtnChannel8
        '
        Me.BtnChannel8.BackColor = System.Drawing.SystemColors.Control
        Me.BtnChannel8.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BtnChannel8.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChannel8.Location = New System.Drawing.Point(7, 293)
        Me.BtnChannel8.Name = "BtnChannel8"
        Me.BtnChannel8.Size = New System.Drawing.Size(121, 38)
        Me.BtnChannel8.TabIndex = 28
        Me.BtnChannel8.Tag = "BtnChannel: 7"
        Me.BtnChannel8.Text = " 1: Piano"
        Me.BtnChannel8.UseVisualStyleBackColor = False
        '
        'BtnChannel7
        '
        Me.BtnChannel7.BackColor = System.Drawing.SystemColors.Control
        Me.BtnChannel7.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BtnChannel7.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChannel7.Location = New System.Drawing.Point(7, 252)
        Me.BtnChannel7.Name = "BtnChannel7"
        Me.BtnChannel7.Size = New System.Drawing.Size(121, 38)
        Me.BtnChannel7.TabIndex = 27
        Me.BtnChannel7.Tag = "BtnChannel: 6"
        Me.BtnChannel7.Text = " 1: Piano"
        Me.BtnChannel7.UseVisualStyleBackColor = False
        '
        'BtnChannel6
        '
        Me.BtnChannel6.BackColor = System.Drawing.SystemColors.Control
        Me.BtnChannel6.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BtnChannel6.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChannel6.Location = New System.Drawing.Point(7, 211)
        Me.BtnChannel6.Name = "BtnChannel6"
        Me.BtnChannel6.Size = New System.Drawing.Size(121, 38)
        Me.BtnChannel6.TabIndex = 26
        Me.BtnChannel6.Tag = "BtnChannel: 5"
        Me.BtnChannel6.Text = " 1: Piano"
        Me.BtnChannel6.UseVisualStyleBackColor = False
        '
        'BtnChannel1
        '
        Me.BtnChannel1.BackColor = System.Drawing.SystemColors.Control
        Me.BtnChannel1.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BtnChannel1.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChannel1.Location = New System.Drawing.Point(7, 6)
        Me.BtnChannel1.Name = "BtnChannel1"
        Me.BtnChannel1.Size = New System.Drawing.Size(121, 38)
        Me.BtnChannel1.TabIndex = 21
        Me.BtnChannel1.Tag = "BtnChannel: 0"
        Me.BtnChannel1.Text = " 1: Piano"
        Me.BtnChannel1.UseVisualStyleBackColor = False
        '
        'BtnChannel2
        '
        Me.BtnChannel2.BackColor = System.Drawing.SystemColors.Control
        Me.BtnChannel2.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BtnChannel2.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChannel2.Location = New System.Drawing.Point(7, 47)
        Me.BtnChannel2.Name = "BtnChannel2"
        Me.BtnChannel2.Size = New System.Drawing.Size(121, 38)
        Me.BtnChannel2.TabIndex = 22
        Me.BtnChannel2.Tag = "BtnChannel: 1"
        Me.BtnChannel2.Text = " 2: Strings"
        Me.BtnChannel2.UseVisualStyleBackColor = False
        '
        'BtnChannel3
        '
        Me.BtnChannel3.BackColor = System.Drawing.SystemColors.Control
        Me.BtnChannel3.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BtnChannel3.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChannel3.Location = New System.Drawing.Point(8, 88)
        Me.BtnChannel3.Name = "BtnChannel3"
        Me.BtnChannel3.Size = New System.Drawing.Size(121, 38)
        Me.BtnChannel3.TabIndex = 23
        Me.BtnChannel3.Tag = "BtnChannel: 2"
        Me.BtnChannel3.Text = " 3: Violin"
        Me.BtnChannel3.UseVisualStyleBackColor = False
        '
        'BtnChannel5
        '
        Me.BtnChannel5.BackColor = System.Drawing.SystemColors.Control
        Me.BtnChannel5.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BtnChannel5.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChannel5.Location = New System.Drawing.Point(7, 170)
        Me.BtnChannel5.Name = "BtnChannel5"
        Me.BtnChannel5.Size = New System.Drawing.Size(121, 38)
        Me.BtnChannel5.TabIndex = 25
        Me.BtnChannel5.Tag = "BtnChannel: 4"
        Me.BtnChannel5.Text = " 1: Piano"
        Me.BtnChannel5.UseVisualStyleBackColor = False
        '
        'BtnChannel4
        '
        Me.BtnChannel4.BackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel4.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BtnChannel4.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel4.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnChannel4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChannel4.Location = New System.Drawing.Point(7, 129)
        Me.BtnChannel4.Name = "BtnChannel4"
        Me.BtnChannel4.Size = New System.Drawing.Size(121, 38)
        Me.BtnChannel4.TabIndex = 24
        Me.BtnChannel4.Tag = "BtnChannel: 3"
        Me.BtnChannel4.Text = " 1: Piano"
        Me.BtnChannel4.UseVisualStyleBackColor = False
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPageChords)
        Me.TabControl2.Controls.Add(Me.TabPageDrumPattern)
        Me.TabControl2.Controls.Add(Me.TabPagePatternEditor)
        Me.TabControl2.Location = New System.Drawing.Point(148, 347)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(495, 226)
        Me.TabControl2.TabIndex = 12
        '
        'TabPageChords
        '
        Me.TabPageChords.Controls.Add(Me.Label18)
        Me.TabPageChords.Controls.Add(Me.Label17)
        Me.TabPageChords.Controls.Add(Me.BtnChordOctave5)
        Me.TabPageChords.Controls.Add(Me.BtnChordOctave4)
        Me.TabPageChords.Controls.Add(Me.BtnChordOctave3)
        Me.TabPageChords.Controls.Add(Me.BtnChordOctave2)
        Me.TabPageChords.Controls.Add(Me.BtnChordOctave1)
        Me.TabPageChords.Controls.Add(Me.PanelChordButtons)
        Me.TabPageChords.Location = New System.Drawing.Point(4, 22)
        Me.TabPageChords.Name = "TabPageChords"
        Me.TabPageChords.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageChords.Size = New System.Drawing.Size(487, 200)
        Me.TabPageChords.TabIndex = 0
        Me.TabPageChords.Text = "Chords"
        Me.TabPageChords.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(3, 14)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(33, 13)
        Me.Label18.TabIndex = 10
        Me.Label18.Text = "Keys:"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(280, 9)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(45, 13)
        Me.Label17.TabIndex = 9
        Me.Label17.Text = "Octave:"
        '
        'BtnChordOctave5
        '
        Me.BtnChordOctave5.Location = New System.Drawing.Point(448, 6)
        Me.BtnChordOctave5.Name = "BtnChordOctave5"
        Me.BtnChordOctave5.Size = New System.Drawing.Size(28, 21)
        Me.BtnChordOctave5.TabIndex = 35
        Me.BtnChordOctave5.Tag = "BtnChordOctave: 5"
        Me.BtnChordOctave5.Text = "5"
        Me.BtnChordOctave5.UseVisualStyleBackColor = True
        '
        'BtnChordOctave4
        '
        Me.BtnChordOctave4.Location = New System.Drawing.Point(418, 6)
        Me.BtnChordOctave4.Name = "BtnChordOctave4"
        Me.BtnChordOctave4.Size = New System.Drawing.Size(28, 21)
        Me.BtnChordOctave4.TabIndex = 34
        Me.BtnChordOctave4.Tag = "BtnChordOctave: 4"
        Me.BtnChordOctave4.Text = "4"
        Me.BtnChordOctave4.UseVisualStyleBackColor = True
        '
        'BtnChordOctave3
        '
        Me.BtnChordOctave3.Location = New System.Drawing.Point(388, 6)
        Me.BtnChordOctave3.Name = "BtnChordOctave3"
        Me.BtnChordOctave3.Size = New System.Drawing.Size(28, 21)
        Me.BtnChordOctave3.TabIndex = 33
        Me.BtnChordOctave3.Tag = "BtnChordOctave: 3"
        Me.BtnChordOctave3.Text = "3"
        Me.BtnChordOctave3.UseVisualStyleBackColor = True
        '
        'BtnChordOctave2
        '
        Me.BtnChordOctave2.Location = New System.Drawing.Point(358, 6)
        Me.BtnChordOctave2.Name = "BtnChordOctave2"
        Me.BtnChordOctave2.Size = New System.Drawing.Size(28, 21)
        Me.BtnChordOctave2.TabIndex = 32
        Me.BtnChordOctave2.Tag = "BtnChordOctave: 2"
        Me.BtnChordOctave2.Text = "2"
        Me.BtnChordOctave2.UseVisualStyleBackColor = True
        '
        'BtnChordOctave1
        '
        Me.BtnChordOctave1.Location = New System.Drawing.Point(328, 6)
        Me.BtnChordOctave1.Name = "BtnChordOctave1"
        Me.BtnChordOctave1.Size = New System.Drawing.Size(28, 21)
        Me.BtnChordOctave1.TabIndex = 31
        Me.BtnChordOctave1.Tag = "BtnChordOctave: 1"
        Me.BtnChordOctave1.Text = "1"
        Me.BtnChordOctave1.UseVisualStyleBackColor = True
        '
        'PanelChordButtons
        '
        Me.PanelChordButtons.BackColor = System.Drawing.SystemColors.Control
        Me.PanelChordButtons.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelChordButtons.Controls.Add(Me.LblChord7)
        Me.PanelChordButtons.Controls.Add(Me.LblChord6)
        Me.PanelChordButtons.Controls.Add(Me.LblChord5)
        Me.PanelChordButtons.Controls.Add(Me.LblChord4)
        Me.PanelChordButtons.Controls.Add(Me.LblChord3)
        Me.PanelChordButtons.Controls.Add(Me.LblChord2)
        Me.PanelChordButtons.Controls.Add(Me.LblChord1)
        Me.PanelChordButtons.Controls.Add(Me.BtnChord7)
        Me.PanelChordButtons.Controls.Add(Me.BtnChord6)
        Me.PanelChordButtons.Controls.Add(Me.BtnChord5)
        Me.PanelChordButtons.Controls.Add(Me.BtnChord4)
        Me.PanelChordButtons.Controls.Add(Me.BtnChord3)
        Me.PanelChordButtons.Controls.Add(Me.BtnChord2)
        Me.PanelChordButtons.Controls.Add(Me.BtnChord1)
        Me.PanelChordButtons.Location = New System.Drawing.Point(5, 30)
        Me.PanelChordButtons.Name = "PanelChordButtons"
        Me.PanelChordButtons.Size = New System.Drawing.Size(476, 109)
        Me.PanelChordButtons.TabIndex = 0
        '
        'LblChord7
        '
        Me.LblChord7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblChord7.Location = New System.Drawing.Point(395, 76)
        Me.LblChord7.Name = "LblChord7"
        Me.LblChord7.Size = New System.Drawing.Size(60, 16)
        Me.LblChord7.TabIndex = 1
        Me.LblChord7.Tag = "LblChord: 7"
        Me.LblChord7.Text = "Bdim"
        Me.LblChord7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblChord6
        '
        Me.LblChord6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblChord6.Location = New System.Drawing.Point(330, 76)
        Me.LblChord6.Name = "LblChord6"
        Me.LblChord6.Size = New System.Drawing.Size(60, 16)
        Me.LblChord6.TabIndex = 1
        Me.LblChord6.Tag = "LblChord: 6"
        Me.LblChord6.Text = "Am"
        Me.LblChord6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblChord5
        '
        Me.LblChord5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblChord5.Location = New System.Drawing.Point(265, 76)
        Me.LblChord5.Name = "LblChord5"
        Me.LblChord5.Size = New System.Drawing.Size(60, 16)
        Me.LblChord5.TabIndex = 1
        Me.LblChord5.Tag = "LblChord: 5"
        Me.LblChord5.Text = "G"
        Me.LblChord5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblChord4
        '
        Me.LblChord4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblChord4.Location = New System.Drawing.Point(200, 76)
        Me.LblChord4.Name = "LblChord4"
        Me.LblChord4.Size = New System.Drawing.Size(60, 16)
        Me.LblChord4.TabIndex = 1
        Me.LblChord4.Tag = "LblChord: 4"
        Me.LblChord4.Text = "F"
        Me.LblChord4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblChord3
        '
        Me.LblChord3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblChord3.Location = New System.Drawing.Point(132, 76)
        Me.LblChord3.Name = "LblChord3"
        Me.LblChord3.Size = New System.Drawing.Size(60, 16)
        Me.LblChord3.TabIndex = 1
        Me.LblChord3.Tag = "LblChord: 3"
        Me.LblChord3.Text = "Em"
        Me.LblChord3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblChord2
        '
        Me.LblChord2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblChord2.Location = New System.Drawing.Point(66, 76)
        Me.LblChord2.Name = "LblChord2"
        Me.LblChord2.Size = New System.Drawing.Size(60, 16)
        Me.LblChord2.TabIndex = 1
        Me.LblChord2.Tag = "LblChord: 2"
        Me.LblChord2.Text = "Dm"
        Me.LblChord2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblChord1
        '
        Me.LblChord1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblChord1.Location = New System.Drawing.Point(3, 76)
        Me.LblChord1.Name = "LblChord1"
        Me.LblChord1.Size = New System.Drawing.Size(60, 16)
        Me.LblChord1.TabIndex = 1
        Me.LblChord1.Tag = "LblChord: 1"
        Me.LblChord1.Text = "C"
        Me.LblChord1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'BtnChord7
        '
        Me.BtnChord7.BackColor = System.Drawing.Color.DodgerBlue
        Me.BtnChord7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChord7.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChord7.Location = New System.Drawing.Point(398, 15)
        Me.BtnChord7.Name = "BtnChord7"
        Me.BtnChord7.Size = New System.Drawing.Size(59, 58)
        Me.BtnChord7.TabIndex = 42
        Me.BtnChord7.Tag = "BtnChord: 7"
        Me.BtnChord7.Text = "M"
        Me.BtnChord7.UseVisualStyleBackColor = False
        '
        'BtnChord6
        '
        Me.BtnChord6.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChord6.Location = New System.Drawing.Point(333, 15)
        Me.BtnChord6.Name = "BtnChord6"
        Me.BtnChord6.Size = New System.Drawing.Size(59, 58)
        Me.BtnChord6.TabIndex = 41
        Me.BtnChord6.Tag = "BtnChord: 6"
        Me.BtnChord6.Text = "N"
        Me.BtnChord6.UseVisualStyleBackColor = True
        '
        'BtnChord5
        '
        Me.BtnChord5.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChord5.Location = New System.Drawing.Point(268, 15)
        Me.BtnChord5.Name = "BtnChord5"
        Me.BtnChord5.Size = New System.Drawing.Size(59, 58)
        Me.BtnChord5.TabIndex = 40
        Me.BtnChord5.Tag = "BtnChord: 5"
        Me.BtnChord5.Text = "B"
        Me.BtnChord5.UseVisualStyleBackColor = True
        '
        'BtnChord4
        '
        Me.BtnChord4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnChord4.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChord4.Location = New System.Drawing.Point(203, 15)
        Me.BtnChord4.Name = "BtnChord4"
        Me.BtnChord4.Size = New System.Drawing.Size(59, 58)
        Me.BtnChord4.TabIndex = 39
        Me.BtnChord4.Tag = "BtnChord: 4"
        Me.BtnChord4.Text = "V"
        Me.BtnChord4.UseVisualStyleBackColor = True
        '
        'BtnChord3
        '
        Me.BtnChord3.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChord3.Location = New System.Drawing.Point(135, 15)
        Me.BtnChord3.Name = "BtnChord3"
        Me.BtnChord3.Size = New System.Drawing.Size(59, 58)
        Me.BtnChord3.TabIndex = 38
        Me.BtnChord3.Tag = "BtnChord: 3"
        Me.BtnChord3.Text = "C"
        Me.BtnChord3.UseVisualStyleBackColor = True
        '
        'BtnChord2
        '
        Me.BtnChord2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChord2.Location = New System.Drawing.Point(69, 15)
        Me.BtnChord2.Name = "BtnChord2"
        Me.BtnChord2.Size = New System.Drawing.Size(59, 58)
        Me.BtnChord2.TabIndex = 37
        Me.BtnChord2.Tag = "BtnChord: 2"
        Me.BtnChord2.Text = "X"
        Me.BtnChord2.UseVisualStyleBackColor = True
        '
        'BtnChord1
        '
        Me.BtnChord1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChord1.Location = New System.Drawing.Point(4, 15)
        Me.BtnChord1.Name = "BtnChord1"
        Me.BtnChord1.Size = New System.Drawing.Size(59, 58)
        Me.BtnChord1.TabIndex = 36
        Me.BtnChord1.Tag = "BtnChord: 1"
        Me.BtnChord1.Text = "Z"
        Me.BtnChord1.UseVisualStyleBackColor = True
        '
        'TabPageDrumPattern
        '
        Me.TabPageDrumPattern.Controls.Add(Me.Label9)
        Me.TabPageDrumPattern.Controls.Add(Me.CheckBox1)
        Me.TabPageDrumPattern.Controls.Add(Me.btnDP_Delete)
        Me.TabPageDrumPattern.Controls.Add(Me.btnDP_Edit)
        Me.TabPageDrumPattern.Controls.Add(Me.btnDP_CreateNew)
        Me.TabPageDrumPattern.Controls.Add(Me.btnDP_Play)
        Me.TabPageDrumPattern.Controls.Add(Me.ListBox2)
        Me.TabPageDrumPattern.Location = New System.Drawing.Point(4, 22)
        Me.TabPageDrumPattern.Name = "TabPageDrumPattern"
        Me.TabPageDrumPattern.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDrumPattern.Size = New System.Drawing.Size(487, 200)
        Me.TabPageDrumPattern.TabIndex = 1
        Me.TabPageDrumPattern.Text = "Drum Pattern"
        Me.TabPageDrumPattern.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(323, 124)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(158, 58)
        Me.Label9.TabIndex = 3
        Me.Label9.Text = "To change the speed of the selected pattern, change the Tempo in the top bar of t" & _
    "he window"
        '
        'CheckBox1
        '
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Location = New System.Drawing.Point(326, 19)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(155, 35)
        Me.CheckBox1.TabIndex = 45
        Me.CheckBox1.Text = "Automatically play selected pattern"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'btnDP_Delete
        '
        Me.btnDP_Delete.Location = New System.Drawing.Point(210, 156)
        Me.btnDP_Delete.Name = "btnDP_Delete"
        Me.btnDP_Delete.Size = New System.Drawing.Size(94, 26)
        Me.btnDP_Delete.TabIndex = 48
        Me.btnDP_Delete.Text = "Delete"
        Me.btnDP_Delete.UseVisualStyleBackColor = True
        '
        'btnDP_Edit
        '
        Me.btnDP_Edit.Location = New System.Drawing.Point(211, 100)
        Me.btnDP_Edit.Name = "btnDP_Edit"
        Me.btnDP_Edit.Size = New System.Drawing.Size(94, 26)
        Me.btnDP_Edit.TabIndex = 47
        Me.btnDP_Edit.Text = "Edit"
        Me.btnDP_Edit.UseVisualStyleBackColor = True
        '
        'btnDP_CreateNew
        '
        Me.btnDP_CreateNew.Location = New System.Drawing.Point(211, 67)
        Me.btnDP_CreateNew.Name = "btnDP_CreateNew"
        Me.btnDP_CreateNew.Size = New System.Drawing.Size(94, 26)
        Me.btnDP_CreateNew.TabIndex = 46
        Me.btnDP_CreateNew.Text = "Create new"
        Me.btnDP_CreateNew.UseVisualStyleBackColor = True
        '
        'btnDP_Play
        '
        Me.btnDP_Play.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDP_Play.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnDP_Play.Image = My.Resources.Resources.PlayICON
        Me.btnDP_Play.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDP_Play.Location = New System.Drawing.Point(211, 22)
        Me.btnDP_Play.Name = "btnDP_Play"
        Me.btnDP_Play.Size = New System.Drawing.Size(94, 26)
        Me.btnDP_Play.TabIndex = 44
        Me.btnDP_Play.Text = "Play"
        Me.btnDP_Play.UseVisualStyleBackColor = True
        '
        'ListBox2
        '
        Me.ListBox2.FormattingEnabled = True
        Me.ListBox2.Location = New System.Drawing.Point(15, 22)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.Size = New System.Drawing.Size(189, 160)
        Me.ListBox2.Sorted = True
        Me.ListBox2.TabIndex = 43
        '
        'TabPagePatternEditor
        '
        Me.TabPagePatternEditor.Controls.Add(Me.DPatternEditorControl1)
        Me.TabPagePatternEditor.Location = New System.Drawing.Point(4, 22)
        Me.TabPagePatternEditor.Name = "TabPagePatternEditor"
        Me.TabPagePatternEditor.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPagePatternEditor.Size = New System.Drawing.Size(487, 200)
        Me.TabPagePatternEditor.TabIndex = 2
        Me.TabPagePatternEditor.Text = "Pattern Editor"
        Me.TabPagePatternEditor.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(657, 383)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(206, 186)
        Me.ListBox1.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(653, 367)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Instrument:"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.Panel2.Controls.Add(Me.LabelChannelPan)
        Me.Panel2.Controls.Add(Me.LabelChannelVolume)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.TrackBar2)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.TrackBar1)
        Me.Panel2.Location = New System.Drawing.Point(149, 111)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(494, 53)
        Me.Panel2.TabIndex = 7
        '
        'LabelChannelPan
        '
        Me.LabelChannelPan.Location = New System.Drawing.Point(445, 12)
        Me.LabelChannelPan.Name = "LabelChannelPan"
        Me.LabelChannelPan.Size = New System.Drawing.Size(43, 30)
        Me.LabelChannelPan.TabIndex = 1
        Me.LabelChannelPan.Text = "100% Left"
        '
        'LabelChannelVolume
        '
        Me.LabelChannelVolume.AutoSize = True
        Me.LabelChannelVolume.Location = New System.Drawing.Point(210, 12)
        Me.LabelChannelVolume.Name = "LabelChannelVolume"
        Me.LabelChannelVolume.Size = New System.Drawing.Size(33, 13)
        Me.LabelChannelVolume.TabIndex = 1
        Me.LabelChannelVolume.Text = "100%"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(258, 12)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Pan:"
        '
        'TrackBar2
        '
        Me.TrackBar2.LargeChange = 10
        Me.TrackBar2.Location = New System.Drawing.Point(293, 5)
        Me.TrackBar2.Maximum = 200
        Me.TrackBar2.Name = "TrackBar2"
        Me.TrackBar2.Size = New System.Drawing.Size(150, 45)
        Me.TrackBar2.TabIndex = 8
        Me.TrackBar2.TickFrequency = 20
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Volume:"
        '
        'TrackBar1
        '
        Me.TrackBar1.LargeChange = 10
        Me.TrackBar1.Location = New System.Drawing.Point(58, 5)
        Me.TrackBar1.Maximum = 100
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(150, 45)
        Me.TrackBar1.TabIndex = 7
        Me.TrackBar1.TickFrequency = 10
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TrackBar3)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Location = New System.Drawing.Point(675, 100)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(188, 63)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Master Volume"
        '
        'TrackBar3
        '
        Me.TrackBar3.LargeChange = 10
        Me.TrackBar3.Location = New System.Drawing.Point(5, 17)
        Me.TrackBar3.Maximum = 100
        Me.TrackBar3.Name = "TrackBar3"
        Me.TrackBar3.Size = New System.Drawing.Size(150, 45)
        Me.TrackBar3.TabIndex = 9
        Me.TrackBar3.TickFrequency = 10
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(152, 24)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(33, 13)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "100%"
        '
        'PanelBigButtons
        '
        Me.PanelBigButtons.BackColor = System.Drawing.SystemColors.ControlLight
        Me.PanelBigButtons.Controls.Add(Me.Label7)
        Me.PanelBigButtons.Controls.Add(Me.Panel3)
        Me.PanelBigButtons.Controls.Add(Me.BtnDECTempo)
        Me.PanelBigButtons.Controls.Add(Me.BtnINCTempo)
        Me.PanelBigButtons.Controls.Add(Me.ChkRecOverwrite)
        Me.PanelBigButtons.Controls.Add(Me.Panel1)
        Me.PanelBigButtons.Controls.Add(Me.BtnRec)
        Me.PanelBigButtons.Controls.Add(Me.BtnForward)
        Me.PanelBigButtons.Controls.Add(Me.BtnBack)
        Me.PanelBigButtons.Controls.Add(Me.BtnRewind)
        Me.PanelBigButtons.Controls.Add(Me.BtnStop)
        Me.PanelBigButtons.Controls.Add(Me.BtnSave)
        Me.PanelBigButtons.Controls.Add(Me.BtnPlay)
        Me.PanelBigButtons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.PanelBigButtons.Location = New System.Drawing.Point(3, 27)
        Me.PanelBigButtons.Name = "PanelBigButtons"
        Me.PanelBigButtons.Size = New System.Drawing.Size(859, 72)
        Me.PanelBigButtons.TabIndex = 9
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(751, 17)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(72, 13)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "Tempo (BPM)"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.LabelTempo)
        Me.Panel3.Location = New System.Drawing.Point(750, 34)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(70, 26)
        Me.Panel3.TabIndex = 4
        '
        'LabelTempo
        '
        Me.LabelTempo.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTempo.Location = New System.Drawing.Point(-2, -2)
        Me.LabelTempo.Name = "LabelTempo"
        Me.LabelTempo.Size = New System.Drawing.Size(70, 26)
        Me.LabelTempo.TabIndex = 0
        Me.LabelTempo.Text = "120"
        Me.LabelTempo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnDECTempo
        '
        Me.BtnDECTempo.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnDECTempo.Location = New System.Drawing.Point(710, 34)
        Me.BtnDECTempo.Name = "BtnDECTempo"
        Me.BtnDECTempo.Size = New System.Drawing.Size(33, 26)
        Me.BtnDECTempo.TabIndex = 20
        Me.BtnDECTempo.Tag = "-4"
        Me.BtnDECTempo.Text = "-"
        Me.ToolTip1.SetToolTip(Me.BtnDECTempo, "Decrease tempo")
        Me.BtnDECTempo.UseVisualStyleBackColor = True
        '
        'BtnINCTempo
        '
        Me.BtnINCTempo.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnINCTempo.Location = New System.Drawing.Point(676, 34)
        Me.BtnINCTempo.Name = "BtnINCTempo"
        Me.BtnINCTempo.Size = New System.Drawing.Size(33, 26)
        Me.BtnINCTempo.TabIndex = 19
        Me.BtnINCTempo.Tag = "4"
        Me.BtnINCTempo.Text = " +"
        Me.ToolTip1.SetToolTip(Me.BtnINCTempo, "Increase tempo")
        Me.BtnINCTempo.UseVisualStyleBackColor = True
        '
        'ChkRecOverwrite
        '
        Me.ChkRecOverwrite.AutoSize = True
        Me.ChkRecOverwrite.BackColor = System.Drawing.Color.Transparent
        Me.ChkRecOverwrite.Location = New System.Drawing.Point(595, 17)
        Me.ChkRecOverwrite.Name = "ChkRecOverwrite"
        Me.ChkRecOverwrite.Size = New System.Drawing.Size(71, 17)
        Me.ChkRecOverwrite.TabIndex = 18
        Me.ChkRecOverwrite.Text = "Overwrite"
        Me.ChkRecOverwrite.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.LabelTimePos)
        Me.Panel1.Location = New System.Drawing.Point(401, 10)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(119, 51)
        Me.Panel1.TabIndex = 1
        '
        'LabelTimePos
        '
        Me.LabelTimePos.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTimePos.Location = New System.Drawing.Point(-2, 6)
        Me.LabelTimePos.Name = "LabelTimePos"
        Me.LabelTimePos.Size = New System.Drawing.Size(120, 37)
        Me.LabelTimePos.TabIndex = 0
        Me.LabelTimePos.Text = "12:34"
        Me.LabelTimePos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnRec
        '
        Me.BtnRec.BackColor = System.Drawing.Color.Transparent
        Me.BtnRec.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnRec.Image = CType(resources.GetObject("BtnRec.Image"), System.Drawing.Image)
        Me.BtnRec.Location = New System.Drawing.Point(532, 8)
        Me.BtnRec.Name = "BtnRec"
        Me.BtnRec.Size = New System.Drawing.Size(55, 54)
        Me.BtnRec.TabIndex = 17
        Me.BtnRec.Text = "Record"
        Me.BtnRec.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnRec.UseVisualStyleBackColor = False
        '
        'BtnForward
        '
        Me.BtnForward.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnForward.Image = CType(resources.GetObject("BtnForward.Image"), System.Drawing.Image)
        Me.BtnForward.Location = New System.Drawing.Point(334, 8)
        Me.BtnForward.Name = "BtnForward"
        Me.BtnForward.Size = New System.Drawing.Size(58, 54)
        Me.BtnForward.TabIndex = 16
        Me.BtnForward.Text = "Forward"
        Me.BtnForward.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnForward.UseVisualStyleBackColor = True
        '
        'BtnBack
        '
        Me.BtnBack.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnBack.Image = CType(resources.GetObject("BtnBack.Image"), System.Drawing.Image)
        Me.BtnBack.Location = New System.Drawing.Point(282, 8)
        Me.BtnBack.Name = "BtnBack"
        Me.BtnBack.Size = New System.Drawing.Size(51, 54)
        Me.BtnBack.TabIndex = 15
        Me.BtnBack.Text = "Back"
        Me.BtnBack.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnBack.UseVisualStyleBackColor = True
        '
        'BtnRewind
        '
        Me.BtnRewind.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnRewind.Image = CType(resources.GetObject("BtnRewind.Image"), System.Drawing.Image)
        Me.BtnRewind.Location = New System.Drawing.Point(225, 8)
        Me.BtnRewind.Name = "BtnRewind"
        Me.BtnRewind.Size = New System.Drawing.Size(56, 54)
        Me.BtnRewind.TabIndex = 14
        Me.BtnRewind.Text = "Rewind"
        Me.BtnRewind.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnRewind.UseVisualStyleBackColor = True
        '
        'BtnStop
        '
        Me.BtnStop.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnStop.Image = CType(resources.GetObject("BtnStop.Image"), System.Drawing.Image)
        Me.BtnStop.Location = New System.Drawing.Point(145, 8)
        Me.BtnStop.Name = "BtnStop"
        Me.BtnStop.Size = New System.Drawing.Size(51, 54)
        Me.BtnStop.TabIndex = 13
        Me.BtnStop.Text = "Stop"
        Me.BtnStop.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnStop.UseVisualStyleBackColor = True
        '
        'BtnSave
        '
        Me.BtnSave.Image = CType(resources.GetObject("BtnSave.Image"), System.Drawing.Image)
        Me.BtnSave.Location = New System.Drawing.Point(12, 8)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(51, 54)
        Me.BtnSave.TabIndex = 11
        Me.BtnSave.Text = "Save"
        Me.BtnSave.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnSave.UseVisualStyleBackColor = True
        '
        'BtnPlay
        '
        Me.BtnPlay.BackColor = System.Drawing.Color.Transparent
        Me.BtnPlay.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnPlay.Image = CType(resources.GetObject("BtnPlay.Image"), System.Drawing.Image)
        Me.BtnPlay.Location = New System.Drawing.Point(88, 8)
        Me.BtnPlay.Name = "BtnPlay"
        Me.BtnPlay.Size = New System.Drawing.Size(51, 54)
        Me.BtnPlay.TabIndex = 12
        Me.BtnPlay.Text = "Play"
        Me.BtnPlay.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnPlay.UseVisualStyleBackColor = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(869, 24)
        Me.MenuStrip1.TabIndex = 10
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuNewFile, Me.MnuOpenFile, Me.MnuSave, Me.MnuSaveAs, Me.MnuSeparator1, Me.MnuExportToMidi, Me.mnuExportToWMA, Me.MnuSeparator2, Me.MnuExit})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'MnuNewFile
        '
        Me.MnuNewFile.Image = My.Resources.Resources.newICON
        Me.MnuNewFile.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.MnuNewFile.Name = "MnuNewFile"
        Me.MnuNewFile.Size = New System.Drawing.Size(237, 22)
        Me.MnuNewFile.Text = "New"
        '
        'MnuOpenFile
        '
        Me.MnuOpenFile.Image = My.Resources.Resources.openICON
        Me.MnuOpenFile.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.MnuOpenFile.Name = "MnuOpenFile"
        Me.MnuOpenFile.Size = New System.Drawing.Size(237, 22)
        Me.MnuOpenFile.Text = "Open..."
        '
        'MnuSave
        '
        Me.MnuSave.Image = My.Resources.Resources.saveICON
        Me.MnuSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.MnuSave.Name = "MnuSave"
        Me.MnuSave.Size = New System.Drawing.Size(237, 22)
        Me.MnuSave.Text = "Save"
        '
        'MnuSaveAs
        '
        Me.MnuSaveAs.Name = "MnuSaveAs"
        Me.MnuSaveAs.Size = New System.Drawing.Size(237, 22)
        Me.MnuSaveAs.Text = "Save as..."
        '
        'MnuSeparator1
        '
        Me.MnuSeparator1.Name = "MnuSeparator1"
        Me.MnuSeparator1.Size = New System.Drawing.Size(234, 6)
        '
        'MnuExportToMidi
        '
        Me.MnuExportToMidi.Name = "MnuExportToMidi"
        Me.MnuExportToMidi.Size = New System.Drawing.Size(237, 22)
        Me.MnuExportToMidi.Text = "Export to Midi File"
        '
        'mnuExportToWMA
        '
        Me.mnuExportToWMA.Name = "mnuExportToWMA"
        Me.mnuExportToWMA.Size = New System.Drawing.Size(237, 22)
        Me.mnuExportToWMA.Text = "Export to Windows Media Audio"
        '
        'MnuSeparator2
        '
        Me.MnuSeparator2.Name = "MnuSeparator2"
        Me.MnuSeparator2.Size = New System.Drawing.Size(234, 6)
        '
        'MnuExit
        '
        Me.MnuExit.Name = "MnuExit"
        Me.MnuExit.Size = New System.Drawing.Size(237, 22)
        Me.MnuExit.Text = "Exit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUndo, Me.mnuRedo, Me.ToolStripMenuItem2, Me.mnuClearChannel})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'mnuUndo
        '
        Me.mnuUndo.Image = My.Resources.Resources.undoICON
        Me.mnuUndo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuUndo.Name = "mnuUndo"
        Me.mnuUndo.Size = New System.Drawing.Size(150, 22)
        Me.mnuUndo.Text = "Undo"
        '
        'mnuRedo
        '
        Me.mnuRedo.Image = My.Resources.Resources.redoICON
        Me.mnuRedo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuRedo.Name = "mnuRedo"
        Me.mnuRedo.Size = New System.Drawing.Size(150, 22)
        Me.mnuRedo.Text = "Redo"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(147, 6)
        '
        'mnuClearChannel
        '
        Me.mnuClearChannel.Image = My.Resources.Resources.clearICON
        Me.mnuClearChannel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuClearChannel.Name = "mnuClearChannel"
        Me.mnuClearChannel.Size = New System.Drawing.Size(150, 22)
        Me.mnuClearChannel.Text = "Clear channel"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSelectMidiDevice})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(56, 20)
        Me.OptionsToolStripMenuItem.Text = "Options"
        '
        'mnuSelectMidiDevice
        '
        Me.mnuSelectMidiDevice.Image = My.Resources.Resources.midiICON
        Me.mnuSelectMidiDevice.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuSelectMidiDevice.Name = "mnuSelectMidiDevice"
        Me.mnuSelectMidiDevice.Size = New System.Drawing.Size(187, 28)
        Me.mnuSelectMidiDevice.Text = "Select midi device..."
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem, Me.ToolStripMenuItem1, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.ContentsToolStripMenuItem.Text = "Contents..."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(138, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.AboutToolStripMenuItem.Text = "About..."
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(3, 576)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(320, 15)
        Me.LinkLabel1.TabIndex = 13
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Freeware version. If you like the software, please buy it."
        '
        'TimerDialog
        '
        Me.TimerDialog.Interval = 1000
        '
        'DPatternEditorControl1
        '
        Me.DPatternEditorControl1.AllowEdit = True
        Me.DPatternEditorControl1.AllowPlayback = True
        Me.DPatternEditorControl1.AllowSave = True
        Me.DPatternEditorControl1.BPM = 60!
        Me.DPatternEditorControl1.CloseButtonVisible = False
        Me.DPatternEditorControl1.DefaultName = Nothing
        Me.DPatternEditorControl1.Location = New System.Drawing.Point(9, 8)
        Me.DPatternEditorControl1.Name = "DPatternEditorControl1"
        Me.DPatternEditorControl1.Size = New System.Drawing.Size(471, 186)
        Me.DPatternEditorControl1.SliderBackcolor = System.Drawing.SystemColors.ControlLightLight
        Me.DPatternEditorControl1.TabIndex = 49
        '
        'PianoLayoutCtrl
        '
        Me.PianoLayoutCtrl.BlackKeysHeight = 60
        Me.PianoLayoutCtrl.Location = New System.Drawing.Point(7, 32)
        Me.PianoLayoutCtrl.MidiStartNote = 24
        Me.PianoLayoutCtrl.Name = "PianoLayoutCtrl"
        Me.PianoLayoutCtrl.Size = New System.Drawing.Size(705, 130)
        Me.PianoLayoutCtrl.TabIndex = 0
        Me.PianoLayoutCtrl.TotalOctaves = 5
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(869, 596)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.PanelBigButtons)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.TabControl2)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.PanelPianoLayout)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Little Piano"
        Me.PanelPianoLayout.ResumeLayout(False)
        Me.PanelPianoLayout.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageChannels.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPageChords.ResumeLayout(False)
        Me.TabPageChords.PerformLayout()
        Me.PanelChordButtons.ResumeLayout(False)
        Me.TabPageDrumPattern.ResumeLayout(False)
        Me.TabPagePatternEditor.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.TrackBar2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.TrackBar3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBigButtons.ResumeLayout(False)
        Me.PanelBigButtons.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
