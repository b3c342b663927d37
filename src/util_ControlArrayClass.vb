' Gathers the Buttons and Labels whose Tag reads "name:index" for a given name into an array
' indexed by that number, like a control array. LBound and UBound report the lowest and highest
' index found; gaps hold Nothing.
Imports System.Windows.Forms.Control

Public Class Util_ControlArrayClass
    ''' <summary>
    ''' Starts with 21 slots and grows when a larger index appears.
    ''' </summary>
    Private ControlsArray(20) As Object
    Private wLbound, wUbound As Integer

    Public ReadOnly Property UBound() As Integer
        Get
            Return wUbound
        End Get
    End Property

    Public ReadOnly Property LBound() As Integer
        Get
            Return wLbound
        End Get
    End Property

    Public Sub New(ByVal ControlsCollection As ControlCollection, ByVal ControlTag As String)
        ' With no matching control, UBound stays -1 and LBound 1000000.
        wUbound = -1
        wLbound = 1000000
        For Each c In ControlsCollection
            Dim Caption As String = ""
            If TypeOf c Is Button Then Caption = CType(c, Button).Tag
            If TypeOf c Is Label Then Caption = CType(c, Label).Tag
            ' Untagged controls give Nothing, which equals "" here, so they are skipped.
            If Caption <> "" Then
                Dim wSplitter As New Util_TagSplitter(Caption, ":")
                If LCase(Trim(wSplitter.Par1)) = LCase(ControlTag) Then
                    ' A non-numeric index throws; a duplicate index keeps the later control.
                    Dim n As Integer = Trim(wSplitter.Par2)
                    If n > ControlsArray.GetUpperBound(0) Then
                        ' Grows to ten beyond the index, e.g. index 25 gives upper bound 35.
                        ReDim Preserve ControlsArray(n + 10)
                    End If
                    If n > wUbound Then wUbound = n
                    If n < wLbound Then wLbound = n
                    ControlsArray(n) = c
                End If
            End If
        Next
    End Sub

    Public Function GetObject(ByVal Index As Integer) As Object
        Return ControlsArray(Index)
    End Function

    ''' <summary>
    ''' Throws if the slot holds a Label.
    ''' </summary>
    Public Function GetButton(ByVal Index As Integer) As Button
        Return CType(ControlsArray(Index), Button)
    End Function


End Class
