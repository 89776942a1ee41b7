' STAND-IN for the Bluetooth printers, which cannot be had here.
' Usage: mono Printer.exe MODEL [STATUS] [FILE]
'   MODEL  0 or 1, as U_Printer_kisyu.
'   STATUS the status it reports: model 0 the status code (0 ready, 1 cover open, ...), model 1
'          the state (0 ready, 3 cover open, ...). Default 0.
'   FILE   where every byte received is kept (default PrinterMODEL.bin in the current folder).
' It makes a serial line (a pseudo-terminal, through socat), announces itself for the Bluetooth
' stand-in (name, address, line) and answers: model 0, to each ESC v, STX x x status ETX; model 1,
' to the setup frame (the one with ESC #) 06 00, to every other frame 06 00 02 x x state x 03.
Imports System.IO

Module Printer

    Sub Main(ByVal args() As String)
        Dim Model As Integer = CInt(args(0))
        Dim Status As Byte = If(args.Length > 1, CByte(args(1)), CByte(0))
        Dim OutFile As String = If(args.Length > 2, args(2), "Printer" & Model & ".bin")
        Dim Dir As String = Environment.GetEnvironmentVariable("BT_STANDIN_DIR")
        If String.IsNullOrEmpty(Dir) Then
            Dir = Path.Combine(Path.GetTempPath(), "bt-standin")
        End If
        Directory.CreateDirectory(Dir)
        Dim Id As Integer = Process.GetCurrentProcess().Id
        Dim Line As String = Path.Combine(Dir, "line" & Id)
        Dim Address As String = String.Format("00:80:00:{0:X2}:{1:X2}:{2:X2}", (Id >> 16) And 255, (Id >> 8) And 255, Id And 255)
        Dim Announce As String = Path.Combine(Dir, "printer" & Id & ".txt")

        Dim Socat As New Process()
        Socat.StartInfo = New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & Line & " -")
        Socat.StartInfo.UseShellExecute = False
        Socat.StartInfo.RedirectStandardInput = True
        Socat.StartInfo.RedirectStandardOutput = True
        Socat.Start()
        Do Until File.Exists(Line)
            Threading.Thread.Sleep(20)
        Loop
        ' Holding the line open keeps it alive while the program closes and opens its port.
        Dim Hold As New FileStream(Line, FileMode.Open, FileAccess.ReadWrite)
        File.WriteAllLines(Announce, New String() {"Printer model " & Model, Address, Line})
        AddHandler Console.CancelKeyPress, Sub(s, e)
                                               File.Delete(Announce)
                                               Socat.Kill()
                                           End Sub
        Console.WriteLine("printer model {0}, status {1}, address {2}, line {3}, received bytes in {4}", Model, Status, Address, Line, OutFile)

        Dim FromLine As Stream = Socat.StandardOutput.BaseStream
        Dim ToLine As Stream = Socat.StandardInput.BaseStream
        Dim Received As New FileStream(OutFile, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
        Dim Frame As New List(Of Byte)
        Dim Buf(4095) As Byte
        Dim n As Integer = FromLine.Read(Buf, 0, Buf.Length)
        Do While n > 0
            Received.Write(Buf, 0, n)
            Received.Flush()
            For i As Integer = 0 To n - 1
                Frame.Add(Buf(i))
                Dim Reply() As Byte = Nothing
                Dim k As Integer = Frame.Count
                If Model = 0 Then
                    If k >= 2 AndAlso Frame(k - 2) = &H1B AndAlso Frame(k - 1) = &H76 Then
                        Reply = New Byte() {&H2, &H30, &H30, Status, &H3}
                    End If
                ElseIf k >= 3 AndAlso Frame(k - 3) = &H1B AndAlso Frame(k - 2) = &H5A AndAlso Frame(k - 1) = &H3 Then
                    If Contains(Frame, &H1B, &H23) Then
                        Reply = New Byte() {&H6, &H0}
                    Else
                        Reply = New Byte() {&H6, &H0, &H2, &H30, &H30, Status, &H30, &H3}
                    End If
                End If
                If Reply IsNot Nothing Then
                    ToLine.Write(Reply, 0, Reply.Length)
                    ToLine.Flush()
                    Frame.Clear()
                End If
            Next
            n = FromLine.Read(Buf, 0, Buf.Length)
        Loop
        Hold.Close()
        File.Delete(Announce)
    End Sub

    Private Function Contains(ByVal Frame As List(Of Byte), ByVal b1 As Byte, ByVal b2 As Byte) As Boolean
        For i As Integer = 1 To Frame.Count - 1
            If Frame(i - 1) = b1 AndAlso Frame(i) = b2 Then
                Return True
            End If
        Next
        Return False
    End Function

End Module
