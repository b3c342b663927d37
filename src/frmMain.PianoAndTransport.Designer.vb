Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents PianoLayoutCtrl As PianoLayoutControl
    Friend WithEvents TimerKeyPresses As System.Windows.Forms.Timer
    Friend WithEvents PanelPianoLayout As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboKeyboarPresets As System.Windows.Forms.ComboBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageChannels As System.Windows.Forms.TabPage
    Friend WithEvents BtnChannel9 As System.Windows.Forms.Button
    Friend WithEvents BtnChannel8 As System.Windows.Forms.Button
    Friend WithEvents BtnChannel7 As System.Windows.Forms.Button
    Friend WithEvents BtnChannel6 As System.Windows.Forms.Button
    Friend WithEvents BtnChannel5 As System.Windows.Forms.Button
    Friend WithEvents BtnChannel1 As System.Windows.Forms.Button
    Friend WithEvents BtnChannel2 As System.Windows.Forms.Button
    Friend WithEvents BtnChannel3 As System.Windows.Forms.Button
    Friend WithEvents BtnChannel4 As System.Windows.Forms.Button
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageChords As System.Windows.Forms.TabPage
    Friend WithEvents TabPageDrumPattern As System.Windows.Forms.TabPage
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnNotesOctave2 As System.Windows.Forms.Button
    Friend WithEvents BtnNotesOctave1 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BtnNotesOctave5 As System.Windows.Forms.Button
    Friend WithEvents BtnNotesOctave4 As System.Windows.Forms.Button
    Friend WithEvents BtnNotesOctave3 As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelChannelPan As System.Windows.Forms.Label
    Friend WithEvents LabelChannelVolume As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TrackBar2 As System.Windows.Forms.TrackBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TrackBar3 As System.Windows.Forms.TrackBar
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents PanelBigButtons As System.Windows.Forms.Panel
    Friend WithEvents BtnForward As System.Windows.Forms.Button
    Friend WithEvents BtnBack As System.Windows.Forms.Button
    Friend WithEvents BtnRewind As System.Windows.Forms.Button
    Friend WithEvents BtnStop As System.Windows.Forms.Button
    Friend WithEvents BtnPlay As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LabelTimePos As System.Windows.Forms.Label
    Friend WithEvents BtnRec As System.Windows.Forms.Button
    Friend WithEvents PanelChordButtons As System.Windows.Forms.Panel
    Friend WithEvents BtnChord7 As System.Windows.Forms.Button
    Friend WithEvents BtnChord6 As System.Windows.Forms.Button
    Friend WithEvents BtnChord5 As System.Windows.Forms.Button
    Friend WithEvents BtnChord4 As System.Windows.Forms.Button

End Class
