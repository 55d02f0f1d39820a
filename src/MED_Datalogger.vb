Imports System.Data.SQLite
Imports System.IO.Ports
Imports System.IO


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    Dim itemClicked As ToolStripMenuItem
    ''' <summary>
    ''' One port object serves the whole form. Picking another port renames this instance instead of
    ''' creating a new one.
    ''' </summary>
    Dim mySerialPort As New SerialPort
    Dim currentID As Integer    'wird benötigt um die Lognummer der angeschlossenen Daten zu speichern, bevor diese der Datenbank hinzugefügt werden konnte 
    Dim vorhandeneSatze As Integer 'Anzahl der "Messdatenpaare" welche noch keine zugewiesene Lognummer erhalten haben, da sie noch nicht der Datenbank hinzugefügt wurden.
    Dim printDialog As New PrintDialog()
    Private arrColumnLefts As New ArrayList()
    Private arrColumnWidths As New ArrayList()
    Private iCellHeight As Integer
    Private iCount As Integer
    Private iTotalWidth As Integer
    Private bFirstPage As Boolean
    Private bNewPage As Boolean
    Private strFormat As New StringFormat()
    Private iRow As Integer = 0
    Private iTmpWidth As Integer = 0
    Private iHeaderHeight As Integer = 0
    Private iPage As Integer = 1
    Dim gefragt As Integer  'dient als alarm, da sonst der Beenden Dialog bei jedem Speichervorgang erscheint
    Dim path As String
    Dim stopclick As Boolean = False
    Dim tryNextID As Integer    'Kann in der Zukunft noch verwendet werden um als Backup tryNextID fortlaufend zu nummerieren wenn die Lognummer bereits vorhanden ist. 
    Public all As Integer = 0   'gibt an ob eine Datei zum Speichern ist. Wird benötigt um zu erkennen, ob weitere Mesdatenpaare zum Speichern vorhanden sind
    Private openFileDialog1 As New OpenFileDialog()
    Dim updateFile As String

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Handles a click on an entry of the port menu. The entry's text is used as the port name, so
    ''' each entry must be labelled with a valid port name.
    ''' </summary>
    Private Sub OptionClick(ByVal sender As Object, ByVal e As EventArgs)

        ' The port is closed first because SerialPort does not allow PortName to be changed while
        ' it is open.
        mySerialPort.Close()
        ' itemClicked must already hold the previously checked entry when this runs. It is
        ' unchecked before being replaced by the sender, so only one port carries a check mark.
        itemClicked.CheckState = CheckState.Unchecked
        itemClicked = DirectCast(sender, ToolStripMenuItem)
        mySerialPort.PortName = itemClicked.Text
        itemClicked.CheckState = CheckState.Checked

        ' Both the position in the port list and the port name are saved, so the choice survives a
        ' restart. IndexOf gives -1 if the sender is not one of the port menu's own entries.
        My.Settings.Com = PortWählenToolStripMenuItem.DropDownItems.IndexOf(itemClicked)
        My.Settings.Port = itemClicked.Text
        My.Settings.Save()


    End Sub


    ''' <summary>
    ''' Es wird bei der größenänderung des Fensters abgefragt ob darauf reagiert werden muss. Falls ja wird das Logo in die rechte obere Ecke geschoben
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' The logo's left edge is set from the form's right edge minus 425 pixels on every resize,
        ' even while the logo is hidden.
        PictureBox1.Left = Me.Width - 425

        ' Below 1150 pixels of width the logo is hidden. For example, at 1100 it disappears, and
        ' at 1150 and above it is shown again.
        If Me.Size.Width < 1150 Then
            PictureBox1.Visible = False

        Else
            PictureBox1.Visible = True
        End If


    End Sub


End Class
