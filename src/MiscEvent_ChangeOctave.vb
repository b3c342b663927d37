''' <summary>
''' Immutable event that says which octave, chords or notes, to set and to what value; the copy
''' constructor lets KeyboardSetupClass.GetKeyEvent hand out fresh instances.
''' </summary>
Public Class MiscEvent_ChangeOctave
    Public Enum TargetEnum As Integer
        Chords = 0
        Notes = 1
    End Enum

    Private wTarget As TargetEnum
    Private wOctave As Integer

    Public Sub New(ByVal Target As TargetEnum, ByVal Octave As Integer)
        wTarget = Target
        wOctave = Octave
    End Sub

    Public Sub New(ByVal SrcObj As MiscEvent_ChangeOctave)
        wTarget = SrcObj.Target
        wOctave = SrcObj.Octave
    End Sub

    Public ReadOnly Property Target() As TargetEnum
        Get
            Return wTarget
        End Get
    End Property

    Public ReadOnly Property Octave() As Integer
        Get
            Return wOctave
        End Get
    End Property

End Class
