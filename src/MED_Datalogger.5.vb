' Pulls the logs and their numbered records from a tool on a serial port into the SQLite file
' medlog.sqlite, then refreshes the form. BackgroundWorker1_DoWork runs the whole transfer on a
' worker thread: the handshake, the serial query, the tool and log rows, and then one request per
' record. Every label change it makes is marshalled to the UI thread through Me.Invoke.
' Button4_Click shares the stopclick field with it to end the download between records.
' CreateCommand binds every query value by position, and updateComboBox1 and LoadData re-read the
' database once the transfer ends.
Imports System.IO.Ports
Imports GemBox.Spreadsheet
Imports System.Drawing.Printing
Imports System.Threading
Imports System.Data.SQLite



Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    Private Shared Function CreateCommand(query As String, cn As SQLiteConnection, ParamArray values() As String) As SQLiteCommand
        Dim command As New SQLiteCommand(query, cn)
        For index As Integer = 0 To values.Length - 1
            command.Parameters.AddWithValue("@p" & index, If(values(index), ""))
        Next
        Return command
    End Function

    ''' <summary>
    ''' Runs on the worker thread, so it reaches controls through Me.Invoke, whose delegate runs on
    ''' the UI thread and blocks until it is done. Every ReadLine waits at most 10 seconds. An
    ''' uncaught timeout or database error ends the method, and BackgroundWorker hands it to
    ''' RunWorkerCompleted in e.Error; in that case "Exit" is never sent.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork


        Dim receivedID As String
        Dim IDs() As String
        Dim currentSet As String
        ' Cleared at the start so that a stop from an earlier run does not end this one at once;
        ' Button4_Click sets it again.
        stopclick = False
        Dim I As Integer
        Dim currentTool As String = ""
        Dim currentLog As String = ""


        ' Each language branch is tested on its own. MsgBox blocks the worker until the user
        ' confirms, which leaves time to enable the transfer on the device before the port opens.
        If DeutschToolStripMenuItem.Checked = True Then
            MsgBox("Datentransfer am Gerät aktivieren!")
            changeLabelText(Label1, "Verbinde...")
            Me.Invoke(Sub() Label1.Text = "Verbinde...")
            Me.Invoke(Sub() Label1.Visible = True)
            Me.Invoke(Sub() Label1.Update())
        End If

        If EnglischToolStripMenuItem.Checked = True Then
            MsgBox("Activate datatransfer at tool.")
            changeLabelText(Label1, "Connection...")
            Me.Invoke(Sub() Label1.Text = "Connection...")
            Me.Invoke(Sub() Label1.Visible = True)
            Me.Invoke(Sub() Label1.Update())
        End If

        Thread.Sleep(200)

        ' 115200 baud, 8 data bits, no parity, one stop bit and no handshake; the device must use
        ' the same settings.
        mySerialPort.BaudRate = 115200
        mySerialPort.Parity = Parity.None
        mySerialPort.StopBits = StopBits.One
        mySerialPort.DataBits = 8
        mySerialPort.Handshake = Handshake.None
        mySerialPort.ReadTimeout = 10000
        receivedID = Nothing

        ' Closing first lets Open succeed even when a previous run left the port open.
        If mySerialPort.IsOpen = True Then mySerialPort.Close()
        If mySerialPort.IsOpen = False Then
            mySerialPort.Open()


            ' Every line before "Ok" is discarded. If the device sends nothing for 10 seconds,
            ' ReadLine throws.
            Do Until receivedID = "Ok"
                receivedID = mySerialPort.ReadLine

            Loop

        End If

        If DeutschToolStripMenuItem.Checked = True Then
            Me.Invoke(Sub() Label1.Text = "Verbunden")
            Me.Invoke(Sub() Label1.Visible = True)
            Me.Invoke(Sub() Label1.Update())
        End If
        If EnglischToolStripMenuItem.Checked = True Then

            Me.Invoke(Sub() Label1.Text = "Connected")
            Me.Invoke(Sub() Label1.Visible = True)
            Me.Invoke(Sub() Label1.Update())
        End If


        receivedID = ""
        ' Asks again until the reply is exactly 7 characters, so shorter or longer lines are
        ' dropped. The accepted reply stays in receivedID for the database lookups and in
        ' currentTool, whose first letter later picks the record tables.
        While receivedID.Length <> 7

            mySerialPort.WriteLine("Serial")

            receivedID = ""


            receivedID = mySerialPort.ReadLine

            currentTool = receivedID


        End While
        'Wenn tool gefunden dann Tool in DB finden ansonsten neues ANLEGEN und TOOL Auswahl updaten


        'Schaun ob es das Tool schon gibt
        Dim cn As New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
        Dim query As String
        cn.Open()

        query = "SELECT * FROM tools WHERE tool=@p0"

        Dim command As SQLiteCommand = CreateCommand(query, cn, receivedID)
        Using reader As SQLiteDataReader = command.ExecuteReader()
            ' An unknown serial is registered with the serial as its Bezeichnung too, and
            ' ComboBox1 is then refilled. reader2 is read inside Invoke, which works because
            ' Invoke waits until the UI thread has added the item before the next Read.
            If reader.HasRows Then

                If DeutschToolStripMenuItem.Checked = True Then

                    Me.Invoke(Sub() changeLabelText(Label1, "Tool gefunden"))

                    Me.Invoke(Sub() Label1.Visible = True)
                    Me.Invoke(Sub() Label1.Update())
                End If
                If EnglischToolStripMenuItem.Checked = True Then

                    Me.Invoke(Sub() changeLabelText(Label1, "Tool found"))

                    Me.Invoke(Sub() Label1.Visible = True)
                    Me.Invoke(Sub() Label1.Update())
                End If

            Else


                query = "INSERT INTO tools (Tool, Bezeichnung) VALUES (@p0, @p1)"

                Dim command2 As SQLiteCommand = CreateCommand(query, cn, receivedID, receivedID)
                command2.ExecuteNonQuery()


                query = "SELECT * FROM tools order by ID"
                Dim command3 As New SQLiteCommand(query, cn)

                Dim reader2 As SQLiteDataReader = command3.ExecuteReader()
                Me.Invoke(Sub() ComboBox1.Items.Clear())
                Do While reader2.Read()

                    Me.Invoke(Sub() ComboBox1.Items.Add(reader2("Bezeichnung")))
                Loop

                If DeutschToolStripMenuItem.Checked = True Then
                    Me.Invoke(Sub() changeLabelText(Label1, "Tool angelegt"))
                    Me.Invoke(Sub() Label1.Visible = True)
                    Me.Invoke(Sub() Label1.Update())
                End If
                If EnglischToolStripMenuItem.Checked = True Then

                    Me.Invoke(Sub() changeLabelText(Label1, "Tool created"))

                    Me.Invoke(Sub() Label1.Visible = True)
                    Me.Invoke(Sub() Label1.Update())
                End If
            End If
        End Using

        ' Queried again after the possible insert, so toolID is set for new and known tools alike.
        ' With several rows for one serial, the last one read wins.
        Dim sqlrequest As String = "SELECT * FROM tools WHERE Tool= @p0"
        Dim sqlrequest2 As SQLiteCommand = CreateCommand(sqlrequest, cn, receivedID)
        Dim sqlresult As SQLiteDataReader = sqlrequest2.ExecuteReader()
        Dim toolID As String = ""
        While sqlresult.Read()
            toolID = sqlresult("ID")
        End While


        receivedID = ""
        ' Repeats "Log" until a non-empty line arrives; that line is a comma-separated list of log
        ' names.
        While receivedID = ""


            mySerialPort.WriteLine("Log")



            receivedID = mySerialPort.ReadLine


        End While
        Console.WriteLine(receivedID)

        ReDim IDs(100)

        I = 0
        For Each id In receivedID.Split(",")


            IDs(I) = id

            I = I + 1
        Next

        '--------------------------------------------------------------------------------------------
        'IDs speichern
        mySerialPort.WriteLine("loadLog")

        Dim a As Integer
        a = 0
        Dim currentSetCounter As Integer = 0
        currentSet = " "
        ' Stops one short of I, so the last split part is never requested; e.g. "L1,L2," splits
        ' into 3 parts and only L1 and L2 are loaded. stopclick is checked here and in the record
        ' loop, so a stop takes effect after the current record.
        While a < I - 1 And stopclick = False
            Dim recordCount As String

            ' The 20 ms pause separates the command from the log name. The reply is the number of
            ' records the device holds for that log, kept in vorhandeneSatze as the record loop's
            ' upper bound.
            mySerialPort.WriteLine("giveID")
            Thread.Sleep(20)
            mySerialPort.WriteLine(IDs(a))
            currentLog = IDs(a)
            recordCount = mySerialPort.ReadLine

            vorhandeneSatze = recordCount


            Dim sqlrequest4 As String = "SELECT * FROM logs WHERE Name =@p0 AND TID =@p1"
            Dim sqlrequest5 As SQLiteCommand = CreateCommand(sqlrequest4, cn, IDs(a), toolID)
            Using reader4 As SQLiteDataReader = sqlrequest5.ExecuteReader()
                ' For a known log, the download resumes after the last stored record. A new log
                ' gets a logs row and starts at record 1.
                If reader4.HasRows Then

                    sqlrequest4 = "SELECT * FROM logs WHERE Name =@p0 AND TID =@p1"
                    Dim sqlrequest10 As SQLiteCommand = CreateCommand(sqlrequest4, cn, IDs(a), toolID)
                    Dim sqlresult5 As SQLiteDataReader = sqlrequest10.ExecuteReader()
                    Dim logID As String = Nothing
                    While sqlresult5.Read()
                        logID = sqlresult5("ID")
                    End While

                    ' The first letter of the tool serial chooses the table: M or V use satz, and
                    ' A or B use satzmad.
                    If currentTool(0) = "M" Or currentTool(0) = "V" Then
                        sqlrequest4 = "SELECT * FROM satz WHERE LID = @p0 ORDER BY [Lfd.Nr.] DESC LIMIT 1"
                    End If
                    If currentTool(0) = "A" Or currentTool(0) = "B" Then
                        sqlrequest4 = "SELECT * FROM satzmad WHERE LID = @p0 ORDER BY [Lfd.Nr.] DESC LIMIT 1"
                    End If
                    Dim sqlrequest8 As SQLiteCommand = CreateCommand(sqlrequest4, cn, logID)
                    Dim sqlresult6 As SQLiteDataReader = sqlrequest8.ExecuteReader()
                    currentSet = "1"
                    While sqlresult6.Read()
                        Try

                            ' Resumes after the highest stored Lfd.Nr., e.g. 41 stored gives
                            ' currentSet "42". If the log has no stored records, it starts at 1.
                            currentSet = sqlresult6("Lfd.Nr.")
                        Catch ex As Exception
                            currentSet = "1"
                        End Try

                        ' Converts the stored number, adds one and turns it back into text for
                        ' currentSet.
                        Dim iCurrentSet As Integer = currentSet
                        iCurrentSet = iCurrentSet + 1

                        currentSet = iCurrentSet
                    End While


                Else
                    sqlrequest4 = "INSERT Into logs (TID,Name) VALUES (@p0,@p1)"
                    Dim sqlrequest9 As SQLiteCommand = CreateCommand(sqlrequest4, cn, toolID, IDs(a))
                    sqlrequest9.ExecuteNonQuery()
                    currentSet = "1"

                End If

            End Using

            ' Looked up again so that logID2 is set whether the log row already existed or was
            ' just inserted.
            sqlrequest4 = "SELECT * FROM logs WHERE Name =@p0 AND TID =@p1"
            Dim sqlrequest6 As SQLiteCommand = CreateCommand(sqlrequest4, cn, IDs(a), toolID)

            Dim sqlresult3 As SQLiteDataReader = sqlrequest6.ExecuteReader()
            Dim logID2 As String = ""
            While sqlresult3.Read()
                logID2 = sqlresult3("ID")
            End While


            currentID = currentSet

            receivedID = " "
            ' Each request follows the same exchange: command, wait for "Ok", log name, wait for
            ' "Ok". The line after that is stored as the log's Bemerkung.
            mySerialPort.WriteLine("giveSet")
            While receivedID <> "Ok"
                receivedID = mySerialPort.ReadLine

            End While
            receivedID = " "
            mySerialPort.WriteLine(IDs(a))
            While receivedID <> "Ok"
                receivedID = mySerialPort.ReadLine

            End While
            receivedID = ""
            receivedID = mySerialPort.ReadLine
            Console.WriteLine("Test")
            Dim sqlrequest33 As String = "UPDATE  logs SET Bemerkung = @p0 WHERE ID = @p1"
            Dim sqlrequest34 As SQLiteCommand = CreateCommand(sqlrequest33, cn, receivedID, logID2)
            sqlrequest34.ExecuteNonQuery()
            Console.WriteLine("Test1")

            ' currentID runs from the resume point up to the device's record count, inclusive.
            ' E.g. with 41 records stored and 100 on the device, records 42 to 100 are requested.
            While currentID <= vorhandeneSatze And stopclick = False
                Dim secondsLeft As Integer
                Dim progress As String
                Dim min As Integer
                progress = currentID
                ' Estimates 0.3 s per remaining record, rounded to whole seconds when assigned to
                ' an Integer; e.g. 500 remaining records give 150 s.
                secondsLeft = vorhandeneSatze - currentID
                secondsLeft = secondsLeft * 0.3

                If DeutschToolStripMenuItem.Checked = True Then

                    Me.Invoke(Sub() changeLabelText(Me.Label1, "Lade Datensätze. " & progress & "/" & recordCount & " abgeschlossen" & ")"))

                    Me.Invoke(Sub() Label1.Visible = True)
                    Me.Invoke(Sub() Label1.Update())
                End If
                If EnglischToolStripMenuItem.Checked = True Then

                    Me.Invoke(Sub() changeLabelText(Me.Label1, "Loading data. " & progress & "/" & recordCount & " finished" & ")"))

                    Me.Invoke(Sub() Label1.Visible = True)
                    Me.Invoke(Sub() Label1.Update())
                End If


                min = 0

                ' Splits the estimate into minutes and seconds by subtracting 60 until less than a
                ' minute is left, so 150 s becomes 2 min and 30 s.
                While secondsLeft >= 60.0

                    min = min + 1

                    secondsLeft = secondsLeft - 60.0
                End While

                If DeutschToolStripMenuItem.Checked = True Then
                    If min >= 1 Then
                        Dim seconds As String = secondsLeft
                        Dim minutes As String = min
                        Me.Invoke(Sub() changeLabelText(Me.Label4, "Fertig in: " & minutes & " Min und " & seconds & " Sek"))
                        Me.Invoke(Sub() Label4.Visible = True)
                        Me.Invoke(Sub() Label4.Update())
                    Else
                        Dim seconds As String = secondsLeft
                        Me.Invoke(Sub() changeLabelText(Me.Label4, "Fertig in: " & seconds & " Sek"))

                        Me.Invoke(Sub() Label4.Visible = True)
                        Me.Invoke(Sub() Label4.Update())

                    End If
                End If
                If EnglischToolStripMenuItem.Checked = True Then

                    If min >= 1 Then
                        Dim seconds As String = secondsLeft
                        Dim minutes As String = min
                        Me.Invoke(Sub() changeLabelText(Me.Label4, "Finished in: " & minutes & " Min und " & seconds & " Sec"))
                        Me.Invoke(Sub() Label4.Visible = True)
                        Me.Invoke(Sub() Label4.Update())
                    Else
                        Dim seconds As String = secondsLeft
                        Me.Invoke(Sub() changeLabelText(Me.Label4, "Finished in: " & seconds & " Sec"))

                        Me.Invoke(Sub() Label4.Visible = True)
                        Me.Invoke(Sub() Label4.Update())

                    End If

                End If

                ' Requests one record with "giveSatz", the log name and the record number, each
                ' acknowledged with "Ok". The next line is the record itself.
                receivedID = " "
                mySerialPort.WriteLine("giveSatz")
                While receivedID <> "Ok"
                    receivedID = mySerialPort.ReadLine
                End While
                receivedID = " "
                mySerialPort.WriteLine(IDs(a))
                While receivedID <> "Ok"
                    receivedID = mySerialPort.ReadLine

                End While

                receivedID = " "
                mySerialPort.WriteLine(currentID)

                While receivedID <> "Ok"

                    receivedID = mySerialPort.ReadLine

                End While

                receivedID = mySerialPort.ReadLine
                Console.WriteLine(receivedID)
                ' Holds 31 fields split on both "/" and ",", and a record with more parts throws
                ' IndexOutOfRangeException. Slots that are not filled stay Nothing.
                Dim IDArr(30) As String

                Dim i3 As Integer
                i3 = 0
                For Each id In receivedID.Split("/"c, ","c)


                    IDArr(i3) = id
                    i3 = i3 + 1

                Next
                ' A record counts only if it has a 19th field. In VB comparison an empty string
                ' equals Nothing, so an empty field 18 also fails this check. A good record resets
                ' the failure counter.
                If IDArr(18) <> Nothing Then
                    tryNextID = 0

                    ' Restores the degree sign and the umlaut that arrive as "?" in these two
                    ' fields.
                    If IDArr(14) = "?" Then
                        IDArr(14) = "°"
                    End If
                    If IDArr(16) = "Pr?f." Then
                        IDArr(16) = "Prüf."
                    End If

                    ' Scales field 23 by 1/10 to one decimal ("253" becomes "25.3") and field 19
                    ' by 1/10 to two decimals ("125" becomes "12.50"). Fields 20 to 22 only pass
                    ' through CDbl, so "007" becomes "7". Parsing and formatting follow the
                    ' current culture. If one conversion fails, that field and the later ones in
                    ' this block keep the received text.
                    Try
                        Dim tempVariable = CDbl(IDArr(23)) / 10
                        Console.WriteLine(tempVariable.ToString("0.0"))
                        IDArr(23) = tempVariable.ToString("0.0")

                        tempVariable = CDbl(IDArr(20))
                        IDArr(20) = tempVariable

                        tempVariable = CDbl(IDArr(21))
                        IDArr(21) = tempVariable

                        tempVariable = CDbl(IDArr(22))
                        IDArr(22) = tempVariable

                        tempVariable = CDbl(IDArr(19)) / 10
                        IDArr(19) = tempVariable.ToString("0.00")

                    Catch ex As Exception

                    End Try


                    ' Each record is written twice with the same values, once into a table with
                    ' German column names and once into one with English names. Field 23 is bound
                    ' to the tolerance column and fields 15 to 21 shift one column to the right,
                    ' so field 22 is not stored for these tools.
                    If currentTool(0) = "M" Or currentTool(0) = "V" Then

                        sqlrequest = "INSERT Into satz ('Lfd.Nr.','Vorgangsnr.','Datum','Uhrzeit','Ergebnis','Drehrichtung','Drehmoment Ist','Drehmoment Soll','Einheit','Drehwinkel Soll (°)','Drehwinkel Ist (°)','Enddrehmoment','U. Grenzwert','O. Grenzwert','Grenzwerteinheit','+/- Toleranz (%)','Benutzer','Programm','Ges. Drehwinkel (°)','Schraubzeit (s)','Spannung (in Volt)','Frequenz (in Hz)','Motortemperatur (in °C)','LID') VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14,@p15,@p16,@p17,@p18,@p19,@p20,@p21,@p22,@p23)"
                        Dim sqlrequest3 As SQLiteCommand = CreateCommand(sqlrequest, cn, IDArr(0), IDArr(1), IDArr(2), IDArr(3), IDArr(4), IDArr(5), IDArr(6), IDArr(7), IDArr(8), IDArr(9), IDArr(10), IDArr(11), IDArr(12), IDArr(13), IDArr(14), IDArr(23), IDArr(15), IDArr(16), IDArr(17), IDArr(18), IDArr(19), IDArr(20), IDArr(21), logID2)
                        sqlrequest3.ExecuteNonQuery()

                        sqlrequest = "INSERT Into sets ('ID.','Bolt-ID.','Date','Time','Result','Direction','Actual Torque','Set Torque','Unit','Set Angle (°)','Actual Angle (°)','Final Torque','Lo. Limit','Up. Limit','Limit unit','+/- Tolerance (%)','Operator','Program','Total Angle (°)','Cycle Time (s)','Voltage','Frequence (in Hz)','Motortemperature (in °C)','LID') VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14,@p15,@p16,@p17,@p18,@p19,@p20,@p21,@p22,@p23)"
                        Dim sqlrequest11 As SQLiteCommand = CreateCommand(sqlrequest, cn, IDArr(0), IDArr(1), IDArr(2), IDArr(3), IDArr(4), IDArr(5), IDArr(6), IDArr(7), IDArr(8), IDArr(9), IDArr(10), IDArr(11), IDArr(12), IDArr(13), IDArr(14), IDArr(23), IDArr(15), IDArr(16), IDArr(17), IDArr(18), IDArr(19), IDArr(20), IDArr(21), logID2)
                        sqlrequest11.ExecuteNonQuery()

                    End If

                    ' These tables have three temperature columns and two GPS columns. Fields 20
                    ' to 22 fill the temperatures and fields 24 and 25 the coordinates, with field
                    ' 23 again in the tolerance column.
                    If currentTool(0) = "A" Or currentTool(0) = "B" Then



                        sqlrequest = "INSERT Into satzmad ('Lfd.Nr.','Vorgangsnr.','Datum','Uhrzeit','Ergebnis','Drehrichtung','Drehmoment Ist','Drehmoment Soll','Einheit','Drehwinkel Soll (°)','Drehwinkel Ist (°)','Enddrehmoment','U. Grenzwert','O. Grenzwert','Grenzwerteinheit','+/- Toleranz (%)','Benutzer','Programm','Ges. Drehwinkel (°)','Schraubzeit (s)','Spannung (in Volt)','Akkutemperatur (in °C)','Motortemperatur (in °C)','ICtemperatur (in °C)','Breite (GPS)', 'Länge (GPS)','LID') VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14,@p15,@p16,@p17,@p18,@p19,@p20,@p21,@p22,@p23,@p24,@p25,@p26)"
                        Dim sqlrequest3 As SQLiteCommand = CreateCommand(sqlrequest, cn, IDArr(0), IDArr(1), IDArr(2), IDArr(3), IDArr(4), IDArr(5), IDArr(6), IDArr(7), IDArr(8), IDArr(9), IDArr(10), IDArr(11), IDArr(12), IDArr(13), IDArr(14), IDArr(23), IDArr(15), IDArr(16), IDArr(17), IDArr(18), IDArr(19), IDArr(20), IDArr(21), IDArr(22), IDArr(24), IDArr(25), logID2)
                        sqlrequest3.ExecuteNonQuery()

                        sqlrequest = "INSERT Into setsmad ('ID.','Bolt-ID.','Date','Time','Result','Direction','Actual Torque','Set Torque','Unit','Set Angle (°)','Actual Angle (°)','Final Torque','Lo. Limit','Up. Limit','Limit unit','+/- Tolerance (%)','Operator','Program','Total Angle (°)','Cycle Time (s)','Voltage','Batterytemperature (in °C)','Motortemperature (in °C)','ICtemperature (in °C)','Latitude (GPS)','Longitude (GPS)','LID') VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14,@p15,@p16,@p17,@p18,@p19,@p20,@p21,@p22,@p23,@p24,@p25,@p26)"
                        Dim sqlrequest11 As SQLiteCommand = CreateCommand(sqlrequest, cn, IDArr(0), IDArr(1), IDArr(2), IDArr(3), IDArr(4), IDArr(5), IDArr(6), IDArr(7), IDArr(8), IDArr(9), IDArr(10), IDArr(11), IDArr(12), IDArr(13), IDArr(14), IDArr(23), IDArr(15), IDArr(16), IDArr(17), IDArr(18), IDArr(19), IDArr(20), IDArr(21), IDArr(22), IDArr(24), IDArr(25), logID2)
                        sqlrequest11.ExecuteNonQuery()


                    End If
                    ' Advances only after a record with enough fields. A tool whose serial starts
                    ' with another letter still advances here without any row being written.
                    currentID += 1
                Else

                    tryNextID += 1
                End If


                ' After more than 10 consecutive short replies, the record is skipped, so the 11th
                ' failure moves on. tryNextID resets only on success, so from then on each further
                ' short reply skips its record after a single try.
                If tryNextID > 10 Then currentID += 1
                System.Threading.Thread.Sleep(1)

            End While
            a = a + 1

        End While

        ' Tells the device the transfer is over, whether every log was read or the user stopped
        ' it.
        mySerialPort.WriteLine("Exit")

        If DeutschToolStripMenuItem.Checked = True Then
            Me.Invoke(Sub() Label1.Text = "Fertig")

        End If
        If EnglischToolStripMenuItem.Checked = True Then

            Me.Invoke(Sub() Label1.Text = "Done")

        End If
        Me.Invoke(Sub() Label1.Visible = True)
        Me.Invoke(Sub() Label1.Update())
        cn.Close()


        ' Back on the UI thread, the tool list and the current view are reloaded so that newly
        ' downloaded records appear, and the status controls are hidden again.
        Me.Invoke(Sub() Button4.Visible = False)
        Me.Invoke(Sub() Label4.Visible = False)

        Me.Invoke(Sub() updateComboBox1())

        Me.Invoke(Sub() LoadData())

        Me.Invoke(Sub() Label1.Visible = False)
        Me.Invoke(Sub() Label4.Visible = False)
        Me.Invoke(Sub() Button4.Visible = False)

        ' The cancel message is shown last, after the labels were hidden, so it stays visible.
        If stopclick = True Then
            If DeutschToolStripMenuItem.Checked = True Then
                Me.Invoke(Sub() Label1.Text = "Laden der Daten abgebrochen")

            End If
            If EnglischToolStripMenuItem.Checked = True Then

                Me.Invoke(Sub() Label1.Text = "Downlaod canceled")

            End If
            Me.Invoke(Sub() Label1.Visible = True)
            Me.Invoke(Sub() Label1.Update())

        End If

        ' The loops above end through stopclick, not through CancellationPending. This call only
        ' sets the worker's cancellation flag after the work is already done.
        BackgroundWorker1.CancelAsync()


    End Sub

    ''' <summary>
    ''' Called inside Me.Invoke from the worker so that the Text change happens on the UI thread.
    ''' </summary>
    Public Shared Sub changeLabelText(label As Label, text As String)
        label.Text = text
    End Sub

    ''' <summary>
    ''' Refills the tool list from the tools table in ID order, as Form1_Load does, and keeps the
    ''' tool that was selected.
    ''' </summary>
    Private Sub updateComboBox1()
        ' The chosen tool is kept before the list is cleared and written back afterwards. The list
        ' is filled from the tool column, while the worker's refill for a new tool uses
        ' Bezeichnung.
        Dim selected As String = ComboBox1.Text
        Using conn As New SQLiteConnection("Data Source=medlog.sqlite;Version=3")
            conn.Open()
            Dim reader As SQLiteDataReader = New SQLiteCommand("SELECT * FROM tools order by ID", conn).ExecuteReader()
            ComboBox1.Items.Clear()
            While reader.Read = True
                ComboBox1.Items.Add(reader("tool"))
            End While
        End Using
        ComboBox1.Text = selected
    End Sub

    ''' <summary>
    ''' Shows the selected tool and file again with what the database now holds.
    ''' </summary>
    Private Sub LoadData()
        ' Both texts and the file selection are captured first. RefreshBox runs only when a tool
        ' is selected, and RefreshLog only when a file is selected as well.
        Dim tool As String = ComboBox1.Text
        Dim file As String = ComboBox2.Text
        Dim fileSelected As Boolean = ComboBox2.SelectedIndex <> -1
        If ComboBox1.SelectedIndex <> -1 Then
            RefreshBox(tool)
            If fileSelected Then RefreshLog(file, tool)
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As System.EventArgs) Handles Button4.Click

        ' Only sets the flag, which the worker checks before the next record or log. The record in
        ' progress still finishes, and "Exit" is still sent to the device.
        stopclick = True


    End Sub
    Private Sub PortWählenToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles PortWählenToolStripMenuItem.Click

        ' Rebuilt on each click so the menu matches the ports present now, sorted by name, and
        ' each entry's Click is wired to OptionClick.
        Me.PortWählenToolStripMenuItem.DropDownItems.Clear()

        'Alle vorhandenen Ports holen
        Dim arr As Array
        arr = SerialPort.GetPortNames
        Array.Sort(arr)

        For Each item In arr
            Dim newItem As ToolStripItem = PortWählenToolStripMenuItem.DropDownItems.Add(item)
            AddHandler newItem.Click, AddressOf OptionClick
        Next

        Try
            ' Without any port, or with fewer ports than the saved index, this throws, and the saved
            ' selection and port are left unchanged.
            itemClicked = Me.PortWählenToolStripMenuItem.DropDownItems(My.Settings.Com)
            ' Marks the saved entry as checked and applies the saved port name to mySerialPort.
            itemClicked.CheckState = CheckState.Checked
            mySerialPort.PortName = My.Settings.Port
        Catch ex As Exception
        End Try

    End Sub

End Class
