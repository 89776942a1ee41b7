' STAND-IN for the handheld OS calls (Windows CE coredll: Sleep, GetFocus, SetFocus), which cannot
' be had here. GetFocus and SetFocus work on this program's own windows only.
Module CoreDll

    Public Sub Sleep(ByVal dwMilliseconds As Integer)
        System.Threading.Thread.Sleep(dwMilliseconds)
    End Sub

    ''' <summary>
    ''' Handle of the control that has the focus in the calling thread's windows, or IntPtr.Zero.
    ''' On the handheld a window hears of its deactivation while its control still has the focus;
    ''' under Mono the focus has already left, so while none of them has it, the control that holds
    ''' it in the first of them is given.
    ''' </summary>
    Public Function GetFocus() As IntPtr
        Dim Held As Control = Nothing
        For Each f As Form In Application.OpenForms
            If Not f.InvokeRequired Then
                Dim c As Control = f
                Do While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
                    c = CType(c, ContainerControl).ActiveControl
                Loop
                If c IsNot f Then
                    If c.Focused Then
                        Return c.Handle
                    End If
                    If Held Is Nothing Then
                        Held = c
                    End If
                End If
            End If
        Next
        If Held Is Nothing Then
            Return IntPtr.Zero
        End If
        Return Held.Handle
    End Function

    ''' <summary>Focuses the control with that handle; returns the handle that had the focus.</summary>
    Public Function SetFocus(ByVal hWnd As IntPtr) As IntPtr
        Dim Prev As IntPtr = GetFocus()
        Dim c As Control = Control.FromHandle(hWnd)
        If c IsNot Nothing Then
            c.Focus()
        End If
        Return Prev
    End Function

End Module
