' STAND-IN for the handheld's framework Microsoft.WindowsCE.Forms (MessageWindow, Message), which
' cannot be had here. The handheld's power button and battery sensor cannot be had either: while a
' MessageWindow exists, key F9 stands for the power button (the device resuming) and key F12 for
' the battery running low. Each is sent as WM_POWERBROADCAST to every MessageWindow after the key's
' own handling.
Imports System.Threading

Namespace Global.Microsoft.WindowsCE.Forms

    Public Structure Message
        Public HWnd As IntPtr
        Public Msg As Integer
        Public WParam As IntPtr
        Public LParam As IntPtr

        Public Shared Function Create(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wparam As IntPtr, ByVal lparam As IntPtr) As Message
            Dim m As Message
            m.HWnd = hWnd
            m.Msg = msg
            m.WParam = wparam
            m.LParam = lparam
            Return m
        End Function
    End Structure

    Public Class MessageWindow
        Implements IDisposable

        Private Const PowerKey As Keys = Keys.F9
        Private Const BatteryLowKey As Keys = Keys.F12
        Private Const WM_KEYDOWN As Integer = &H100
        Private Const WM_POWERBROADCAST As Integer = &H218
        Private Const PBT_APMRESUMESUSPEND As Integer = &H7
        Private Const PBT_APMBATTERYLOW As Integer = &H9

        Private Shared ReadOnly Windows As New List(Of MessageWindow)
        Private Shared LastHandle As Integer = &H1000
        Private Shared Filter As KeyFilter

        Private ReadOnly m_Hwnd As IntPtr
        Private ReadOnly Context As SynchronizationContext

        Public Sub New()
            ' Handles here are numbers from a counter starting above &H1000, not OS window handles
            ' as in the real class, so only this stub's SendMessage can resolve them.
            m_Hwnd = New IntPtr(Interlocked.Increment(LastHandle))
            Context = SynchronizationContext.Current
            SyncLock Windows
                Windows.Add(Me)
                If Filter Is Nothing Then
                    Filter = New KeyFilter()
                    Application.AddMessageFilter(Filter)
                End If
            End SyncLock
        End Sub

        Public ReadOnly Property Hwnd() As IntPtr
            Get
                Return m_Hwnd
            End Get
        End Property

        Protected Overridable Sub WndProc(ByRef m As Message)
        End Sub

        ''' <summary>Hands the message to the window whose Hwnd it names.</summary>
        Public Shared Sub SendMessage(ByRef m As Message)
            Dim Target As MessageWindow
            Dim hWnd As IntPtr = m.HWnd
            SyncLock Windows
                Target = Windows.Find(Function(w) w.m_Hwnd = hWnd)
            End SyncLock
            ' A handle that names no live MessageWindow is dropped silently here, whereas the real
            ' SendMessage passes any handle to the OS.
            If Target IsNot Nothing Then
                Target.WndProc(m)
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock Windows
                Windows.Remove(Me)
            End SyncLock
        End Sub

        Private Shared Sub Broadcast(ByVal PowerEvent As Integer)
            Dim Targets() As MessageWindow
            SyncLock Windows
                Targets = Windows.ToArray()
            End SyncLock
            For Each w As MessageWindow In Targets
                Dim Target As MessageWindow = w
                Dim Send As SendOrPostCallback = Sub(state)
                                                     Dim m As Message = Message.Create(Target.m_Hwnd, WM_POWERBROADCAST, New IntPtr(PowerEvent), IntPtr.Zero)
                                                     SendMessage(m)
                                                 End Sub
                If Target.Context IsNot Nothing Then
                    Target.Context.Post(Send, Nothing)
                End If
            Next
        End Sub

        Private Class KeyFilter
            Implements IMessageFilter

            Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements IMessageFilter.PreFilterMessage
                If m.Msg = WM_KEYDOWN Then
                    Select Case CType(m.WParam.ToInt32(), Keys)
                        Case PowerKey
                            Broadcast(PBT_APMRESUMESUSPEND)
                        Case BatteryLowKey
                            Broadcast(PBT_APMBATTERYLOW)
                    End Select
                End If
                Return False
            End Function
        End Class
    End Class

End Namespace
