''' <summary>
''' A developer's window with a read-only text log.
''' </summary>
Public Class frmConsole
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextLog As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Console"
        ClientSize = New Size(400, 300)
        Controls.Add(TextLog)
    End Sub
End Class
