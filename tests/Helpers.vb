Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Answers every open message box and records its text, as a user at the handheld would.</summary>
Public Class MsgBoxAnswerer
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    ''' <summary>The button pressed where the box has it; otherwise its first button.</summary>
    Public Reply As DialogResult = DialogResult.Yes
    ''' <summary>
    ''' A box stays in OpenForms until its queued click runs. Without Seen, the next pass would
    ''' click it again and record its text twice.
    ''' </summary>
    Private ReadOnly Seen As New HashSet(Of Form)
    Private Running As Boolean = True
    Private ReadOnly Worker As Thread

    Public Sub New()
        Worker = New Thread(AddressOf Watch)
        Worker.IsBackground = True
        Worker.Start()
    End Sub

    Private Sub Watch()
        Do While Running
            Dim Forms() As Form = {}
            Try
                ' OpenForms can change while the UI thread uses it. The exception then just skips
                ' this pass.
                Forms = Application.OpenForms.Cast(Of Form).ToArray()
            Catch ex As InvalidOperationException
            End Try
            For Each f As Form In Forms
                ' MessageBoxForm, msgbox_text and buttons are private members of the WinForms
                ' implementation in use, reached by reflection.
                If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso Not Seen.Contains(f) Then
                    Seen.Add(f)
                    SyncLock Texts
                        Texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                    End SyncLock
                    Dim Buttons() As Button = CType(f.GetType().GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Button())
                    ' The button text is compared with the DialogResult's name, so Reply = Yes
                    ' matches a button labelled "Yes". An OK-only box has no such button, so
                    ' Buttons(0) is pressed.
                    Dim Press As Button = If(Buttons.FirstOrDefault(Function(b) b IsNot Nothing AndAlso b.Text = Reply.ToString()), Buttons(0))
                    ' The click is queued onto the box's own thread, because this watcher thread
                    ' must not touch its controls.
                    f.BeginInvoke(New MethodInvoker(AddressOf Press.PerformClick))
                End If
            Next
            Thread.Sleep(50)
        Loop
    End Sub

    Public Function Snapshot() As String()
        SyncLock Texts
            Return Texts.ToArray()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Join waits for the current pass, including its 50 ms sleep, to finish.
        Running = False
        Worker.Join()
    End Sub
End Class

''' <summary>
''' DrariRix started from the start in a folder of its own, as the program itself runs:
''' Form_Menu.Main on a thread of its own, printer stand-ins announcing themselves in that folder.
''' </summary>
Public Class App
    Implements IDisposable

    Public Shared ReadOnly BinDir As String = Path.GetDirectoryName(GetType(App).Assembly.Location)
    Public ReadOnly Dir As String
    Public ReadOnly Boxes As New MsgBoxAnswerer()
    Public Form As DrariRix.Form_Menu
    Public ReadOnly UiThread As Thread
    Private ReadOnly Printers As New List(Of Process)

    ''' <summary>
    ''' With the default text, Get_Ini selects model 0. Passing Nothing writes no file, so Get_Ini
    ''' keeps its own defaults.
    ''' </summary>
    Public Sub New(Optional ByVal Ini As String = "U_Printer_kisyu=0" & vbLf & "U_Other_Reset_Date=2000/01/01")
        Dir = Path.Combine(Path.GetTempPath(), "draririx-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        ' The current directory is shared by the whole process, and the settings, data files and
        ' PrinterLog.txt are all relative to it. This is why test parallelization is disabled
        ' above.
        Environment.CurrentDirectory = Dir
        Environment.SetEnvironmentVariable("BT_STANDIN_DIR", Path.Combine(Dir, "bt"))
        If Ini IsNot Nothing Then
            File.WriteAllText(Path.Combine(Dir, DrariRix.Ini_File), Ini)
        End If
        ' DefaultDevice is shared module state that survives between tests in one process.
        ' Resetting it makes this test's first print search for a printer again.
        DrariRix.DefaultDevice = False
        UiThread = New Thread(AddressOf DrariRix.Form_Menu.Main)
        UiThread.SetApartmentState(ApartmentState.STA)
        UiThread.Start()
        Assert.True(WaitFor(Function()
                                ' A visible form with MsgWin set means Load has already run.
                                Form = Application.OpenForms.OfType(Of DrariRix.Form_Menu).FirstOrDefault(Function(f) f.Visible AndAlso f.MsgWin IsNot Nothing)
                                Return Form IsNot Nothing
                            End Function, 20), "Form_Menu did not start")
    End Sub

    ''' <summary>Starts a printer stand-in; its received bytes go to the file it returns.</summary>
    Public Function StartPrinter(ByVal Model As Integer, Optional ByVal Status As Integer = 0) As String
        ' Names follow the number of printers started, so the first is printer0.bin and the next
        ' printer1.bin.
        Dim Received As String = Path.Combine(Dir, "printer" & Printers.Count & ".bin")
        Dim Info As New ProcessStartInfo("mono", String.Format("""{0}"" {1} {2} ""{3}""", Path.Combine(BinDir, "Printer.exe"), Model, Status, Received))
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True
        Info.EnvironmentVariables.Remove("LD_PRELOAD")
        Printers.Add(Process.Start(Info))
        Printers.Last().StandardOutput.ReadLine()
        Return Received
    End Function

    ''' <summary>Presses a menu button and waits until its job is over, answering message boxes.</summary>
    Public Sub Press(ByVal Button As Button)
        ' The job runs inside the click handler on the UI thread, so the wait handle signals only
        ' when the job is over. Boxes answers any message boxes shown meanwhile.
        Dim Job As IAsyncResult = Form.BeginInvoke(New MethodInvoker(AddressOf Button.PerformClick))
        Assert.True(Job.AsyncWaitHandle.WaitOne(120000), "the job did not end")
    End Sub

    ''' <summary>Runs on the program's own thread.</summary>
    Public Sub OnUi(ByVal Action As MethodInvoker)
        Form.Invoke(Action)
    End Sub

    Public Function Log() As String
        Return File.ReadAllText(Path.Combine(Dir, "PrinterLog.txt"))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If UiThread.IsAlive Then
            ' Closing is queued on the UI thread. Closing the main form ends Application.Run, so
            ' the thread exits.
            Form.BeginInvoke(New MethodInvoker(AddressOf Form.Close))
            UiThread.Join(10000)
        End If
        Boxes.Dispose()
        For Each p As Process In Printers
            If Not p.HasExited Then
                p.Kill()
                p.WaitForExit()
            End If
        Next
        Directory.Delete(Dir, True)
    End Sub
End Class

Public Module Slip
    Public ReadOnly ShiftJis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>What the printer stand-in received, as text.</summary>
    Public Function Received(ByVal File As String) As String
        Return ShiftJis.GetString(IO.File.ReadAllBytes(File))
    End Function

    Public Function Count(ByVal Text As String, ByVal Part As String) As Integer
        ' Counts non-overlapping occurrences by how much removing them shortens the text. For Text
        ' "abab" and Part "ab", (4 - 0) \ 2 = 2.
        Return (Text.Length - Text.Replace(Part, "").Length) \ Part.Length
    End Function
End Module

Public Module Waiting
    ''' <summary>True once the condition holds, False when the seconds run out first.</summary>
    Public Function WaitFor(ByVal Condition As Func(Of Boolean), ByVal Seconds As Double) As Boolean
        Dim Until As Date = Now.AddSeconds(Seconds)
        ' The condition is checked before the deadline, so it is tested at least once even when
        ' Seconds is 0. After that it is polled every 50 ms.
        Do Until Condition()
            If Now > Until Then
                Return False
            End If
            Thread.Sleep(50)
        Loop
        Return True
    End Function
End Module
