Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs in a fresh working folder, so the program's medlog.sqlite starts empty there, and
''' with the settings a first start has.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "medlog-test-" & Guid.NewGuid().ToString("N"))
    Friend Form As MED_Datalogger

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        For Each setting As Configuration.SettingsProperty In Settings.Properties
            Settings(setting.Name) = Convert.ChangeType(setting.DefaultValue, setting.PropertyType)
        Next
    End Sub

    Friend Shared ReadOnly Property Settings As WindowsApplication1.My.MySettings
        Get
            Return WindowsApplication1.My.MySettings.Default
        End Get
    End Property

    Protected Shared ReadOnly Property RepoRoot As String
        Get
            Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While Not Directory.Exists(Path.Combine(dir.FullName, "stubs"))
                dir = dir.Parent
            End While
            Return dir.FullName
        End Get
    End Property

    ''' <summary>Creates and shows the main window as the program does; its Load handler runs.</summary>
    Friend Function StartProgram() As MED_Datalogger
        Form = New MED_Datalogger()
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    Protected Function Query(sql As String) As Object
        Using conn As New SQLiteConnection("Data Source=" & Path.Combine(Folder, "medlog.sqlite") & ";Version=3")
            conn.Open()
            Return New SQLiteCommand(sql, conn).ExecuteScalar()
        End Using
    End Function

    Friend Function Field(Of T)(name As String) As T
        Return CType(GetType(MED_Datalogger).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).GetValue(Form), T)
    End Function

    ''' <summary>A record line as the tool sends it: 24 fields, 26 with GPS for A/B tools.</summary>
    Protected Shared Function Record(number As Integer, battery As Boolean) As String
        Dim line = number & "," & (100 + number) & ",15.12.2026/10:" & (number Mod 60).ToString("00") & ":00,OK,R,50,48,Nm,0,90,50,45,55,Nm,User1,P1,95,1.2,125,50,40,35,100"
        Return If(battery, line & ",48.1,11.5", line)
    End Function

    ''' <summary>The rows the grid shows, each as its cell values.</summary>
    Friend Function GridRows() As String()
        Return Form.TransparentDataGridView1.Rows.Cast(Of DataGridViewRow)().Select(Function(row) String.Join("|", row.Cells.Cast(Of DataGridViewCell)().Select(Function(cell) cell.Value))).ToArray()
    End Function

    ''' <summary>Pumps the window's messages until the condition holds, at most the given seconds.</summary>
    Protected Shared Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        While Not condition() AndAlso DateTime.Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Assert.True(condition(), "timed out")
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then
            Field(Of IO.Ports.SerialPort)("mySerialPort").Close()
            Form.Dispose()
        End If
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(Folder, True)
    End Sub
End Class

''' <summary>
''' Answers the dialogs that a handler opens, one step each in order, from a second thread, as a
''' user would: each step waits for the next dialog, notes its texts in Seen and acts on it.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly answering As Thread
    Private stopped As Boolean

    Public Sub New(ParamArray steps() As Action(Of Form))
        answering = New Thread(Sub() Answer(steps)) With {.IsBackground = True}
        answering.Start()
    End Sub

    Public Shared Function Click(buttonText As String) As Action(Of Form)
        Return Sub(dialog) FindButton(dialog, buttonText).PerformClick()
    End Function

    Public Shared Function FindButton(parent As Control, text As String) As Button
        For Each child As Control In parent.Controls
            If TypeOf child Is Button AndAlso child.Text.Replace("&", "") = text Then Return CType(child, Button)
            Dim inner = FindButton(child, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>Picks the folder in a folder dialog, as the user does in its tree, and clicks OK.</summary>
    Public Shared Function ChooseFolder(folder As String) As Action(Of Form)
        Return Sub(dialog)
                   Dim owner = dialog.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)
                   owner.GetType().GetField("selectedPath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(owner, folder)
                   Click("OK")(dialog)
               End Sub
    End Function

    Private Shared Function OpenDialog() As Form
        Try
            For Each open As Form In Application.OpenForms.Cast(Of Form).Reverse().ToArray()
                If Not TypeOf open Is MED_Datalogger AndAlso open.Visible Then Return open
            Next
        Catch ex As InvalidOperationException
        End Try
        Return Nothing
    End Function

    Private Shared Function Texts(dialog As Form) As String
        Dim strings = dialog.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).
            Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(dialog)))
        Return dialog.Text & "|" & String.Join("|", strings)
    End Function

    Private Sub Answer(steps() As Action(Of Form))
        For Each [step] In steps
            Dim dialog As Form = Nothing
            Dim deadline = DateTime.Now.AddSeconds(60)
            While dialog Is Nothing AndAlso DateTime.Now < deadline AndAlso Not stopped
                Thread.Sleep(100)
                dialog = OpenDialog()
            End While
            If dialog Is Nothing Then Return
            Thread.Sleep(200)
            SyncLock Seen
                Seen.Add(Texts(dialog))
            End SyncLock
            Try
                dialog.Invoke([step], dialog)
            Catch ex As Exception
                Seen.Add("failed: " & ex.ToString())
                Return
            End Try
            While dialog.Visible AndAlso DateTime.Now < deadline
                Thread.Sleep(50)
            End While
        Next
    End Sub

    ''' <summary>True once every step has been taken.</summary>
    Public ReadOnly Property Done As Boolean
        Get
            Return Not answering.IsAlive
        End Get
    End Property

    ''' <summary>Waits a little for the steps left, then gives them up.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        answering.Join(TimeSpan.FromSeconds(3))
        stopped = True
        answering.Join()
    End Sub
End Class

''' <summary>
''' Tests that talk to the tool: the tool's stand-in (stubs/device/run) answers from a data folder on
''' /dev/ttyS90, which is the port the program has saved.
''' </summary>
Public MustInherit Class ToolTest
    Inherits FormTest

    Protected Tool As Process
    Protected ReadOnly ToolOutput As New Text.StringBuilder

    Protected Function ToolFolder(serial As String) As String
        Return Path.Combine(Folder, "tool", serial)
    End Function

    ''' <summary>Writes a log on the tool: its remark, then the records first to last.</summary>
    Protected Sub WriteLog(serial As String, name As String, remark As String, first As Integer, last As Integer)
        Directory.CreateDirectory(ToolFolder(serial))
        Dim file = Path.Combine(ToolFolder(serial), name)
        If Not IO.File.Exists(file) Then IO.File.WriteAllText(file, remark & vbLf)
        For number = first To last
            IO.File.AppendAllText(file, Record(number, "AB".Contains(serial(0))) & vbLf)
        Next
    End Sub

    Protected Sub StartTool(serial As String)
        Directory.CreateDirectory(ToolFolder(serial))
        Dim start As New ProcessStartInfo("bash", """" & Path.Combine(RepoRoot, "stubs", "device", "run") & """ """ & ToolFolder(serial) & """") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Tool = Process.Start(start)
        AddHandler Tool.OutputDataReceived, Sub(sender, e)
                                                SyncLock ToolOutput
                                                    ToolOutput.AppendLine(e.Data)
                                                End SyncLock
                                            End Sub
        Tool.BeginOutputReadLine()
        WaitFor(Function() IO.File.Exists("/dev/ttyS90"), 20)
        Thread.Sleep(1000)
        Dim ports = IO.Ports.SerialPort.GetPortNames()
        Array.Sort(ports)
        Settings.Com = Array.IndexOf(ports, "/dev/ttyS90")
        Settings.Port = "/dev/ttyS90"
    End Sub

    ''' <summary>The user starts the data transfer on the tool: it sends "Ok".</summary>
    Protected Sub Activate()
        Tool.StandardInput.WriteLine()
        Tool.StandardInput.Flush()
    End Sub

    ''' <summary>Clicks the button of the "activate data transfer" message, then starts the transfer on the tool.</summary>
    Protected Function ClickAndActivate(buttonText As String) As Action(Of Form)
        Return Sub(dialog)
                   Dialogs.Click(buttonText)(dialog)
                   ThreadPool.QueueUserWorkItem(Sub()
                                                    Thread.Sleep(1000)
                                                    Activate()
                                                End Sub)
               End Sub
    End Function

    ''' <summary>Daten laden, as the user runs it, until the transfer has ended.</summary>
    Protected Sub Download()
        Using New Dialogs(ClickAndActivate("OK"))
            Form.Button3.PerformClick()
            WaitFor(Function() Form.BackgroundWorker1.IsBusy)
            WaitFor(Function() Not Form.BackgroundWorker1.IsBusy)
        End Using
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        Tool.StandardInput.Close()
        Tool.WaitForExit(10000)
        WaitFor(Function() Not IO.File.Exists("/dev/ttyS90"), 10)
    End Sub
End Class
