' STAND-IN for the handheld OS calls (Windows CE coredll: Sleep, GetFocus, SetFocus), which cannot
' be had here. GetFocus and SetFocus work on this program's own windows only.
Module CoreDll

    Public Sub Sleep(ByVal dwMilliseconds As Integer)
        System.Threading.Thread.Sleep(dwMilliseconds)
    End Sub

    ''' <summary>Handle of the control that has the focus, or IntPtr.Zero.</summary>
    Public Function GetFocus() As IntPtr
        For Each f As Form In Application.OpenForms
            Dim c As Control = f
            Do While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
                c = CType(c, ContainerControl).ActiveControl
            Loop
            If c IsNot f AndAlso c.Focused Then
                Return c.Handle
            End If
        Next
        Return IntPtr.Zero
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
