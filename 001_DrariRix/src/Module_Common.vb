Imports System.IO

''' <summary>
''' Shared helpers and settings. The settings file is a plain key=value file in the current folder,
''' where PrinterLog.txt also goes. Get_Ini reads it at start; Set_Ini writes the U_ settings back.
''' </summary>
Module Module_Common
    Public Const Ini_File As String = "Setting.ini"

    ''' <summary>Printer model: 0 uses the *_Tec functions, 1 the *_Sato functions.</summary>
    Public U_Printer_kisyu As Integer
    ''' <summary>Date (yyyy/MM/dd) of the last reset started with the power button, as saved.</summary>
    Public U_Other_Reset_Date As String = ""
    Public Other_Reset_Date As String = ""

    ''' <summary>Shows the message box and returns the answer.</summary>
    Public Function MsgBox_K(ByVal Prompt As Object, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As Object = Nothing) As MsgBoxResult
        Return MsgBox(Prompt, Buttons, Title)
    End Function

    ''' <summary>1: wait cursor on, 0: off.</summary>
    Public Sub Mous_Disp(ByVal Flg As Integer)
        If Flg = 1 Then
            Cursor.Current = Cursors.WaitCursor
        Else
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>Reads the settings file; a missing file or key leaves model 0 and no reset date.</summary>
    Public Sub Get_Ini()
        Dim p As Integer
        U_Printer_kisyu = 0
        U_Other_Reset_Date = ""
        If File.Exists(Ini_File) Then
            For Each Line As String In File.ReadAllLines(Ini_File)
                p = Line.IndexOf("="c)
                If p > 0 Then
                    Select Case Line.Substring(0, p).Trim()
                        Case "U_Printer_kisyu"
                            U_Printer_kisyu = CInt(Val(Line.Substring(p + 1)))
                        Case "U_Other_Reset_Date"
                            U_Other_Reset_Date = Line.Substring(p + 1).Trim()
                    End Select
                End If
            Next
        End If
        Other_Reset_Date = U_Other_Reset_Date
    End Sub

    Public Sub Set_Ini()
        File.WriteAllLines(Ini_File, New String() {"U_Printer_kisyu=" & U_Printer_kisyu, "U_Other_Reset_Date=" & U_Other_Reset_Date})
    End Sub

End Module
