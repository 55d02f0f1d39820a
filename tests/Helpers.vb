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
        Settings.Reset()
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

    Private Shared Function OpenDialog() As Form
        Try
            For Each open As Form In Application.OpenForms.Cast(Of Form).ToArray()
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
            While dialog Is Nothing AndAlso DateTime.Now < deadline
                Thread.Sleep(100)
                dialog = OpenDialog()
            End While
            If dialog Is Nothing Then Return
            Thread.Sleep(200)
            SyncLock Seen
                Seen.Add(Texts(dialog))
            End SyncLock
            dialog.Invoke([step], dialog)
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

    Public Sub Dispose() Implements IDisposable.Dispose
        answering.Join(TimeSpan.FromSeconds(5))
    End Sub
End Class
