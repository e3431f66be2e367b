' DecoderStandIn: stands in for the RC lap-timing decoder on the serial line, for
' testing without a device. It writes the decoder's CR-ended ASCII records (upper-case
' hex fields) to one end of a socat pty pair whose other end the program opens:
'   socat pty,raw,echo=0,link=/dev/ttyUSB0 pty,raw,echo=0,link=/tmp/dec-b &
'   mono DecoderStandIn.exe --port /tmp/dec-b [--noise N]
' Every second it sends a status record  #69NN  (NN = noise, default 15).
' Each stdin line "<transponder> [hits] [strength]" (decimal; defaults 32, 128) sends
' a passing  $6900 TTTTTT MMMMMMMM HH SS 00  (MMMMMMMM = ms since start);
' "noise N" sets the noise level. Records sent are echoed to stdout. At EOF on stdin
' the status records go on (start it with stdin on a FIFO to type passings later).
Module Program
    ReadOnly Gate As New Object()
    ReadOnly Clock As Stopwatch = Stopwatch.StartNew()
    Dim Port As FileStream
    Dim Noise As Integer = 15

    Function Main(args As String()) As Integer
        Dim path As String = Nothing
        Dim ok As Boolean = args.Length Mod 2 = 0
        For i As Integer = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--port" : path = args(i + 1)
                Case "--noise" : ok = ok AndAlso Integer.TryParse(args(i + 1), Noise) AndAlso Noise >= 0 AndAlso Noise <= 255
                Case Else : ok = False
            End Select
        Next
        If path Is Nothing OrElse Not ok Then
            Console.Error.WriteLine("usage: DecoderStandIn.exe --port PATH [--noise N]  (N 0..255)")
            Return 2
        End If
        Try
            Port = New FileStream(path, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        Catch ex As Exception
            Console.Error.WriteLine("cannot open " & path & ": " & ex.Message)
            Return 1
        End Try
        Dim status As New Thread(
            Sub()
                Do
                    Send("#69" & Noise.ToString("X2"))
                    Thread.Sleep(1000)
                Loop
            End Sub)
        status.IsBackground = True
        status.Start()
        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Exit Do
            Dim f As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim t, h, s As Integer
            h = 32 : s = 128
            If f.Length = 2 AndAlso f(0).ToLowerInvariant() = "noise" AndAlso Integer.TryParse(f(1), t) AndAlso t >= 0 AndAlso t <= 255 Then
                Noise = t
            ElseIf f.Length >= 1 AndAlso f.Length <= 3 AndAlso Integer.TryParse(f(0), t) AndAlso t >= 0 AndAlso t <= &HFFFFFF _
                    AndAlso (f.Length < 2 OrElse (Integer.TryParse(f(1), h) AndAlso h >= 0 AndAlso h <= 255)) _
                    AndAlso (f.Length < 3 OrElse (Integer.TryParse(f(2), s) AndAlso s >= 0 AndAlso s <= 255)) Then
                Send("$6900" & t.ToString("X6") & CUInt(Clock.ElapsedMilliseconds And &HFFFFFFFFL).ToString("X8") &
                     h.ToString("X2") & s.ToString("X2") & "00")
            Else
                Console.Error.WriteLine("usage: <transponder> [hits] [strength]  |  noise N")
            End If
        Loop
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    Sub Send(record As String)
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(record & ControlChars.Cr)
        SyncLock Gate
            Port.Write(bytes, 0, bytes.Length)
            Port.Flush()
            Console.WriteLine(record)
        End SyncLock
    End Sub
End Module
