''' <summary>
''' The main menu form. On load it reads the settings, routes serial receive events to RxData,
''' creates the MsgWindow and starts a one-second timer. Each menu button reads its slip file and
''' prints it with Print_Out only when the read succeeds. Activation changes go to MsgWin as
''' WM_ACTIVATE, and each timer tick polls MsgWin's flags.
''' </summary>
Public Class Form_Menu

    ' 電源ボタン・バッテリ・フォーカスのメッセージを受けるウィンドウ
    Public MsgWin As MsgWindow

    Private Sub Form_Menu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Call Get_Ini()
        AddHandler SerialPort1.DataReceived, AddressOf RxData
        ' MsgWin must exist before the form is first activated, because Send_Activate and
        ' Timer1_Tick both dereference it.
        MsgWin = New MsgWindow(Me)
        Timer1.Interval = 1000
        Timer1.Enabled = True

    End Sub

    Public Shared Sub Main()

        ' Windows Form を起動します。
        Application.Run(Form_Menu)

    End Sub

    Private Sub Form_Menu_FormClosed(ByVal sender As System.Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        Timer1.Enabled = False
        MsgWin.Dispose()
    End Sub

    '******************************************************
    '   棚卸
    '******************************************************
    Private Sub Button_Tana_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Tana.Click
        If Tana_Data_Read() Then
            Call Print_Out(0)
        End If
    End Sub

    '******************************************************
    '   入荷検品
    '******************************************************
    Private Sub Button_Nyuka_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Nyuka.Click
        If Nyuka_Data_Read() Then
            Call Print_Out(1)
        End If
    End Sub

    '******************************************************
    '   アクティブ状態を MsgWindow へ渡す (0:非アクティブ 1:アクティブ)
    '******************************************************
    Private Sub Form_Menu_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Send_Activate(0)
    End Sub

    Private Sub Form_Menu_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Send_Activate(1)
    End Sub

    Private Sub Send_Activate(ByVal WParam As Integer)
        ' SendMessage returns only after MsgWin's WndProc has handled the message, so the
        ' activation state is current when the event handler ends.
        Dim msg As Microsoft.WindowsCE.Forms.Message = Microsoft.WindowsCE.Forms.Message.Create(MsgWin.Hwnd, MsgWindow.WM_ACTIVATE, New IntPtr(WParam), IntPtr.Zero)
        Microsoft.WindowsCE.Forms.MessageWindow.SendMessage(msg)
    End Sub

    '******************************************************
    '   タイマー (1秒)
    '******************************************************
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If MsgWin.Wait_TimerStart Then
            MsgWin.Wait_Timer += 1
        End If
        ' リセット起動: 端末はこの後リセットされる
        If MsgWin.Power_Sw Then
            ' Closing the main form ends Application.Run in Main. FormClosed then stops the timer
            ' and disposes MsgWin.
            Me.Close()
            Exit Sub
        End If
        If MsgWin.VDET1_Flg Then
            ' The flag is cleared before the modal box. The timer keeps ticking while the box is
            ' open, so clearing it afterwards would open a new box every second.
            MsgWin.VDET1_Flg = False
            MsgBox_K("バッテリ残量が少なくなっています。充電してください。")
        End If
    End Sub

End Class
