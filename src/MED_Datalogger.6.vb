' Backs a form whose handlers read and edit the tool logs in the SQLite file medlog.sqlite: they
' list a tool's logs, bind one log's records to the grid, edit tool and log descriptions, delete a
' log, switch the language, run export or close over every listed log, and open a map for a GPS
' record. Each database handler opens its own connection, finds the tool ID by matching the tool
' name against tools.Tool, and closes the connection at the end. The texts of ComboBox1 (tool) and
' ComboBox2 (log) are the current selection that later handlers read back. Which language menu
' item is checked picks both the prompt texts and the pair of record tables that is queried.
Imports System.Drawing.Drawing2D
Imports System.Net.Sockets
Imports GemBox.Spreadsheet

Partial Public Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Clears the grid, shows the tool's description in RichTextBox1 and fills ComboBox2 with that
    ''' tool's log names, leaving no log selected so that RefreshLog can be called next.
    ''' </summary>
    Private Sub RefreshBox(ByVal Toolname As String)

        'Daten neu aufbereiten
        ' Mono keeps the column scrolled to and paints it after unbinding: the first cell scrolls back.
        If TransparentDataGridView1.Rows.Count > 0 Then TransparentDataGridView1.CurrentCell = TransparentDataGridView1(0, 0)
        TransparentDataGridView1.DataSource = Nothing
        TransparentDataGridView1.Refresh()

        'Combobox unter RichtexBox aktualisieren/Füllen

        ComboBox2.Text = ""
        ComboBox2.Items.Clear()
        ComboBox1.Text = Toolname
        ' One connection serves every query in this method and is closed only at the end.
        Dim sql_con As SQLite.SQLiteConnection
        sql_con = New SQLite.SQLiteConnection("Data Source=medlog.sqlite;Version=3")
        sql_con.Open()

        Dim sql As String = "SELECT * FROM tools WHERE Tool= @tool" 'Suche in der Tabelle tools...
        Dim command As New SQLite.SQLiteCommand(sql, sql_con)
        command.Parameters.AddWithValue("@tool", Toolname)
        Dim reader As SQLite.SQLiteDataReader = command.ExecuteReader()
        Dim id As String = Nothing
        ' If several tools share the name, the last row read sets the ID. If none match, id stays
        ' Nothing, the later queries bind a null that equals nothing in SQL, and both the
        ' description and the log list stay empty.
        While reader.Read() '...die wo der Toolname=Name entspricht...
            id = reader("ID") 'Daraus Die ID
        End While

        sql = "SELECT * FROM tools WHERE ID = @id" 'Suche in der Tabelle tools...
        Dim command2 As New SQLite.SQLiteCommand(sql, sql_con)
        command2.Parameters.AddWithValue("@id", id)
        Dim reader2 As SQLite.SQLiteDataReader = command2.ExecuteReader()

        RichTextBox1.Clear()
        While reader2.Read()
            ' Swallowing the error leaves the box empty when AppendText cannot take the stored
            ' value, such as a null description.
            Try
                RichTextBox1.AppendText(reader2("Bezeichnung")) 'Daraus Die bezeichnung
            Catch ex As Exception
            End Try
        End While

        sql = "SELECT * FROM Logs WHERE TID= @tid"
        Dim command3 As New SQLite.SQLiteCommand(sql, sql_con)
        command3.Parameters.AddWithValue("@tid", id)
        Dim reader3 As SQLite.SQLiteDataReader = command3.ExecuteReader()

        ComboBox2.Items.Clear()
        ' Each log row of the tool adds its Name. The other handlers later find a log by this name
        ' together with the tool ID, not by the log's own ID.
        While reader3.Read()

            ComboBox2.Items.Add(reader3("Name"))

        End While
        sql_con.Close()
    End Sub

    ''' <summary>
    ''' Shows a log's remark in RichTextBox2 and binds the log's records to the grid. The table is
    ''' chosen by the tool name's first letter and the checked language.
    ''' </summary>
    Private Sub RefreshLog(ByVal Logname As String, ByVal Toolname As String)

        'Daten neu aufbereiten

        ComboBox1.Text = Toolname

        ComboBox2.Text = Logname
        Dim sql_con As SQLite.SQLiteConnection
        sql_con = New SQLite.SQLiteConnection("Data Source=medlog.sqlite;Version=3")
        sql_con.Open()

        Dim sql As String = "SELECT * FROM tools WHERE Tool= @tool" 'Suche in der Tabelle tools...
        Dim command As New SQLite.SQLiteCommand(sql, sql_con)
        command.Parameters.AddWithValue("@tool", Toolname)
        Dim reader As SQLite.SQLiteDataReader = command.ExecuteReader()
        Dim id As String = Nothing
        While reader.Read() '...die wo der Toolname=Name entspricht...
            id = reader("ID") 'Daraus Die ID
        End While


        ' Name plus tool ID identifies the log. Every matching row's remark is appended, so
        ' duplicates would show concatenated.
        sql = "SELECT * FROM logs WHERE Name = @name AND TID = @tid"
        Dim command4 As New SQLite.SQLiteCommand(sql, sql_con)
        command4.Parameters.AddWithValue("@name", Logname)
        command4.Parameters.AddWithValue("@tid", id)
        Dim reader4 As SQLite.SQLiteDataReader = command4.ExecuteReader()
        RichTextBox2.Clear()
        While reader4.Read()
            Try
                RichTextBox2.AppendText(reader4("Bemerkung"))
            Catch ex As Exception
            End Try
        End While



        'ORT
        sql = "SELECT * FROM logs WHERE Name= @name AND TID = @tid"
        ' The same query runs a second time to take the log ID, and the last matching row wins.
        Dim command2 As New SQLite.SQLiteCommand(sql, sql_con)
        command2.Parameters.AddWithValue("@name", Logname)
        command2.Parameters.AddWithValue("@tid", id)
        Dim reader2 As SQLite.SQLiteDataReader = command2.ExecuteReader()

        Dim logid2 As String = Nothing
        While reader2.Read()
            logid2 = reader2("ID") 'Daraus Die ID
        End While

        ' ComboBox1.Text must be non-empty here, because reading character 0 of an empty string
        ' throws. M and V read the 23-column tables satz/sets. B and A read the 26-column tables
        ' satzmad/setsmad, which also carry battery, IC and GPS columns.
        If ComboBox1.Text(0) = "M" Or ComboBox1.Text(0) = "V" Then 'Manuell Log / Versteckter Log

            ' German selects satz and English selects sets. The two tables hold the same columns
            ' under German or English headers, which become the grid's headers.
            If DeutschToolStripMenuItem.Checked Then
                sql = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Ergebnis, Drehrichtung, [Drehmoment Soll], [Drehmoment Ist], Einheit, " &
    " [Drehwinkel Soll (°)], [Drehwinkel Ist (°)], Enddrehmoment, [U. Grenzwert], [O. Grenzwert], Grenzwerteinheit, [+/- Toleranz (%)],Benutzer, Programm, " &
    "[Ges. Drehwinkel (°)], [Schraubzeit (s)], [Spannung (in Volt)], [Frequenz (in Hz)], [Motortemperatur (in °C)] from satz WHERE LID = @lid"
            End If

            If EnglischToolStripMenuItem.Checked Then
                sql = "SELECT [ID.], [Bolt-ID.], Date,Time, [Result], [Direction], [Set Torque], [Actual Torque], [Unit], " &
    " [Set Angle (°)], [Actual Angle (°)], [Final Torque], [Lo. Limit], [Up. Limit], [Limit unit], [+/- Tolerance (%)],[Operator], [Program], " &
    "[Total Angle (°)], [Cycle Time (s)], Voltage,[Frequence (in Hz)], [Motortemperature (in °C)] from sets WHERE LID = @lid"
            End If

        End If
        ' For example, a tool named "B…" with English checked reads setsmad, and its latitude and
        ' longitude land in grid columns 24 and 25.
        If ComboBox1.Text(0) = "B" Or ComboBox1.Text(0) = "A" Then 'Battery Log / Analog Log

            If DeutschToolStripMenuItem.Checked Then
                sql = "SELECT [Lfd.Nr.], [Vorgangsnr.], Datum, Uhrzeit, Ergebnis, Drehrichtung, [Drehmoment Soll], [Drehmoment Ist], Einheit, " &
    " [Drehwinkel Soll (°)], [Drehwinkel Ist (°)], Enddrehmoment, [U. Grenzwert], [O. Grenzwert], Grenzwerteinheit, [+/- Toleranz (%)],Benutzer, Programm, " &
    "[Ges. Drehwinkel (°)], [Schraubzeit (s)], [Spannung (in Volt)], [Akkutemperatur (in °C)], [Motortemperatur (in °C)], [ICtemperatur (in °C)],[Breite (GPS)],[Länge (GPS)] from satzmad WHERE LID = @lid"
            End If

            If EnglischToolStripMenuItem.Checked Then
                sql = "SELECT [ID.], [Bolt-ID.], Date,Time, [Result], [Direction], [Set Torque], [Actual Torque], [Unit], " &
    " [Set Angle (°)], [Actual Angle (°)], [Final Torque], [Lo. Limit], [Up. Limit], [Limit unit], [+/- Tolerance (%)],[Operator], [Program], " &
    "[Total Angle (°)], [Cycle Time (s)], Voltage,[Batterytemperature (in °C)], [Motortemperature (in °C)],[ICtemperature (in °C)],[Latitude (GPS)],[Longitude (GPS)] from setsmad WHERE LID = @lid"
            End If

        End If

        ' If no branch assigned sql (another first letter, or no language checked), sql still
        ' holds the logs query above, which needs @name and @tid. Binding all three parameters
        ' lets whichever query remains find its values, and the grid then shows the log row
        ' itself.
        Dim SDA As New SQLite.SQLiteDataAdapter(sql, sql_con)
        SDA.SelectCommand.Parameters.AddWithValue("@name", Logname)
        SDA.SelectCommand.Parameters.AddWithValue("@tid", id)
        SDA.SelectCommand.Parameters.AddWithValue("@lid", logid2)
        Dim table As New DataTable
        Try
            ' If Fill throws, the grid stays visible and keeps whatever DataSource it already had,
            ' and the error is shown.
            TransparentDataGridView1.Visible = True
            ' Fill runs before the DataSource assignment, so a failing query never replaces the
            ' current binding.
            SDA.Fill(table)
            TransparentDataGridView1.DataSource = table
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        sql_con.Close()

    End Sub


    ''' <summary>
    ''' Lets the user edit the selected tool's description in Form2 and stores it in
    ''' tools.Bezeichnung.
    ''' </summary>
    Private Sub LogBeschreibungEingebenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogBeschreibungEingebenToolStripMenuItem.Click

        ' While the background worker runs, the click does nothing.
        If BackgroundWorker1.IsBusy Then

        Else

            Dim sql_con As SQLite.SQLiteConnection
            sql_con = New SQLite.SQLiteConnection("Data Source=medlog.sqlite;Version=3")
            sql_con.Open()
            ' Form2's default instance is reused across openings, so its text box is reloaded from
            ' RichTextBox1 before every showing.
            Dim descForm = Form2

            Dim sql As String = "SELECT * FROM tools WHERE Tool= @tool" 'Suche in der Tabelle tools...
            Dim command As New SQLite.SQLiteCommand(sql, sql_con)
            command.Parameters.AddWithValue("@tool", ComboBox1.Text)
            Dim reader As SQLite.SQLiteDataReader = command.ExecuteReader()
            Dim id As String = Nothing
            While reader.Read() '...die wo der Toolname=Name entspricht...
                id = reader("ID") 'Daraus Die ID
            End While
            ' Re-reads the description so that the dialog opens with the stored value, even if
            ' RichTextBox1 had been changed.
            sql = "SELECT * FROM tools WHERE ID = @id" 'Suche in der Tabelle tools...
            Dim command2 As New SQLite.SQLiteCommand(sql, sql_con)
            command2.Parameters.AddWithValue("@id", id)
            Dim reader2 As SQLite.SQLiteDataReader = command2.ExecuteReader()

            RichTextBox1.Clear()
            While reader2.Read()
                Try
                    RichTextBox1.AppendText(reader2("Bezeichnung")) 'Daraus Die bezeichnung
                Catch ex As Exception
                End Try
            End While


            ' If neither language is checked, the dialog keeps whatever labels it last had.
            If DeutschToolStripMenuItem.Checked Then
                descForm.Label1.Text = "Bezeichnung für " & ComboBox1.Text & " eingeben"
                descForm.Text = "Beichung ändern"
                descForm.Button1.Text = "Speichern"

            End If
            If EnglischToolStripMenuItem.Checked Then
                descForm.Label1.Text = "Enter description for " & ComboBox1.Text & ""
                descForm.Text = "Change description"
                descForm.Button1.Text = "Save"
            End If
            descForm.RichTextBox1.Text = RichTextBox1.Text
            descForm.Label1.Update()

            ' The dialog is modal. The update below runs once it closes, whatever way it was
            ' closed, storing the text the box holds then.
            descForm.ShowDialog()

            ' Keyed by tool name, so every tools row with that name receives the new description.
            sql = "UPDATE tools SET Bezeichnung = @descr WHERE Tool = @tool"
            Dim command3 As New SQLite.SQLiteCommand(sql, sql_con)
            command3.Parameters.AddWithValue("@descr", descForm.RichTextBox1.Text)
            command3.Parameters.AddWithValue("@tool", ComboBox1.Text)
            command3.ExecuteNonQuery()


            ' The stored value is read back, so RichTextBox1 shows what the database now holds.
            sql = "SELECT * FROM tools WHERE Tool= @tool" 'Suche in der Tabelle tools...
            Dim command5 As New SQLite.SQLiteCommand(sql, sql_con)
            command5.Parameters.AddWithValue("@tool", ComboBox1.Text)
            Dim reader5 As SQLite.SQLiteDataReader = command5.ExecuteReader()
            Dim id2 As String = Nothing
            While reader5.Read() '...die wo der Toolname=Name entspricht...
                id2 = reader5("ID") 'Daraus Die ID
            End While
            sql = "SELECT * FROM tools WHERE ID = @id" 'Suche in der Tabelle tools...
            Dim command4 As New SQLite.SQLiteCommand(sql, sql_con)
            command4.Parameters.AddWithValue("@id", id2)
            Dim reader4 As SQLite.SQLiteDataReader = command4.ExecuteReader()

            RichTextBox1.Clear()
            While reader4.Read()
                Try
                    RichTextBox1.AppendText(reader4("Bezeichnung")) 'Daraus Die bezeichnung
                Catch ex As Exception
                End Try
            End While
            sql_con.Close()
        End If
    End Sub

    ''' <summary>
    ''' Lets the user edit the selected log's remark (logs.Bemerkung) through the same Form2 dialog.
    ''' </summary>
    Private Sub DateibeschreibungEingebenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DateibeschreibungEingebenToolStripMenuItem.Click

        If BackgroundWorker1.IsBusy Then

        Else

            Dim sql_con As SQLite.SQLiteConnection
            sql_con = New SQLite.SQLiteConnection("Data Source=medlog.sqlite;Version=3")
            sql_con.Open()

            Dim sql As String = "SELECT * FROM tools WHERE Tool= @tool" 'Suche in der Tabelle tools...
            Dim command As New SQLite.SQLiteCommand(sql, sql_con)
            command.Parameters.AddWithValue("@tool", ComboBox1.Text)
            Dim reader As SQLite.SQLiteDataReader = command.ExecuteReader()
            ' Starts as an empty string rather than Nothing, so when no tool matches, the log
            ' lookup binds an empty string.
            Dim id As String = ""
            While reader.Read() '...die wo der Toolname=Name entspricht...
                id = reader("ID") 'Daraus Die ID
            End While

            sql = "SELECT * FROM logs WHERE Name =@name AND TID =@tid"
            Dim command5 As New SQLite.SQLiteCommand(sql, sql_con)
            command5.Parameters.AddWithValue("@name", ComboBox2.Text)
            command5.Parameters.AddWithValue("@tid", id)
            Dim reader5 As SQLite.SQLiteDataReader = command5.ExecuteReader()
            ' When no log matches name and tool, logid stays empty and the UPDATE below is keyed
            ' on that empty value.
            Dim logid As String = ""
            While reader5.Read()
                logid = reader5("ID") 'Daraus Die ID
            End While

            Dim descForm = Form2
            descForm.RichTextBox1.Text = Nothing

            If DeutschToolStripMenuItem.Checked Then
                ' The labels reuse the tool-description wording and name the tool, not the log.
                descForm.Label1.Text = "Bezeichnung für " & ComboBox1.Text & " eingeben"
                descForm.Text = "Beichung ändern"
                descForm.Button1.Text = "Speichern"
            End If
            If EnglischToolStripMenuItem.Checked Then
                descForm.Label1.Text = "Enter description for " & ComboBox1.Text & ""
                descForm.Text = "Change description"
                descForm.Button1.Text = "Save"
            End If

            ' Prefilled from RichTextBox2, which RefreshLog or this handler filled for the current
            ' log.
            descForm.RichTextBox1.Text = RichTextBox2.Text
            descForm.Label1.Update()
            descForm.ShowDialog()

            Dim newdescr As String = descForm.RichTextBox1.Text

            ' Updates by log ID, so only the one log found above changes, even if other tools have
            ' a log with the same name.
            sql = "UPDATE  logs SET Bemerkung = @descr WHERE ID = @id"
            Dim command3 As New SQLite.SQLiteCommand(sql, sql_con)
            command3.Parameters.AddWithValue("@descr", newdescr)
            command3.Parameters.AddWithValue("@id", logid)
            command3.ExecuteNonQuery()


            ' The remark is read back so that RichTextBox2 shows the stored text.
            sql = "SELECT * FROM logs WHERE Name = @name AND TID = @tid"
            Dim command4 As New SQLite.SQLiteCommand(sql, sql_con)
            command4.Parameters.AddWithValue("@name", ComboBox2.Text)
            command4.Parameters.AddWithValue("@tid", id)
            Dim reader4 As SQLite.SQLiteDataReader = command4.ExecuteReader()
            RichTextBox2.Clear()
            While reader4.Read()
                Try
                    RichTextBox2.AppendText(reader4("Bemerkung"))
                Catch ex As Exception
                End Try
            End While

            sql_con.Close()

        End If
    End Sub


    ''' <summary>
    ''' After confirmation, deletes the selected log and all of its records, then rebuilds the
    ''' tool's description and log list.
    ''' </summary>
    Private Sub DateiAusDatenbankLöschenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DateiAusDatenbankLöschenToolStripMenuItem.Click

        If BackgroundWorker1.IsBusy Then
            Exit Sub
        End If

        ' Nothing converts to 0, which is not Ok. If neither language is checked, no prompt
        ' appears and nothing is deleted.
        Dim response As MsgBoxResult = Nothing

        If DeutschToolStripMenuItem.Checked Then
            Dim meld As String = "Achtung der Datensatz wird unwiederuflich aus der Datenbank gelöscht."
            ' DefaultButton2 makes Cancel the default, so pressing Enter does not delete.
            Dim style As MsgBoxStyle = MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Exclamation
            Dim title As String = "Datensatz aus Datenbank löschen"
            response = MsgBox(meld, style, title)
        End If

        If EnglischToolStripMenuItem.Checked Then
            Dim meld As String = "Warning: The File will be deleted permanently from database."
            Dim style As MsgBoxStyle = MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Exclamation
            Dim title As String = "Delete file"
            response = MsgBox(meld, style, title)
        End If

        If response = MsgBoxResult.Ok Then

            Dim sql_con As SQLite.SQLiteConnection
            sql_con = New SQLite.SQLiteConnection("Data Source=medlog.sqlite;Version=3")
            sql_con.Open()

            Dim sql As String = "SELECT * FROM tools WHERE Tool= @tool" 'Suche in der Tabelle tools...
            Dim command As New SQLite.SQLiteCommand(sql, sql_con)
            command.Parameters.AddWithValue("@tool", ComboBox1.Text)
            Dim reader As SQLite.SQLiteDataReader = command.ExecuteReader()
            Dim id As String = ""
            While reader.Read() '...die wo der Toolname=Name entspricht...
                id = reader("ID") 'Daraus Die ID
            End While

            sql = "SELECT * FROM logs WHERE Name =@name AND TID =@tid"
            Dim command5 As New SQLite.SQLiteCommand(sql, sql_con)
            command5.Parameters.AddWithValue("@name", ComboBox2.Text)
            command5.Parameters.AddWithValue("@tid", id)
            Dim reader5 As SQLite.SQLiteDataReader = command5.ExecuteReader()
            Dim logid As String = ""
            While reader5.Read()
                logid = reader5("ID") 'Daraus Die ID
            End While

            ' satz and sets share one Try, so an error deleting from satz skips sets. The Try for
            ' satzmad/setsmad runs regardless. All four are attempted because the records' table
            ' depends on the tool type.
            Try
                sql = "DELETE from satz WHERE LID = @lid"
                Dim commandA As New SQLite.SQLiteCommand(sql, sql_con)
                commandA.Parameters.AddWithValue("@lid", logid)
                commandA.ExecuteNonQuery()
                sql = "DELETE from sets WHERE LID = @lid"
                Dim commandB As New SQLite.SQLiteCommand(sql, sql_con)
                commandB.Parameters.AddWithValue("@lid", logid)
                commandB.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                sql = "DELETE from satzmad WHERE LID = @lid"
                Dim commandAd As New SQLite.SQLiteCommand(sql, sql_con)
                commandAd.Parameters.AddWithValue("@lid", logid)
                commandAd.ExecuteNonQuery()
                sql = "DELETE from setsmad WHERE LID = @lid"
                Dim commandBd As New SQLite.SQLiteCommand(sql, sql_con)
                commandBd.Parameters.AddWithValue("@lid", logid)
                commandBd.ExecuteNonQuery()
            Catch ex As Exception
            End Try

            ' The log row itself goes last, after its records.
            sql = "DELETE from logs WHERE ID = @id"
            Dim command7 As New SQLite.SQLiteCommand(sql, sql_con)
            command7.Parameters.AddWithValue("@id", logid)
            command7.ExecuteNonQuery()

            'Daten neu aufbereiten
            ' Mono keeps the column scrolled to and paints it after unbinding: the first cell scrolls back.
            If TransparentDataGridView1.Rows.Count > 0 Then TransparentDataGridView1.CurrentCell = TransparentDataGridView1(0, 0)
            TransparentDataGridView1.DataSource = Nothing
            TransparentDataGridView1.Refresh()

            'Combobox unter RichtexBox aktualisieren/Füllen

            ComboBox2.Text = ""
            ComboBox2.Items.Clear()
            ' The same rebuild as RefreshBox, inlined on this open connection. ComboBox1 keeps its
            ' tool, and the deleted log no longer appears in the list.
            Dim toolName = ComboBox1.Text
            sql = "SELECT * FROM tools WHERE Tool= @tool" 'Suche in der Tabelle tools...
            Dim command8 As New SQLite.SQLiteCommand(sql, sql_con)
            command8.Parameters.AddWithValue("@tool", toolName)
            Dim reader8 As SQLite.SQLiteDataReader = command8.ExecuteReader()
            Dim id2 As String = Nothing
            While reader8.Read() '...die wo der Toolname=Name entspricht...
                id2 = reader8("ID") 'Daraus Die ID
            End While
            sql = "SELECT * FROM tools WHERE ID = @id" 'Suche in der Tabelle tools...
            Dim command2 As New SQLite.SQLiteCommand(sql, sql_con)
            command2.Parameters.AddWithValue("@id", id2)
            Dim reader2 As SQLite.SQLiteDataReader = command2.ExecuteReader()

            RichTextBox1.Clear()
            While reader2.Read()
                Try
                    RichTextBox1.AppendText(reader2("Bezeichnung")) 'Daraus Die bezeichnung
                Catch ex As Exception
                End Try
            End While

            sql = "SELECT * FROM Logs WHERE TID= @tid"
            Dim command3 As New SQLite.SQLiteCommand(sql, sql_con)
            command3.Parameters.AddWithValue("@tid", id2)
            Dim reader3 As SQLite.SQLiteDataReader = command3.ExecuteReader()

            ComboBox2.Items.Clear()
            While reader3.Read()

                ComboBox2.Items.Add(reader3("Name"))

            End While

            sql_con.Close()

        End If

    End Sub

    ''' <summary>
    ''' Both branches restart the application. Unchecking the already-checked item saves nothing, so
    ''' Sprache keeps its stored value.
    ''' </summary>
    Private Sub DeutschToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeutschToolStripMenuItem.Click
        If DeutschToolStripMenuItem.Checked = False Then
            DeutschToolStripMenuItem.CheckState = CheckState.Checked
            EnglischToolStripMenuItem.CheckState = CheckState.Unchecked
            ' Sprache 0 is stored for German and 1 for English (below).
            My.Settings.Sprache = 0
            My.Settings.Save()
        Else
            DeutschToolStripMenuItem.CheckState = CheckState.Unchecked
        End If
        Application.Restart()
    End Sub

    Private Sub EnglischToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnglischToolStripMenuItem.Click
        If EnglischToolStripMenuItem.Checked = False Then
            EnglischToolStripMenuItem.CheckState = CheckState.Checked
            DeutschToolStripMenuItem.CheckState = CheckState.Unchecked
            My.Settings.Sprache = 1
            My.Settings.Save()
        Else
            EnglischToolStripMenuItem.CheckState = CheckState.Unchecked
        End If
        Application.Restart()
    End Sub


    ''' <summary>
    ''' Selects each listed log from the last index down to 0 and runs the xlsx export handler on
    ''' it, passing the event args as sender.
    ''' </summary>
    Private Sub AlleInxlsxToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleInxlsxToolStripMenuItem.Click

        Dim counter As Integer = ComboBox2.Items.Count() 'Zähler einstellen
        ' gefragt is set to 0 before the loop and again after it, so the export handler starts the
        ' batch and leaves it at 0.
        gefragt = 0
        While counter > 0
            ComboBox2.SelectedIndex = (counter - 1)
            ExcelToolStripMenuItem_Click(e, e)
            counter = counter - 1
        End While
        gefragt = 0

    End Sub

    ''' <summary>
    ''' all is 1 only while this batch runs and is reset even when the user cancels.
    ''' </summary>
    Private Sub AlleDateienSchließenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleDateienSchließenToolStripMenuItem.Click

        all = 1

        ' The user confirms once for all logs. Then Button2_Click_1 runs for each, from the last
        ' index to the first.
        If DateiSchließenBestätigt() Then
            Dim counter As Integer = ComboBox2.Items.Count() 'Zähler einstellen
            While counter > 0 ' loop
                ComboBox2.SelectedIndex = (counter - 1)
                Button2_Click_1(e, e)
                counter = counter - 1
            End While
        End If
        all = 0
    End Sub

    ''' <summary>
    ''' Asks whether the log may be deleted from the tool and, on OK, asks to activate the data
    ''' transfer. True when the user chose OK.
    ''' </summary>
    Private Function DateiSchließenBestätigt() As Boolean
        ' Nothing converts to 0, so with no language checked the function returns False.
        Dim response As MsgBoxResult = Nothing
        If DeutschToolStripMenuItem.Checked Then

            response = MsgBox("Logdatei wird NUR vom Gerät gelöscht.", MsgBoxStyle.OkCancel)
        End If

        If EnglischToolStripMenuItem.Checked Then

            response = MsgBox("File will only be deleted from tool.", MsgBoxStyle.OkCancel)

        End If

        ' On OK, the user is also told to start the transfer on the device, and Label1 shows the
        ' connecting status at once through Update.
        If response = MsgBoxResult.Ok Then
            If DeutschToolStripMenuItem.Checked Then
                ' User chose Yes.
                MsgBox("Datentransfer am Gerät aktivieren!")
                Label1.Text = "Verbinde..."
                Label1.Visible = True
                Label1.Update()
            End If

            If EnglischToolStripMenuItem.Checked Then
                ' User chose Yes.
                MsgBox("Please activate datatransfer at the tool.")
                Label1.Text = "Connection..."
                Label1.Visible = True
                Label1.Update()
            End If


        End If
        ' Returns True only for OK. Cancel or closing the box gives False.
        Return response = MsgBoxResult.Ok
    End Function


    ''' <summary>
    ''' The same loop as the xlsx export, calling the csv export for each listed log.
    ''' </summary>
    Private Sub AlleIncsvToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleIncsvToolStripMenuItem.Click
        Dim counter As Integer = ComboBox2.Items.Count() 'Zähler einstellen
        gefragt = 0
        While counter > 0 ' loop
            ComboBox2.SelectedIndex = (counter - 1)
            ExcelcsvToolStripMenuItem_Click(e, e)
            counter = counter - 1
        End While
        gefragt = 0

    End Sub

    ''' <summary>
    ''' Columns 24 and 25 exist only in the 26-column B/A tables, so this fires only for those logs.
    ''' </summary>
    Private Sub TransparentDataGridView1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles TransparentDataGridView1.CellDoubleClick

        'Spalte 24 = Breite (GPS), Spalte 25 = Länge (GPS)
        If TransparentDataGridView1.CurrentCell.ColumnIndex = 24 Or TransparentDataGridView1.CurrentCell.ColumnIndex = 25 Then
            ' Only the latitude cell is compared, and with the exact padded placeholder text. Any
            ' other value, including an empty cell, goes on to open the map.
            If Not TransparentDataGridView1(24, TransparentDataGridView1.CurrentRow.Index).Value = "NO DATA      " Then
                ' Opens Internet Explorer on a map search for "latitude,longitude", taken from the
                ' current row whichever of the two columns was clicked.
                Process.Start("iexplore.exe", "http://www.google.com/maps/?q=" + TransparentDataGridView1(24, TransparentDataGridView1.CurrentRow.Index).Value + "," + TransparentDataGridView1(25, TransparentDataGridView1.CurrentRow.Index).Value)
            End If
        End If

    End Sub
End Class
