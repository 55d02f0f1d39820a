Imports System.IO

Public Class ToolTests
    Inherits ToolTest

    <Fact>
    Public Sub PickingThePortChecksItAndSavesComAndPort()
        StartTool("M100001")
        Settings.Com = 0
        Settings.Port = "COM1"
        StartProgram()

        ' Opening the menu fills its drop-down with the ports found, so the items are read only
        ' after this click.
        Form.PortWählenToolStripMenuItem.PerformClick()
        Dim items = Form.PortWählenToolStripMenuItem.DropDownItems.Cast(Of ToolStripMenuItem)().ToList()
        Dim port = items.Single(Function(i) i.Text = "/dev/ttyS90")
        port.PerformClick()

        ' Only the clicked port ends up checked.
        Assert.Equal({port}, items.Where(Function(i) i.Checked).ToArray())
        Assert.Equal("/dev/ttyS90", Settings.Port)
        ' The settings began as 0 and COM1, so both must change: Com keeps the port's position in
        ' the drop-down and Port keeps its name.
        Assert.Equal(items.IndexOf(port), Settings.Com)
        ' The serial port held in mySerialPort is switched as well.
        Assert.Equal("/dev/ttyS90", Field(Of IO.Ports.SerialPort)("mySerialPort").PortName)
    End Sub

    <Fact>
    Public Sub DatenLadenLoadsEveryLogOnceAndLaterOnlyTheNewRecords()
        WriteLog("M100001", "LOG01.TXT", "Halle 1", 1, 3)
        WriteLog("M100001", "LOG02.TXT", "Halle 2", 1, 0)
        StartTool("M100001")
        StartProgram()
        Dim progress As New List(Of String)
        ' Handlers keep every text the two labels show while loading, since afterwards only the
        ' last text remains.
        AddHandler Form.Label1.TextChanged, Sub() progress.Add(Form.Label1.Text)
        AddHandler Form.Label4.TextChanged, Sub() progress.Add(Form.Label4.Text)

        Download()

        Assert.Equal({"M100001"}, Form.ComboBox1.Items.Cast(Of String)().ToArray())
        Assert.Equal("Halle 1", Query("SELECT Bemerkung FROM logs WHERE Name = 'LOG01.TXT'"))
        Assert.Equal("Halle 2", Query("SELECT Bemerkung FROM logs WHERE Name = 'LOG02.TXT'"))
        Assert.Equal(3L, Query("SELECT COUNT(*) FROM satz"))
        Assert.Contains("Tool angelegt", progress)
        ' 3/3 counts the three records of LOG01; LOG02 was written with records 1 to 0, so it has
        ' none.
        Assert.Contains("Lade Datensätze. 3/3 abgeschlossen)", progress)
        Assert.Contains(progress, Function(text) text.StartsWith("Fertig in: "))

        ' New records on the tool, also in the log that had none: only those are loaded.
        WriteLog("M100001", "LOG01.TXT", "", 4, 5)
        ' LOG02 goes from no records to records 1 and 2; LOG01 from 1–3 to 1–5.
        WriteLog("M100001", "LOG02.TXT", "", 1, 2)
        Form.ComboBox1.SelectedIndex = 0
        Form.ComboBox2.SelectedIndex = 1
        Download()

        ' LOG01 holds records 1–3 from the first load and 4–5 from this one, which is five
        ' distinct numbers, so none was loaded twice.
        Assert.Equal(5L, Query("SELECT COUNT(DISTINCT [Lfd.Nr.]) FROM satz JOIN logs ON logs.ID = satz.LID WHERE Name = 'LOG01.TXT'"))
        Assert.Equal(2L, Query("SELECT COUNT(DISTINCT [Lfd.Nr.]) FROM satz JOIN logs ON logs.ID = satz.LID WHERE Name = 'LOG02.TXT'"))
        ' 3 from the first load plus 2 and 2 new records gives 7.
        Assert.Equal(7L, Query("SELECT COUNT(*) FROM satz"))
        ' The English table sets holds the same 7 records as satz.
        Assert.Equal(7L, Query("SELECT COUNT(*) FROM sets"))
        ' File index 1 is LOG02, and its two records give two rows.
        Assert.Equal(2, Form.TransparentDataGridView1.Rows.Count)
        Assert.Equal(2, Form.ComboBox2.Items.Count)
        AssertSameInBothLanguages(0)
    End Sub

    <Fact>
    Public Sub BatteryToolRecordsGoToSatzmadAndAShortLineIsAskedAgain()
        WriteLog("B200001", "LOG01.TXT", "Akku", 1, 2)
        ' The appended record has only four fields, fewer than the lines WriteLog writes.
        File.AppendAllText(Path.Combine(ToolFolder("B200001"), "LOG01.TXT"), "3,103,15.12.2026/10:03:00,OK" & vbLf)
        StartTool("B200001")
        StartProgram()

        Download()

        ' Only records 1 and 2 are stored; the short record 3 is not.
        Assert.Equal(2L, Query("SELECT COUNT(*) FROM satzmad"))
        Form.ComboBox1.SelectedIndex = 0
        AssertSameInBothLanguages(0)
        ' Stored as text with their own number of decimals, so the values are compared as strings.
        Assert.Equal("11.5", Query("SELECT [Länge (GPS)] FROM satzmad WHERE [Lfd.Nr.] = 2"))
        Assert.Equal("12.50", Query("SELECT [Spannung (in Volt)] FROM satzmad WHERE [Lfd.Nr.] = 2"))
        Assert.Equal("10.0", Query("SELECT [+/- Toleranz (%)] FROM satzmad WHERE [Lfd.Nr.] = 2"))
        ' A battery tool's records go to satzmad only, leaving satz empty.
        Assert.Equal(0L, Query("SELECT COUNT(*) FROM satz"))
        Assert.Equal(11, Field(Of Integer)("tryNextID"))
    End Sub

    <Fact>
    Public Sub AbbrechenStopsBetweenRecordsAndBeendenIsRefusedMeanwhile()
        ' 400 records keep the download running long enough to stop it midway.
        WriteLog("M100001", "LOG01.TXT", "Lang", 1, 400)
        StartTool("M100001")
        StartProgram()

        Using answers As New Dialogs(ClickAndActivate("OK"), Dialogs.Click("OK"))
            Form.Button3.PerformClick()
            ' Waiting for more than 3 stored records makes sure the stop falls inside the load.
            WaitFor(Function() CLng(Query("SELECT COUNT(*) FROM satz")) > 3)
            ' Beenden during the transfer brings up a message and leaves the form open.
            Form.Button1.PerformClick()
            Assert.False(Form.IsDisposed)
            Form.Button4.PerformClick()
            WaitFor(Function() Not Form.BackgroundWorker1.IsBusy)
            Assert.Contains(answers.Seen, Function(text) text.Contains("Funktion nicht möglich. Datentransfer aktiv."))
        End Using

        ' At least 4 records stay stored after the stop, and fewer than all 400 were loaded.
        Assert.InRange(CLng(Query("SELECT COUNT(*) FROM satz")), 4L, 399L)
        Assert.Equal("Laden der Daten abgebrochen", Form.Label1.Text)
    End Sub

    ''' <summary>The file's records shown in German, from satz or satzmad, and in English, from sets or setsmad, are the same.</summary>
    Private Sub AssertSameInBothLanguages(file As Integer)
        ' Going through -1 makes the selection change even when the index is already file, so the
        ' grid is filled again.
        Form.ComboBox2.SelectedIndex = -1
        Form.ComboBox2.SelectedIndex = file
        Dim german = GridRows()
        ' The language is switched by setting the menu checks directly.
        Form.DeutschToolStripMenuItem.Checked = False
        Form.EnglischToolStripMenuItem.Checked = True
        Form.ComboBox2.SelectedIndex = -1
        Form.ComboBox2.SelectedIndex = file
        ' Without this, two empty grids would also pass as equal.
        Assert.NotEmpty(german)
        Assert.Equal(german, GridRows())
    End Sub

    ''' <summary>A tool with two logs in the database, as a download has stored them, and on the tool.</summary>
    Private Sub StoredTool()
        WriteLog("M100001", "LOG01.TXT", "Eins", 1, 1)
        WriteLog("M100001", "LOG02.TXT", "Zwei", 1, 1)
        StartTool("M100001")
        StartProgram()
        ' Rows are inserted by hand so the database matches a finished download without running
        ' one; TID 1 points at the tool row just inserted, the first in the table.
        Query("INSERT INTO tools (Tool) VALUES ('M100001')")
        Query("INSERT INTO logs (Name, TID) VALUES ('LOG01.TXT', 1), ('LOG02.TXT', 1)")
        Form.ComboBox1.Items.Add("M100001")
        Form.ComboBox1.SelectedIndex = 0
    End Sub

    <Fact>
    Public Sub AusgewählteDateiSchließenDeletesTheLogOnTheToolOnly()
        StoredTool()
        Form.ComboBox2.SelectedIndex = 0

        Using New Dialogs(Dialogs.Click("OK"), ClickAndActivate("OK"))
            Form.Button2.PerformClick()
        End Using

        Assert.Equal("Datei geschlossen", Form.Label1.Text)
        ' Only the selected log is deleted on the tool; LOG02 stays.
        Assert.False(File.Exists(Path.Combine(ToolFolder("M100001"), "LOG01.TXT")))
        Assert.True(File.Exists(Path.Combine(ToolFolder("M100001"), "LOG02.TXT")))
        ' Both log rows stay in the database; only LOG01 gets a Geschlossen value.
        Assert.Equal(2L, Query("SELECT COUNT(*) FROM logs"))
        Assert.IsType(Of String)(Query("SELECT Geschlossen FROM logs WHERE Name = 'LOG01.TXT'"))
        Assert.IsType(Of DBNull)(Query("SELECT Geschlossen FROM logs WHERE Name = 'LOG02.TXT'"))
    End Sub

    <Fact>
    Public Sub AlleDateienSchließenDeletesEveryLogAfterOkAndNoneAfterCancel()
        StoredTool()

        ' Cancel on the question leaves both files on the tool.
        Using New Dialogs(Dialogs.Click("Cancel"))
            Form.AlleDateienSchließenToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal(2, Directory.GetFiles(ToolFolder("M100001")).Length)

        Using New Dialogs(Dialogs.Click("OK"), ClickAndActivate("OK"))
            Form.AlleDateienSchließenToolStripMenuItem.PerformClick()
        End Using
        Assert.Empty(Directory.GetFiles(ToolFolder("M100001")))
        ' After OK every stored log is marked as closed.
        Assert.Equal(0L, Query("SELECT COUNT(*) FROM logs WHERE Geschlossen IS NULL"))
    End Sub

    <Fact>
    Public Sub UhrSynchronisierenSetsTheToolsClockToThePcs()
        StartTool("M100001")
        StartProgram()

        Using New Dialogs(ClickAndActivate("OK"))
            Form.UhrstellenToolStripMenuItem.PerformClick()
        End Using

        Assert.Equal("Uhr gestellt.", Form.Label1.Text)
        Dim today = DateTime.Now
        ' Day, month and year are joined as plain integers, so no leading zeros are expected; the
        ' wait lasts up to 5.
        WaitFor(Function() ToolOutput.ToString().Contains("Time set: " & today.Day & "," & today.Month & "," & today.Year & ","), 5)
        ' Each "Ok" of the tool has been read: none is left for the next command.
        Threading.Thread.Sleep(500)
        ' An unread reply would sit here and be taken as the answer to the next command.
        Assert.Equal(0, Field(Of IO.Ports.SerialPort)("mySerialPort").BytesToRead)
    End Sub

    Private Shared Function TypeAndClick(text As String, buttonText As String) As Action(Of Form)
        Return Sub(dialog)
                   ' Only the last empty TextBox or exact ComboBox is filled; types derived from
                   ' ComboBox are skipped.
                   Dim box = dialog.Controls.OfType(Of Control)().Last(Function(c) (TypeOf c Is TextBox OrElse c.GetType() Is GetType(ComboBox)) AndAlso c.Text = "")
                   box.Text = text
                   Dialogs.Click(buttonText)(dialog)
               End Sub
    End Function

    <Fact>
    Public Sub SoftwareAktualisierenSendsTheFileWithThePassword()
        StartTool("M100001")
        StartProgram()
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Dim firmware = Path.Combine(Folder, "update.bin")
        ' 1300 bytes of a changing pattern, so a lost, swapped or cut-off byte shows in the
        ' comparison.
        Dim bytes = Enumerable.Range(0, 1300).Select(Function(i) CByte((i * 7) Mod 256)).ToArray()
        File.WriteAllBytes(firmware, bytes)

        ' The wrong password 1234 is answered with a message and the update worker is never
        ' started.
        Using answers As New Dialogs(TypeAndClick("1234", "OK"), Dialogs.Click("OK"))
            Form.SoftwareAktualisierenToolStripMenuItem.PerformClick()
            WaitFor(Function() answers.Done)
            Assert.Contains(answers.Seen, Function(text) text.Contains("Kennwort falsch!"))
        End Using
        Assert.False(Form.BackgroundWorker2.IsBusy)

        ' The right password is followed by the file dialog, where the firmware path is typed and
        ' Open clicked.
        Using answers As New Dialogs(TypeAndClick("84908", "OK"), TypeAndClick(firmware, "Open"), Dialogs.Click("OK"))
            Form.SoftwareAktualisierenToolStripMenuItem.PerformClick()
            WaitFor(Function() answers.Done)
        End Using
        ' A second click while the update waits for the tool is refused.
        Using answers As New Dialogs(Dialogs.Click("OK"), Dialogs.Click("OK"))
            Form.SoftwareAktualisierenToolStripMenuItem.PerformClick()
            Assert.Contains(answers.Seen, Function(text) text.Contains("Funktion nicht möglich. Datentransfer aktiv."))
        End Using
        Activate()
        WaitFor(Function() Not Form.BackgroundWorker2.IsBusy)
        Dim received = Path.Combine(Folder, "tool", "firmware.bin")
        ' Waits up to 10 until the tool side has written as many bytes as were sent.
        WaitFor(Function() File.Exists(received) AndAlso New FileInfo(received).Length = bytes.Length, 10)
        ' The received file must match the sent bytes exactly.
        Assert.Equal(bytes, File.ReadAllBytes(received))
        Assert.Equal("Update abgeschlossen.", Form.Label1.Text)
    End Sub
End Class
