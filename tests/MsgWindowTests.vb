Imports Microsoft.WindowsCE.Forms
Imports DrariRix

''' <summary>MsgWindow's jobs: power-button reset prompt, low battery, focus kept across deactivation.</summary>
Public Class MsgWindowTests

    ''' <summary>
    ''' Formatted as yyyy/MM/dd, the form the reset-date entry is expected in. Being Shared
    ''' ReadOnly, it is computed once per run, so a run that crosses midnight compares against the
    ''' earlier day.
    ''' </summary>
    Private Shared ReadOnly Today As String = Format(Now, "yyyy/MM/dd")

    ''' <summary>Sends a WM_POWERBROADCAST to the program's MsgWindow, as the power or battery key does.</summary>
    Private Shared Sub PowerBroadcast(ByVal App As App, ByVal PowerEvent As Integer)
        ' BeginInvoke queues the send on the UI thread and returns at once. The test thread can
        ' then poll App.Boxes while the window's handler is still inside its prompt.
        App.Form.BeginInvoke(New MethodInvoker(Sub()
                                                   ' The power event goes in WParam, and LParam stays
                                                   ' zero.
                                                   Dim m As Message = Message.Create(App.Form.MsgWin.Hwnd, MsgWindow.WM_POWERBROADCAST, New IntPtr(PowerEvent), IntPtr.Zero)
                                                   MessageWindow.SendMessage(m)
                                               End Sub))
    End Sub

    <Fact>
    Public Sub PowerKeyYesSavesTodayAndEnds()
        Using App As New App()
            PowerBroadcast(App, MsgWindow.PBT_APMRESUMESUSPEND)
            ' The default App's ini holds an earlier reset date (2000/01/01, as the No test
            ' shows), so the prompt appears and the answerer's default reply accepts it.
            Assert.True(WaitFor(Function() App.Boxes.Snapshot().Length = 1, 5))
            ' Taken once the prompt has been seen, so the 2 to 6 second range below measures the
            ' delay from the answer to the end of the UI thread.
            Dim Answered As Date = Now
            Assert.Equal({"電源ボタンが押されました。リセット起動しますか？"}, App.Boxes.Snapshot())
            Assert.True(App.UiThread.Join(10000), "the program did not end")
            Assert.InRange((Now - Answered).TotalSeconds, 2, 6)
            Assert.Contains("U_Other_Reset_Date=" & Today, File.ReadAllLines(Path.Combine(App.Dir, Ini_File)))
        End Using
    End Sub

    <Fact>
    Public Sub PowerKeyNoSavesNothingAndStays()
        Using App As New App()
            App.Boxes.Reply = DialogResult.No
            PowerBroadcast(App, MsgWindow.PBT_APMRESUMESUSPEND)
            Assert.True(WaitFor(Function() App.Boxes.Snapshot().Length = 1, 5))
            ' Join returning False after 5 seconds means the UI thread is still running.
            Assert.False(App.UiThread.Join(5000), "the program ended")
            Assert.Contains("U_Other_Reset_Date=2000/01/01", File.ReadAllLines(Path.Combine(App.Dir, Ini_File)))
        End Using
    End Sub

    ''' <summary>Only a saved reset date before today prompts.</summary>
    <Theory>
    <InlineData("today")>
    <InlineData("not a date")>
    <InlineData(Nothing)>
    Public Sub PowerKeyWithoutEarlierResetDateDoesNotPrompt(ByVal Saved As String)
        ' Nothing builds an ini with only the printer key, so the reset date is absent. If
        ' evaluates only the chosen branch, so Saved = "today" is never evaluated on Nothing.
        Using App As New App(If(Saved Is Nothing, "U_Printer_kisyu=0", "U_Other_Reset_Date=" & If(Saved = "today", Today, Saved)))
            PowerBroadcast(App, MsgWindow.PBT_APMRESUMESUSPEND)
            Assert.False(WaitFor(Function() App.Boxes.Snapshot().Length > 0, 3))
            Assert.True(App.UiThread.IsAlive)
        End Using
    End Sub

    <Fact>
    Public Sub BatteryLowShowsOneMessage()
        Using App As New App()
            PowerBroadcast(App, MsgWindow.PBT_APMBATTERYLOW)
            Assert.True(WaitFor(Function() App.Boxes.Snapshot().Length = 1, 5))
            ' Gives a repeated message time to appear before the exact one-element comparison.
            Thread.Sleep(2500)
            Assert.Equal({"バッテリ残量が少なくなっています。充電してください。"}, App.Boxes.Snapshot())
            Assert.False(App.Form.MsgWin.VDET1_Flg)
        End Using
    End Sub

    ''' <summary>Another program's window takes the focus (DTSampleFS, which closes itself).</summary>
    <Fact>
    Public Sub FocusIsKeptAcrossDeactivation()
        Using App As New App()
            Dim Deactivated As Boolean
            AddHandler App.Form.Deactivate, Sub() Deactivated = True
            App.OnUi(Sub() App.Form.Button_Nyuka.Focus())
            Using Other As Process = Process.Start("mono", """" & Path.Combine(App.BinDir, "DTSampleFS.exe") & """")
                Assert.True(WaitFor(Function() Deactivated, 5), "not deactivated")
                ' Moved while the form is inactive. The final check expects Button_Nyuka, the
                ' control focused before deactivation, to win over this change on reactivation.
                App.OnUi(Sub() App.Form.ActiveControl = App.Form.Button_Tana)
                Other.WaitForExit()
            End Using
            App.OnUi(Sub() App.Form.Activate())
            ' Focused is read on the UI thread through Invoke, and CBool converts its Object
            ' result for WaitFor.
            Assert.True(WaitFor(Function() CBool(App.Form.Invoke(Function() App.Form.Button_Nyuka.Focused)), 5))
        End Using
    End Sub

End Class
