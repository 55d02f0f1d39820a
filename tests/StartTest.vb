''' <summary>
''' Checks that starting the program against a database holding only a tools table adds the five
''' other tables, lists the stored tools and shows German texts when the language setting is 0.
''' </summary>
Public Class StartTest
    Inherits FormTest

    <Fact>
    Public Sub StartCreatesTheTablesListsTheToolsAndShowsGermanTexts()
        Query("CREATE TABLE tools (`ID` INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT, `Tool` TEXT NOT NULL, `Bezeichnung` TEXT)")
        Query("INSERT INTO tools (Tool, Bezeichnung) VALUES ('M100001', 'Hand'), ('B200001', 'Akku')")
        Settings.Sprache = 0

        StartProgram()

        For Each table In {"tools", "logs", "satz", "sets", "satzmad", "setsmad"}
            Assert.Equal(1L, Query("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = '" & table & "'"))
        Next
        ' Tools were inserted M100001 first, so the expected B200001, M100001 shows the list is
        ' not in insertion order.
        Assert.Equal({"B200001", "M100001"}, Form.ComboBox1.Items.Cast(Of String)().ToArray())
        Assert.Equal("Daten laden", Form.Button3.Text)
        Assert.Equal("Port Wählen", Form.PortWählenToolStripMenuItem.Text)
        Assert.True(Form.DeutschToolStripMenuItem.Checked)
    End Sub
End Class
