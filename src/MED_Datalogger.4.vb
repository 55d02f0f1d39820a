' Handlers of the data logger form that export the grid's log to Excel or CSV, set the tool's
' clock, and close a log on the tool. Both exports read every row of TransparentDataGridView1.
' Each names its file after the tool in ComboBox1 plus the part of ComboBox2's text before the
' first dot. They share the fields gefragt and path, so the target folder is asked for only once.
' Every handler does nothing but show a message while BackgroundWorker1 is busy. The serial
' handlers configure mySerialPort through PortEinstellen and then use a line protocol in which
' each step waits for an "Ok" line from the tool.
Imports GemBox.Spreadsheet
Imports System.Data.SQLite
Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a DataTable from the grid and inserts it into a GemBox worksheet. It then styles the
    ''' sheet, shifts the table down under a nine-row header block and saves it as .xlsx.
    ''' </summary>
    Private Sub ExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExcelToolStripMenuItem.Click
        If BackgroundWorker1.IsBusy <> True Then
            Label1.Visible = False
            Dim fbd As New FolderBrowserDialog
            Dim array(100) As String
            Dim i As Integer = 0
            Dim savePath As String

            ' The file name is split at dots and only the first piece is used, so "run5.txt"
            ' becomes "run5" and the tool "A12" gives "A12-run5.xlsx".
            For Each result In ComboBox2.Text.Split(CChar("."))
                array(i) = result
                i += 1
            Next

            Dim filename As String = ComboBox1.Text & "-" & array(0) & ".xlsx"
            ' If using Professional version, put your serial key below.
            SpreadsheetInfo.SetLicense("YOUR-GEMBOX-LICENSE-KEY")

            ' Create a new ExcelFile object.
            Dim ef As New GemBox.Spreadsheet.ExcelFile

            ' Add a new ExcelWorksheet.
            Dim ws As ExcelWorksheet = ef.Worksheets.Add("Log")
            ' Add a new DataTable.
            Dim dt = New System.Data.DataTable

            ' Set worksheet print options.
            With ws.PrintOptions
                .PrintGridlines = False
                .PrintHeadings = False
                .Portrait = False
                .FitWorksheetWidthToPages = 1
                .LeftMargin = 0.2
                .RightMargin = 0.2
                .BottomMargin = 0.4
                .FooterMargin = 0.2
                .PaperType = PaperType.A4
            End With
            ' The DataTable gets one column per grid column, in grid order, so grid ColumnIndex
            ' can be used directly as the DataTable column index below.
            For Each col As DataGridViewColumn In TransparentDataGridView1.Columns
                dt.Columns.Add(col.HeaderText, col.ValueType)
            Next
            Dim cell1 As ExcelCell

            Dim cell2 As ExcelCell
            'Einlesen der Excel Tabelle mit Zurordnung der Spaltennamen
            For Each data As DataGridViewRow In TransparentDataGridView1.Rows

                ' An empty row is appended first, and each cell then writes into the last row by
                ' index.
                dt.Rows.Add()
                Dim coord As String = ""
                Dim coord2 As String = ""
                For Each Spalte As DataGridViewCell In data.Cells
                    ' Columns 24 and 25 hold the two coordinates. Cells are visited in index
                    ' order, so column 24 always builds the link prefix and remembers its value
                    ' before column 25 completes the link.
                    If Spalte.ColumnIndex = 24 Or Spalte.ColumnIndex = 25 Then
                        If Spalte.ColumnIndex = 24 Then

                            dt.Rows(dt.Rows.Count - 1)(Spalte.ColumnIndex) = Spalte.Value.ToString
                            coord2 = Spalte.Value.ToString

                            ' Starts a map query URL of the form "...?q=<col24>," that column 25
                            ' finishes with its own value.
                            coord = "http://www.google.com/maps/?q=" & Spalte.Value.ToString & ","

                        Else
                            dt.Rows(dt.Rows.Count - 1)(Spalte.ColumnIndex) = Spalte.Value.ToString
                            coord += Spalte.Value.ToString

                            ' Worksheet row dt.Rows.Count is used because the table is later
                            ' inserted with a header in row 0: the k-th data row lands on
                            ' worksheet row k. ColumnIndex - 1 addresses column 24 from inside the
                            ' column-25 branch.
                            cell1 = ws.Cells(dt.Rows.Count, Spalte.ColumnIndex - 1)

                            If coord2(0) = "N" Then ' Stelle 0 Keine Koordinaten
                            Else
                                cell1.Hyperlink.Location = coord
                                cell1.Hyperlink.IsExternal = True
                            End If
                            cell1 = Nothing
                            ' The same link is put on both coordinate cells, so either one can be
                            ' clicked.
                            cell2 = ws.Cells(dt.Rows.Count, Spalte.ColumnIndex)

                            Console.WriteLine(coord2)
                            If coord2(0) = "N" Then ' Stelle 0 Keine Koordinaten
                            Else
                                cell2.Hyperlink.Location = coord
                                cell2.Hyperlink.IsExternal = True
                            End If
                            cell2 = Nothing
                        End If
                    Else
                        dt.Rows(dt.Rows.Count - 1)(Spalte.ColumnIndex) = Spalte.Value.ToString
                    End If
                Next

            Next

            ' The header row is allowed to wrap long column names within the narrow widths set
            ' below.
            ws.Cells.GetSubrange("A1:Z1").Style.WrapText = True

            ' The table starts at row 0 with its header row. The nine empty rows inserted later
            ' push the header to row 9 and the data to row 10 onward.
            ws.InsertDataTable(dt, New InsertDataTableOptions() With
                           {.ColumnHeaders = True,
                            .StartRow = 0})

            ' Banding covers every used row, including the header. Farbe counts rows, so row 0 is
            ' light blue, row 1 white, row 2 light blue, and so on.
            Dim maxColumn = ws.CalculateMaxUsedColumns()
            Dim Farbe As Integer = 0
            For r = 0 To ws.Rows.Count - 1
                For c = 0 To maxColumn - 1
                    If Farbe Mod 2 = 0 Then
                        ws.Cells(r, c).Style.FillPattern.SetSolid(System.Drawing.Color.LightBlue)
                    Else
                        ws.Cells(r, c).Style.FillPattern.SetSolid(Color.White)
                    End If
                    ' Each cell gets its own thin border on all sides, in the colour picked by the
                    ' numeric colour name.
                    ws.Cells(r, c).Style.Borders.SetBorders _
                        (MultipleBorders.Outside Or MultipleBorders.Inside, SpreadsheetColor.FromName(CType(62, ColorName)), _
                        LineStyle.Thin)
                Next
                Farbe += 1
            Next

            ' Set worksheet columns width for the data range.
            ws.Columns("A").SetWidth(8, LengthUnit.Millimeter)
            ws.Columns("B").SetWidth(8, LengthUnit.Millimeter)
            ws.Columns("C").SetWidth(10, LengthUnit.Millimeter)
            ws.Columns("D").SetWidth(10, LengthUnit.Millimeter)
            ws.Columns("E").SetWidth(16, LengthUnit.Millimeter)
            ws.Columns("F").SetWidth(16, LengthUnit.Millimeter)
            ws.Columns("G").SetWidth(14, LengthUnit.Millimeter)
            ws.Columns("H").SetWidth(14, LengthUnit.Millimeter)
            ws.Columns("I").SetWidth(8, LengthUnit.Millimeter)
            ws.Columns("J").SetWidth(11, LengthUnit.Millimeter)
            ws.Columns("K").SetWidth(16, LengthUnit.Millimeter)
            ws.Columns("L").SetWidth(16, LengthUnit.Millimeter)
            ws.Columns("M").SetWidth(10, LengthUnit.Millimeter)
            ws.Columns("N").SetWidth(10, LengthUnit.Millimeter)
            ws.Columns("O").SetWidth(10, LengthUnit.Millimeter)
            ws.Columns("P").SetWidth(15, LengthUnit.Millimeter)
            ws.Columns("Q").SetWidth(9, LengthUnit.Millimeter)
            ws.Columns("R").SetWidth(8, LengthUnit.Millimeter)
            ws.Columns("S").SetWidth(24, LengthUnit.Millimeter)
            ws.Columns("T").SetWidth(24, LengthUnit.Millimeter)
            ' Width 0 hides columns U to X in the sheet without removing their data.
            ws.Columns("U").SetWidth(0, LengthUnit.Millimeter)
            ws.Columns("V").SetWidth(0, LengthUnit.Millimeter)
            ws.Columns("W").SetWidth(0, LengthUnit.Millimeter)
            ws.Columns("X").SetWidth(0, LengthUnit.Millimeter)


            'extended Wert des Temperaturverlaufs
            If ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "V" Then
                ' For tools whose name starts with "M" or "V", the two extended columns Y and Z
                ' are hidden; for all other tools they are shown at 13 mm.
                ws.Columns("Y").SetWidth(0, LengthUnit.Millimeter)
                ws.Columns("Z").SetWidth(0, LengthUnit.Millimeter)
            Else
                ws.Columns("Y").SetWidth(13, LengthUnit.Millimeter)
                ws.Columns("Z").SetWidth(13, LengthUnit.Millimeter)

            End If

            ' Any error while adding the logo is swallowed, so a missing or unreadable logo
            ' setting does not stop the export.
            Try
                ws.Pictures.Add(My.Settings.Logo, 0, 0, 150, 88, LengthUnit.Pixel)
            Catch ex As Exception

            End Try

            ' Footer text follows the language menu; if neither language is checked, the right
            ' footer stays empty.
            If DeutschToolStripMenuItem.Checked = True Then
                ws.HeadersFooters.FirstPage.Footer.RightSection.Append("Seite ").Append(HeaderFooterFieldType.PageNumber).Append(" von ").Append(HeaderFooterFieldType.NumberOfPages)
            End If
            If EnglischToolStripMenuItem.Checked = True Then
                ws.HeadersFooters.FirstPage.Footer.RightSection.Append("Page ").Append(HeaderFooterFieldType.PageNumber).Append(" from ").Append(HeaderFooterFieldType.NumberOfPages)
            End If
            ws.HeadersFooters.FirstPage.Footer.LeftSection.Append(DateTime.Now.ToString())
            ' Copying the first-page footer to the default page makes every printed page carry the
            ' same page count and export time.
            ws.HeadersFooters.DefaultPage.Footer = ws.HeadersFooters.FirstPage.Footer
            ' Nine empty rows are inserted at the top. They hold the header text in column D (rows
            ' 0 to 4), the tool and file line (row 6) and the free text from RichTextBox2 (row 7).
            For i = 0 To 8
                ws.Rows.InsertEmpty(0)
            Next
            ws.Cells(0, 3).Value = My.Settings.Kopf1
            ws.Cells(1, 3).Value = My.Settings.Kopf2
            ws.Cells(2, 3).Value = My.Settings.Kopf3
            ws.Cells(3, 3).Value = My.Settings.Kopf4
            ws.Cells(4, 3).Value = My.Settings.Kopf5
            If DeutschToolStripMenuItem.Checked = True Then
                ws.Cells(6, 0).Value = "Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text
            End If
            If EnglischToolStripMenuItem.Checked = True Then
                ws.Cells(6, 0).Value = "Tool: " & ComboBox1.Text & ", File: " & ComboBox2.Text
            End If
            ws.Cells(7, 0).Value = RichTextBox2.Text

            ' Rows 6 to 9, which are the tool line, the free text, the spare row and the column
            ' header row, repeat at the top of each printed page.
            ws.NamedRanges.SetPrintTitles(ws.Rows(6), 4)

            ' The filter range starts at the shifted header row 9 and spans columns 0 to 30, so
            ' the column headers become autofilter buttons.
            Dim AutoRange As CellRange = ws.Cells.GetSubrangeAbsolute(9, 0, ws.Rows.Count, 30)
            AutoRange.Filter().Apply()

            ' The folder dialog appears only while gefragt is 0. Once a folder is chosen, path is
            ' reused by both exports without asking again. Cancelling leaves without a message.
            If gefragt = 0 Then
                If fbd.ShowDialog() = DialogResult.OK Then

                    path = fbd.SelectedPath
                    gefragt = 1

                Else
                    Exit Sub
                End If
            Else
                savePath = path

            End If

            If gefragt = 1 Then

                ' The file is written into the remembered folder and overwrites a file of the same
                ' name.
                savePath = (path & "\" & filename)
                Console.WriteLine(savePath)
                ef.Save(savePath)

                If DeutschToolStripMenuItem.Checked = True Then
                    Label1.Text = "Export Erfolgreich"
                    Label1.Visible = True
                    Label1.Update()
                End If
                If EnglischToolStripMenuItem.Checked = True Then
                    Label1.Text = "Export successful"
                    Label1.Visible = True
                    Label1.Update()
                End If
            Else
                If DeutschToolStripMenuItem.Checked = True Then
                    Label1.Text = "Export Abgebrochen"
                    Label1.Visible = True
                    Label1.Update()
                End If
                If EnglischToolStripMenuItem.Checked = True Then
                    Label1.Text = "Export abort"
                    Label1.Visible = True
                    Label1.Update()
                End If

            End If
        Else
            If DeutschToolStripMenuItem.Checked = True Then
                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
            End If
            If EnglischToolStripMenuItem.Checked = True Then
                MsgBox("Please cancel datatransfer before export.")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes the grid as comma-separated text: a title line, the free text, a header line, then
    ''' one line per grid row. Every field, including the last, is followed by a comma.
    ''' </summary>
    Private Sub ExcelcsvToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExcelcsvToolStripMenuItem.Click
        If BackgroundWorker1.IsBusy <> True Then
            Label1.Visible = False

            'Header Dateiname und Einstellungszeilen werden übertragen
            'Dazu der code ab hier.

            Dim csv As String = String.Empty
            ' The first line joins the tool and the full file name, for example "A12 - run5.txt".
            csv &= ComboBox1.Text & " - " & ComboBox2.Text
            csv &= vbCrLf
            csv &= RichTextBox2.Text
            csv &= vbCrLf
            'Spaltennamen einlesen und übertragen
            For Each Column As DataGridViewColumn In TransparentDataGridView1.Columns
                csv &= Column.HeaderText & ","
            Next
            csv &= vbCrLf

            'Datenwerte einlesen und übertragen
            For Each Row As DataGridViewRow In TransparentDataGridView1.Rows

                For Each Cell As DataGridViewCell In Row.Cells
                    ' Commas inside values are turned into semicolons so they cannot split a
                    ' field. A value "1,5" is written as "1;5,".
                    csv &= Cell.Value.ToString().Replace(",", ";") & ","
                Next

                csv &= vbCrLf

            Next

            Dim fbd As New FolderBrowserDialog
            Dim array(100) As String
            Dim i As Integer = 0
            Dim savePath As String

            ' Same naming as the Excel export, with a .csv extension instead.
            For Each result In ComboBox2.Text.Split(CChar("."))
                array(i) = result
                i += 1
            Next

            Dim filename As String = ComboBox1.Text & "-" & array(0) & ".csv"


            ' Shares gefragt and path with the Excel export, so a folder picked there is used here
            ' without a dialog.
            If gefragt = 0 Then
                If fbd.ShowDialog() = DialogResult.OK Then

                    gefragt = 1
                    path = fbd.SelectedPath

                Else
                    Exit Sub
                End If
            Else
                savePath = path

            End If

            If gefragt = 1 Then

                savePath = (path & "\" & filename)

                ' The text is written in one piece and replaces any existing file of that name.
                System.IO.File.WriteAllText(savePath, csv)


                If DeutschToolStripMenuItem.Checked = True Then
                    Label1.Text = "Export Erfolgreich"
                    Label1.Visible = True
                    Label1.Update()
                End If
                If EnglischToolStripMenuItem.Checked = True Then
                    Label1.Text = "Export successful"
                    Label1.Visible = True
                    Label1.Update()
                End If
            Else
                If DeutschToolStripMenuItem.Checked = True Then
                    Label1.Text = "Export Abgebrochen"
                    Label1.Visible = True
                    Label1.Update()
                End If
                If EnglischToolStripMenuItem.Checked = True Then
                    Label1.Text = "Export abort"
                    Label1.Visible = True
                    Label1.Update()
                End If

            End If
        Else

            If DeutschToolStripMenuItem.Checked = True Then
                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
            End If
            If EnglischToolStripMenuItem.Checked = True Then
                MsgBox("Please cancel datatransfer before export.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends the PC's current date and time to the tool after a three-step handshake: open and wait
    ''' for "Ok", send "Set Time" and wait, then send the values and wait.
    ''' </summary>
    Private Sub UhrstellenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UhrstellenToolStripMenuItem.Click
        If BackgroundWorker1.IsBusy <> True Then
            ' All fields come from one reading of the clock.
            Dim Jetzt As DateTime = DateTime.Now
            ' Each part is converted to a plain number string without leading zeros, so a minute
            ' of 7 is sent as "7".
            Dim Tag As String = Jetzt.Day
            Dim Monat As String = Jetzt.Month
            Dim Jahr As String = Jetzt.Year
            Dim Stunde As String = Jetzt.Hour
            Dim Minute As String = Jetzt.Minute
            Dim Sekunde As String = Jetzt.Second
            If DeutschToolStripMenuItem.Checked = True Then
                MsgBox("Datentransfer am Gerät aktivieren!")
                Label1.Text = "Uhr wird gestellt..."
                Label1.Visible = True
                Label1.Update()
            End If
            If EnglischToolStripMenuItem.Checked = True Then
                MsgBox("Please activate datatransfer at the tool.")
                Label1.Text = "Set RTC..."
                Label1.Visible = True
                Label1.Update()
            End If
            ' Short pause after the prompt before the port is configured and opened.
            Threading.Thread.Sleep(200)
            PortEinstellen()


            Dim message As String = Nothing
            Try
                ' The tool's "Ok" greeting is awaited only when the port is opened here. If it is
                ' already open, the greeting step is skipped.
                If mySerialPort.IsOpen = False Then
                    mySerialPort.Open()
                    ' ReadLine blocks until a line arrives. If none comes within ReadTimeout, it
                    ' throws and the catch shows "No connection".
                    Do Until message = "Ok"
                        message = mySerialPort.ReadLine()
                    Loop
                End If
                Threading.Thread.Sleep(1000)
                ' Clearing message makes the loop below wait for the device's "Ok" to "Set Time".
                message = ""
                mySerialPort.WriteLine("Set Time")

                Do Until message = "Ok"
                    message = mySerialPort.ReadLine()
                Loop

                message = ""
                ' The payload is day,month,year,hour,minute,second, ended by a semicolon.
                mySerialPort.WriteLine(Tag & "," & Monat & "," & Jahr & "," & Stunde & "," & Minute & "," & Sekunde & ";")

                Do Until message = "Ok"
                    message = mySerialPort.ReadLine()

                Loop
                If DeutschToolStripMenuItem.Checked = True Then
                    Label1.Text = "Uhr gestellt."
                    Label1.Visible = True
                    Label1.Update()
                End If
                If EnglischToolStripMenuItem.Checked = True Then
                    Label1.Text = "RTC Set"
                    Label1.Visible = True
                    Label1.Update()
                End If

            Catch ex As Exception
                If DeutschToolStripMenuItem.Checked = True Then
                    ' Err.Description carries the message of the exception just caught.
                    MsgBox("Keine Verbindung möglich " & Err.Description)
                End If
                If EnglischToolStripMenuItem.Checked = True Then
                    MsgBox("No connection. " & Err.Description)
                End If
                Label1.Visible = False
            End Try

        Else
            If DeutschToolStripMenuItem.Checked = True Then
                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
            End If
            If EnglischToolStripMenuItem.Checked = True Then
                MsgBox("Please cancel datatransfer before set RTC.")
            End If

        End If


    End Sub

    ''' <summary>
    ''' Line settings for the tool's port. mySerialPort must already exist with its port name set,
    ''' since only the line settings are made here.
    ''' </summary>
    Private Sub PortEinstellen()
        ' 115200 baud, 8 data bits, no parity, one stop bit and no flow control. These must match
        ' the tool's side of the link.
        mySerialPort.BaudRate = 115200
        mySerialPort.Parity = IO.Ports.Parity.None
        mySerialPort.StopBits = IO.Ports.StopBits.One
        mySerialPort.DataBits = 8
        mySerialPort.Handshake = IO.Ports.Handshake.None
        ' A ten-second read timeout turns a silent tool into a TimeoutException instead of an
        ' endless wait in the "Ok" loops.
        mySerialPort.ReadTimeout = 10000
    End Sub

    ''' <summary>
    ''' Deletes the selected log on the tool; the database keeps it and notes when it was closed.
    ''' With all = 1 the "close all" handler has already asked and activated the transfer.
    ''' </summary>
    Private Sub Button2_Click_1(sender As Object, e As EventArgs) Handles Button2.Click
        If BackgroundWorker1.IsBusy <> True Then
            ' A single close asks for confirmation first. A declined confirmation leaves without
            ' touching the port.
            If all = 0 AndAlso Not DateiSchließenBestätigt() Then Exit Sub
            PortEinstellen()

            Dim message As String = Nothing
            Try
                If mySerialPort.IsOpen = False Then
                    mySerialPort.Open()
                    Do Until message = "Ok"
                        message = mySerialPort.ReadLine()
                    Loop
                End If
                message = ""
                ' The command and the log name are sent as separate lines, each acknowledged by
                ' "Ok" before the next step.
                mySerialPort.WriteLine("closeLog")
                Do Until message = "Ok"
                    message = mySerialPort.ReadLine()
                Loop
                message = ""
                mySerialPort.WriteLine(ComboBox2.Text)
                Do Until message = "Ok"
                    message = mySerialPort.ReadLine()
                Loop

                ' The database file name is relative, so it is looked up in the process's current
                ' working directory.
                Using cn As New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
                    cn.Open()
                    ' Finds the log by name and tool. With descending ID order, ExecuteScalar
                    ' returns the newest matching entry when several share the name.
                    Dim logID As Object = CreateCommand("SELECT logs.ID FROM logs JOIN tools ON logs.TID = tools.ID WHERE logs.Name = @p0 AND tools.Tool = @p1 ORDER BY logs.ID DESC", cn, ComboBox2.Text, ComboBox1.Text).ExecuteScalar()
                    ' Convert.ToString turns a missing ID into an empty string instead of
                    ' throwing, so the update runs either way. The closing time is stored as the
                    ' current time in local text format.
                    CreateCommand("UPDATE logs SET Geschlossen = @p0 WHERE ID = @p1", cn, DateTime.Now.ToString(), Convert.ToString(logID)).ExecuteNonQuery()
                End Using

                If DeutschToolStripMenuItem.Checked = True Then
                    Label1.Text = "Datei geschlossen"
                End If
                If EnglischToolStripMenuItem.Checked = True Then
                    Label1.Text = "File closed"
                End If
                ' The label is shown after the database step, so "File closed" appears only when
                ' the tool and the update both finished without an exception.
                Label1.Visible = True
                Label1.Update()

            Catch ex As Exception
                If DeutschToolStripMenuItem.Checked = True Then
                    MsgBox("Keine Verbindung möglich " & Err.Description)
                End If
                If EnglischToolStripMenuItem.Checked = True Then
                    MsgBox("No connection. " & Err.Description)
                End If
                Label1.Visible = False
            End Try

        Else
            If DeutschToolStripMenuItem.Checked = True Then
                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
            End If
            If EnglischToolStripMenuItem.Checked = True Then
                MsgBox("Please cancel datatransfer before closing a file.")
            End If
        End If
    End Sub
End Class
