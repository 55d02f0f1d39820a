' Builds the main window of a logger for tightening-tool records, kept in a local SQLite file
' (medlog.sqlite), and prints the record grid. Form load translates the UI from the saved language
' setting, lists serial ports and creates the six tables if needed. It then fills the tool list.
' Picking a tool loads its description and file names; picking a file resolves tool ID and file ID
' and binds that file's records to the grid. The BackgroundWorker's IsBusy flag gates most
' actions, and printing resets the shared counters before PrintDocument1 raises BeginPrint.
Imports System.IO.Ports
Imports System.Data.SQLite
Imports System.Math
Imports System.IO
Imports GemBox.Spreadsheet
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Xml

Partial Public Class MED_Datalogger
    Inherits Form

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Laden der Kopfdaten je nach Sprache:
        TransparentDataGridView1.Visible = False
        ' Anchors the picture to the right edge of the form: with a form width of 1200 it is
        ' placed at Left = 775.
        PictureBox1.Left = Me.Width - 425
        ' Sprache 0 selects German and 1 selects English; for any other value neither block runs,
        ' so the designer texts and menu check states stay as they are.
        If My.Settings.Sprache = 0 Then
            DeutschToolStripMenuItem.CheckState = CheckState.Checked
            EnglischToolStripMenuItem.CheckState = CheckState.Unchecked
            Label2.Text = "Gerät:"
            Label3.Text = "Datei:"
            ComboBox1.Text = "Gerät Wählen"
            ComboBox2.Text = "Datei Wählen"
            Button1.Text = "Beenden"
            Button2.Text = "Ausgewählte Datei schließen"
            Button3.Text = "Daten laden"
            Button4.Text = "Abbrechen"
            MenüToolStripMenuItem.Text = "Datei"
            DruckenToolStripMenuItem.Text = "Drucken"
            ExportierenToolStripMenuItem.Text = "Exportieren"
            UhrstellenToolStripMenuItem.Text = "Uhr synchronisieren"
            SoftwareAktualisierenToolStripMenuItem.Text = "Softwareaktualisieren"
            SpracheToolStripMenuItem.Text = "Sprache"
            DeutschToolStripMenuItem.Text = "Deutsch"
            EnglischToolStripMenuItem.Text = "Englisch"
            ExitToolStripMenuItem.Text = "Beenden"
            EinstellungenToolStripMenuItem.Text = "Bearbeiten"
            PortWählenToolStripMenuItem.Text = "Port Wählen"
            InformationToolStripMenuItem.Text = "Info"
            LogBeschreibungEingebenToolStripMenuItem.Text = "Gerätebeschreibung eingeben"
            DateibeschreibungEingebenToolStripMenuItem.Text = "Dateibeschreibung eingeben"
            DateiAusDatenbankLöschenToolStripMenuItem.Text = "Datei aus Datenbank löschen"
            AlleDateienSchließenToolStripMenuItem.Text = "Alle Dateien schließen"
            KopfdatenÄndernToolStripMenuItem.Text = "Kopfdaten ändern"
            AlleIncsvToolStripMenuItem.Text = "alle in .csv"
            AlleInxlsxToolStripMenuItem.Text = "alle in .xlsx"
            AlleInpdfToolStripMenuItem.Text = "alle in .pdf"
        End If
        ' The check state set here is what later handlers read, through
        ' DeutschToolStripMenuItem.Checked and EnglischToolStripMenuItem.Checked, to choose the
        ' message language and the German or English record table.
        If My.Settings.Sprache = 1 Then
            DeutschToolStripMenuItem.CheckState = CheckState.Unchecked
            EnglischToolStripMenuItem.CheckState = CheckState.Checked
            Label2.Text = "Tool:"
            Label3.Text = "File:"
            ComboBox1.Text = "Select tool"
            ComboBox2.Text = "Select file"
            Button1.Text = "Exit"
            Button2.Text = "Close selected file"
            Button3.Text = "Load file"
            Button4.Text = "Cancel"
            MenüToolStripMenuItem.Text = "File"
            DruckenToolStripMenuItem.Text = "Print"
            ExportierenToolStripMenuItem.Text = "Export"
            UhrstellenToolStripMenuItem.Text = "Set RTC"
            SoftwareAktualisierenToolStripMenuItem.Text = "Software update"
            SpracheToolStripMenuItem.Text = "Language"
            DeutschToolStripMenuItem.Text = "German"
            EnglischToolStripMenuItem.Text = "English"
            ExitToolStripMenuItem.Text = "Exit"
            EinstellungenToolStripMenuItem.Text = "Edit"
            PortWählenToolStripMenuItem.Text = "Select COM"
            InformationToolStripMenuItem.Text = "Info"
            LogBeschreibungEingebenToolStripMenuItem.Text = "Enter tool description"
            DateibeschreibungEingebenToolStripMenuItem.Text = "Enter file description"
            DateiAusDatenbankLöschenToolStripMenuItem.Text = "Delete File from Database"
            AlleDateienSchließenToolStripMenuItem.Text = "Close all files"
            KopfdatenÄndernToolStripMenuItem.Text = "Change header"
            AlleIncsvToolStripMenuItem.Text = "all in .csv"
            AlleInxlsxToolStripMenuItem.Text = "all in .xlsx"
            AlleInpdfToolStripMenuItem.Text = "all in .pdf"
        End If
        Label4.Visible = False
        Button4.Visible = False

        'Laden der Com-Ports:
        Dim ports As Array = SerialPort.GetPortNames()
        ' Sorting gives the menu a stable order, so the saved index My.Settings.Com points at the
        ' same port as long as the set of ports on the machine has not changed.
        Array.Sort(ports)
        For Each New_Port As String In ports
            ' Add returns the new menu item, so every port entry gets OptionClick as its Click
            ' handler, and its position in DropDownItems is the index the saved setting refers to.
            AddHandler PortWählenToolStripMenuItem.DropDownItems.Add(New_Port).Click, AddressOf OptionClick  'Eintrag des Ports als selectierbares Element unter dem Auble "Bearbeiten"
        Next


        'Wenn ein Port ausgewählt wurde erscheint dies als Haken (Auswahl wird gespeichert und beim nächsten Programmstart als letztes verwendetes Port vorgegeben)
        Try
            ' If the saved index is beyond the current number of ports, indexing throws and the
            ' empty Catch skips the remaining steps, so no port is checked and the port name is
            ' not set from the settings.
            itemClicked = CType(PortWählenToolStripMenuItem.DropDownItems(My.Settings.Com), ToolStripMenuItem)
            itemClicked.CheckState = CheckState.Checked
            mySerialPort.PortName = My.Settings.Port  'SerialPort.PortName ist bis 1 beim Start jedes Programms. Wenn aber ein COM Port im Einstellungsmenü angeklickt wird, nimmt die Variable den Portnamen des Com-Menüeintrags an und kann dann übergeben werden.
        Catch ex As Exception
        End Try

        ''''''''''''Hier Prüfung der Tabellen sqlite medlog
        Dim conn As New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
        ' Opening a connection to a missing file makes SQLite create an empty database, and the
        ' CREATE TABLE IF NOT EXISTS statements below then give it its tables.
        conn.Open()

        ' tools holds one row per device; its ID becomes the TID that links the rows of logs to a
        ' tool.
        Dim strSQL As String = "CREATE TABLE IF NOT EXISTS tools (`ID`	INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
	`Tool`	TEXT NOT NULL,
	`Bezeichnung`	TEXT)"
        Dim command As New SQLiteCommand(strSQL, conn)
        Try
            command.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ' logs holds one row per file read from a tool; its ID is stored as text in the LID column
        ' of the record tables.
        strSQL = "CREATE TABLE IF NOT EXISTS logs (`ID`	INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
	`Name`	TEXT NOT NULL,
	`TID`	INTEGER NOT NULL,
	`Bemerkung`	TEXT,
     `Geschlossen` Text)"

        Dim command2 As New SQLiteCommand(strSQL, conn)
        Try
            command2.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ' satz and sets hold the same records with German and English column names respectively;
        ' the grid shows only one of them, chosen by the checked language.
        strSQL = "CREATE TABLE IF NOT EXISTS satz (`Lfd.Nr.`	INTEGER NOT NULL,
	`Vorgangsnr.`	INTEGER NOT NULL,
	`Datum`	TEXT NOT NULL,
    `Uhrzeit`	TEXT NOT NULL,
	`Ergebnis`	TEXT NOT NULL,
	`Drehrichtung`	TEXT NOT NULL,
	`Drehmoment Ist`	INTEGER NOT NULL,
	`Drehmoment Soll`	INTEGER NOT NULL,
	`Einheit`	TEXT NOT NULL,
	`Drehwinkel Soll (°)`	INTEGER NOT NULL,
	`Drehwinkel Ist (°)`	INTEGER NOT NULL,
	`Enddrehmoment`	INTEGER NOT NULL,
	`U. Grenzwert`	INTEGER NOT NULL,
	`O. Grenzwert`	INTEGER NOT NULL,
	`Grenzwerteinheit`	TEXT NOT NULL,
 `+/- Toleranz (%)`	TEXT NOT NULL,
	`Benutzer`	TEXT NOT NULL,
	`Programm`	TEXT NOT NULL,
	`Ges. Drehwinkel (°)`	INTEGER NOT NULL,
	`Schraubzeit (s)`	TEXT NOT NULL,
	`Spannung (in Volt)`	TEXT NOT NULL,
    `Frequenz (in Hz)`	TEXT NOT NULL,
    `Motortemperatur (in °C)`	TEXT NOT NULL,
    `LID`	TEXT NOT NULL)"

        Dim command3 As New SQLiteCommand(strSQL, conn)
        Try
            command3.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        strSQL = "CREATE TABLE IF NOT EXISTS sets (`ID.`	INTEGER NOT NULL,
	`Bolt-ID.`	INTEGER NOT NULL,
	`Date`	TEXT NOT NULL,
    `Time`	TEXT NOT NULL,
	`Result`	TEXT NOT NULL,
	`Direction`	TEXT NOT NULL,
	`Actual Torque`	INTEGER NOT NULL,
	`Set Torque`	INTEGER NOT NULL,
	`Unit`	TEXT NOT NULL,
	`Set Angle (°)`	INTEGER NOT NULL,
	`Actual Angle (°)`	INTEGER NOT NULL,
	`Final Torque`	INTEGER NOT NULL,
	`Up. Limit`	INTEGER NOT NULL,
	`Lo. Limit`	INTEGER NOT NULL,
	`Limit unit`	TEXT NOT NULL,
    `+/- Tolerance (%)`	TEXT NOT NULL,
	`Operator`	TEXT NOT NULL,
	`Program`	TEXT NOT NULL,
	`Total Angle (°)`	INTEGER NOT NULL,
	`Cycle Time (s)`	TEXT NOT NULL,
	`Voltage`	TEXT NOT NULL,
    `Frequence (in Hz)`	TEXT NOT NULL,
    `Motortemperature (in °C)`	TEXT NOT NULL,
    `LID`	TEXT NOT NULL)"
        Dim command4 As New SQLiteCommand(strSQL, conn)
        Try
            command4.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ' satzmad and setsmad are the German and English tables for tools whose name starts with B
        ' or A; they add battery and IC temperature and GPS position but have no frequency column.
        strSQL = "CREATE TABLE IF NOT EXISTS satzmad (`Lfd.Nr.`	INTEGER NOT NULL,
	`Vorgangsnr.`	INTEGER NOT NULL,
	`Datum`	TEXT NOT NULL,
    `Uhrzeit`	TEXT NOT NULL,
	`Ergebnis`	TEXT NOT NULL,
	`Drehrichtung`	TEXT NOT NULL,
	`Drehmoment Ist`	INTEGER NOT NULL,
	`Drehmoment Soll`	INTEGER NOT NULL,
	`Einheit`	TEXT NOT NULL,
	`Drehwinkel Soll (°)`	INTEGER NOT NULL,
	`Drehwinkel Ist (°)`	INTEGER NOT NULL,
	`Enddrehmoment`	INTEGER NOT NULL,
	`U. Grenzwert`	INTEGER NOT NULL,
	`O. Grenzwert`	INTEGER NOT NULL,
	`Grenzwerteinheit`	TEXT NOT NULL,
 `+/- Toleranz (%)`	TEXT NOT NULL,
	`Benutzer`	TEXT NOT NULL,
	`Programm`	TEXT NOT NULL,
	`Ges. Drehwinkel (°)`	INTEGER NOT NULL,
	`Schraubzeit (s)`	TEXT NOT NULL,
	`Spannung (in Volt)`	TEXT NOT NULL,
    `Akkutemperatur (in °C)`	TEXT NOT NULL,
    `Motortemperatur (in °C)`	TEXT NOT NULL,
    `ICtemperatur (in °C)`	TEXT NOT NULL,
    `Breite (GPS)`	TEXT NOT NULL,
    `Länge (GPS)`	TEXT NOT NULL,
    `LID`	TEXT NOT NULL)"

        Dim command5 As New SQLiteCommand(strSQL, conn)
        Try
            command5.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        strSQL = "CREATE TABLE IF NOT EXISTS setsmad (`ID.`	INTEGER NOT NULL,
	`Bolt-ID.`	INTEGER NOT NULL,
	`Date`	TEXT NOT NULL,
    `Time`	TEXT NOT NULL,
	`Result`	TEXT NOT NULL,
	`Direction`	TEXT NOT NULL,
	`Actual Torque`	INTEGER NOT NULL,
	`Set Torque`	INTEGER NOT NULL,
	`Unit`	TEXT NOT NULL,
	`Set Angle (°)`	INTEGER NOT NULL,
	`Actual Angle (°)`	INTEGER NOT NULL,
	`Final Torque`	INTEGER NOT NULL,
	`Up. Limit`	INTEGER NOT NULL,
	`Lo. Limit`	INTEGER NOT NULL,
	`Limit unit`	TEXT NOT NULL,
    `+/- Tolerance (%)`	TEXT NOT NULL,
	`Operator`	TEXT NOT NULL,
	`Program`	TEXT NOT NULL,
	`Total Angle (°)`	INTEGER NOT NULL,
	`Cycle Time (s)`	TEXT NOT NULL,
	`Voltage`	TEXT NOT NULL,
    `Batterytemperature (in °C)`	TEXT NOT NULL,
    `Motortemperature (in °C)`	TEXT NOT NULL,
    `ICtemperature (in °C)`	TEXT NOT NULL,
    `Latitude (GPS)`	TEXT NOT NULL,
    `Longitude (GPS)`	TEXT NOT NULL,
    `LID`	TEXT NOT NULL)"
        Dim command6 As New SQLiteCommand(strSQL, conn)
        Try
            command6.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        ''''''''''''Laden des Geräte-Dropdownmenüs:
        Dim sqlQuery As String = "SELECT * FROM tools order by ID"
        Dim command7 As New SQLiteCommand(sqlQuery, conn)
        Dim reader As SQLiteDataReader
        ' Rows come back in ID order, so the tool list keeps the order in which tools were added
        ' to the database.
        reader = command7.ExecuteReader()
        ComboBox1.Items.Clear()

        While reader.Read = True
            ComboBox1.Items.Add(reader("tool"))
        End While
        conn.Close()
    End Sub

    Private Shared Sub DataReceivedHandler(
                    sender As Object,
                    e As SerialDataReceivedEventArgs)

        ' The SerialPort event fires on a thread outside the UI thread and the method is Shared,
        ' so the received line only goes to the console; ReadLine blocks until a full line arrives
        ' or the read times out.
        Dim sp As SerialPort = CType(sender, SerialPort)
        Dim indata As String = sp.ReadLine()
        Console.WriteLine(indata)

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged

        ' The tool description box is cleared on every selection, even while a transfer is running
        ' and the rest of the handler is skipped.
        RichTextBox1.Visible = False
        RichTextBox1.Clear()
        RichTextBox1.Text = ""
        RichTextBox1.Visible = True

        If BackgroundWorker1.IsBusy = False Then

            ' The grid is unbound so no records of the previous tool remain visible.
            ' Mono keeps the column scrolled to and paints it after unbinding: the first cell scrolls back.
            If TransparentDataGridView1.Rows.Count > 0 Then TransparentDataGridView1.CurrentCell = TransparentDataGridView1(0, 0)
            TransparentDataGridView1.DataSource = Nothing
            TransparentDataGridView1.Refresh()

            ' The file list and its text are emptied so that a file of the previous tool cannot
            ' stay selected.
            ComboBox2.Text = ""
            ComboBox2.Items.Clear()
            Dim toolName = ComboBox1.Text

            Dim conn As New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
            conn.Open()

            Dim sqlQuery As String = "SELECT * FROM tools WHERE Tool= @tool"
            Dim command As New SQLiteCommand(sqlQuery, conn)
            command.Parameters.AddWithValue("@tool", toolName)
            Dim reader As SQLiteDataReader
            reader = command.ExecuteReader()

            Dim TID As String = Nothing

            ' If several tools share a name, the loop keeps the ID of the last row read; with no
            ' match TID stays Nothing.
            While reader.Read = True
                TID = reader("ID")

            End While

            sqlQuery = "SELECT * FROM tools WHERE ID = @tid"
            Dim command2 As New SQLiteCommand(sqlQuery, conn)
            command2.Parameters.AddWithValue("@tid", TID)
            Dim reader2 As SQLiteDataReader
            reader2 = command2.ExecuteReader()

            RichTextBox1.Clear()

            ' Bezeichnung may be NULL; appending such a value throws, and the empty Catch leaves
            ' the box empty for that row.
            While reader2.Read = True
                Try
                    RichTextBox1.AppendText(reader2("Bezeichnung"))
                Catch ex As Exception
                End Try
            End While

            sqlQuery = "SELECT * FROM Logs WHERE TID= @tid"
            Dim command3 As New SQLiteCommand(sqlQuery, conn)
            command3.Parameters.AddWithValue("@tid", TID)
            Dim reader3 As SQLiteDataReader
            reader3 = command3.ExecuteReader()
            ComboBox2.Items.Clear()

            ' The file names are added in the order the query returns them, and
            ' ComboBox2_SelectedIndexChanged later finds a file again by this name together with
            ' the TID.
            While reader3.Read = True
                ComboBox2.Items.Add(reader3("Name"))
            End While

            conn.Close()

        End If
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox2.SelectedIndexChanged
        ' Nothing is loaded while the worker is busy, so the grid and the database are not read
        ' during a transfer.
        If BackgroundWorker1.IsBusy = False Then
            RichTextBox2.Visible = False
            RichTextBox2.Clear()
            RichTextBox2.Text = ""

            RichTextBox2.Visible = True
            Dim toolName = ComboBox1.Text
            Dim fileName = ComboBox2.Text
            Dim conn As New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
            conn.Open()

            Dim sqlQuery As String = "SELECT * FROM tools WHERE Tool= @tool"
            Dim command As New SQLiteCommand(sqlQuery, conn)
            command.Parameters.AddWithValue("@tool", toolName)
            Dim reader As SQLiteDataReader
            reader = command.ExecuteReader()

            Dim TID As String = Nothing

            ' The tool ID is looked up again by name because only the combo box texts are passed
            ' between the two selection handlers.
            While reader.Read = True
                TID = reader("ID")
            End While

            sqlQuery = "SELECT * FROM logs WHERE Name = @name AND TID = @tid"
            Dim command2 As New SQLiteCommand(sqlQuery, conn)
            command2.Parameters.AddWithValue("@name", fileName)
            command2.Parameters.AddWithValue("@tid", TID)
            Dim reader2 As SQLiteDataReader
            reader2 = command2.ExecuteReader()

            RichTextBox2.Clear()

            While reader2.Read = True
                Try
                    RichTextBox2.AppendText(reader2("Bemerkung"))
                Catch ex As Exception
                End Try
            End While

            ' This repeats the previous query to read the file's ID; if the name occurs twice for
            ' the same tool, the last row read is used as LID.
            sqlQuery = "SELECT * FROM logs WHERE Name= @name AND TID = @tid"
            Dim command5 As New SQLiteCommand(sqlQuery, conn)
            command5.Parameters.AddWithValue("@name", fileName)
            command5.Parameters.AddWithValue("@tid", TID)
            Dim reader5 As SQLiteDataReader
            reader5 = command5.ExecuteReader()

            Dim LID As String = Nothing

            While reader5.Read = True
                LID = (reader5("ID"))
            End While

            ' The first letter of the tool name picks the table family: M or V reads satz or sets,
            ' B or A reads satzmad or setsmad. The SELECT lists put the set torque before the
            ' actual torque and the lower limit before the upper limit.
            If ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "V" Then
                If DeutschToolStripMenuItem.Checked = True Then
                    ' Only the checked language menu item decides between the German and English
                    ' table; when neither is checked the query stays as it was.
                    sqlQuery = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Ergebnis, Drehrichtung, [Drehmoment Soll], [Drehmoment Ist], Einheit,  [Drehwinkel Soll (°)], [Drehwinkel Ist (°)], Enddrehmoment, [U. Grenzwert], [O. Grenzwert], Grenzwerteinheit, [+/- Toleranz (%)],Benutzer, Programm, [Ges. Drehwinkel (°)], [Schraubzeit (s)], [Spannung (in Volt)], [Frequenz (in Hz)], [Motortemperatur (in °C)] from satz WHERE LID = @lid"
                End If
                If EnglischToolStripMenuItem.Checked = True Then


                    sqlQuery = "SELECT [ID.], [Bolt-ID.], Date,Time, [Result], [Direction], [Set Torque], [Actual Torque], [Unit],  [Set Angle (°)], [Actual Angle (°)], [Final Torque], [Lo. Limit], [Up. Limit], [Limit unit], [+/- Tolerance (%)],[Operator], [Program], [Total Angle (°)], [Cycle Time (s)], Voltage,[Frequence (in Hz)], [Motortemperature (in °C)] from sets WHERE LID = @lid"
                End If
            End If

            If ComboBox1.Text(0) = "B" Or ComboBox1.Text(0) = "A" Then
                If DeutschToolStripMenuItem.Checked = True Then

                    sqlQuery = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Ergebnis, Drehrichtung, [Drehmoment Soll], [Drehmoment Ist], Einheit,  [Drehwinkel Soll (°)], [Drehwinkel Ist (°)], Enddrehmoment, [U. Grenzwert], [O. Grenzwert], Grenzwerteinheit, [+/- Toleranz (%)],Benutzer, Programm, [Ges. Drehwinkel (°)], [Schraubzeit (s)], [Spannung (in Volt)], [Akkutemperatur (in °C)], [Motortemperatur (in °C)], [ICtemperatur (in °C)],[Breite (GPS)],[Länge (GPS)] from satzmad WHERE LID = @lid"
                End If
                If EnglischToolStripMenuItem.Checked = True Then


                    sqlQuery = "SELECT [ID.], [Bolt-ID.], Date,Time, [Result], [Direction], [Set Torque], [Actual Torque], [Unit],  [Set Angle (°)], [Actual Angle (°)], [Final Torque], [Lo. Limit], [Up. Limit], [Limit unit], [+/- Tolerance (%)],[Operator], [Program], [Total Angle (°)], [Cycle Time (s)], Voltage,[Batterytemperature (in °C)], [Motortemperature (in °C)],[ICtemperature (in °C)],[Latitude (GPS)],[Longitude (GPS)] from setsmad WHERE LID = @lid"
                End If
            End If

            ' @name and @tid are bound as well as @lid, so the logs query left in sqlQuery can
            ' still run when no branch above replaced it.
            Dim command6 As New SQLiteCommand(sqlQuery, conn)
            command6.Parameters.AddWithValue("@name", fileName)
            command6.Parameters.AddWithValue("@tid", TID)
            command6.Parameters.AddWithValue("@lid", LID)

            'Variablen:'
            Dim da As SQLiteDataAdapter
            Dim table As DataTable

            da = New SQLiteDataAdapter(command6)
            table = New DataTable()

            Try
                TransparentDataGridView1.Visible = True
                ' Fill runs inside the Try, so if the query fails the DataSource is not changed
                ' and the error is shown.
                da.Fill(table)
                ' Binding a fresh DataTable replaces the whole grid content, so no rows of the
                ' previous file remain.
                TransparentDataGridView1.DataSource = table
            Catch ar As Exception
                MsgBox(ar.Message)
            End Try
            conn.Close()
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If BackgroundWorker1.IsBusy = False Then

            ' The port is closed before exit only when no transfer is running, which is the branch
            ' this check sits in.
            If mySerialPort.IsOpen = True Then
                mySerialPort.Close()
            End If
            Application.Exit()
        Else
            ' The two language checks are independent; whichever language item is checked decides
            ' which message appears.
            If DeutschToolStripMenuItem.Checked = True Then
                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
            End If
            If EnglischToolStripMenuItem.Checked = True Then
                MsgBox("Please cancel datatransfer before exit.")
            End If
        End If

    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs)
        Dim answer As String = Nothing
        Console.WriteLine(answer)
        ' Sends the text Log and waits for one reply line; ReadLine blocks the UI thread until a
        ' newline arrives or the port's read timeout expires.
        mySerialPort.WriteLine("Log")
        answer = mySerialPort.ReadLine()
        Console.WriteLine(answer)
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' The cancel button is shown on every click, also when a transfer is already running and
        ' no new one is started.
        Button4.Visible = True
        If BackgroundWorker1.IsBusy = False Then
            ' WorkerSupportsCancellation must be True before the Cancel button calls CancelAsync,
            ' which otherwise throws InvalidOperationException.
            BackgroundWorker1.WorkerSupportsCancellation = True
            BackgroundWorker1.RunWorkerAsync()
        End If

    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        ' Same exit path as Button1: the port is closed and the application ends only when no
        ' transfer is running.
        If BackgroundWorker1.IsBusy = False Then
            If mySerialPort.IsOpen = True Then
                mySerialPort.Close()
            End If
            Application.Exit()
        Else
            If DeutschToolStripMenuItem.Checked = True Then
                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
            End If
            If EnglischToolStripMenuItem.Checked = True Then
                MsgBox("Please cancel datatransfer before exit.")
            End If
        End If
    End Sub

    Private Sub DruckenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DruckenToolStripMenuItem.Click
        If BackgroundWorker1.IsBusy = False Then
            printDialog.Document = PrintDocument1
            printDialog.UseEXDialog = True

            ' These shared counters carry the print position across pages, so they are reset here
            ' so that a second print starts again at row 0 on page 1.
            iRow = 0
            iTmpWidth = 0
            iHeaderHeight = 0
            iPage = 1

            If DialogResult.OK = printDialog.ShowDialog() Then
                ' Margins take left, right, top and bottom in hundredths of an inch: 0.2 in left,
                ' 0.3 in right, 1 in top and 0.6 in bottom.
                Dim printMargins = New Printing.Margins(20, 30, 100, 60)
                PrintDocument1.DefaultPageSettings.Margins = printMargins
                PrintDocument1.DefaultPageSettings.Landscape = True
                ' The selected file name becomes the document name that appears in the print
                ' queue.
                PrintDocument1.DocumentName = ComboBox2.Text
                ' Print raises BeginPrint first and then one PrintPage event for each page until
                ' no more pages are reported.
                PrintDocument1.Print()


            End If
        Else
            If DeutschToolStripMenuItem.Checked = True Then
                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
            End If
            If EnglischToolStripMenuItem.Checked = True Then
                MsgBox("Please cancel datatransfer before print.")
            End If
        End If
    End Sub

    Private Sub PrintDocument1_BeginPrint(sender As Object, e As PrintEventArgs) Handles PrintDocument1.BeginPrint
        Try
            ' Create string formatting options used for wrapping line
            strFormat.Alignment = StringAlignment.Center
            strFormat.LineAlignment = StringAlignment.Center
            ' NoFontFallback keeps every cell in the chosen font rather than switching to a
            ' substitute font for missing glyphs.
            strFormat.FormatFlags = StringFormatFlags.NoFontFallback
            ' Text too long for a cell is cut at a word boundary and ends with an ellipsis.
            strFormat.Trimming = StringTrimming.EllipsisWord

            ' Clear array lists
            arrColumnLefts.Clear()
            ' The column positions and widths are rebuilt for each print job so the layout matches
            ' the grid's current columns.
            arrColumnWidths.Clear()
            iCellHeight = 0
            iCount = 0
            ' Both flags start True so that the first page is handled as a new page that begins
            ' with the column headers.
            bFirstPage = True
            bNewPage = True

            ' Calculating Total Widths
            iTotalWidth = 0
            For Each gridColumn As DataGridViewColumn In TransparentDataGridView1.Columns
                iTotalWidth += gridColumn.Width
            Next


        Catch ex As Exception
            ' The error is only shown; BeginPrint returns normally, so the print job still goes on
            ' with whatever values were set before the failure.
            MessageBox.Show(ex.Message, "Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
End Class
