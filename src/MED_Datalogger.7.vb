' Adds menu handlers to the data-logger form that turn the rows shown in TransparentDataGridView1
' into a formatted landscape A4 PDF, export every file listed in ComboBox2 in one pass, edit
' header data, and send a .bin update file to the device over mySerialPort. The export copies the
' grid into a DataTable, inserts it into a GemBox sheet, styles it, adds a header block and saves
' it to a folder held in the shared fields gefragt and path. Those fields also let the batch
' export ask for the folder only once. The update handler checks a password, stores the chosen
' file in updateFile and starts BackgroundWorker2, whose DoWork runs a line-based handshake with
' the device and reports progress through Invoke. Both export and update are refused while
' BackgroundWorker1 is busy.
Imports System.Data.SQLite
Imports System.Threading
Imports System.Data.OleDb
Imports GemBox.Spreadsheet
Imports GemBox.Utilities
Imports System.Data
Imports System.Drawing.Printing
Imports System.Runtime.CompilerServices
Imports System.IO
Imports System.IO.Ports

Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.

    Private Sub PdfToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PdfToolStripMenuItem.Click
        ' Export only runs while BackgroundWorker1 is idle; otherwise the final else branch shows
        ' a message in the selected language.
        If Not BackgroundWorker1.IsBusy Then

            Label1.Visible = False
            Dim fbd As New FolderBrowserDialog
            Dim delim As Char() = {"."}
            Dim filenr(100) As String
            Dim i As Integer = 0
            Dim s As String
            ' Splits ComboBox2 text on "." and keeps part 0 as the base name, so ComboBox1 "AB1"
            ' and ComboBox2 "run7.txt" give "AB1-run7.pdf".
            For Each s In ComboBox2.Text.Split(delim)
                filenr(i) = s
                i = i + 1
            Next

            Dim filename As String = ComboBox1.Text & "-" & filenr(0) & ".pdf"

            SpreadsheetInfo.SetLicense("YOUR-LICENSE-KEY")
            Dim ef As New ExcelFile
            Dim Worksheet1 As ExcelWorksheet = ef.Worksheets.Add("Log")
            Dim table As New System.Data.DataTable
            ' Print setup: landscape A4 with no gridlines or headings, all columns scaled to one
            ' page width, and narrow side margins.
            Dim options As ExcelPrintOptions = Worksheet1.PrintOptions
            options.PrintGridlines = False
            options.PrintHeadings = False
            options.Portrait = False
            options.FitWorksheetWidthToPages = 1

            options.LeftMargin = 0.2
            options.RightMargin = 0.2
            options.BottomMargin = 0.4

            options.FooterMargin = 0.2

            options.PaperType = PaperType.A4

            ' DataTable columns mirror the grid's header texts and value types, so a cell's
            ' ColumnIndex addresses the same column in the grid, the table and the sheet.
            For Each column As DataGridViewColumn In TransparentDataGridView1.Columns
                table.Columns.Add(column.HeaderText, column.ValueType)
            Next
            For Each row As DataGridViewRow In TransparentDataGridView1.Rows
                table.Rows.Add()
                Dim link As String = ""
                Dim lat As String = ""
                ' Every cell is copied as text. Columns 24 and 25 form a pair whose values build
                ' one map link "...?q=<col24>,<col25>" across two iterations, so column 24 must be
                ' visited before 25 in each row.
                For Each cell As DataGridViewCell In row.Cells
                    If cell.ColumnIndex = 24 Or cell.ColumnIndex = 25 Then
                        If cell.ColumnIndex = 24 Then
                            table.Rows(table.Rows.Count - 1)(cell.ColumnIndex) = cell.Value.ToString()
                            lat = cell.Value.ToString
                            link = "http://www.google.com/maps/?q=" & cell.Value.ToString & ","
                        Else
                            table.Rows(table.Rows.Count - 1)(cell.ColumnIndex) = cell.Value.ToString()
                            link = link & cell.Value.ToString

                            ' InsertDataTable below writes the header at row 0, so data row n
                            ' (table.Rows.Count after the add) lands at sheet row n. The link
                            ' is placed on both columns of the pair in that row.
                            Dim mycell As ExcelCell = Worksheet1.Cells(table.Rows.Count, cell.ColumnIndex - 1)

                            ' When the column 24 value starts with "N", neither cell of the pair
                            ' gets a hyperlink; otherwise both cells link to the same URL.
                            If lat(0) = "N" Then

                            Else

                                mycell.Hyperlink.Location = link
                                mycell.Hyperlink.IsExternal = True
                            End If

                            mycell = Nothing

                            Dim mycell2 As ExcelCell = Worksheet1.Cells(table.Rows.Count, cell.ColumnIndex)
                            Console.WriteLine(lat)
                            If lat(0) = "N" Then
                            Else
                                mycell2.Hyperlink.Location = link
                                mycell2.Hyperlink.IsExternal = True

                            End If
                            mycell2 = Nothing


                        End If
                    Else
                        table.Rows(table.Rows.Count - 1)(cell.ColumnIndex) = cell.Value.ToString()
                    End If


                Next

            Next

            ' Row 0 is where InsertDataTable puts the column headers, so this wraps the header
            ' texts across A to Z.
            Worksheet1.Cells.GetSubrange("A1:Z1").Style.WrapText = True

            ' The header goes to sheet row 0 and data follows from row 1, which matches the
            ' hyperlink cells already placed above.
            Worksheet1.InsertDataTable(table,
                    New InsertDataTableOptions() With
                        {
                            .ColumnHeaders = True,
                            .StartRow = 0
                        })

            Dim maxColumnCount As Integer = Worksheet1.CalculateMaxUsedColumns()


            ' count advances once per sheet row, so rows alternate light blue (even rows,
            ' including header row 0) and white. Every used cell gets thin black inside and
            ' outside borders.
            Dim count As Integer = 0
            For row As Integer = 0 To Worksheet1.Rows.Count - 1
                For column As Integer = 0 To maxColumnCount - 1
                    If count Mod 2 = 0 Then
                        Worksheet1.Cells(row, column).Style.FillPattern.SetSolid(Color.LightBlue)
                    Else
                        Worksheet1.Cells(row, column).Style.FillPattern.SetSolid(Color.White)
                    End If
                    Worksheet1.Cells(row, column).Style.Borders.SetBorders(MultipleBorders.Outside Or MultipleBorders.Inside, SpreadsheetColor.FromName(ColorName.Black), LineStyle.Thin)
                Next
                count += 1
            Next

            ' Format during run-time.
            Worksheet1.Columns("A").SetWidth(8, LengthUnit.Millimeter)
            Worksheet1.Columns("B").SetWidth(8, LengthUnit.Millimeter)
            Worksheet1.Columns("C").SetWidth(10, LengthUnit.Millimeter)
            Worksheet1.Columns("D").SetWidth(10, LengthUnit.Millimeter)
            Worksheet1.Columns("E").SetWidth(16, LengthUnit.Millimeter)
            Worksheet1.Columns("F").SetWidth(16, LengthUnit.Millimeter)
            Worksheet1.Columns("G").SetWidth(14, LengthUnit.Millimeter)
            Worksheet1.Columns("H").SetWidth(14, LengthUnit.Millimeter)
            Worksheet1.Columns("I").SetWidth(8, LengthUnit.Millimeter)
            Worksheet1.Columns("J").SetWidth(11, LengthUnit.Millimeter)
            Worksheet1.Columns("K").SetWidth(16, LengthUnit.Millimeter)
            Worksheet1.Columns("L").SetWidth(16, LengthUnit.Millimeter)
            Worksheet1.Columns("M").SetWidth(10, LengthUnit.Millimeter)
            Worksheet1.Columns("N").SetWidth(10, LengthUnit.Millimeter)
            Worksheet1.Columns("O").SetWidth(10, LengthUnit.Millimeter)
            Worksheet1.Columns("P").SetWidth(15, LengthUnit.Millimeter)
            Worksheet1.Columns("Q").SetWidth(9, LengthUnit.Millimeter)
            Worksheet1.Columns("R").SetWidth(8, LengthUnit.Millimeter)
            Worksheet1.Columns("S").SetWidth(24, LengthUnit.Millimeter)
            Worksheet1.Columns("T").SetWidth(24, LengthUnit.Millimeter)
            ' A zero width hides columns U to X in the printout.
            Worksheet1.Columns("U").SetWidth(0, LengthUnit.Millimeter)
            Worksheet1.Columns("V").SetWidth(0, LengthUnit.Millimeter)
            Worksheet1.Columns("W").SetWidth(0, LengthUnit.Millimeter)
            Worksheet1.Columns("X").SetWidth(0, LengthUnit.Millimeter)
            ' Y and Z are columns 24 and 25, the link pair. They are hidden when the device name
            ' in ComboBox1 starts with "M" or "V" and shown at 13 mm otherwise.
            If ComboBox1.Text.Chars(0) = "M" Or ComboBox1.Text.Chars(0) = "V" Then
                Worksheet1.Columns("Y").SetWidth(0, LengthUnit.Millimeter)
                Worksheet1.Columns("Z").SetWidth(0, LengthUnit.Millimeter)
            Else
                Worksheet1.Columns("Y").SetWidth(13, LengthUnit.Millimeter)
                Worksheet1.Columns("Z").SetWidth(13, LengthUnit.Millimeter)
            End If

            ' Places the Logo setting image at the top left at 150x88 px; any failure here is
            ' ignored and the export continues.
            Try
                Worksheet1.Pictures.Add(My.Settings.Logo, 0, 0, 150, 88, LengthUnit.Pixel)
            Catch ex As Exception
            End Try

            ' Right footer shows "page X of Y" in the checked language.
            If DeutschToolStripMenuItem.Checked Then

                Worksheet1.HeadersFooters.FirstPage.Footer.RightSection.Append("Seite ").Append(
                        HeaderFooterFieldType.PageNumber) _
                .Append(" von ").Append(HeaderFooterFieldType.NumberOfPages)
            End If
            If EnglischToolStripMenuItem.Checked Then

                Worksheet1.HeadersFooters.FirstPage.Footer.RightSection.Append("Page ").Append(
                        HeaderFooterFieldType.PageNumber) _
                .Append(" from ").Append(HeaderFooterFieldType.NumberOfPages)
            End If



            ' The left footer gets the export time. Copying the FirstPage footer to DefaultPage
            ' gives every page the same footer.
            Worksheet1.HeadersFooters.FirstPage.Footer.LeftSection.Append(DateTime.Now.ToString())
            Worksheet1.HeadersFooters.DefaultPage.Footer = Worksheet1.HeadersFooters.FirstPage.Footer

            ' Nine empty rows inserted above the table move the header from row 0 to row 9 and
            ' leave rows 0–8 free for the header block.
            For index = 0 To 8

                Worksheet1.Rows.InsertEmpty(0)
            Next
            ' Header settings Kopf1 to Kopf5 fill column D in rows 0–4. Row 6 names the device and
            ' file, and row 7 holds the RichTextBox2 text.
            Worksheet1.Cells(0, 3).Value = My.Settings.Kopf1
            Worksheet1.Cells(1, 3).Value = My.Settings.Kopf2
            Worksheet1.Cells(2, 3).Value = My.Settings.Kopf3
            Worksheet1.Cells(3, 3).Value = My.Settings.Kopf4
            Worksheet1.Cells(4, 3).Value = My.Settings.Kopf5
            If DeutschToolStripMenuItem.Checked Then

                Worksheet1.Cells(6, 0).Value = "Geräte-Nr.: " & ComboBox1.Text & ", Dateiname: " & ComboBox2.Text
            End If
            If EnglischToolStripMenuItem.Checked Then

                Worksheet1.Cells(6, 0).Value = "Tool: " & ComboBox1.Text & ", File: " & ComboBox2.Text
            End If
            Worksheet1.Cells(7, 0).Value = RichTextBox2.Text
            ' Four rows starting at row 6 repeat at the top of each printed page: the device line,
            ' the text line, the blank row and the column header at row 9.
            Worksheet1.NamedRanges.SetPrintTitles(Worksheet1.Rows(6), 4)

            ' gefragt and path persist between calls. The folder dialog appears only while gefragt
            ' is 0; after OK both stay set, so later exports save to the same folder without
            ' asking. Cancelling leaves gefragt at 0, which leads to the abort message below.
            If gefragt = 0 Then
                If fbd.ShowDialog = Windows.Forms.DialogResult.OK Then
                    gefragt = 1
                    path = fbd.SelectedPath

                Else
                    filename = path
                End If
            End If
            If gefragt = 1 Then
                filename = path & "\" & filename
                ' GemBox picks the output format from the ".pdf" extension, so the workbook is
                ' written as a PDF.
                ef.Save(filename)
                If DeutschToolStripMenuItem.Checked Then

                    Label1.Text = "Export Erfolgreich"
                    Label1.Visible = True
                    Label1.Update()
                End If
                If EnglischToolStripMenuItem.Checked Then

                    Label1.Text = "Export successful"
                    Label1.Visible = True
                    Label1.Update()
                End If
            Else
                If DeutschToolStripMenuItem.Checked Then

                    Label1.Text = "Export Abgebrochen"
                    Label1.Visible = True
                    Label1.Update()
                End If
                If EnglischToolStripMenuItem.Checked Then

                    Label1.Text = "Export abort"
                    Label1.Visible = True
                    Label1.Update()
                End If
            End If
        Else
            If DeutschToolStripMenuItem.Checked Then

                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
            End If
            If EnglischToolStripMenuItem.Checked Then

                MsgBox("Please cancel datatransfer before export.")
            End If
        End If
    End Sub

    Private Sub SoftwareAktualisierenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SoftwareAktualisierenToolStripMenuItem.Click

        ' Refused while BackgroundWorker1 is busy, as for export, or while an update still runs.
        ' The password prompt and file choice happen on the UI thread before the worker starts.
        If Not BackgroundWorker1.IsBusy And Not BackgroundWorker2.IsBusy Then
            If DeutschToolStripMenuItem.Checked Then

                ' The input is compared with a fixed value. A wrong entry, or a cancelled prompt
                ' (InputBox then returns an empty string), shows a message and leaves without
                ' starting the update. The prompt is German when Deutsch is checked and English
                ' otherwise.
                Dim input = InputBox("Bitte für das Update das Kennwort eingeben." & vbNewLine & "Achtung, Gerät startet nach dem Update neu.", "Kennwort eingeben")
                If input = "84908" Then
                Else
                    MsgBox("Kennwort falsch!")
                    Exit Sub
                End If

            Else

                Dim input = InputBox("Please insert password for update." & vbNewLine & "Attention, tool will restart after update.", "Insert password")
                If input = "84908" Then
                Else
                    MsgBox("Wrong password!")
                    Exit Sub
                End If

            End If
            openFileDialog1.Filter = ".bin|*.bin"
            If openFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

                ' BackgroundWorker2_DoWork reads updateFile, so it must be set before
                ' RunWorkerAsync.
                updateFile = openFileDialog1.FileName

                BackgroundWorker2.WorkerSupportsCancellation = True

                BackgroundWorker2.RunWorkerAsync()
            End If
        Else
            If DeutschToolStripMenuItem.Checked Then

                MsgBox("Funktion nicht möglich. Datentransfer aktiv. Mit Abbrechen Datentransfer beenden.")
            End If
            If EnglischToolStripMenuItem.Checked Then

                MsgBox("Please cancel datatransfer before export.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. MsgBox blocks it until the user confirms, while label changes go
    ''' through Me.Invoke because the controls belong to the UI thread.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        If DeutschToolStripMenuItem.Checked Then
            MsgBox("Datentransfer am Gerät aktivieren!")
            Me.Invoke(Sub()
                          Label1.Text = "Update läuft..."
                      End Sub)
            Me.Invoke(Sub()
                          Label1.Visible = True
                      End Sub)
            Me.Invoke(Sub()
                          Label1.Update()
                      End Sub)
        End If
        If EnglischToolStripMenuItem.Checked Then
            MsgBox("Please activate datatransfer at the tool.")
            Me.Invoke(Sub()
                          Label1.Text = "Update in progress..."
                      End Sub)
            Me.Invoke(Sub()
                          Label1.Visible = True
                      End Sub)
            Me.Invoke(Sub()
                          Label1.Update()
                      End Sub)
        End If
        Thread.Sleep(200)
        ' The port uses 115200 baud, 8N1, with no handshake. Each ReadLine waits up to 10 s, so a
        ' device that sends no line within that time ends the work with a TimeoutException.
        mySerialPort.BaudRate = 115200
        mySerialPort.Parity = Parity.None
        mySerialPort.StopBits = StopBits.One
        mySerialPort.DataBits = 8
        mySerialPort.Handshake = Handshake.None
        mySerialPort.ReadTimeout = 10000
        ' Code page 28591 (Latin-1) maps characters U+0000–U+00FF one-to-one to bytes. Each
        ' Convert.ToChar(byte) written below therefore leaves the port as that same byte.
        mySerialPort.Encoding = System.Text.Encoding.GetEncoding(28591)
        Dim st As String
        st = Nothing

        If mySerialPort.IsOpen = False Then
            mySerialPort.Open()
        End If
        ' Waits until the device sends a line "Ok"; any other lines are read and discarded.
        While st <> "Ok"
            st = mySerialPort.ReadLine
        End While

        Dim udfile As BinaryReader = New BinaryReader(File.OpenRead(updateFile))
        Dim fileSize As Integer
        fileSize = CInt(New FileInfo(updateFile).Length)
        Dim bytesRead As Integer = 0


        ' Handshake order is "Update", then the file size as a decimal text line. Each step must
        ' be acknowledged with "Ok" before the next one.
        mySerialPort.WriteLine("Update")
        st = ""
        While st <> "Ok"
            st = mySerialPort.ReadLine
        End While
        Thread.Sleep(100)
        mySerialPort.WriteLine(fileSize)
        st = ""
        While st <> "Ok"
            st = mySerialPort.ReadLine
        End While


        Thread.Sleep(100)

        Dim tempcount = 0

        ' Sends the file in chunks of up to 512 bytes, each ended by a newline and acknowledged
        ' with "Ok". For example, a 1300-byte file goes as 512, 512 and 276 bytes, and the label
        ' shows 512/1300, 1024/1300 and 1300/1300. The buffer has 513 slots, but only the first
        ' tempcount bytes are sent.
        While bytesRead < fileSize
            Dim data(512) As Byte
            tempcount = 0
            While tempcount < 512 And bytesRead < fileSize


                data(tempcount) = udfile.ReadByte()
                tempcount = tempcount + 1
                bytesRead = bytesRead + 1

            End While

            For index = 0 To tempcount - 1
                mySerialPort.Write(Convert.ToChar(data(index)))
            Next

            mySerialPort.WriteLine("")
            st = ""
            While st <> "Ok"
                st = mySerialPort.ReadLine
            End While
            If DeutschToolStripMenuItem.Checked Then
                Me.Invoke(Sub()
                              Label4.Text = "Transferiert: " & bytesRead & "/" & fileSize
                          End Sub)
            Else
                Me.Invoke(Sub()
                              Label4.Text = "Transferred: " & bytesRead & "/" & fileSize
                          End Sub)

            End If
            Me.Invoke(Sub()
                          Label4.Visible = True
                      End Sub)
            Me.Invoke(Sub()
                          Label4.Update()
                      End Sub)

        End While
        udfile.Close()
        ' "Fertig" is written without a line ending after the last chunk is acknowledged.
        mySerialPort.Write("Fertig")
        If DeutschToolStripMenuItem.Checked Then

            Me.Invoke(Sub()
                          Label1.Text = "Update abgeschlossen."
                      End Sub)
        Else
            Me.Invoke(Sub()
                          Label1.Text = "Update successful."
                      End Sub)
        End If
        Me.Invoke(Sub()
                      Label1.Visible = True
                  End Sub)
        Me.Invoke(Sub()
                      Label1.Update()
                  End Sub)
        Console.WriteLine("Fertig")
        ' CancelAsync only sets CancellationPending; all the work has already finished at this
        ' point.
        BackgroundWorker2.CancelAsync()
    End Sub
#Region "openfile"


    Private Sub AlleInpdfToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleInpdfToolStripMenuItem.Click
        gefragt = 0
        ' Walks ComboBox2 items from last to first, selecting each one and running the single
        ' export. Resetting gefragt first means the folder is asked for at the first file and then
        ' reused. If that dialog is cancelled, gefragt stays 0 and the next file asks again.
        For index = ComboBox2.Items.Count To 1 Step -1
            ComboBox2.SelectedIndex = index - 1
            PdfToolStripMenuItem_Click(e, e)
        Next
        ' Resets gefragt so the next single export asks for a folder again.
        gefragt = 0
    End Sub

#End Region

    Private Sub KopfdatenÄndernToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles KopfdatenÄndernToolStripMenuItem.Click
        ' Uses the ChangeHeader default instance. Captions are German when Sprache is 0 and
        ' English otherwise, and ShowDialog returns only after the dialog closes.
        Dim CH As ChangeHeader = ChangeHeader
        If My.Settings.Sprache = 0 Then
            CH.Text = "Kopfdaten ändern"
            CH.Button1.Text = "Speichern"
            CH.Button2.Text = "Abbrechen"
            CH.Label1.Text = "Name:"
            CH.Label2.Text = "Straße:"
            CH.Label3.Text = "Ort:"
            CH.Label4.Text = "E-Mail:"
            CH.Label5.Text = "Telefonnr.:"
        Else
            CH.Text = "Change header"
            CH.Button1.Text = "Save"
            CH.Button2.Text = "Cancel"
            CH.Label1.Text = "Name:"
            CH.Label2.Text = "Street:"
            CH.Label3.Text = "Place:"
            CH.Label4.Text = "E-Mail:"
            CH.Label5.Text = "Phone:"
        End If
        CH.ShowDialog()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base Form dispose runs even if disposing components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
