''' <summary>
''' Shows a form that closes itself about one second after loading: Load starts a 100 ms timer with
''' a zeroed tick counter, and the tenth Tick closes the form.
''' </summary>
Public Class Form1

    Private TCount As Integer
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Timer1.Interval = 100
        ' Must be zero before the timer starts, because only the exact value 10 closes the form:
        ' 10 ticks of 100 ms is about 1 second.
        TCount = 0
        Timer1.Enabled = True
        Me.TextBox_Dummy.Focus()
        Me.Refresh()

    End Sub

    Public Shared Sub Main()

        ' Windows Form を起動します。
        Application.Run(Form1)

    End Sub
    '******************************************************
    '   タイマー
    '******************************************************
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        TCount += 1
        If TCount = 10 Then
            Me.Close()
            Exit Sub
        End If

    End Sub

End Class
