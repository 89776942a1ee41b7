''' <summary>The two slips of Module_Print on both printer models, started from the menu buttons.</summary>
Public Class PrintTests

    ''' <summary>
    ''' Inventory data is a header of date, person and two location fields, then one line per item
    ''' of code, name, quantity and amount. The two items total 1320 + 540 = 1,860.
    ''' </summary>
    Private Const Tana As String = "20261215,山田太郎,A-01,棚3段" & vbLf & "4901234567894,ボールペン黒,12,1320" & vbLf & "4909876543210,ノートA5,3,540" & vbLf
    ''' <summary>
    ''' Receipt data is a header of date, person and slip number, then M lines per item (index,
    ''' code, name and two counts) and P lines keyed by item index. Item 1 (20, 15) has two P lines,
    ''' and item 2 (10, 10) has none.
    ''' </summary>
    Private Const Nyuka As String = "20261214,佐藤花子,D000123" & vbLf & "M,1,4901234567894,ボールペン黒,20,15" & vbLf & "M,2,4909876543210,ノートA5,10,10" & vbLf & "P,1,5,5" & vbLf & "P,1,10,15" & vbLf

    Private Shared Sub AssertInventorySlip(ByVal Text As String)
        For Each Part As String In {"＊　棚　卸　入　力　＊", "日　付　2026/12/15", "担当者　山田太郎", "ﾛｹｰｼｮﾝ1 A-01", "ﾛｹｰｼｮﾝ2 棚3段"}
            Assert.Contains(Part, Text)
        Next
        ' Each must appear exactly once, so a repeated batch fails. Numbers are right-aligned with
        ' thousands separators, so 1320 prints as 1,320.
        For Each Item As String In {"4901234567894", "ボールペン黒", "             12         1,320", "4909876543210", "ノートA5", "              3           540", "入力件数　          2", "合計金額　      1,860"}
            Assert.Equal(1, Count(Text, Item))
        Next
    End Sub

    Private Shared Sub AssertReceiptSlip(ByVal Text As String)
        For Each Part As String In {"＊　入　荷　検　品　＊", "日　付　2026/12/14", "担当者　佐藤花子", "伝票No  D000123"}
            Assert.Contains(Part, Text)
        Next
        ' code and name once per line; one row per matching P line (entered, actual, planned) and
        ' one row (0, received, planned) where none matches
        For Each Item As String In {"4901234567894", "ボールペン黒", "4909876543210", "ノートA5", "         5         5        20", "        10        15        20", "         0        10        10"}
            Assert.Equal(1, Count(Text, Item))
        Next
        ' Rows must sit under their item: item 1's first row follows its name, and its last row
        ' precedes item 2's code.
        Assert.True(Text.IndexOf("ボールペン黒") < Text.IndexOf("         5         5        20"))
        Assert.True(Text.IndexOf("        10        15        20") < Text.IndexOf("4909876543210"))
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    Public Sub InventorySlipPrints(ByVal Model As Integer)
        Using App As New App("U_Printer_kisyu=" & Model)
            File.WriteAllText(DrariRix.Tana_File, Tana)
            ' receipt data loaded before, its last index not a multiple of 10
            DrariRix.Wk_P_Cnt = 3
            ' The returned path collects every byte the program sends to the simulated printer;
            ' Received and File.ReadAllBytes read it back.
            Dim Printer As String = App.StartPrinter(Model)
            App.Press(App.Form.Button_Tana)
            Assert.Empty(App.Boxes.Snapshot())
            AssertInventorySlip(Received(Printer))
        End Using
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    Public Sub ReceiptSlipPrints(ByVal Model As Integer)
        Using App As New App("U_Printer_kisyu=" & Model)
            File.WriteAllText(DrariRix.Nyuka_File, Nyuka)
            Dim Printer As String = App.StartPrinter(Model)
            App.Press(App.Form.Button_Nyuka)
            Assert.Empty(App.Boxes.Snapshot())
            AssertReceiptSlip(Received(Printer))
        End Using
    End Sub

    <Fact>
    Public Sub PrinterNotReadyPrintsNothing()
        Using App As New App()
            File.WriteAllText(DrariRix.Tana_File, Tana)
            ' The second argument makes the simulated printer answer as not ready, which the
            ' program reports as the three messages below.
            Dim Printer As String = App.StartPrinter(0, 1)
            App.Press(App.Form.Button_Tana)
            Assert.Equal({"カバーオープン", "プリンタの準備が出来ていません。", "シリアルポートのOPENに失敗またはプリンタの準備ができていません。"}, App.Boxes.Snapshot())
            ' Only these two bytes reach the device before the program gives up, and the port is
            ' left closed.
            Assert.Equal({&H1B, &H76}, File.ReadAllBytes(Printer).Select(Function(b) CInt(b)).ToArray())
            Assert.False(App.Form.SerialPort1.IsOpen)
        End Using
    End Sub

    <Fact>
    Public Sub NoPrinterRunning()
        Using App As New App()
            File.WriteAllText(DrariRix.Tana_File, Tana)
            ' StartPrinter is never called, so the device search finds nothing.
            App.Press(App.Form.Button_Tana)
            Assert.Equal({"プリンタデバイスのサーチに失敗しました。"}, App.Boxes.Snapshot())
        End Using
    End Sub

    <Fact>
    Public Sub MissingDataFilePrintsNothing()
        Using App As New App()
            Dim Printer As String = App.StartPrinter(0)
            App.Press(App.Form.Button_Nyuka)
            Assert.Equal({"データファイル " & DrariRix.Nyuka_File & " がありません。"}, App.Boxes.Snapshot())
            ' The missing file is reported before anything is sent, leaving the capture empty.
            Assert.Equal(0, New FileInfo(Printer).Length)
        End Using
    End Sub

    ''' <summary>Every frame sent and every reply stand in PrinterLog.txt, in hex.</summary>
    <Fact>
    Public Sub PrinterLogHoldsFramesAndReplies()
        Using App As New App("U_Printer_kisyu=1")
            File.WriteAllText(DrariRix.Nyuka_File, Nyuka)
            Dim Printer As String = App.StartPrinter(1)
            App.Press(App.Form.Button_Nyuka)
            ' The log is split into entries at its dashed separator lines; each entry carries a
            ' direction marker followed by hex bytes.
            Dim Entries() As String = App.Log().Split(New String() {"-----------------------------"}, StringSplitOptions.RemoveEmptyEntries)
            ' For every entry with the given marker, this takes the text after the marker, trimmed
            ' and followed by one space, so the concatenation matches the Sent layout.
            Dim Hex As Func(Of String, String) = Function(Direction) String.Concat(Entries.Where(Function(e) e.Contains(Direction)).Select(Function(e) e.Substring(e.IndexOf(Direction) + Direction.Length).Trim() & " "))
            ' Each byte becomes two uppercase hex digits and a space, the same layout as the log.
            Dim Sent As String = String.Concat(File.ReadAllBytes(Printer).Select(Function(b) String.Format("{0:X2} ", b)))
            Assert.Equal(Sent, Hex("dev <- app"))
            ' one reply per frame: 06 00 to the setup frame (ESC #), eight bytes to every other
            Dim Replies As String = String.Concat(Sent.Split(New String() {"1B 5A 03 "}, StringSplitOptions.RemoveEmptyEntries).Select(Function(f) If(f.Contains("1B 23 "), "06 00 ", "06 00 02 30 30 00 30 03 ")))
            ' Each chunk between occurrences of 1B 5A 03 counts as one frame, so the logged
            ' replies must match the expected ones in order, one per chunk.
            Assert.Equal(Replies, Hex("dev -> app"))
        End Using
    End Sub

    ''' <summary>Model 0 sends the inventory items in batches of ten: a full last batch, no empty chunk.</summary>
    <Fact>
    Public Sub InventorySlipOnModel0WithTenItems()
        Using App As New App()
            ' Ten items, CODE01 to CODE10, each with quantity i and amount 100, give a count of 10
            ' and a total of 1,000. Exactly ten fills the last batch of ten.
            File.WriteAllText(DrariRix.Tana_File, "20261215,山田太郎,A-01,棚3段" & vbLf & String.Concat(Enumerable.Range(1, 10).Select(Function(i) String.Format("CODE{0:00},NAME{0:00},{0},100", i) & vbLf)))
            DrariRix.Wk_P_Cnt = 3
            Dim Printer As String = App.StartPrinter(0)
            App.Press(App.Form.Button_Tana)
            Dim Text As String = Received(Printer)
            For i As Integer = 1 To 10
                Assert.Equal(1, Count(Text, String.Format("CODE{0:00}", i)))
            Next
            Assert.Equal(1, Count(Text, "入力件数　         10"))
            Assert.Equal(1, Count(Text, "合計金額　      1,000"))
            ' Two NULs in a row must not appear anywhere in the captured output.
            Assert.DoesNotContain(vbNullChar & vbNullChar, Text)
        End Using
    End Sub

End Class
