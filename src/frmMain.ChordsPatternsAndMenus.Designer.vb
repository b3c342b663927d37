Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents BtnChord3 As System.Windows.Forms.Button
    Friend WithEvents BtnChord2 As System.Windows.Forms.Button
    Friend WithEvents BtnChord1 As System.Windows.Forms.Button
    Friend WithEvents LblChord1 As System.Windows.Forms.Label
    Friend WithEvents LblChord7 As System.Windows.Forms.Label
    Friend WithEvents LblChord6 As System.Windows.Forms.Label
    Friend WithEvents LblChord5 As System.Windows.Forms.Label
    Friend WithEvents LblChord4 As System.Windows.Forms.Label
    Friend WithEvents LblChord3 As System.Windows.Forms.Label
    Friend WithEvents LblChord2 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents BtnChordOctave5 As System.Windows.Forms.Button
    Friend WithEvents BtnChordOctave4 As System.Windows.Forms.Button
    Friend WithEvents BtnChordOctave3 As System.Windows.Forms.Button
    Friend WithEvents BtnChordOctave2 As System.Windows.Forms.Button
    Friend WithEvents BtnChordOctave1 As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents BtnChannel10 As System.Windows.Forms.Button
    Friend WithEvents Item1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChkRecOverwrite As CheckBox
    Friend WithEvents TmrPlayer As Timer
    Friend WithEvents btnDP_Delete As Button
    Friend WithEvents btnDP_Edit As Button
    Friend WithEvents btnDP_CreateNew As Button
    Friend WithEvents ListBox2 As ListBox
    Friend WithEvents TabPagePatternEditor As TabPage
    Friend WithEvents DPatternEditorControl1 As DPatternEditorControl
    Friend WithEvents btnDP_Play As Button
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuNewFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuOpenFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuExportToMidi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectMidiDevice As System.Windows.Forms.ToolStripMenuItem
End Class
