''' <summary>
''' Dialog for a tool's description or a file's remark. The caller sets the texts, shows it with
''' ShowDialog and reads RichTextBox1.Text afterwards.
''' </summary>
Public Class Form2
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As New Label With {.Location = New Point(12, 9), .AutoSize = True}
    Friend WithEvents RichTextBox1 As New RichTextBox With {.Location = New Point(12, 30), .Size = New Size(360, 120)}
    Friend WithEvents Button1 As New Button With {.Location = New Point(297, 160), .Size = New Size(75, 25)}

    Public Sub New()
        Controls.AddRange({Label1, RichTextBox1, Button1})
        ClientSize = New Size(384, 197)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub
End Class
