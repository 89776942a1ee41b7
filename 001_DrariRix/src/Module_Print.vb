' Prints inventory-count and receiving-inspection lists on a serial printer reached over
' Bluetooth, for two printer families picked by U_Printer_kisyu: 0 uses the routines named Tec, 1
' those named Sato. Print_Out runs a whole job: it initialises Bluetooth, searches for and sets
' the device, opens the port, checks printer status, sends the job and closes the port. Senders
' and the receive handler share state only through module fields. Before each write a sender
' clears m_iLength and sets m_iPrinterStatus to -1. It then polls every 500 ms while RxData
' appends reply bytes and decodes a status. Every byte written or read is also logged as hex to
' PrinterLog.txt.
Imports System.Threading
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.Ports

''' <summary>
''' Module members are shared for the life of the program, so every print run reuses the same
''' buffers and counters. For that reason each routine resets the fields it will later read before
''' it writes to the printer.
''' </summary>
Module Module_Print
    ''' <summary>
    ''' Status last decoded by RxData. -1 means nothing decodable has arrived yet. 0 means ready. 1
    ''' is a SATO NAK, 2 is a failed read or an unexpected lead byte, and 5 is TEC code 11. 8 is a
    ''' SATO command-level error and 9 is any other printer condition. The polling loops treat -1 as
    ''' "keep waiting".
    ''' </summary>
    Public m_iPrinterStatus As Integer
    ''' <summary>
    ''' Indices 0 to 7 hold one whole 8-byte SATO reply. RxData fills them in order from m_iLength
    ''' and stops at 8.
    ''' </summary>
    Public m_Command0(7) As Byte    '受信データ格納バッファ(SATO用)
    ''' <summary>
    ''' Indices 0 to 4 hold one 5-byte TEC status reply. RxData stops storing once five bytes are
    ''' held.
    ''' </summary>
    Public m_Command0T(4) As Byte   '受信データ格納バッファ(TEC用)
    ''' <summary>
    ''' Count of reply bytes held, shared by both buffers because only one printer family is active
    ''' at a time. Senders set it to 0 before writing. The wait loops compare it with the expected
    ''' reply length to decide when a reply is complete.
    ''' </summary>
    Public m_iLength As Integer     'データ受信時のデータ数
    Public m_iCount As Integer
    ''' <summary>
    ''' Print_Out clears this buffer and Z_Length at the start of every run.
    ''' </summary>
    Public m_Command0T_Z(4) As Byte
    Public Z_Length As Integer
    ''' <summary>
    ''' Amount printed on the grand-total line of the inventory list by both printer families. It is
    ''' read here and never assigned in this module.
    ''' </summary>
    Public Total_Kingak As Integer

    ''' <summary>
    ''' Byte buffer for TEC output, shared by Inji_Send_Tec, Inji_Send_Tec_NK and Tec_NK_Meisai. It
    ''' is re-dimensioned to 1025 bytes (indices 0 to 1024) before each batch, and Serial_WriteT
    ''' sends it in pieces.
    ''' </summary>
    Private bs() As Byte
    ''' <summary>
    ''' Next free index in bs. Because filling starts at 0, it is also the byte count that goes to
    ''' Serial_WriteT.
    ''' </summary>
    Private B_Cnt As Integer
    ''' <summary>
    ''' Number of quantity rows already placed in the receiving list across all items. A flush
    ''' happens each time it reaches a multiple of 10.
    ''' </summary>
    Private M_O_Cnt As Integer
    ''' <summary>
    ''' Number of matching rows seen so far for the current receiving item. Tec_NK_Meisai and
    ''' Sato_NK_Meisai read it to print the item code and name only on that item's first row.
    ''' </summary>
    Private Meisai_Out_Cnt As Integer

    ''' <summary>
    ''' Syori_Flg 0 prints the inventory-count list, and any other value prints the
    ''' receiving-inspection list. The order of steps is fixed: Bluetooth init, device inquiry,
    ''' optional device set, port open with a status check, SATO paper setup, job send, port close,
    ''' then Bluetooth deinitialisation. A failure after init jumps to Print_End, so the port-close
    ''' step still runs.
    ''' </summary>
    Public Function Print_Out(ByVal Syori_Flg As Integer) As Boolean

        Dim bRet As Boolean
        Print_Out = False

        ' Called with 1 here and with 0 on each return path below, so every exit from the function
        ' is paired with a Mous_Disp(0).
        Call Mous_Disp(1)

        ' Clears the five-byte m_Command0T_Z buffer and its length at the start of every run.
        For i = 0 To 4
            m_Command0T_Z(i) = 0
        Next
        Z_Length = 0

        '＊初期化
        bRet = BlueTooth_Init()
        ' Print_Out leaves with False only here. Nothing has been opened yet, so it skips
        ' Serial_Close and BTDeInitialize and only undoes Mous_Disp.
        If bRet = False Then
            MsgBox_K("BlueTooth機器の初期化に失敗しました。")
            Call Mous_Disp(0)
            Exit Function
        End If

        '＊デバイスのサーチ
        bRet = BlueTooth_Inquiry()
        ' From here on a failure jumps to Print_End instead of returning at once, so the
        ' port-close and Bluetooth-deinitialisation steps still run.
        If bRet = False Then
            MsgBox_K("プリンタデバイスのサーチに失敗しました。")
            GoTo Print_End
        End If

        '＊デバイスのセット
        If DefaultDevice = False Then
            ' Device_Set runs only when DefaultDevice is False. Otherwise the device is used as
            ' already set.
            bRet = Device_Set()
            If bRet = False Then
                MsgBox_K("プリンタデバイスのセットに失敗しました。")
                GoTo Print_End
            End If
        End If

        ' Serial_Open also asks the printer for its status and returns False unless the answer is
        ' ready (0). A busy or faulted printer therefore stops the job here, before any print data
        ' is built.
        bRet = Serial_Open()
        If bRet = False Then
            MsgBox_K("シリアルポートのOPENに失敗またはプリンタの準備ができていません。")
            GoTo Print_End
        End If

        Select U_Printer_kisyu
            ' Model 0 needs no setup step. Model 1 first receives the paper-setting frame and
            ' waits for its short reply.
            Case 0
            Case 1
                bRet = sato_PT200COMPATIBLE_Paper()
                If bRet = False Then
                    MsgBox_K("SATO製プリンタの動作設定に失敗しました。")
                    GoTo Print_End
                End If
        End Select

        ' The flag only chooses between the two list layouts. The printer model then chooses the
        ' byte protocol used for that layout.
        If Syori_Flg = 0 Then
            Select U_Printer_kisyu
                Case 0
                    bRet = Inji_Send_Tec()
                Case 1
                    bRet = Inji_Send_Sato_PT200()
            End Select
        Else
            Select U_Printer_kisyu
                Case 0
                    bRet = Inji_Send_Tec_NK()
                Case 1
                    bRet = Inji_Send_Sato_PT200_NK()
            End Select
        End If

        ' If U_Printer_kisyu is neither 0 nor 1, no send routine runs. bRet then still holds True
        ' from Serial_Open, so no error message appears.
        If bRet = False Then
            MsgBox_K("印字データの送信に失敗しました。")
        End If

' Reached after a successful send and also after every failure that follows Bluetooth init. The
' cleanup below runs in both cases.
Print_End:
        Print_Out = True

        ' Bluetooth is shut down only when the port closed without an exception. When the close
        ' fails, only the message and Mous_Disp(0) follow.
        bRet = Serial_Close()
        If bRet = False Then
            MsgBox_K("シリアルポートのCLOSEに失敗しました。")
            Call Mous_Disp(0)
        Else
            '***** 終了処理 *****
            Call Calib.BluetoothLibNet.Api.BTDeInitialize()
            Call Mous_Disp(0)
        End If

    End Function

    ''' <summary>
    ''' Opens Form_Menu.SerialPort1 afresh and waits briefly for DSR. It then requires the model's
    ''' status query to return 0. It returns False when opening throws or the printer is not ready,
    ''' and True otherwise.
    ''' </summary>
    Public Function Serial_Open() As Boolean
        Dim i As Integer
        Serial_Open = False

        Try
            '***** シリアルポートの状態確認 *****
            For i = 0 To 20
                ' Closes the port if it is still open from an earlier run, trying up to 21 times
                ' and leaving the loop as soon as IsOpen reports False.
                If Form_Menu.SerialPort1.IsOpen = True Then
                    ' クローズ処理 
                    Form_Menu.SerialPort1.Close()
                Else
                    Exit For
                End If
            Next i
            'DSR Holdingがリセットされるまでオープンを行う
            Form_Menu.SerialPort1.Open()

        Catch ex As Exception
            ' On an open failure the port is closed again and the function returns with its preset
            ' False.
            MsgBox_K(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error:PortOpen")
            Form_Menu.SerialPort1.Close()
            Exit Function
        End Try

        Try
            ' Checks DsrHolding up to 76 times with no delay between checks. The loop leaves early
            ' on True but does not fail when DSR never appears, and execution continues to the
            ' status check.
            For i = 0 To 75
                If Form_Menu.SerialPort1.DsrHolding = True Then
                    Exit For
                End If
            Next i
        Catch ex As Exception
            ' An exception while reading DsrHolding closes the port and shows a message, but
            ' execution still reaches the status query below.
            MsgBox_K(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "error:DsrHolding")
            Form_Menu.SerialPort1.Close()
        End Try
        Select U_Printer_kisyu
            Case 0
                ' GetStatus_TEC returns 0 only for TEC status codes 0 and 16. Code 11 (status 5),
                ' a timeout (-1) and every error code make the open fail.
                If GetStatus_TEC() = 0 Then
                Else
                    MsgBox_K("プリンタの準備が出来ていません。")
                    Exit Function
                End If
            Case 1
                ' GetStatus_SATO returns 0 only for an ACK reply whose status byte is 0. Any other
                ' result, including a 10.5 s timeout, makes the open fail.
                If GetStatus_SATO() = 0 Then
                Else
                    MsgBox_K("プリンタの準備が出来ていません。")
                    Exit Function
                End If
        End Select

        ' A model value other than 0 or 1 skips the status check entirely and still reports
        ' success.
        Serial_Open = True
    End Function

    ''' <summary>
    ''' Its signature matches a SerialPort DataReceived handler, and it is the only code here that
    ''' fills m_Command0 or m_Command0T and sets m_iPrinterStatus. It reads what is waiting, logs it
    ''' as hex and appends it to the model's buffer. Once a full reply is held it decodes a status.
    ''' The wait loops elsewhere finish early only when this runs while they sleep.
    ''' </summary>
    Public Sub RxData(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        ' The port comes from the event sender rather than from Form_Menu, so the handler reads
        ' whichever port raised the event.
        Dim sp As SerialPort = CType(sender, SerialPort)
        Dim str As String = ""
        Dim i As Integer
        Dim buf(255) As Byte
        Dim cnt As Integer
        Dim stSuccessFlg As Boolean = True
        Dim iStatus As Integer
        iStatus = -1

        '受信データをキューから取得
        Try
            ' Starting at 0 means a Read that throws leaves cnt at 0, so the storing loops below
            ' run zero times.
            cnt = 0
            'バッファからの取得と削除を行う
            cnt = sp.Read(buf, 0, 256)
            '取得データの表示
            For i = 0 To cnt - 1
                ' Each byte becomes two uppercase hex digits and a space. For example, a read of
                ' 06 and 03 logs as "06 03 ".
                str = str & String.Format("{0:X2} ", buf(i))
            Next
            ' A bare file name, so the log goes to the current directory and is appended to across
            ' runs.
            Dim Log_File As String = "PrinterLog.txt"
            ' Append new lines of text to the file
            Using w As StreamWriter = File.AppendText(Log_File)
                Log("dev -> app", str, w)
            End Using

        Catch ex As Exception
            ' A failed read turns into status 2 below. A message still appears, so the failure is
            ' visible even when no caller is polling.
            stSuccessFlg = False
            MsgBox_K(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "error:Read")
        End Try

        ' Only model 1 uses the 8-byte SATO layout. Every other value, including 0, is treated as
        ' TEC.
        If U_Printer_kisyu = 1 Then
            ' Starts each event as "no decision". The 8-byte and 2-byte tests below are the only
            ' places that set a SATO status from the data.
            iStatus = -1
            If stSuccessFlg = True Then
                For i = 0 To cnt - 1
                    ' Stores until 8 bytes are held; bytes beyond the eighth, in the same or later
                    ' events, are dropped. Byte 0 is expected to be 06 (ACK) or 15 (NAK); any
                    ' other first byte gives status 2.
                    If m_iLength >= 8 Then
                        Exit For
                    End If
                    m_Command0(m_iLength) = buf(i)
                    m_iLength = m_iLength + 1
                Next
            Else
                ' The 2 set here is overwritten when the buffer already holds 8 or exactly 2
                ' bytes, because the length tests below run even after a failed read.
                iStatus = 2

            End If
            '＊　メッセージロングコマンドが一度に受信されることはまずない（がエラーにならない）
            If m_iLength = 8 Then
                ' Byte 0 chooses the reply class: &H6 (ACK), &H15 (NAK) or anything else, which
                ' gives status 2.
                Select Case m_Command0(0)
                    Case &H6
                        ' Byte 1 equal to 0 marks a plain status reply. Any other value is a
                        ' command-level error that sets status 8 after its message, whatever the
                        ' other bytes hold.
                        Select Case m_Command0(1)
                            Case &H0
                                ' Both checks must pass. If byte 2 is not 2 or byte 7 is not ETX
                                ' (&H3), the ACK reply leaves the status at -1, and the caller
                                ' keeps waiting until its 10.5 s limit.
                                If m_Command0(2) = 2 And m_Command0(7) = &H3 Then
                                    '   ステータス + コード要求に対するステータス 
                                    Select Case m_Command0(5)
                                        Case 0
                                            iStatus = 0
                                        Case 1
                                            MsgBox_K("解析・編集中、ハクリ待ち")
                                            iStatus = 9
                                        Case 2
                                            MsgBox_K("オフライン")
                                            iStatus = 9
                                        Case 3
                                            MsgBox_K("カバーオープン")
                                            iStatus = 9
                                        Case 4
                                            MsgBox_K("ペーパーエンド")
                                            iStatus = 9
                                        Case 5
                                            MsgBox_K("予備")
                                            iStatus = 9
                                        Case 6
                                            MsgBox_K("センサエラー")
                                            iStatus = 9
                                        Case 7
                                            MsgBox_K("ヘッドエラー")
                                            iStatus = 9
                                        ' These two cases are decimal 16 and 17, the same values
                                        ' that the byte-1 cases below write as &H10 and &H11.
                                        Case 16
                                            MsgBox_K("バッテリエラー")
                                            iStatus = 9
                                        Case 17
                                            MsgBox_K("その他のエラー")
                                            iStatus = 9
                                        Case Else
                                            MsgBox_K("予備")
                                            iStatus = 9
                                    End Select
                                Else
                                End If
                            ' Codes 1 to 6, &H10, &H11 and &H12 each have their own message.
                            ' Unlisted codes get the reserved message, and all of them store 8.
                            Case &H1
                                MsgBox_K("コマンド指定エラー")
                                iStatus = 8
                            Case &H2
                                MsgBox_K("パラメータ指定エラー")
                                iStatus = 8
                            Case &H3
                                MsgBox_K("印字位置指定エラー")
                                iStatus = 8
                            Case &H4
                                MsgBox_K("バーコード印字領域オーバーエラー")
                                iStatus = 8
                            Case &H5
                                MsgBox_K("－")
                                iStatus = 8
                            Case &H6
                                MsgBox_K("QRコード指定エラー")
                                iStatus = 8
                            Case &H10
                                MsgBox_K("CRCエラー")
                                iStatus = 8
                            Case &H11
                                MsgBox_K("PDF417パラメータ指定エラー")
                                iStatus = 8
                            Case &H12
                                MsgBox_K("PDF417コード指定エラー")
                                iStatus = 8
                            Case Else
                                MsgBox_K("予備")
                                iStatus = 8
                        End Select

                    ' A NAK always stores 1. The nested cases below only choose a message and
                    ' never change the status, so a NAK with byte 5 equal to 0 still returns 1.
                    Case &H15
                        iStatus = 1
                        Select Case m_Command0(1)
                            Case &H0
                                If m_Command0(2) = 2 And m_Command0(7) = &H3 Then
                                    '   ステータス + コード要求に対するステータス
                                    Select Case m_Command0(5)
                                        Case 0
                                        Case 1
                                            MsgBox_K("解析・編集中、ハクリ待ち")
                                        Case 2
                                            MsgBox_K("オフライン")
                                        Case 3
                                            MsgBox_K("カバーオープン")
                                        Case 4
                                            MsgBox_K("ペーパーエンド")
                                        Case 5
                                            MsgBox_K("予備")
                                        Case 6
                                            MsgBox_K("センサエラー")
                                        Case 7
                                            MsgBox_K("ヘッドエラー")
                                        Case 16
                                            MsgBox_K("バッテリエラー")
                                        Case 17
                                            MsgBox_K("その他のエラー")
                                        Case Else
                                            MsgBox_K("予備")
                                    End Select
                                Else
                                End If
                            Case &H1
                                MsgBox_K("コマンド指定エラー")
                            Case &H2
                                MsgBox_K("パラメータ指定エラー")
                            Case &H3
                                MsgBox_K("印字位置指定エラー")
                            Case &H4
                                MsgBox_K("バーコード印字領域オーバーエラー")
                            Case &H5
                                MsgBox_K("－")
                            Case &H6
                                MsgBox_K("QRコード指定エラー")
                            Case &H10
                                MsgBox_K("CRCエラー")
                            Case &H11
                                MsgBox_K("PDF417パラメータ指定エラー")
                            Case &H12
                                MsgBox_K("PDF417コード指定エラー")
                            Case Else
                                MsgBox_K("予備")
                        End Select
                    ' Any lead byte other than ACK or NAK stores 2, which the SATO callers treat
                    ' as a failure because it is not 0.
                    Case Else
                        iStatus = 2
                End Select
            ElseIf m_iLength = 2 Then
                iStatus = 0
            End If
        Else
            ' TEC layout. Each event restarts from -1, so the stored status changes only once five
            ' bytes are held.
            iStatus = -1
            If stSuccessFlg = True Then
                For i = 0 To cnt - 1
                    ' Bytes beyond the fifth, from this event or later ones, are dropped, so
                    ' m_iLength never exceeds 5.
                    If m_iLength < 5 Then
                        m_Command0T(m_iLength) = buf(i)
                        m_iLength = m_iLength + 1
                    End If
                Next
            Else
                ' Unlike the SATO branch, a failed read here skips decoding entirely and stores 2
                ' even when five bytes are already held.
                iStatus = 2
            End If
            '表示分岐
            If iStatus = -1 Then
                '＊　ステータスコマンドが一度に受信されることはまずない（がエラーにならない）
                If m_iLength = 5 Then
                    ' Byte 0 must be STX for the reply to count. Byte 3 holds the status code, and
                    ' the other bytes are not examined.
                    Select Case m_Command0T(0)
                        Case &H2    ' STX
                            Select Case m_Command0T(3)
                                Case 0	'	  印字実行中
                                    ' Code 0 is one of the two codes that count as ready, so the
                                    ' caller goes on to send.
                                    iStatus = 0
                                Case 1	'	  カバーオープン	
                                    MsgBox_K("カバーオープン")
                                    iStatus = 9
                                Case 2	'	  コマンドシンタックスエラー	
                                    MsgBox_K("コマンドシンタックスエラー")
                                    iStatus = 9
                                Case 3	'	  フィードジャム
                                    MsgBox_K("フィードジャム")
                                    iStatus = 9
                                Case 4	'	  ラベルエンド
                                    MsgBox_K("ラベルエンド")
                                    iStatus = 9
                                Case 5	'	  カバーオープンエラー
                                    MsgBox_K("カバーオープンエラー")
                                    iStatus = 9
                                Case 6	'	  サーマルヘッド断線エラー
                                    MsgBox_K("サーマルヘッド断線エラー")
                                    iStatus = 9
                                Case 7	'	  サーマルヘッド異常高温	
                                    MsgBox_K("サーマルヘッド異常高温")
                                    iStatus = 9
                                Case 8	'	  フラッシュROMへの書込エラー	
                                    MsgBox_K("フラッシュROMへの書き込みエラー")
                                    iStatus = 9
                                Case 9	'	  フラッシュROMへの消去エラー	
                                    MsgBox_K("フラッシュROMへの消去エラー")
                                    iStatus = 9
                                Case 10	'	  ローバッテリー（印字不能状態）
                                    MsgBox_K("ローバッテリー（印字不能状態）")
                                    iStatus = 9
                                Case 11	'	  サイン
                                    ' Code 11 is the only code that gives 5, the value
                                    ' Serial_WriteT and the final loops in the TEC senders treat
                                    ' as "ask again" rather than as failure.
                                    iStatus = 5
                                Case 12	'	  通信エラー（RS-232Cのみ）	
                                    MsgBox_K("通信エラー（RS-232Cのみ）")
                                    iStatus = 9
                                Case 13	'	  正常終了＋ラベルエンド
                                    MsgBox_K("正常終了＋ラベルエンド")
                                    iStatus = 9
                                Case 14	'	  フラッシュROM登録エリアフル
                                    MsgBox_K("フラッシュROM登録エリアフル")
                                    iStatus = 9
                                ' Code 16 also counts as ready, with no message.
                                Case 16	'	  正常終了
                                    iStatus = 0
                                ' Covers code 15 and anything above 16, showing the unknown-error
                                ' message and storing 9.
                                Case Else
                                    MsgBox_K("不明なエラー")
                                    iStatus = 9
                            End Select
                        Case Else
                            ' A five-byte reply that does not start with STX stores 2.
                            iStatus = 2
                    End Select
                End If
            End If
        End If

        ' The only place the status is stored from a reply. Pollers read it together with
        ' m_iLength, so a status from a partial SATO reply (for example the 0 set at two bytes)
        ' does not end an 8-byte wait.
        m_iPrinterStatus = iStatus
    End Sub

    ''' <summary>
    ''' Sends a 13-byte setup frame to the model-1 printer and waits up to 10.5 s for the 2-byte
    ''' reply. It returns False only when the write fails. Whatever status arrives, or none, it
    ''' reports True.
    ''' </summary>
    Public Function sato_PT200COMPATIBLE_Paper() As Boolean
        Dim bRet As Boolean
        Dim Data() As Byte
        Dim i As Integer
        Dim lErrCode As Long
        ' Shift_JIS encodes each of these ASCII letters and digits as a single byte, so each
        ' CopyTo below fills exactly the one index it names.
        Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        ' Indices 0 to 12 make room for the 13 bytes sent below.
        ReDim Data(12)

        sato_PT200COMPATIBLE_Paper = False

        ' The frame opens with STX, ESC 'A' and closes with ESC 'Z', ETX, the same wrapper every
        ' SATO job in this module uses. In between are ESC '#1' and ESC 'KC1'.
        Data(0) = &H2
        Data(1) = &H1B
        Data(2) = &H41
        Data(3) = &H1B
        Enc.GetBytes("#").CopyTo(Data, 4)
        Enc.GetBytes("1").CopyTo(Data, 5)
        Data(6) = &H1B
        Enc.GetBytes("K").CopyTo(Data, 7)
        Enc.GetBytes("C").CopyTo(Data, 8)
        Enc.GetBytes("1").CopyTo(Data, 9)
        Data(10) = &H1B
        Data(11) = &H5A
        Data(12) = &H3

        ' Clearing the reply state before the write makes RxData store the answer from index 0. It
        ' also keeps the wait from ending on a status left over from an earlier exchange.
        m_iPrinterStatus = -1
        For i = 0 To 7
            m_Command0(i) = 0
        Next
        m_iLength = 0
        m_iCount = 0

        ' The count is passed explicitly. A count of 0 would make Serial_Write send the whole
        ' array, which here is also 13 bytes.
        bRet = Serial_Write(Data, 13)
        If bRet = False Then
            MsgBox_K("データ送出 NG")
            Exit Function
        End If

        ' Waits for exactly two held bytes, up to 21 sleeps of 500 ms. The status is kept in
        ' lErrCode and does not affect the return value.
        lErrCode = WaitStatus_SATO(2)

        sato_PT200COMPATIBLE_Paper = True
    End Function

    ''' <summary>
    ''' Sends a 9-byte model-1 status query and polls until an 8-byte reply has been decoded. After
    ''' 21 polls of 500 ms without that, it returns whatever RxData last stored, -1 when nothing
    ''' decodable arrived. A failed write returns -1.
    ''' </summary>
    Public Function GetStatus_SATO() As Integer
        Dim bRet As Boolean
        Dim Data(1024) As Byte
        Dim i As Integer

        ' Reset before the write for the same reason as in the other senders: RxData must start at
        ' index 0 and the poll must not see an old status.
        m_iPrinterStatus = -1
        For i = 0 To 7
            m_Command0(i) = 0
        Next
        m_iLength = 0
        m_iCount = 0

        ' inp is both the next index and, after the last byte, the count. Nine bytes are stored,
        ' so inp ends at 9 and only Data(0) to Data(8) of the 1025-byte array are sent.
        Dim inp As Integer = 0
        Data(inp) = &H2
        inp = inp + 1
        Data(inp) = &H1B
        inp = inp + 1
        Data(inp) = &H41
        inp = inp + 1
        Data(inp) = &H1B
        inp = inp + 1
        Data(inp) = &H45
        inp = inp + 1
        Data(inp) = &H51
        inp = inp + 1
        Data(inp) = &H1B
        inp = inp + 1
        Data(inp) = &H5A
        inp = inp + 1
        Data(inp) = &H3
        inp = inp + 1

        ' Uses Serial_Write directly. No status polling happens before this write.
        bRet = Serial_Write(Data, inp)
        If bRet = False Then
            MsgBox_K("データ送出 NG")
            GetStatus_SATO = -1
            Exit Function
        End If

        ' Ends early only once all eight bytes are held and decoded to something other than -1.
        ' Status 0 from a two-byte partial reply does not end it.
        For i = 0 To 20
            Thread.Sleep(500)
            If m_iLength = 8 And m_iPrinterStatus <> -1 Then
                Exit For
            End If
        Next

        GetStatus_SATO = m_iPrinterStatus
    End Function

    ''' <summary>
    ''' Only polls and never writes. The caller must zero m_iLength and set m_iPrinterStatus to -1
    ''' before its write. Otherwise a previous 8-byte reply with status 0 satisfies the test at the
    ''' first check, after 500 ms, and the new reply is never waited for.
    ''' </summary>
    Public Function WaitStatus_SATO(ByVal i_length As Integer) As Integer
        Dim i As Integer


        ' At most 21 sleeps of 500 ms, about 10.5 s. The length must match exactly, and since the
        ' SATO buffer stops at 8, a wait for 2 ends only while exactly two bytes are held.
        For i = 0 To 20
            Thread.Sleep(500)
            If m_iLength = i_length And m_iPrinterStatus <> -1 Then
                Exit For
            End If
        Next

        ' Returns whatever status is stored when the loop ends. That is -1 on timeout, or a
        ' partial-reply status when the length never matched.
        WaitStatus_SATO = m_iPrinterStatus
    End Function

    ''' <summary>
    ''' Same polling as WaitStatus_SATO. RxData's TEC branch never holds more than five bytes, so
    ''' any i_length above 5 always runs the full 10.5 s and returns the stored status.
    ''' </summary>
    Public Function WaitStatus_TEC(ByVal i_length As Integer) As Integer
        Dim i As Integer

        For i = 0 To 20
            Thread.Sleep(500)
            If m_iLength = i_length And m_iPrinterStatus <> -1 Then
                Exit For
            End If
        Next

        WaitStatus_TEC = m_iPrinterStatus
    End Function

    ''' <summary>
    ''' Sends ESC v and waits for the five-byte reply. It resets the status and the receive buffer
    ''' first, and returns -1 when the write fails. It writes through Serial_Write and never
    ''' Serial_WriteT, because Serial_WriteT calls this function before every write and would call
    ''' itself again.
    ''' </summary>
    Public Function GetStatus_TEC() As Integer
        Dim bRet As Boolean
        Dim Data() As Byte
        Dim i As Integer
        Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        ' Reset before the query so the five-byte answer lands at index 0 and the loop waits for
        ' it.
        m_iPrinterStatus = -1

        For i = 0 To 4
            m_Command0T(i) = 0
        Next
        m_iLength = 0
        m_iCount = 0

        ' Two bytes, indices 0 and 1: ESC and the Shift_JIS byte for 'v'.
        ReDim Data(1)

        Data(0) = &H1B
        Enc.GetBytes("v").CopyTo(Data, 1)

        bRet = Serial_Write(Data, 2)
        If bRet = False Then
            GetStatus_TEC = -1
            Exit Function
        End If

        For i = 0 To 20
            Thread.Sleep(500)
            ' The test reads ">= 5", yet RxData's TEC branch stops at five bytes, so this ends
            ' exactly when the fifth byte has been decoded.
            If m_iLength >= 5 And m_iPrinterStatus <> -1 Then
                Exit For
            End If
        Next
        GetStatus_TEC = m_iPrinterStatus

    End Function

    ''' <summary>
    ''' Prints the inventory-count list on the model-0 printer as plain text lines separated by LF.
    ''' It sends in this order: two setup commands, ten header lines, item lines in batches of ten
    ''' items, and totals. A final status check follows. Each block goes through Serial_WriteT,
    ''' which waits for status 0 before writing, so a printer that stops mid-job ends the function
    ''' with False.
    ''' </summary>
    Private Function Inji_Send_Tec() As Boolean
        Dim bRet As Boolean
        Dim Data() As Byte
        Dim i As Integer
        Dim lErrCode As Integer
        Dim Mojiretsu As String
        Dim Status_Retry_Cnt As Integer
        Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim j As Integer        ' 文字列から作ったbyte用

        ' Counts status-5 replies in the final check after the last block.
        Status_Retry_Cnt = 0
        Inji_Send_Tec = False

        ' Six bytes are sent first: ESC 'M' ';' '1', LF and a zero byte.
        ReDim bs(5)

        bs(0) = &H1B
        Enc.GetBytes("M").CopyTo(bs, 1)
        Enc.GetBytes(";").CopyTo(bs, 2)
        bs(3) = &H31
        bs(4) = &HA
        bs(5) = 0

        ' Serial_WriteT queries status before this write, so the printer is polled before every
        ' block in this function.
        bRet = Serial_WriteT(bs, 6)
        If bRet = False Then
            Exit Function
        End If
        '印字開始
        ReDim bs(2)

        ' Second command: ESC '3' followed by a space, three bytes in total.
        bs(0) = &H1B
        Enc.GetBytes("3").CopyTo(bs, 1)
        bs(2) = &H20

        bRet = Serial_WriteT(bs, 3)
        If bRet = False Then
            Exit Function
        End If

        ' Fifteen full-width characters, each two bytes in Shift_JIS, so the title is 30 bytes.
        Mojiretsu = "　　＊　棚　卸　入　力　＊　　"
        ' The ReDim is replaced by the assignment on the next line, so Data always ends up exactly
        ' as long as the encoded text.
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        ' A fresh 1025-byte buffer for the header. Every line appended below moves B_Cnt forward
        ' by its byte count plus one LF.
        ReDim bs(1024)
        B_Cnt = 0
        '行1
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        ' Two LFs after the title leave an empty line below it. Every other header line ends with
        ' one LF.
        bs(B_Cnt) = &HA
        B_Cnt += 1
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行2
        Mojiretsu = "日　付　" & Left(Head_YMD, 4) & "/" & Mid(Head_YMD, 5, 2) & "/" & Mid(Head_YMD, 7, 2)
        ' Head_YMD is cut as characters 1 to 4, 5 to 6 and 7 to 8 and joined with slashes, so
        ' "12345678" prints as "1234/56/78". A shorter value gives shorter or empty pieces,
        ' because Mid past the end returns an empty string.
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行3
        Mojiretsu = "担当者　" & Head_Person
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行4
        Mojiretsu = "ﾛｹｰｼｮﾝ1 " & Head_Location1
        ' The label is six half-width katakana, '1' and a space. Shift_JIS stores each of these as
        ' one byte, so the prefix is 8 bytes before Head_Location1.
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行5
        Mojiretsu = "ﾛｹｰｼｮﾝ2 " & Head_Location2
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行6
        Mojiretsu = "--------------------------------"
        ' The separator is 32 single-byte dashes, so each separator line takes 33 bytes with its
        ' LF.
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行7
        Mojiretsu = "商品コード"
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行8
        Mojiretsu = "商品名"
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行9
        Mojiretsu = "　　　　　数　量　　　　　金　額"
        ' Column headings for the third line of each item: the full-width spacing puts quantity
        ' and amount over the numbers printed there.
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行10
        Mojiretsu = "--------------------------------"
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1

        ' The whole header goes out as one write. Like every block here, it must fit in indices 0
        ' to 1024 of bs.
        bRet = Serial_WriteT(bs, B_Cnt)
        If bRet = False Then
            Exit Function
        End If

        '明細行作成
        ReDim bs(1024)
        ' The header buffer is discarded and item lines start again at index 0.
        B_Cnt = 0
        ' The item arrays are read from index 1 to Meisai_Cnt, so index 0 is never printed. Each
        ' item adds three lines: code, name, and quantity with amount.
        For i = 1 To Meisai_Cnt
            '行1
            Mojiretsu = Data_Syohin_Cd(i)
            ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
            Data = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data.Length
                bs(B_Cnt) = Data(j - 1)
                B_Cnt += 1
            Next
            bs(B_Cnt) = &HA
            B_Cnt += 1
            '行2
            Mojiretsu = Data_Syohin_Nm(i)
            ' The product name is encoded as is. Full-width characters take two bytes each, so
            ' names can use more of the buffer than their character count suggests.
            ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
            Data = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data.Length
                bs(B_Cnt) = Data(j - 1)
                B_Cnt += 1
            Next
            bs(B_Cnt) = &HA
            B_Cnt += 1
            '行3
            Mojiretsu = "          " & String.Format("{0,5:####0}", Data_Syohin_Suryo(i)) & _
                        "     " & String.Format("{0,9:#,###,##0}", Data_Syohin_Kingak(i))

            ' Ten spaces, quantity right-aligned in 5, five spaces, and amount right-aligned in 9
            ' with a comma group separator. Quantity 42 and amount 1234567 give a 29-character
            ' line ending in "   42     1,234,567". Larger values widen the line and are not cut.
            ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
            Data = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data.Length
                bs(B_Cnt) = Data(j - 1)
                B_Cnt += 1
            Next
            bs(B_Cnt) = &HA
            B_Cnt += 1
            '10件分まとめて送る-----------------------------------
            If i Mod 10 = 0 Then
                ' Each batch holds ten items. With 23 items, writes happen after items 10 and 20,
                ' and the last three are sent after the loop.
                bRet = Serial_WriteT(bs, B_Cnt)
                If bRet = False Then
                    Exit Function
                End If
                ' After a batch is sent the buffer starts again at index 0, so no batch carries
                ' bytes from the previous one.
                ReDim bs(1024)
                B_Cnt = 0
            End If
        Next
        ' Sends the partial last batch, then starts a fresh buffer for the totals. When the item
        ' count is a multiple of ten, that batch already went out inside the loop.
        If Meisai_Cnt Mod 10 <> 0 Then
            bRet = Serial_WriteT(bs, B_Cnt)
            If bRet = False Then
                Exit Function
            End If
            ReDim bs(1024)
            B_Cnt = 0
        End If

        '集計行作成
        Mojiretsu = "--------------------------------"
        '点-1
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        ' Totals start in a fresh buffer, after the last item batch has been sent. With no items
        ' the loop sends nothing and only the totals follow.
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1

        '行1
        Mojiretsu = "入力件数" & "　" & String.Format("{0,11:####0}", Meisai_Cnt)
        ' The item count is right-aligned in 11 characters after a full-width space. For example,
        ' 23 items print nine spaces and then "23".
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行2
        Mojiretsu = "合計金額" & "　" & String.Format("{0,11:###,###,##0}", Total_Kingak)
        ' The amount uses a comma group separator within 11 characters, so 1234567 prints as "
        ' 1,234,567".
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        ' A second LF ends the list with an empty line before the final status check.
        bs(B_Cnt) = &HA
        B_Cnt += 1

        ' The totals are the last block. After it, only status is queried and nothing more is
        ' written.
        bRet = Serial_WriteT(bs, B_Cnt)
        If bRet = False Then
            Exit Function
        End If

        ' Asks up to five more times while the printer answers status 5, calling Sleep(20) between
        ' tries. Status 0 ends the loop. After five status-5 replies in a row the loop also ends,
        ' and True is still returned.
        While Status_Retry_Cnt < 5
            lErrCode = GetStatus_TEC()
            Select Case lErrCode
                Case 0
                    Exit While
                Case 5
                    Status_Retry_Cnt += 1
                    Sleep(20)
                ' Any status other than 0 or 5 returns False at once. That includes a timeout
                ' (-1), a failed read (2) and an error code (9).
                Case 1, 2, 3, 4
                    Exit Function
                Case Else
                    Exit Function
            End Select
        End While
        Inji_Send_Tec = True
    End Function

    ''' <summary>
    ''' Prints the receiving-inspection list on the model-0 printer as text lines. It uses the same
    ''' two setup commands and the same batch-and-flush scheme as Inji_Send_Tec. An item can print
    ''' several quantity rows, one for each matching row in the Wk_*_P arrays, or one default row
    ''' when none match. Batches are cut every ten rows rather than every ten items, and the final
    ''' check allows 20 status-5 replies instead of 5.
    ''' </summary>
    Private Function Inji_Send_Tec_NK() As Boolean
        Dim bRet As Boolean
        Dim Data() As Byte
        Dim i As Integer
        Dim w As Integer
        Dim lErrCode As Integer
        Dim Mojiretsu As String
        Dim Status_Retry_Cnt As Integer
        Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim j As Integer        ' 文字列から作ったbyte用

        Status_Retry_Cnt = 0
        Inji_Send_Tec_NK = False

        ' The start sequence is the same six bytes as in the inventory list: ESC 'M' ';' '1', LF
        ' and a zero byte.
        ReDim bs(5)

        bs(0) = &H1B
        Enc.GetBytes("M").CopyTo(bs, 1)
        Enc.GetBytes(";").CopyTo(bs, 2)
        bs(3) = &H31
        bs(4) = &HA
        bs(5) = 0

        bRet = Serial_WriteT(bs, 6)
        If bRet = False Then
            Exit Function
        End If
        '印字開始
        ReDim bs(2)

        bs(0) = &H1B
        Enc.GetBytes("3").CopyTo(bs, 1)
        bs(2) = &H20

        bRet = Serial_WriteT(bs, 3)
        If bRet = False Then
            Exit Function
        End If

        ' This title is thirteen full-width characters, 26 bytes in Shift_JIS, and it is followed
        ' by one LF only.
        Mojiretsu = "　　＊　入　荷　検　品　＊"
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        ReDim bs(1024)
        B_Cnt = 0
        '行1
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行2
        Mojiretsu = "日　付　" & Left(N_Head_YMD, 4) & "/" & Mid(N_Head_YMD, 5, 2) & "/" & Mid(N_Head_YMD, 7, 2)
        ' N_Head_YMD is cut into 4, 2 and 2 characters with slashes, as in the inventory header.
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行3
        Mojiretsu = "担当者　" & N_Head_Person
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行4
        Mojiretsu = "伝票No  " & N_Head_DenNo
        ' The label "伝票No" is followed by two spaces, then N_Head_DenNo as given.
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行5
        Mojiretsu = "--------------------------------"
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行6
        Mojiretsu = "商品コード"
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行7
        Mojiretsu = "商品名"
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        '行8
        Mojiretsu = "　　入力数　　実績数　　予定数"
        ' Three headings spaced to sit over the three 5-wide numbers that Tec_NK_Meisai prints:
        ' entered, actual and planned quantity.
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1

        Mojiretsu = "--------------------------------"
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1

        ' The header is one write. The item rows start a new buffer below.
        bRet = Serial_WriteT(bs, B_Cnt)
        If bRet = False Then
            Exit Function
        End If
        '明細行作成
        ReDim bs(1024)
        B_Cnt = 0
        ' Counts rows across all items rather than items, because one item can add several
        ' quantity rows.
        M_O_Cnt = 0
        ' Both indices start at 0 and include their upper bound. N_Meisai_Cnt + 1 items are
        ' printed, and each one is compared with all Wk_P_Cnt + 1 entries of the P arrays.
        For i = 0 To N_Meisai_Cnt
            ' Must be cleared before each item's scan, because Tec_NK_Meisai uses it to decide
            ' whether the code and name lines are printed.
            Meisai_Out_Cnt = 0
            For w = 0 To Wk_P_Cnt
                ' A P row belongs to item i when the two row numbers are equal. Every match prints
                ' a row, so duplicate matches print duplicate rows.
                If Wk_MeisaiNo(i) = Wk_MeisaiNo_P(w) Then
                    ' Incremented before the call, so the first match reaches Tec_NK_Meisai with 1
                    ' and prints the code and name. Later matches reach it with 2 or more and
                    ' print only the quantity line.
                    Meisai_Out_Cnt += 1
                    ' Entered and actual quantities come from the matched P row. The planned
                    ' quantity always comes from the item itself.
                    Call Tec_NK_Meisai(Wk_Syohin_Cd(i), Wk_Syohin_Nm(i), Wk_Nyuka_Su_P(w), Wk_Jisseki_Su_P(w), Wk_Yotei_Su(i))
                    M_O_Cnt += 1
                    ' Flushes every tenth row. A row is one to three lines, so the byte size of a
                    ' batch varies with how many rows are first rows.
                    If M_O_Cnt Mod 10 = 0 Then
                        bRet = Serial_WriteT(bs, B_Cnt)
                        If bRet = False Then
                            Exit Function
                        End If
                        ReDim bs(1024)
                        B_Cnt = 0
                    End If
                End If
            Next
            ' With no match, one row is still printed: entered quantity 0, actual quantity
            ' Wk_Nyuka_Su(i), and Meisai_Out_Cnt 0, so the code and name appear too.
            If Meisai_Out_Cnt = 0 Then
                Call Tec_NK_Meisai(Wk_Syohin_Cd(i), Wk_Syohin_Nm(i), 0, Wk_Nyuka_Su(i), Wk_Yotei_Su(i))
                M_O_Cnt += 1
                If M_O_Cnt Mod 10 = 0 Then
                    bRet = Serial_WriteT(bs, B_Cnt)
                    If bRet = False Then
                        Exit Function
                    End If
                    ReDim bs(1024)
                    B_Cnt = 0
                End If
            End If
        Next
        ' Sends the rows that did not fill a batch. For example, 23 rows leave 3 to send here,
        ' while 20 rows leave nothing because the loop already flushed them.
        If M_O_Cnt Mod 10 <> 0 Then
            bRet = Serial_WriteT(bs, B_Cnt)
            If bRet = False Then
                Exit Function
            End If
        End If
        '-----------------------------------------
        '点-1

        Mojiretsu = "--------------------------------"

        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        ' The footer gets its own buffer and write, so it never shares a block with the item rows.
        ReDim bs(1024)
        B_Cnt = 0
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1
        bs(B_Cnt) = &HA
        B_Cnt += 1

        bRet = Serial_WriteT(bs, B_Cnt)
        If bRet = False Then
            Exit Function
        End If

        ' Allows up to 20 status-5 replies, calling Sleep(200) between them. Status 0 leaves the
        ' loop. Any other status returns False without the message below.
        While Status_Retry_Cnt < 20
            lErrCode = GetStatus_TEC()
            Select Case lErrCode
                Case 0
                    Exit While
                Case 5
                    Status_Retry_Cnt += 1
                    Sleep(200)
                Case 1, 2, 3, 4
                    Exit Function
                Case Else
                    Exit Function
            End Select
        End While
        ' The count reaches 20 only when every query answered status 5. The message reports slow
        ' printing and a retry overrun, and the function still returns True.
        If Status_Retry_Cnt >= 20 Then
            MsgBox_K("印字に時間がかかっています。プリンターのステータス取得リトライオーバー。")
        End If
        Inji_Send_Tec_NK = True
    End Function

    ''' <summary>
    ''' Appends one row to the shared bs buffer at B_Cnt and leaves sending to the caller. The
    ''' caller must have sized bs and set B_Cnt. Code and name lines are added only when
    ''' Meisai_Out_Cnt is 0 or 1, and the quantity line is always added.
    ''' </summary>
    Private Sub Tec_NK_Meisai(ByVal S_cd As String, ByVal S_Nm As String, ByVal N_su As Integer, ByVal J_su As Integer, ByVal Y_Su As Integer)
        Dim Mojiretsu As String
        Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim Data() As Byte
        Dim j As Integer        ' 文字列から作ったbyte用

        j = 0
        ' Meisai_Out_Cnt is 0 for the default row and 1 for the first matching row. For example,
        ' an item with three matches prints code, name and quantity, then two quantity-only rows.
        If Meisai_Out_Cnt <= 1 Then
            Mojiretsu = S_cd
            ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
            Data = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data.Length
                bs(B_Cnt) = Data(j - 1)
                B_Cnt += 1
            Next
            bs(B_Cnt) = &HA
            B_Cnt += 1
            Mojiretsu = S_Nm
            ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
            Data = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data.Length
                bs(B_Cnt) = Data(j - 1)
                B_Cnt += 1
            Next
            bs(B_Cnt) = &HA
            B_Cnt += 1
        End If
        ' Five spaces before each of three 5-wide right-aligned numbers, 30 characters in total.
        ' Entered 3, actual 12 and planned 100 print as "        3        12       100".
        Mojiretsu = "     " & String.Format("{0,5:####0}", N_su) & "     " & String.Format("{0,5:####0}", J_su) & "     " & String.Format("{0,5:####0}", Y_Su)
        ReDim Data(Enc.GetBytes(Mojiretsu).Length - 1)
        Data = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data.Length
            bs(B_Cnt) = Data(j - 1)
            B_Cnt += 1
        Next
        bs(B_Cnt) = &HA
        B_Cnt += 1


    End Sub

    ''' <summary>
    ''' Prints the inventory-count list on the model-1 printer as a series of separate jobs. Each
    ''' job is framed by STX ESC 'A' and ESC 'Z' ETX and is followed by a wait for an 8-byte reply.
    ''' One job carries the ten header items, one job per item carries code, name and figures, and a
    ''' final job carries the totals. Any job whose reply is not status 0 ends the function with
    ''' False, and jobs already sent stay printed.
    ''' </summary>
    Private Function Inji_Send_Sato_PT200() As Boolean
        Dim bRet As Boolean
        Dim Data() As Byte
        Dim Data_2() As Byte
        Dim i As Integer
        Dim w As Integer
        Dim lErrCode As Long
        Dim Mojiretsu As String
        Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim j As Integer        ' 文字列から作ったbyte用
        Dim Inji_Length As Integer

        ' One 1025-byte array holds a whole job. All ten header items, each with its control bytes
        ' and text, must fit in indices 0 to 1024.
        ReDim Data(1024)

        ' While building, Inji_Length is the index of the last byte written, and each write is
        ' preceded by "+= 1". The final increment after ETX turns it into the byte count that goes
        ' to Serial_Write.
        Inji_Length = 0
        Inji_Send_Sato_PT200 = False

        '初期設定
        Data(0) = &H2
        ' STX is at index 0 and ESC 'A' at indices 1 and 2, so Inji_Length is 2 after this prefix.
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Data(Inji_Length) = &H41

        ' The title is encoded first and copied in after the first item's control bytes, as its
        ' text.
        ReDim Data_2(Enc.GetBytes("　　＊　棚　卸　入　力　＊　　").Length - 1)
        Data_2 = Enc.GetBytes("　　＊　棚　卸　入　力　＊　　")
        '項目①
        Inji_Length += 1
        ' Each header item has the same shape: ESC, 'L', sixteen ASCII digits, ESC, 'D', then the
        ' text bytes. The first four digits read 0032 here, and 0096, 0128 and so on up to 0352 in
        ' later items, while the remaining digits are written out item by item.
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("3").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        j = 1
        ' Copies the title's 30 bytes one index at a time, so Inji_Length ends on the title's last
        ' byte.
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next

        '項目②
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("9").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("6").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)

        ' Head_YMD is cut into 4, 2 and 2 characters with slashes, as in the TEC layout.
        Mojiretsu = "日　付　" & Left(Head_YMD, 4) & "/" & Mid(Head_YMD, 5, 2) & "/" & Mid(Head_YMD, 7, 2)
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目③
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("8").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        Mojiretsu = "担当者　" & Head_Person
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目④
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("6").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        ' The label prefix is 8 single-byte characters, followed by the location text as stored.
        Mojiretsu = "ﾛｹｰｼｮﾝ1 " & Head_Location1
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑤
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("9").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        Mojiretsu = "ﾛｹｰｼｮﾝ2 " & Head_Location2
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑥
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("4").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        ' The separator is a header item of its own, with its own ESC 'L' block, not a line inside
        ' another item.
        Mojiretsu = "--------------------------------"
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑦
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("6").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        Mojiretsu = "商品コード"
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑧
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("8").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("8").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        Mojiretsu = "商品名"
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑨
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("3").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        ' The column headings use full-width spaces as in the TEC layout.
        Mojiretsu = "　　　　　数　量　　　　　金　額"
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑩
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("3").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        Mojiretsu = "--------------------------------"
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next

        ' The trailer is ESC 'Q', "0001", ESC 'Z', ETX. The "+= 1" after ETX makes Inji_Length the
        ' exact byte count of the job.
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("Q").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Data(Inji_Length) = &H5A
        Inji_Length += 1
        Data(Inji_Length) = &H3
        Inji_Length += 1

        ' Reset immediately before the write, so the 8-byte reply to this job is collected from
        ' index 0 and the wait cannot end on an older status.
        m_iPrinterStatus = -1
        For i = 0 To 7
            m_Command0(i) = 0
        Next
        m_iLength = 0
        m_iCount = 0

        bRet = Serial_Write(Data, Inji_Length)
        If bRet = False Then
            MsgBox_K("データ送出 NG")
            Exit Function
        End If

        ' Item jobs start only when the header job's reply decodes to 0, which needs ACK, byte 1
        ' equal to 0, byte 2 equal to 2, ETX at byte 7 and byte 5 equal to 0. Anything else leaves
        ' the function returning False.
        lErrCode = WaitStatus_SATO(8)
        If lErrCode <> 0 Then
        Else
            ' Each item is a separate job with its own send and wait. The item arrays are read
            ' from index 1 to Meisai_Cnt, as in the TEC layout.
            For i = 1 To Meisai_Cnt
                ReDim Data(1024)

                Inji_Length = 0
                '初期設定
                Data(0) = &H2
                Inji_Length += 1
                Data(Inji_Length) = &H1B
                Inji_Length += 1
                Data(Inji_Length) = &H41
                '項目①
                Inji_Length += 1
                Data(Inji_Length) = &H1B
                Inji_Length += 1
                Enc.GetBytes("L").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                ' w starts at 1 and grows by 32 for each block. Format(w, "0000") pads it, giving
                ' "0001", "0033" and "0065" as the first four digits of the three blocks, and Mid
                ' copies them one character at a time.
                w = 1
                Mojiretsu = Format(w, "0000")
                Enc.GetBytes(Mid(Mojiretsu, 1, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes(Mid(Mojiretsu, 2, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes(Mid(Mojiretsu, 3, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes(Mid(Mojiretsu, 4, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("5").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("7").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("1").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("1").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Data(Inji_Length) = &H1B
                Inji_Length += 1
                Enc.GetBytes("D").CopyTo(Data, Inji_Length)
                ' The product code is encoded in Shift_JIS and copied as the text of the first
                ' block.
                Mojiretsu = Data_Syohin_Cd(i)
                ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
                Data_2 = Enc.GetBytes(Mojiretsu)
                For j = 1 To Data_2.Length
                    Inji_Length += 1
                    Data(Inji_Length) = Data_2(j - 1)
                Next
                '項目②
                Inji_Length += 1
                Data(Inji_Length) = &H1B
                Inji_Length += 1
                Enc.GetBytes("L").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                w = w + 32
                Mojiretsu = Format(w, "0000")
                Enc.GetBytes(Mid(Mojiretsu, 1, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes(Mid(Mojiretsu, 2, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes(Mid(Mojiretsu, 3, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes(Mid(Mojiretsu, 4, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("5").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("7").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("1").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("1").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Data(Inji_Length) = &H1B
                Inji_Length += 1
                Enc.GetBytes("D").CopyTo(Data, Inji_Length)
                Mojiretsu = Data_Syohin_Nm(i)
                ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
                Data_2 = Enc.GetBytes(Mojiretsu)
                For j = 1 To Data_2.Length
                    Inji_Length += 1
                    Data(Inji_Length) = Data_2(j - 1)
                Next
                '項目③
                Inji_Length += 1
                Data(Inji_Length) = &H1B
                Inji_Length += 1
                Enc.GetBytes("L").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                w = w + 32
                Mojiretsu = Format(w, "0000")
                Enc.GetBytes(Mid(Mojiretsu, 1, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes(Mid(Mojiretsu, 2, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes(Mid(Mojiretsu, 3, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes(Mid(Mojiretsu, 4, 1)).CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("5").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("7").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("1").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("1").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Data(Inji_Length) = &H1B
                Inji_Length += 1
                Enc.GetBytes("D").CopyTo(Data, Inji_Length)
                ' The figures use the same layout as the TEC list: ten spaces, quantity in 5 and
                ' amount in 9 with comma grouping.
                Mojiretsu = "          " & String.Format("{0,5:####0}", Data_Syohin_Suryo(i)) & "     " & String.Format("{0,9:#,###,##0}", Data_Syohin_Kingak(i))
                ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
                Data_2 = Enc.GetBytes(Mojiretsu)
                For j = 1 To Data_2.Length
                    Inji_Length += 1
                    Data(Inji_Length) = Data_2(j - 1)
                Next

                Inji_Length += 1
                Data(Inji_Length) = &H1B
                Inji_Length += 1
                Enc.GetBytes("Q").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("0").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Enc.GetBytes("1").CopyTo(Data, Inji_Length)
                Inji_Length += 1
                Data(Inji_Length) = &H1B
                Inji_Length += 1
                Data(Inji_Length) = &H5A
                Inji_Length += 1
                Data(Inji_Length) = &H3
                Inji_Length += 1

                m_iPrinterStatus = -1
                For j = 0 To 7
                    m_Command0(j) = 0
                Next
                m_iLength = 0
                m_iCount = 0

                bRet = Serial_Write(Data, Inji_Length)
                If bRet = False Then
                    MsgBox_K("データ送出 NG")
                    Exit Function
                End If

                ' One item whose reply is not 0 ends the whole function with False. Items already
                ' sent are printed, and the totals job is never sent.
                lErrCode = WaitStatus_SATO(8)
                If lErrCode <> 0 Then
                    Exit Function
                End If
            Next i

            ' The totals job has three blocks at "0001", "0033" and "0065": a separator, the item
            ' count and the grand total.
            ReDim Data(1024)

            Inji_Length = 0
            '初期設定
            Data(0) = &H2
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Data(Inji_Length) = &H41

            '項目①
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("L").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            w = 1
            Mojiretsu = Format(w, "0000")
            Enc.GetBytes(Mid(Mojiretsu, 1, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 2, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 3, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 4, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("5").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("7").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("D").CopyTo(Data, Inji_Length)
            Mojiretsu = "--------------------------------"
            ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
            Data_2 = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data_2.Length
                Inji_Length += 1
                Data(Inji_Length) = Data_2(j - 1)
            Next
            '項目②
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("L").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            w = w + 32
            Mojiretsu = Format(w, "0000")
            Enc.GetBytes(Mid(Mojiretsu, 1, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 2, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 3, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 4, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("5").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("7").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("D").CopyTo(Data, Inji_Length)
            ' The item count is right-aligned in 11 characters after a full-width space, as in the
            ' TEC totals.
            Mojiretsu = "入力件数" & "　" & String.Format("{0,11:####0}", Meisai_Cnt)
            ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
            Data_2 = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data_2.Length
                Inji_Length += 1
                Data(Inji_Length) = Data_2(j - 1)
            Next
            '項目③
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("L").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            w = w + 32
            Mojiretsu = Format(w, "0000")
            Enc.GetBytes(Mid(Mojiretsu, 1, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 2, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 3, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 4, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("5").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("7").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("D").CopyTo(Data, Inji_Length)
            ' The amount comes from Total_Kingak and uses 11 characters with comma grouping.
            Mojiretsu = "合計金額" & "　" & String.Format("{0,11:###,###,##0}", Total_Kingak)
            ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
            Data_2 = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data_2.Length
                Inji_Length += 1
                Data(Inji_Length) = Data_2(j - 1)
            Next

            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("Q").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Data(Inji_Length) = &H5A
            Inji_Length += 1
            Data(Inji_Length) = &H3
            Inji_Length += 1

            m_iPrinterStatus = -1
            For i = 0 To 7
                m_Command0(i) = 0
            Next
            m_iLength = 0
            m_iCount = 0

            bRet = Serial_Write(Data, Inji_Length)
            If bRet = False Then
                MsgBox_K("データ送出 NG")
                Exit Function
            End If

            ' The function returns True only when the totals job's reply decodes to 0. Every
            ' earlier failure returns before reaching this point.
            lErrCode = WaitStatus_SATO(8)
            If lErrCode <> 0 Then
            Else
                Inji_Send_Sato_PT200 = True
            End If

        End If
    End Function

    ''' <summary>
    ''' Prints the receiving-inspection list on the model-1 printer. A header job of nine items is
    ''' sent first, then one job per quantity row through Sato_NK_Meisai, chosen by the same row
    ''' matching as the TEC receiving list, and finally a footer job with a separator. Only the
    ''' header and footer replies decide the result. Row jobs report nothing back, so a failed row
    ''' does not stop the loop.
    ''' </summary>
    Private Function Inji_Send_Sato_PT200_NK() As Boolean
        Dim bRet As Boolean
        Dim Data() As Byte
        Dim Data_2() As Byte
        Dim i As Integer
        Dim w As Integer
        Dim lErrCode As Long
        Dim Mojiretsu As String
        Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim j As Integer        ' 文字列から作ったbyte用
        Dim Inji_Length As Integer

        ReDim Data(1024)

        Inji_Length = 0
        Inji_Send_Sato_PT200_NK = False

        '初期設定
        Data(0) = &H2
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Data(Inji_Length) = &H41

        ' Fifteen full-width characters, 30 bytes in Shift_JIS, become the text of the first
        ' header item.
        ReDim Data_2(Enc.GetBytes("　　＊　入　荷　検　品　＊　　").Length - 1)
        Data_2 = Enc.GetBytes("　　＊　入　荷　検　品　＊　　")
        '項目①
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("3").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        j = 1
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next

        '項目②
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("9").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("6").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)

        Mojiretsu = "日　付　" & Left(N_Head_YMD, 4) & "/" & Mid(N_Head_YMD, 5, 2) & "/" & Mid(N_Head_YMD, 7, 2)
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目③
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("8").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        Mojiretsu = "担当者　" & N_Head_Person
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目④
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("6").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        ' The slip-number item prints "伝票No" with two spaces before N_Head_DenNo.
        Mojiretsu = "伝票No  " & N_Head_DenNo
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑤
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("9").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        Mojiretsu = "--------------------------------"
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑥
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("4").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        Mojiretsu = "商品コード"
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑦
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("6").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        Mojiretsu = "商品名"
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑧
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("8").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("8").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        ' These headings sit over the three 5-wide quantity columns that Sato_NK_Meisai prints.
        Mojiretsu = "　　入力数　　実績数　　予定数"
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next
        '項目⑨
        Inji_Length += 1
        ' The ninth item's text is the separator copied in just below.
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("3").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("2").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)

        Mojiretsu = "--------------------------------"
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next

        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("Q").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Data(Inji_Length) = &H5A
        Inji_Length += 1
        Data(Inji_Length) = &H3
        Inji_Length += 1

        m_iPrinterStatus = -1
        For i = 0 To 7
            m_Command0(i) = 0
        Next
        m_iLength = 0
        m_iCount = 0

        bRet = Serial_Write(Data, Inji_Length)
        If bRet = False Then
            MsgBox_K("データ送出 NG")
            Exit Function
        End If

        ' Rows and footer are sent only when the header reply decodes to 0. Otherwise the function
        ' returns False without printing rows.
        lErrCode = WaitStatus_SATO(8)
        If lErrCode <> 0 Then
        Else

            ' The same matching as in the TEC receiving list: Meisai_Out_Cnt is cleared per item
            ' and incremented before each call, so only the first row of an item carries code and
            ' name.
            For i = 0 To N_Meisai_Cnt
                Meisai_Out_Cnt = 0
                For w = 0 To Wk_P_Cnt
                    If Wk_MeisaiNo(i) = Wk_MeisaiNo_P(w) Then
                        Meisai_Out_Cnt += 1
                        Call Sato_NK_Meisai(Wk_Syohin_Cd(i), Wk_Syohin_Nm(i), Wk_Nyuka_Su_P(w), Wk_Jisseki_Su_P(w), Wk_Yotei_Su(i))
                    End If
                Next
                ' With no matching P row, one row is sent with entered quantity 0 and actual
                ' quantity Wk_Nyuka_Su(i).
                If Meisai_Out_Cnt = 0 Then
                    Call Sato_NK_Meisai(Wk_Syohin_Cd(i), Wk_Syohin_Nm(i), 0, Wk_Nyuka_Su(i), Wk_Yotei_Su(i))
                End If
            Next

            ' The footer job holds only a separator, at "0001", followed by the usual trailer.
            ReDim Data(1024)

            Inji_Length = 0
            '初期設定
            Data(0) = &H2
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Data(Inji_Length) = &H41

            '集計行
            '項目①
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("L").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            w = 1
            Mojiretsu = Format(w, "0000")
            Enc.GetBytes(Mid(Mojiretsu, 1, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 2, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 3, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 4, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("5").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("7").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("D").CopyTo(Data, Inji_Length)
            Mojiretsu = "--------------------------------"
            ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
            Data_2 = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data_2.Length
                Inji_Length += 1
                Data(Inji_Length) = Data_2(j - 1)
            Next

            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("Q").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Data(Inji_Length) = &H5A
            Inji_Length += 1
            Data(Inji_Length) = &H3
            Inji_Length += 1

            m_iPrinterStatus = -1
            For i = 0 To 7
                m_Command0(i) = 0
            Next
            m_iLength = 0
            m_iCount = 0

            bRet = Serial_Write(Data, Inji_Length)
            If bRet = False Then
                MsgBox_K("データ送出 NG")
                Exit Function
            End If

            ' The result depends on this reply only. Row jobs that failed earlier do not change
            ' it.
            lErrCode = WaitStatus_SATO(8)
            If lErrCode <> 0 Then
            Else
                Inji_Send_Sato_PT200_NK = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Sends one receiving-list row as a job of its own and waits for its 8-byte reply. It returns
    ''' nothing, so a failed write or a non-zero status ends this row silently for the caller, apart
    ''' from the write-failure message.
    ''' </summary>
    Private Sub Sato_NK_Meisai(ByVal S_cd As String, ByVal S_Nm As String, ByVal N_su As Integer, ByVal J_su As Integer, ByVal Y_Su As Integer)
        Dim bRet As Boolean
        Dim Data() As Byte
        Dim Data_2() As Byte
        Dim i As Integer
        Dim w As Integer
        Dim lErrCode As Long
        Dim Mojiretsu As String
        Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim j As Integer        ' 文字列から作ったbyte用
        Dim Inji_Length As Integer

        ReDim Data(1024)

        Inji_Length = 0

        ReDim Data(1024)

        Inji_Length = 0

        '初期設定
        Data(0) = &H2
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Data(Inji_Length) = &H41

        '行項目
        w = 1 - 32
        '項目①
        If Meisai_Out_Cnt <= 1 Then
            ' w starts at 1 - 32 = -31, and each block adds 32 before formatting, so -31 itself is
            ' never printed. A first row puts the code at "0001", the name at "0033" and the
            ' quantities at "0065". A later row skips both text blocks and puts the quantities at
            ' "0001".
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("L").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            w = w + 32
            Mojiretsu = Format(w, "0000")
            Enc.GetBytes(Mid(Mojiretsu, 1, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 2, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 3, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 4, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("5").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("7").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("D").CopyTo(Data, Inji_Length)
            ' The code and name come from the caller's arguments, not from the module arrays.
            Mojiretsu = S_cd
            ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
            Data_2 = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data_2.Length
                Inji_Length += 1
                Data(Inji_Length) = Data_2(j - 1)
            Next
            '項目②
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("L").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            w = w + 32
            Mojiretsu = Format(w, "0000")
            Enc.GetBytes(Mid(Mojiretsu, 1, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 2, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 3, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes(Mid(Mojiretsu, 4, 1)).CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("5").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("7").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("1").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Enc.GetBytes("0").CopyTo(Data, Inji_Length)
            Inji_Length += 1
            Data(Inji_Length) = &H1B
            Inji_Length += 1
            Enc.GetBytes("D").CopyTo(Data, Inji_Length)
            Mojiretsu = S_Nm

            ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
            Data_2 = Enc.GetBytes(Mojiretsu)
            For j = 1 To Data_2.Length
                Inji_Length += 1
                Data(Inji_Length) = Data_2(j - 1)
            Next
        End If
        '項目③

        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("L").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        ' This block is sent for every row, so its four leading digits are "0065" after the two
        ' text blocks, or "0001" without them.
        w = w + 32
        Mojiretsu = Format(w, "0000")
        Enc.GetBytes(Mid(Mojiretsu, 1, 1)).CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes(Mid(Mojiretsu, 2, 1)).CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes(Mid(Mojiretsu, 3, 1)).CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes(Mid(Mojiretsu, 4, 1)).CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("5").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("7").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("D").CopyTo(Data, Inji_Length)
        ' Three numbers, each right-aligned in 5 after five spaces, as in Tec_NK_Meisai: entered,
        ' actual and planned quantity.
        Mojiretsu = "     " & String.Format("{0,5:####0}", N_su) & _
                          "     " & String.Format("{0,5:####0}", J_su) & _
                          "     " & String.Format("{0,5:####0}", Y_Su)
        ReDim Data_2(Enc.GetBytes(Mojiretsu).Length - 1)
        Data_2 = Enc.GetBytes(Mojiretsu)
        For j = 1 To Data_2.Length
            Inji_Length += 1
            Data(Inji_Length) = Data_2(j - 1)
        Next

        ' The same trailer as every SATO job here. The final increment makes Inji_Length the byte
        ' count.
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Enc.GetBytes("Q").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("0").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Enc.GetBytes("1").CopyTo(Data, Inji_Length)
        Inji_Length += 1
        Data(Inji_Length) = &H1B
        Inji_Length += 1
        Data(Inji_Length) = &H5A
        Inji_Length += 1
        Data(Inji_Length) = &H3
        Inji_Length += 1

        ' Reset for this row's reply, so the wait below cannot end on the previous row's status.
        m_iPrinterStatus = -1
        For i = 0 To 7
            m_Command0(i) = 0
        Next
        m_iLength = 0
        m_iCount = 0

        bRet = Serial_Write(Data, Inji_Length)
        If bRet = False Then
            MsgBox_K("データ送出 NG")
            Exit Sub
        End If

        ' The status decides only whether the Sub leaves here or at its end. Either way the caller
        ' moves on to the next row.
        lErrCode = WaitStatus_SATO(8)
        If lErrCode <> 0 Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Logs the bytes as hex and then writes them to Form_Menu.SerialPort1. It returns True when
    ''' both steps succeed and False after any exception, with a message. Callers pass exact counts
    ''' because their arrays are often 1025 bytes long and only the front part is filled.
    ''' </summary>
    Public Function Serial_Write(ByVal Data() As Byte, ByVal D_Len As Integer) As Boolean
        Dim Log_File As String
        Serial_Write = False
        Dim logmessage As String = ""

        Try
            ' A count below 1 means "send the whole array". Passing 0 for a 1025-byte buffer would
            ' send all 1025 bytes.
            If D_Len < 1 Then
                D_Len = Data.Length
            End If
            ' Builds the hex text byte by byte. For example, ESC 'v' logs as "1B 76 ".
            For i = 0 To D_Len - 1
                logmessage = logmessage & String.Format("{0:X2} ", Data(i))
            Next
            ' このファイルが存在しない場合は、現在のディレクトリに 
            ' ファイルを作成します
            Log_File = "PrinterLog.txt"
            ' このファイルに新規テキストを追加します
            Using w As StreamWriter = File.AppendText(Log_File)
                ' The log entry is written before the port write, so a block can appear in the log
                ' even when the write then throws.
                Log("dev <- app", logmessage, w)
            End Using
            Form_Menu.SerialPort1.Write(Data, 0, D_Len)

        Catch ex As Exception
            ' Any exception, whether from the log file or the port, gives the same message and
            ' False. The caller cannot tell which step failed.
            MsgBox_K("Print Error:Write")
            Exit Function
        End Try
        Serial_Write = True
    End Function

    ''' <summary>
    ''' Same as Serial_Write, but it first waits for the model-0 printer to report ready. It queries
    ''' GetStatus_TEC up to 20 times while the answer is 5. Any other non-zero answer returns False
    ''' without writing, and only status 0 lets the write go ahead.
    ''' </summary>
    Public Function Serial_WriteT(ByVal Data() As Byte, ByVal D_Len As Integer) As Boolean
        Dim lErrCode As Long
        Dim Status_Retry_Cnt As Integer
        Dim Log_File As String

        Serial_WriteT = False
        Status_Retry_Cnt = 0

        ' Each query may itself poll for 10.5 s. Twenty status-5 replies in a row end the loop
        ' without an early return, and the write below still goes ahead.
        While Status_Retry_Cnt < 20
            lErrCode = GetStatus_TEC()
            Select Case lErrCode
                Case 0
                    '印字データの送出
                    Exit While
                Case 5
                    Status_Retry_Cnt += 1
                    Call Sleep(200)
                Case 1, 2, 3, 4
                    Exit Function
                Case Else
                    Exit Function
            End Select
        End While

        Dim logmessage As String = ""
        Try
            ' From here on the steps match Serial_Write: a count below 1 sends the whole array,
            ' the log is written first, and any exception gives False.
            If D_Len < 1 Then
                D_Len = Data.Length
            End If
            For i = 0 To D_Len - 1
                logmessage = logmessage & String.Format("{0:X2} ", Data(i))
            Next
            Log_File = "PrinterLog.txt"
            ' Append new lines of text to the file
            Using w As StreamWriter = File.AppendText(Log_File)
                Log("dev <- app", logmessage, w)
            End Using
            Form_Menu.SerialPort1.Write(Data, 0, D_Len)

        Catch ex As Exception
            MsgBox_K("Print Error:Write")
            Exit Function
        End Try
        Serial_WriteT = True
    End Function

    ' SerialPort を閉じる関数
    ' 戻り値：　成功 true 　失敗 false
    Public Function Serial_Close() As Boolean
        ' Closing only when the port reports open means a second call does nothing and succeeds.
        ' An exception returns False, and Print_Out then skips BTDeInitialize.
        Serial_Close = False
        Try
            If Form_Menu.SerialPort1.IsOpen Then
                ' クローズ処理 
                Form_Menu.SerialPort1.Close()
            End If

        Catch ex As Exception
            ' クローズ時の例外処理
            Exit Function
        End Try
        Serial_Close = True
    End Function

    ''' <summary>
    ''' Each call appends three lines: a "yyyy/MM/dd HH:mm:ss" timestamp with the direction label,
    ''' the hex text indented by two spaces, and a dashed rule. It flushes before returning, so
    ''' entries reach the file before the caller's Using block closes the writer.
    ''' </summary>
    Sub Log(ByVal logMessage1 As String, ByVal logMessage2 As String, ByVal w As TextWriter)
        ' テキストをファイルに追記します 
        w.WriteLine(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") + " " + logMessage1)
        ' The second argument goes in as a format argument, so braces inside the hex text would
        ' not be treated as placeholders.
        w.WriteLine("  {0}", logMessage2)
        ' 下線をガイドラインとして作成します. 
        w.WriteLine("-----------------------------")
        ' ライタをフラッシュ、ファイルに書き込みます 
        w.Flush()
    End Sub

End Module
