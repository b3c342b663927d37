''' <summary>
''' A developer's window holding a second drum pattern editor.
''' </summary>
Public Class frmTest
    Inherits System.Windows.Forms.Form

    Friend WithEvents DPatternEditorControl1 As New DPatternEditorControl With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Test"
        ClientSize = New Size(480, 200)
        Controls.Add(DPatternEditorControl1)
        DPatternEditorControl1.InitControl()
    End Sub
End Class
