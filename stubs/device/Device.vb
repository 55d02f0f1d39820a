' Stand-in for the torque tool on a serial port. It answers the tool's serial protocol from a data
' folder: the folder's name is the serial, each file in it is a log named as the log, the file's
' first line is the log's remark and each further line one record, sent as it is. Each line typed
' on standard input sends "Ok", as the user starting the data transfer on the tool does; the end
' of standard input ends the stand-in.
' Usage: mono Device.exe PORT DATA_FOLDER (stubs/device/run makes the port and starts it).
Imports System.IO
Imports System.IO.Ports
Imports System.Threading

Module Device

    Private port As SerialPort
    Private folder As String

    Sub Main(args As String())
        port = New SerialPort(args(0)) With {.NewLine = vbLf}
        folder = Path.GetFullPath(args(1))
        port.Open()
        Dim keys As New Thread(
            Sub()
                While Console.In.ReadLine() IsNot Nothing
                    Send("Ok")
                End While
                Process.GetCurrentProcess().Kill()
            End Sub) With {.IsBackground = True}
        keys.Start()
        While True
            Answer(port.ReadLine().TrimEnd(vbCr))
        End While
    End Sub

    Private Sub Send(line As String)
        SyncLock port
            port.Write(line & vbLf)
        End SyncLock
    End Sub

    Private Function LogPath(name As String) As String
        Return Path.Combine(folder, Path.GetFileName(name))
    End Function

    Private Function Records(name As String) As String()
        Return File.ReadAllLines(LogPath(name)).Skip(1).Where(Function(l) l <> "").ToArray()
    End Function

    Private Sub Answer(command As String)
        Select Case command
            Case "Serial"
                Send(Path.GetFileName(folder))
            Case "Log"
                Dim names = Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n, StringComparer.Ordinal)
                Send(String.Concat(names.Select(Function(n) n & ",")))
            Case "giveID"
                Send(Records(port.ReadLine()).Length.ToString())
            Case "giveSet"
                Send("Ok")
                Dim name = port.ReadLine()
                Send("Ok")
                Send(File.ReadLines(LogPath(name)).FirstOrDefault())
            Case "giveSatz"
                Send("Ok")
                Dim name = port.ReadLine()
                Send("Ok")
                Dim number = CInt(port.ReadLine())
                Send("Ok")
                Send(Records(name)(number - 1))
            Case "Set Time"
                Send("Ok")
                Console.WriteLine("Time set: " & port.ReadLine())
                Send("Ok")
            Case "closeLog"
                Send("Ok")
                File.Delete(LogPath(port.ReadLine()))
                Send("Ok")
            Case "Update"
                Send("Ok")
                Dim total = CInt(port.ReadLine())
                Send("Ok")
                Dim received As New MemoryStream()
                While received.Length < total
                    Dim chunk = CInt(Math.Min(512, total - received.Length))
                    For i = 1 To chunk
                        received.WriteByte(CByte(port.BaseStream.ReadByte()))
                    Next
                    port.BaseStream.ReadByte()
                    Send("Ok")
                End While
                For i = 1 To "Fertig".Length
                    port.BaseStream.ReadByte()
                Next
                File.WriteAllBytes(Path.Combine(Path.GetDirectoryName(folder), "firmware.bin"), received.ToArray())
                Console.WriteLine("Firmware received: " & total & " bytes")
        End Select
    End Sub
End Module
