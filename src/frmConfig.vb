''' <summary>
''' Options > Select MIDI device: lists the output devices; OK activates the chosen one and keeps
''' its name in the settings, Cancel changes nothing.
''' </summary>
Public Class frmConfig
    Inherits System.Windows.Forms.Form

    Friend WithEvents ListDevices As New ListBox With {.Location = New Point(12, 30), .Size = New Size(300, 110)}
    Friend WithEvents LabelDevices As New Label With {.Text = "MIDI output device:", .AutoSize = True, .Location = New Point(12, 10)}
    Friend WithEvents BtnOK As New Button With {.Text = "OK", .Location = New Point(156, 150)}
    Friend WithEvents BtnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(237, 150)}

    Public Sub New()
        Text = "Select MIDI device"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(324, 185)
        Controls.AddRange(New Control() {LabelDevices, ListDevices, BtnOK, BtnCancel})
        AcceptButton = BtnOK
        CancelButton = BtnCancel
    End Sub

    Private Sub frmConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ListDevices.Items.Clear()
        For Each OutputDev In Global_MidiOutputObj.OutputDeviceInfo
            If OutputDev.Description = "" Then Continue For
            ListDevices.Items.Add(OutputDev.Description)
            If OutputDev.Index = Global_MidiOutputObj.ActivatedDevice Then ListDevices.SelectedIndex = ListDevices.Items.Count - 1
        Next
    End Sub

    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        ' The list holds only listed device names, so the lookup by name finds the chosen one.
        If ListDevices.SelectedItem IsNot Nothing AndAlso Global_MidiOutputObj.ActivateDeviceByName(ListDevices.SelectedItem) Then
            App.Settings.MidiOutputDeviceNAME = ListDevices.SelectedItem
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
