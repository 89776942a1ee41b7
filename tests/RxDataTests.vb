Imports System.IO.Ports

''' <summary>RxData's decoding rules, fed through a serial line pair as the printer would answer.</summary>
Public Class RxDataTests
    Implements IDisposable

    ''' <summary>
    ''' Runs socat, linking two pseudo-terminals, app and dev, so bytes written to one come out of
    ''' the other; Dispose kills it.
    ''' </summary>
    Private ReadOnly Socat As Process
    Private ReadOnly Port As SerialPort
    Private ReadOnly Device As FileStream
    Private ReadOnly Boxes As New MsgBoxAnswerer()

    Public Sub New()
        ' A unique directory per instance, since xUnit creates a new instance for each test.
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "rxdata-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        ' This is also the directory Dispose deletes, so it must stay current until then.
        Environment.CurrentDirectory = Dir
        ' raw with echo=0 passes bytes through unchanged and sends none back.
        Socat = Process.Start("socat", String.Format("pty,raw,echo=0,link={0}/app pty,raw,echo=0,link={0}/dev", Dir))
        Assert.True(WaitFor(Function() File.Exists(Dir & "/app") AndAlso File.Exists(Dir & "/dev"), 10), "socat made no lines")
        Port = New SerialPort(Dir & "/app")
        Port.Open()
        ' Bytes written here play the printer's reply and arrive on Port.
        Device = New FileStream(Dir & "/dev", FileMode.Open, FileAccess.ReadWrite)
    End Sub

    ''' <summary>The status RxData stores for these reply bytes, and the messages it showed.</summary>
    Private Function Reply(ByVal Model As Integer, ByVal Fresh As Boolean, ByVal ParamArray Bytes() As Byte) As Tuple(Of Integer, String)
        ' Counted first so only messages shown during this call are returned.
        Dim Before As Integer = Boxes.Snapshot().Length
        DrariRix.U_Printer_kisyu = Model
        If Fresh Then
            ' Fresh restarts decoding at m_iLength 0. False keeps the bytes buffered by the
            ' previous call, as the split cases need.
            DrariRix.m_iLength = 0
        End If
        ' A result of -1 means RxData stored no status.
        DrariRix.m_iPrinterStatus = -1
        Device.Write(Bytes, 0, Bytes.Length)
        Device.Flush()
        ' Waits up to 5 seconds for every byte to arrive; the result is not checked.
        WaitFor(Function() Port.BytesToRead >= Bytes.Length, 5)
        ' Called directly as the DataReceived handler would be, with Nothing for its event
        ' arguments.
        DrariRix.RxData(Port, Nothing)
        Return Tuple.Create(DrariRix.m_iPrinterStatus, String.Join("|", Boxes.Snapshot().Skip(Before)))
    End Function

    <Fact>
    Public Sub Model0Rules()
        Assert.Equal(Tuple.Create(0, ""), Reply(0, True, 2, &H30, &H30, 0, 3))
        Assert.Equal(Tuple.Create(0, ""), Reply(0, True, 2, &H30, &H30, 16, 3))
        ' A fourth byte of 11 gives status 5 without a message, while 1, 4 and an unlisted value
        ' such as 99 give 9 with a message.
        Assert.Equal(Tuple.Create(5, ""), Reply(0, True, 2, &H30, &H30, 11, 3))
        Assert.Equal(Tuple.Create(9, "カバーオープン"), Reply(0, True, 2, &H30, &H30, 1, 3))
        Assert.Equal(Tuple.Create(9, "ラベルエンド"), Reply(0, True, 2, &H30, &H30, 4, 3))
        Assert.Equal(Tuple.Create(9, "不明なエラー"), Reply(0, True, 2, &H30, &H30, 99, 3))
        ' A first byte of 0 instead of 2 gives 2.
        Assert.Equal(Tuple.Create(2, ""), Reply(0, True, 0, &H30, &H30, 0, 3))
        ' a reply split over two events
        Assert.Equal(Tuple.Create(-1, ""), Reply(0, True, 2, &H30))
        ' Completes the five bytes started above, giving 0.
        Assert.Equal(Tuple.Create(0, ""), Reply(0, False, &H30, 0, 3))
    End Sub

    <Fact>
    Public Sub Model1Rules()
        Assert.Equal(Tuple.Create(0, ""), Reply(1, True, 6, 0, 2, &H30, &H30, 0, &H30, 3))
        Assert.Equal(Tuple.Create(9, "カバーオープン"), Reply(1, True, 6, 0, 2, &H30, &H30, 3, &H30, 3))
        ' A first byte of &H15 instead of 6 gives 1; a second byte of 1 or &H10 gives 8, each with
        ' its own message.
        Assert.Equal(Tuple.Create(1, ""), Reply(1, True, &H15, 0, 2, &H30, &H30, 0, &H30, 3))
        Assert.Equal(Tuple.Create(8, "コマンド指定エラー"), Reply(1, True, 6, 1, 2, &H30, &H30, 0, &H30, 3))
        Assert.Equal(Tuple.Create(8, "CRCエラー"), Reply(1, True, 6, &H10, 2, &H30, &H30, 0, &H30, 3))
        Assert.Equal(Tuple.Create(2, ""), Reply(1, True, 0, 0, 2, &H30, &H30, 0, &H30, 3))
        ' The two bytes 6, 0 alone already complete a reply, yet 6, 0, 2 below waits for more.
        Assert.Equal(Tuple.Create(0, ""), Reply(1, True, 6, 0))
        ' a reply split over two events
        Assert.Equal(Tuple.Create(-1, ""), Reply(1, True, 6, 0, 2))
        Assert.Equal(Tuple.Create(0, ""), Reply(1, False, &H30, &H30, 0, &H30, 3))
        ' bytes after a complete reply, in a later event, are dropped
        Assert.Equal(Tuple.Create(0, ""), Reply(1, False, 6, 0))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Port.Close()
        Device.Close()
        Socat.Kill()
        Boxes.Dispose()
        ' Runs after Port, Device and socat are closed, deleting the temp directory and everything
        ' in it.
        Directory.Delete(Environment.CurrentDirectory, True)
    End Sub

End Class
