''' <summary>
''' Dialog for the five letterhead lines of the printout (My.Settings.Kopf1 to Kopf5). The caller
''' sets the captions of the labels and buttons.
''' </summary>
Public Class ChangeHeader
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The controls sit in fixed rows 30 pixels apart, each label 3 pixels lower than its box so
    ''' the text lines up, and the dialog cannot be resized, so nothing reflows.
    ''' </summary>
    Friend WithEvents Label1 As New Label With {.Location = New Point(12, 15), .AutoSize = True}
    Friend WithEvents Label2 As New Label With {.Location = New Point(12, 45), .AutoSize = True}
    Friend WithEvents Label3 As New Label With {.Location = New Point(12, 75), .AutoSize = True}
    Friend WithEvents Label4 As New Label With {.Location = New Point(12, 105), .AutoSize = True}
    Friend WithEvents Label5 As New Label With {.Location = New Point(12, 135), .AutoSize = True}
    Friend WithEvents TextBox1 As New TextBox With {.Location = New Point(100, 12), .Width = 300}
    Friend WithEvents TextBox2 As New TextBox With {.Location = New Point(100, 42), .Width = 300}
    Friend WithEvents TextBox3 As New TextBox With {.Location = New Point(100, 72), .Width = 300}
    Friend WithEvents TextBox4 As New TextBox With {.Location = New Point(100, 102), .Width = 300}
    Friend WithEvents TextBox5 As New TextBox With {.Location = New Point(100, 132), .Width = 300}
    ''' <summary>
    ''' Button1 saves and Button2 cancels. They sit at the bottom right, and Button2 ends at 400
    ''' pixels, inside the 412-pixel client width.
    ''' </summary>
    Friend WithEvents Button1 As New Button With {.Location = New Point(244, 170), .Size = New Size(75, 25)}
    Friend WithEvents Button2 As New Button With {.Location = New Point(325, 170), .Size = New Size(75, 25)}

    Public Sub New()
        Controls.AddRange({Label1, Label2, Label3, Label4, Label5, TextBox1, TextBox2, TextBox3, TextBox4, TextBox5, Button1, Button2})
        ClientSize = New Size(412, 207)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
    End Sub

    ' The boxes show the stored lines each time the dialog opens.
    Private Sub ChangeHeader_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' VisibleChanged fires on hiding as well, so the check reloads only on showing. Text typed
        ' before Button2 is therefore replaced from the settings the next time the dialog opens.
        If Visible Then
            TextBox1.Text = My.Settings.Kopf1
            TextBox2.Text = My.Settings.Kopf2
            TextBox3.Text = My.Settings.Kopf3
            TextBox4.Text = My.Settings.Kopf4
            TextBox5.Text = My.Settings.Kopf5
        End If
    End Sub

    ''' <summary>
    ''' Saving writes the boxes in order into Kopf1 to Kopf5 and then persists them. Without the
    ''' Save call, the lines would last only for this run.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        My.Settings.Kopf1 = TextBox1.Text
        My.Settings.Kopf2 = TextBox2.Text
        My.Settings.Kopf3 = TextBox3.Text
        My.Settings.Kopf4 = TextBox4.Text
        My.Settings.Kopf5 = TextBox5.Text
        ' Save raises the SettingsSaving handler of MySettings, which re-assigns every setting
        ' before it is written.
        My.Settings.Save()
        Close()
    End Sub

    ''' <summary>
    ''' Cancel writes nothing to the settings, so the stored letterhead stays as it was.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
