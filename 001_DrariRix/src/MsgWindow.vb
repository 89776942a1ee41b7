Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports ReadLibNet
Imports BluetoothLibNet
Imports Microsoft.WindowsCE.Forms
Imports SystemLibnet

''' <summary>
''' Message-only window for Windows CE that watches power broadcasts and window activation, offering
''' a once-a-day reset prompt on resume and restoring keyboard focus on reactivation.
''' </summary>
Public Class MsgWindow
    Inherits MessageWindow


    Public Const WM_CLOSE As Integer = &H10
    Public Const WM_POWERBROADCAST As Integer = &H218
    Public Const WM_ACTIVATE As Integer = &H6

    Public Const PBT_APMQUERYSUSPEND As Integer = &H0
    Public Const PBT_APMQUERYSTANDBY As Integer = &H1
    Public Const PBT_APMQUERYSUSPENDFAILED As Integer = &H2
    Public Const PBT_APMQUERYSTANDBYFAILED As Integer = &H3
    Public Const PBT_APMSUSPEND As Integer = &H4
    Public Const PBT_APMSTANDBY As Integer = &H5
    Public Const PBT_APMRESUMECRITICAL As Integer = &H6
    Public Const PBT_APMRESUMESUSPEND As Integer = &H7
    Public Const PBT_APMRESUMESTANDBY As Integer = &H8
    Public Const PBT_APMBATTERYLOW As Integer = &H9
    Public Const PBT_APMPOWERSTATUSCHANGE As Integer = &HA
    Public Const PBT_APMOEMEVENT As Integer = &HB
    Public Const PBT_APMRESUMEAUTOMATIC As Integer = &H12

    ' カスタムメッセージ
    Public Const WM_CUSTOMMSG As Integer = &H400

    ''' <summary>
    ''' Becomes True only after Wait_Reset finishes its wait.
    ''' </summary>
    Public Power_Sw As Boolean
    ''' <summary>
    ''' Wait_Reset only reads this count and resets it to zero; this class never advances it.
    ''' </summary>
    Public Wait_Timer As Integer
    Public Wait_TimerStart As Boolean
    Public VDET1_Flg As Boolean

    Private msgform As Form_Menu
    ''' <summary>
    ''' Handle focused when the window was deactivated; zero until the first deactivation.
    ''' </summary>
    Private prevFocus As IntPtr

    Public Sub New(ByVal msgform As Form_Menu)
        Me.msgform = msgform
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As Microsoft.WindowsCE.Forms.Message)
        Dim result As Integer
        Select Case msg.Msg
            Case WM_POWERBROADCAST
                Select Case msg.WParam
                    Case PBT_APMBATTERYLOW
                        VDET1_Flg = True
                    ' The reset prompt appears only when the stored reset date parses as a date
                    ' and is earlier than today, so it shows at most once per day once accepted; a
                    ' date equal to today skips it.
                    Case PBT_APMRESUMESUSPEND           'VDET2ON
                        If IsDate(Other_Reset_Date) Then
                            If CDate(Other_Reset_Date) < CDate(Format(Now, "yyyy/MM/dd")) Then
                                result = MsgBox_K("電源ボタンが押されました。リセット起動しますか？", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton1, Nothing)
                                If result = vbYes Then
                                    ' Both date fields are updated to today before Set_Ini and the
                                    ' wait, so a second resume the same day is not prompted again.
                                    Other_Reset_Date = Format(Now, "yyyy/MM/dd")
                                    U_Other_Reset_Date = Other_Reset_Date
                                    Set_Ini()
                                    Wait_Reset(3)
                                End If
                            End If
                        End If
                End Select
            Case WM_ACTIVATE
                Select Case msg.WParam

                    ' A WParam of 0 is WA_INACTIVE, so the current focus is saved before losing
                    ' activation.
                    Case 0
                        prevFocus = GetFocus()

                    Case Else
                        ' Nothing is restored if no deactivation has been seen yet.
                        If Not prevFocus.Equals(IntPtr.Zero) Then
                            result = SetFocus(prevFocus)
                        End If
                End Select
        End Select
        ' Every message still reaches the base handler after the custom handling above.
        MyBase.WndProc(msg)
    End Sub


    ''' <summary>
    ''' Pumps messages in a loop until Wait_Timer reaches sec; with sec 3, it returns once the
    ''' counter hits 3.
    ''' </summary>
    Public Sub Wait_Reset(ByVal sec As Integer)
        Wait_TimerStart = True
        Wait_Timer = 0
        Do While Wait_Timer < sec
            Application.DoEvents()
        Loop
        Wait_TimerStart = False
        Power_Sw = True     'VDET1が押された
    End Sub

End Class
