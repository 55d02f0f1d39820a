Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PortWählenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents DruckenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents PrintDialog2 As System.Windows.Forms.PrintDialog
    Friend WithEvents InformationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Version161011ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExcelcsvToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UhrstellenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents EinstellungenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogBeschreibungEingebenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpracheToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeutschToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnglischToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DateibeschreibungEingebenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DateiAusDatenbankLöschenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents RichTextBox4 As System.Windows.Forms.Label
    Friend WithEvents TransparentDataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents RichTextBox2 As TransparentRichTextBox
    Friend WithEvents RichTextBox1 As TransparentRichTextBox
    Friend WithEvents AlleInxlsxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlleDateienSchließenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlleIncsvToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PdfToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SoftwareAktualisierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents AlleInpdfToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KopfdatenÄndernToolStripMenuItem As ToolStripMenuItem
End Class
