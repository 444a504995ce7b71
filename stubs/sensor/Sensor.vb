' Stand-in for the audio-frequency sensor that both programs drive (FFT, ten switched outputs,
' non-volatile memory). It reads the serial bytes on stdin and answers on stdout; socat gives it a pty.
' Usage: mono Sensor.exe MEMORYFILE PIN4FILE [FREQ:AMPLITUDE ...]
'   MEMORYFILE  the memory: threshold and the ten output settings (k = k*100 Hz), read at start, written by P
'   PIN4FILE    while it exists Pin4 is at GND and the number in it is the VOLUME value (the active threshold)
'   FREQ:AMP    the input signal as tones, sampled 128 times at 12.8 kHz
' Each command received is written as text to stderr, after a line "ready".
Imports System.IO

Module Sensor
    Const N As Integer = 128
    Const Rate As Double = 12800
    Const AdMid As Integer = 32768

    Dim MemoryFile, Pin4File As String
    Dim Tones As New List(Of Double())
    Dim Threshold As Integer = 1000
    Dim Outputs() As Integer = {5, 10, 15, 20, 25, 30, 35, 40, 45, 50}

    Sub Main(ByVal args() As String)
        MemoryFile = args(0)
        Pin4File = args(1)
        For Each t As String In args.Skip(2)
            Tones.Add(t.Split(":"c).Select(Function(v) CDbl(v)).ToArray())
        Next
        LoadMemory(True)
        Dim input As Stream = Console.OpenStandardInput()
        Dim output As Stream = Console.OpenStandardOutput()
        Dim line As New Text.StringBuilder()
        Console.Error.WriteLine("ready")
        Do
            Dim b As Integer = input.ReadByte()
            If b < 0 Then Exit Do
            If b <> 13 Then
                line.Append(ChrW(b))
                Continue Do
            End If
            Dim cmd As String = line.ToString()
            line.Clear()
            Console.Error.WriteLine(cmd)
            Dim reply() As Byte = Answer(cmd)
            If reply IsNot Nothing Then
                output.Write(reply, 0, reply.Length)
                output.Flush()
            End If
        Loop
    End Sub

    Function Answer(ByVal cmd As String) As Byte()
        Dim r As New List(Of Byte)
        Select Case cmd.Substring(0, Math.Min(1, cmd.Length))
            Case "A"
                r.Add(AscW("Z"c))
                AddWord(r, Threshold)
                r.Add(0)
                For Each o As Integer In Outputs
                    AddWord(r, o)
                Next
            Case "G"
                Measure(r)
            Case "H"
                Threshold = Convert.ToInt32(cmd.Substring(1, 4), 16)
                Return Nothing
            Case "F"
                For i As Integer = 0 To 9
                    Outputs(i) = Convert.ToInt32(cmd.Substring(1 + i * 4, 4), 16)
                Next
                Return Nothing
            Case "S"
                LoadMemory(False)
                r.Add(AscW("O"c))
            Case "P"
                Try
                    File.WriteAllText(MemoryFile, Threshold & " " & String.Join(" ", Outputs) & vbLf)
                    r.AddRange(Text.Encoding.ASCII.GetBytes("OK" & vbCr))
                Catch ex As Exception
                    r.AddRange(Text.Encoding.ASCII.GetBytes("NG" & vbCr))
                End Try
            Case Else
                Return Nothing
        End Select
        Return r.ToArray()
    End Function

    ' The stored threshold (and settings), or those of a new device.
    Sub LoadMemory(ByVal withOutputs As Boolean)
        If Not File.Exists(MemoryFile) Then Return
        Dim v() As Integer = File.ReadAllText(MemoryFile).Split({" "c, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) CInt(s)).ToArray()
        Threshold = v(0)
        If withOutputs Then Outputs = v.Skip(1).Take(10).ToArray()
    End Sub

    ' 128 bytes of raw input, 64 bins (level, flag), active threshold, mode, VOLUME.
    Sub Measure(ByVal r As List(Of Byte))
        Dim s(N - 1) As Double
        For n1 As Integer = 0 To N - 1
            For Each t As Double() In Tones
                s(n1) += t(1) * Math.Sin(2 * Math.PI * t(0) * n1 / Rate)
            Next
        Next
        For n1 As Integer = 0 To 63
            AddWord(r, CInt(Math.Max(0, Math.Min(65535, AdMid + s(n1)))))
        Next
        Dim volume As Integer = 0
        Dim mode As Integer = 0
        If File.Exists(Pin4File) Then
            volume = CInt(File.ReadAllText(Pin4File).Trim())
            mode = 1
        End If
        Dim active As Integer = If(mode = 1, volume, Threshold)
        For k As Integer = 0 To 63
            Dim re, im As Double
            re = 0 : im = 0
            For n1 As Integer = 0 To N - 1
                re += s(n1) * Math.Cos(2 * Math.PI * k * n1 / N)
                im -= s(n1) * Math.Sin(2 * Math.PI * k * n1 / N)
            Next
            Dim level As Integer = CInt(Math.Min(65535, 2 * Math.Sqrt(re * re + im * im) / N))
            AddWord(r, level)
            r.Add(If(level >= active, CByte(1), CByte(0)))
        Next
        AddWord(r, active)
        r.Add(CByte(mode))
        AddWord(r, volume)
    End Sub

    Sub AddWord(ByVal r As List(Of Byte), ByVal v As Integer)
        r.Add(CByte((v >> 8) And &HFF))
        r.Add(CByte(v And &HFF))
    End Sub
End Module
