Imports System.IO
Imports System.Reflection
Imports System.Drawing.Printing

''' <summary>
''' These tests drive the main window directly. Every test starts the program itself, and most fill
''' the database through Query first.
''' </summary>
Public Class DataTests
    Inherits FormTest

    ''' <summary>
    ''' A manual and a battery tool, each with files LOG01.TXT (the given number of records) and
    ''' LOG02.TXT (two records), stored as a download stores them; then the program starts.
    ''' </summary>
    Private Sub StartWithTools(Optional records As Integer = 3)
        ' The first start gives the fresh folder its database, and the inserts below fill its
        ' tables. A second start then loads what was inserted.
        StartProgram()
        For Each tool In {"M100001", "B200001"}
            ' The first letter of the serial decides the kind of tool, as in Record: a "B" tool's
            ' records carry two GPS fields.
            Dim battery = tool(0) = "B"
            Query("INSERT INTO tools (Tool, Bezeichnung) VALUES ('" & tool & "', 'Gerät " & tool & "')")
            ' MAX(ID) is the row just inserted, since rows are only added. M100001 gets tool ID 1
            ' and B200001 gets 2.
            Dim toolID = Query("SELECT MAX(ID) FROM tools")
            For Each file In {"LOG01.TXT", "LOG02.TXT"}
                Query("INSERT INTO logs (Name, TID, Bemerkung) VALUES ('" & file & "', " & toolID & ", 'Bemerkung " & tool & " " & file & "')")
                ' The logs get IDs in insertion order: 1 and 2 for M100001's LOG01 and LOG02, and
                ' 3 and 4 for B200001's. DescriptionsTypedInForm2 relies on ID 2.
                Dim logID = Query("SELECT MAX(ID) FROM logs").ToString()
                For number = 1 To If(file = "LOG01.TXT", records, 2)
                    ' Splitting on "/" as well as "," breaks the date from the time. A record then
                    ' has 24 fields at indices 0 to 23, and a battery record has 26, with GPS at
                    ' indices 24 and 25. For even battery records both GPS fields become "NO
                    ' DATA".
                    Dim f = Record(number, battery).Split("/"c, ","c)
                    If battery AndAlso number Mod 2 = 0 Then f(24) = "NO DATA      " : f(25) = f(24)
                    ' The fields are re-ordered into the table's columns, with "10.0" and "12.50"
                    ' inserted. Indices 19 and 23 are dropped, and so is 22 for a manual tool. The
                    ' log ID goes last. A manual row gets 24 values and a battery row 27, each one
                    ' more than the grid's column counts asserted below, 23 and 26.
                    Dim values = f.Take(15).Concat({"10.0"}).Concat(f.Skip(15).Take(4)).Concat({"12.50"}).
                        Concat(f.Skip(20).Take(If(battery, 3, 2))).Concat(f.Skip(24)).Concat({logID})
                    ' Every record goes into both tables of its kind, so the record and set tables
                    ' always hold the same number of rows.
                    For Each table In If(battery, {"satzmad", "setsmad"}, {"satz", "sets"})
                        ' The INSERT has no column list, so the order of the values must match the
                        ' table's columns exactly.
                        Query("INSERT INTO " & table & " VALUES ('" & String.Join("','", values) & "')")
                    Next
                Next
            Next
        Next
        ' The window from the first start saw empty tables. Disposing it and starting again makes
        ' the Load handler read the inserted data.
        Form.Dispose()
        StartProgram()
    End Sub

    ''' <summary>
    ''' The tool is chosen before the file, because choosing a tool fills ComboBox2 with that tool's
    ''' files.
    ''' </summary>
    Private Sub Choose(tool As String, file As String)
        Form.ComboBox1.SelectedItem = tool
        Form.ComboBox2.SelectedItem = file
    End Sub

    <Fact>
    Public Sub ChoosingAToolAndAFileShowsItsDataInTheCheckedLanguage()
        StartWithTools()
        ' The language flags are set directly, because clicking Englisch saves the choice and
        ' restarts the program, as EnglischIsSaved shows.
        For Each english In {False, True}
            Form.DeutschToolStripMenuItem.Checked = Not english
            Form.EnglischToolStripMenuItem.Checked = english
            For Each tool In {"M100001", "B200001"}
                Choose(tool, "LOG01.TXT")
                Assert.Equal("Gerät " & tool, Form.RichTextBox1.Text)
                Assert.Equal({"LOG01.TXT", "LOG02.TXT"}, Form.ComboBox2.Items.Cast(Of String)().ToArray())
                Assert.Equal("Bemerkung " & tool & " LOG01.TXT", Form.RichTextBox2.Text)
                ' LOG01 holds the default three records.
                Assert.Equal(3, Form.TransparentDataGridView1.Rows.Count)
                Assert.Equal(If(tool = "M100001", 23, 26), Form.TransparentDataGridView1.Columns.Count)
                Assert.Equal(If(english, "ID.", "Lfd.Nr."), Form.TransparentDataGridView1.Columns(0).HeaderText)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ChoosingAnotherToolAfterScrollingSidewaysLeavesAGridThatPaints()
        StartWithTools()
        Choose("B200001", "LOG01.TXT")
        Dim grid = Form.TransparentDataGridView1
        Application.DoEvents()
        ' HorizontalScrollBar is not public, so reflection gets it. Maximum - LargeChange is the
        ' farthest position a user can drag to.
        Dim bar = CType(GetType(DataGridView).GetProperty("HorizontalScrollBar", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(grid), ScrollBar)
        Dim scroll = GetType(ScrollBar).GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance)
        bar.Value = bar.Maximum - bar.LargeChange
        ' Setting Value raises no Scroll event, so OnScroll is called the way a dragged thumb
        ' would call it, and the grid scrolls.
        scroll.Invoke(bar, {New ScrollEventArgs(ScrollEventType.ThumbPosition, bar.Value)})

        ' The manual tool's file has fewer columns (23) and 2 rows, while the grid is still
        ' scrolled to the far right.
        Choose("M100001", "LOG02.TXT")

        ' Painting into a bitmap runs the grid's paint code. The test fails if that throws.
        Using picture As New Bitmap(grid.Width, grid.Height)
            grid.DrawToBitmap(picture, New Rectangle(Point.Empty, grid.Size))
        End Using
        Assert.Equal(2, grid.Rows.Count)
    End Sub

    ''' <summary>
    ''' The step runs on the dialog's thread, invoked by Dialogs: it types the text and then saves.
    ''' </summary>
    Private Shared Function TypeInForm2(text As String) As Action(Of Form)
        Return Sub(dialog)
                   CType(dialog, Form2).RichTextBox1.Text = text
                   Dialogs.Click("Speichern")(dialog)
               End Sub
    End Function

    <Fact>
    Public Sub DescriptionsTypedInForm2AreStoredAndShown()
        StartWithTools()
        Choose("M100001", "LOG02.TXT")

        ' Each menu item opens Form2 modally, so PerformClick returns only after the step has
        ' clicked Speichern.
        Using New Dialogs(TypeInForm2("Halle 3"))
            Form.LogBeschreibungEingebenToolStripMenuItem.PerformClick()
        End Using
        Using New Dialogs(TypeInForm2("Linie 7"))
            Form.DateibeschreibungEingebenToolStripMenuItem.PerformClick()
        End Using

        Assert.Equal("Halle 3", Form.RichTextBox1.Text)
        Assert.Equal("Halle 3", Query("SELECT Bezeichnung FROM tools WHERE Tool = 'M100001'"))
        Assert.Equal("Linie 7", Form.RichTextBox2.Text)
        ' Log ID 2 is M100001's LOG02.TXT, given the insertion order. The check on ID 1 shows that
        ' the other file kept its remark.
        Assert.Equal("Linie 7", Query("SELECT Bemerkung FROM logs WHERE ID = 2"))
        Assert.Equal("Bemerkung M100001 LOG01.TXT", Query("SELECT Bemerkung FROM logs WHERE ID = 1"))
    End Sub

    <Fact>
    Public Sub DateiAusDatenbankLöschenDeletesTheFileAfterOkOnly()
        StartWithTools()
        Choose("M100001", "LOG01.TXT")
        Using New Dialogs(Dialogs.Click("Cancel"))
            Form.DateiAusDatenbankLöschenToolStripMenuItem.PerformClick()
        End Using
        ' Cancel deletes nothing: satz still holds M100001's 3 + 2 records.
        Assert.Equal(5L, Query("SELECT COUNT(*) FROM satz"))

        Using New Dialogs(Dialogs.Click("OK"))
            Form.DateiAusDatenbankLöschenToolStripMenuItem.PerformClick()
        End Using
        Choose("B200001", "LOG01.TXT")
        Using New Dialogs(Dialogs.Click("OK"))
            Form.DateiAusDatenbankLöschenToolStripMenuItem.PerformClick()
        End Using

        ' After LOG01 of both tools is deleted, only the two LOG02 records remain in each table.
        For Each table In {"satz", "sets", "satzmad", "setsmad"}
            Assert.Equal(2L, Query("SELECT COUNT(*) FROM " & table))
        Next
        Assert.Equal(0L, Query("SELECT COUNT(*) FROM logs WHERE Name = 'LOG01.TXT'"))
        Assert.Equal({"LOG02.TXT"}, Form.ComboBox2.Items.Cast(Of String)().ToArray())
    End Sub

    <Fact>
    Public Sub KopfdatenÄndernStoresTheFiveLinesOnSpeichernOnly()
        StartProgram()
        Dim lines = {"Muster AG", "Weg 2", "1000 Stadt", "a@b.example", "0123"}
        ' This captures what the dialog showed on opening, which comes from Kopf1's default value.
        Dim shown As String = Nothing
        Using New Dialogs(Sub(dialog)
                              Dim header = CType(dialog, ChangeHeader)
                              shown = header.TextBox1.Text
                              For Each box In {header.TextBox1, header.TextBox2, header.TextBox3, header.TextBox4, header.TextBox5}.Zip(lines, Function(b, l) New With {b, l})
                                  box.b.Text = box.l
                              Next
                              Dialogs.Click("Speichern")(dialog)
                          End Sub)
            Form.KopfdatenÄndernToolStripMenuItem.PerformClick()
        End Using
        ' This second opening types a change and cancels, which must leave the stored lines as
        ' they were.
        Using New Dialogs(Sub(dialog)
                              CType(dialog, ChangeHeader).TextBox1.Text = "Anders"
                              Dialogs.Click("Abbrechen")(dialog)
                          End Sub)
            Form.KopfdatenÄndernToolStripMenuItem.PerformClick()
        End Using

        Assert.Equal("Example Tools GmbH & Co. KG", shown)
        ' Reload reads the saved file back, so the check sees what Save wrote and not only the
        ' values held in memory.
        Settings.Reload()
        Assert.Equal(lines, {Settings.Kopf1, Settings.Kopf2, Settings.Kopf3, Settings.Kopf4, Settings.Kopf5})
    End Sub

    <Fact>
    Public Sub AlleInCsvAsksForTheFolderOnceAndWritesEachFile()
        StartWithTools()
        Choose("M100001", "LOG01.TXT")
        Dim export = Path.Combine(Folder, "export")
        Directory.CreateDirectory(export)

        ' A second answer is ready so that a second folder prompt would be answered and recorded
        ' in Seen, instead of blocking. Assert.Single then proves there was only one prompt.
        Using answers As New Dialogs(Dialogs.ChooseFolder(export), Dialogs.ChooseFolder(export))
            Form.AlleIncsvToolStripMenuItem.PerformClick()
            Assert.Single(answers.Seen)
        End Using

        Assert.Equal({"M100001-LOG01.csv", "M100001-LOG02.csv"}, Directory.GetFiles(export).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        Dim lines = File.ReadAllLines(Path.Combine(export, "M100001-LOG01.csv"))
        Assert.Equal("M100001 - LOG01.TXT", lines(0))
        Assert.Equal("Bemerkung M100001 LOG01.TXT", lines(1))
        Assert.StartsWith("Lfd.Nr.,Vorgangsnr.,Datum,", lines(2))
        ' Each file holds a title line, the remark, the column header and one line per record: 3 +
        ' 3 = 6 lines.
        Assert.Equal(6, lines.Length)
        ' For record 3, Record gives the sequence number 100 + 3 = 103 and the time 10:03:00.
        Assert.StartsWith("3,103,15.12.2026,10:03:00,OK,", lines(5))
    End Sub

    <Fact>
    Public Sub XlsxAndPdfExportsStopAtTheLicenceCheck()
        StartWithTools()
        Choose("B200001", "LOG01.TXT")
        For Each item In {Form.ExcelToolStripMenuItem, Form.PdfToolStripMenuItem, Form.AlleInxlsxToolStripMenuItem, Form.AlleInpdfToolStripMenuItem}
            ' All four items must end in the stub's licence refusal, with its message.
            Dim refused = Assert.Throws(Of GemBox.Spreadsheet.SpreadsheetLicenseException)(Sub() item.PerformClick())
            Assert.Equal("The serial key is not valid.", refused.Message)
        Next
    End Sub

    <Fact>
    Public Sub DruckenPrintsEveryRowOnSeveralPages()
        ' Eighty records are more than fit on one page. PreviewPrintController renders pages in
        ' memory and needs no printer.
        StartWithTools(records:=80)
        Choose("M100001", "LOG01.TXT")
        Dim preview As New PreviewPrintController()
        Form.PrintDocument1.PrintController = preview

        Using New Dialogs(Dialogs.Click("OK"))
            Form.DruckenToolStripMenuItem.PerformClick()
        End Using

        Assert.InRange(preview.GetPreviewPageInfo().Length, 2, 10)
        ' iRow and iPage are private fields read through reflection. Every row has been printed,
        ' and the page counter matches the rendered pages.
        Assert.Equal(80, Field(Of Integer)("iRow"))
        Assert.Equal(preview.GetPreviewPageInfo().Length, Field(Of Integer)("iPage"))
    End Sub

    <Fact>
    Public Sub EnglischIsSavedAndTheRestartedProgramShowsEnglishTexts()
        StartProgram()
        ' The test host has no entry assembly, so Restart refuses there after the choice is saved;
        ' the test then starts the program anew as the restart does.
        Assert.Throws(Of NotSupportedException)(Sub() Form.EnglischToolStripMenuItem.PerformClick())
        Settings.Reload()
        Assert.Equal(1, Settings.Sprache)

        StartProgram()
        Assert.Equal("Load file", Form.Button3.Text)
        Assert.Equal("Select COM", Form.PortWählenToolStripMenuItem.Text)
        Assert.True(Form.EnglischToolStripMenuItem.Checked)
    End Sub

    <Fact>
    Public Sub DoubleClickOnAGpsCellOpensTheMapOfThatRow()
        StartWithTools()
        Dim browser = Path.Combine(Folder, "browser")
        Directory.CreateDirectory(browser)
        ' A shell script named iexplore.exe is put first on PATH. It appends its arguments to
        ' opened.txt, which records what the program opens.
        File.WriteAllText(Path.Combine(browser, "iexplore.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & Path.Combine(Folder, "opened.txt") & """" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(browser, "iexplore.exe")).WaitForExit()
        Dim searchPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", browser & ":" & searchPath)
        Choose("B200001", "LOG01.TXT")
        Dim grid = Form.TransparentDataGridView1
        Dim doubleClick = GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance)

        Try
            ' Cell (25, 1) is record 2, whose GPS was set to "NO DATA", and must open nothing.
            ' Cell (24, 0) is record 1, with 48.1 and 11.5.
            For Each cell In {New Point(25, 1), New Point(24, 0)}
                grid.CurrentCell = grid(cell.X, cell.Y)
                doubleClick.Invoke(grid, {New DataGridViewCellEventArgs(cell.X, cell.Y)})
            Next
            WaitFor(Function() File.Exists(Path.Combine(Folder, "opened.txt")), 10)
        Finally
            ' PATH is restored even when waiting fails, so later tests are unaffected.
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
        ' The pause lets a late second launch write too. The single expected line then proves that
        ' only one map was opened.
        Threading.Thread.Sleep(1000)
        Assert.Equal({"http://www.google.com/maps/?q=48.1,11.5"}, File.ReadAllLines(Path.Combine(Folder, "opened.txt")))
    End Sub

    <Fact>
    Public Sub TheLogoHidesBelow1150PixelsOfWidth()
        StartProgram()
        ' Width is set on a normal window, since a maximized one keeps its size.
        Form.WindowState = FormWindowState.Normal
        Form.Width = 1100
        Assert.False(Form.PictureBox1.Visible)
        Form.Width = 1200
        Assert.True(Form.PictureBox1.Visible)
        ' At 1200 pixels the logo stands 425 pixels left of the window's right edge.
        Assert.Equal(Form.Width - 425, Form.PictureBox1.Left)
    End Sub

    <Fact>
    Public Sub BeendenClosesTheProgram()
        For Each beenden As Action In {Sub() Form.Button1.PerformClick(), Sub() Form.ExitToolStripMenuItem.PerformClick()}
            StartProgram()
            beenden()
            ' Pumping messages lets the close finish, so the form is disposed before the check.
            Application.DoEvents()
            Assert.True(Form.IsDisposed)
        Next
    End Sub
End Class
