''' <summary>
''' Asks the user to buy the program.
''' </summary>
Public Class frmSharewareDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The label sizes itself to the message text, and the OK button sits at a fixed point below it
    ''' inside the 330 by 85 client area.
    ''' </summary>
    Friend WithEvents LabelMessage As New Label With {.Text = "Please buy " & AppTitle & " to support its development.", .AutoSize = True, .Location = New Point(12, 15)}
    Friend WithEvents BtnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(130, 50)}

    Public Sub New()
        Text = AppTitle
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(330, 85)
        Controls.AddRange(New Control() {LabelMessage, BtnOK})
        ' With AcceptButton set, Enter presses OK, and OK's DialogResult closes the dialog when it
        ' is shown modally.
        AcceptButton = BtnOK
    End Sub
End Class
