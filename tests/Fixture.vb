' Shared by the tests of both programs: the sensor stand-in (or a peer the test plays itself) on its
' own pty, closing of message boxes, and pumping of events.
Imports System.IO
Imports System.IO.Ports
Imports System.Reflection

Public Class Device
    Implements IDisposable
    Shared Number As Integer = 40
    Public ReadOnly Port As String = "/dev/ttyUSB" & Threading.Interlocked.Increment(Number)
    Public ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Public ReadOnly Memory As String = Path.Combine(Folder, "memory")
    Public ReadOnly Pin4 As String = Path.Combine(Folder, "pin4")
    Private ReadOnly Log As String = Path.Combine(Folder, "log")
    Private ReadOnly Socat As Process

    ' The sensor stand-in, with the input signal as tones.
    Public Sub New(ByVal ParamArray tones() As String)
        Dim exe As String = Path.Combine(Path.GetDirectoryName(GetType(Device).Assembly.Location), "Sensor.exe")
        Socat = Run("PTY,link=" & Port & ",raw,echo=0 EXEC:'" & String.Join(" ", {"mono", exe, Memory, Pin4}.Concat(tones)).Replace(":", "\:") & "'")
        Wait(Function() Commands() IsNot Nothing)
    End Sub

    ' A peer played by the test on a plain pty pair: it answers each command letter with the bytes given.
    Public Sub New(ByVal answers As Dictionary(Of Char, Byte()))
        Dim peer As String = Path.Combine(Folder, "peer")
        Socat = Run("PTY,link=" & Port & ",raw,echo=0 PTY,link=" & peer & ",raw,echo=0")
        Wait(Function() File.Exists(peer))
        Dim t As New Threading.Thread(
            Sub()
                Try
                    Using s As New FileStream(peer, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
                        Dim b As Integer = s.ReadByte()
                        Do While b >= 0
                            If answers.ContainsKey(ChrW(b)) Then s.Write(answers(ChrW(b)), 0, answers(ChrW(b)).Length) : s.Flush()
                            b = s.ReadByte()
                        Loop
                    End Using
                Catch ex As IOException
                End Try
            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Function Run(ByVal args As String) As Process
        Return Process.Start(New ProcessStartInfo("bash", "-c ""exec socat " & args & " 2>" & Log & """") With {.UseShellExecute = False})
    End Function

    ' The commands the stand-in received, once it is ready.
    Public Function Commands() As String()
        If Not File.Exists(Log) Then Return Nothing
        Dim lines() As String = File.ReadAllLines(Log)
        If Not lines.Contains("ready") Then Return Nothing
        Return lines.Skip(Array.IndexOf(lines, "ready") + 1).ToArray()
    End Function

    Public Function Count(ByVal letter As String) As Integer
        Return Commands().Count(Function(c) c.StartsWith(letter))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", CStr(Socat.Id)).WaitForExit()
        Socat.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class

' Closes each message box that opens while it lives, with the answer given, and keeps its caption and text.
Public Class Boxes
    Implements IDisposable
    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly Timer As New Timer With {.Interval = 50}

    Public Sub New(Optional ByVal answer As DialogResult = DialogResult.OK)
        AddHandler Timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If f.Modal AndAlso f.DialogResult = DialogResult.None Then
                        Shown.Add(f.Text & ": " & CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                        f.DialogResult = answer
                    End If
                Next
            End Sub
        Timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Dispose()
    End Sub
End Class

Public Module Ui
    Public Sub Pump(ByVal ms As Integer)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While sw.ElapsedMilliseconds < ms
    End Sub

    Public Sub Wait(ByVal done As Func(Of Boolean))
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until done() OrElse sw.ElapsedMilliseconds > 10000
            Pump(50)
        Loop
    End Sub

    Public Function Find(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Public Function PortOf(ByVal f As Form) As SerialPort
        Return CType(f.GetType().GetProperty("SerialPort1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), SerialPort)
    End Function

    ' Raises a key event of a control as a keyboard does, e.g. Raise(box, "OnKeyPress", New KeyPressEventArgs(vbCr)).
    Public Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub
End Module
