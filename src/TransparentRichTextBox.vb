''' <summary>
''' A RichTextBox without a background of its own: the form behind it shows through, so white
''' text stands on the form's background.
''' </summary>
Public Class TransparentRichTextBox
    Inherits RichTextBox

    Public Sub New()
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        BackColor = Color.Transparent
    End Sub
End Class
