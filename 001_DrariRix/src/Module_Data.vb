Imports System.IO

''' <summary>
''' Slip data read by Module_Print. The input screens that fill it are not part of this program:
''' the menu buttons read it from two UTF-8 comma-separated files in the current folder.
''' Tana_File: line 1 date (yyyyMMdd),person,location 1,location 2; then code,name,quantity,amount.
''' Nyuka_File: line 1 date,person,slip number; lines M,line number,code,name,planned,received and
''' lines P,line number,entered,actual.
''' </summary>
Module Module_Data
    Public Const Tana_File As String = "Tanaoroshi.csv"
    Public Const Nyuka_File As String = "NyukaKenpin.csv"

    '棚卸入力 (明細は 1 ～ Meisai_Cnt)
    Public Head_YMD As String
    Public Head_Person As String
    Public Head_Location1 As String
    Public Head_Location2 As String
    Public Meisai_Cnt As Integer
    Public Data_Syohin_Cd() As String
    Public Data_Syohin_Nm() As String
    Public Data_Syohin_Suryo() As Integer
    Public Data_Syohin_Kingak() As Integer

    '入荷検品 (明細は 0 ～ N_Meisai_Cnt、入力は 0 ～ Wk_P_Cnt)
    Public N_Head_YMD As String
    Public N_Head_Person As String
    Public N_Head_DenNo As String
    Public N_Meisai_Cnt As Integer
    Public Wk_MeisaiNo() As Integer
    Public Wk_Syohin_Cd() As String
    Public Wk_Syohin_Nm() As String
    Public Wk_Yotei_Su() As Integer
    Public Wk_Nyuka_Su() As Integer
    Public Wk_P_Cnt As Integer
    Public Wk_MeisaiNo_P() As Integer
    Public Wk_Nyuka_Su_P() As Integer
    Public Wk_Jisseki_Su_P() As Integer

    ''' <summary>Fills the inventory slip data and Total_Kingak. False when the file is missing.</summary>
    Public Function Tana_Data_Read() As Boolean
        Dim Lines() As String = Data_Read(Tana_File)
        Dim f() As String
        If Lines Is Nothing Then
            Return False
        End If
        f = Lines(0).Split(","c)
        Head_YMD = f(0)
        Head_Person = f(1)
        Head_Location1 = f(2)
        Head_Location2 = f(3)
        Meisai_Cnt = Lines.Length - 1
        ReDim Data_Syohin_Cd(Meisai_Cnt)
        ReDim Data_Syohin_Nm(Meisai_Cnt)
        ReDim Data_Syohin_Suryo(Meisai_Cnt)
        ReDim Data_Syohin_Kingak(Meisai_Cnt)
        Total_Kingak = 0
        For i = 1 To Meisai_Cnt
            f = Lines(i).Split(","c)
            Data_Syohin_Cd(i) = f(0)
            Data_Syohin_Nm(i) = f(1)
            Data_Syohin_Suryo(i) = CInt(f(2))
            Data_Syohin_Kingak(i) = CInt(f(3))
            Total_Kingak += Data_Syohin_Kingak(i)
        Next
        Return True
    End Function

    ''' <summary>Fills the goods-receipt slip data. False when the file is missing.</summary>
    Public Function Nyuka_Data_Read() As Boolean
        Dim Lines() As String = Data_Read(Nyuka_File)
        Dim f() As String
        If Lines Is Nothing Then
            Return False
        End If
        f = Lines(0).Split(","c)
        N_Head_YMD = f(0)
        N_Head_Person = f(1)
        N_Head_DenNo = f(2)
        N_Meisai_Cnt = -1
        Wk_P_Cnt = -1
        ReDim Wk_MeisaiNo(Lines.Length)
        ReDim Wk_Syohin_Cd(Lines.Length)
        ReDim Wk_Syohin_Nm(Lines.Length)
        ReDim Wk_Yotei_Su(Lines.Length)
        ReDim Wk_Nyuka_Su(Lines.Length)
        ReDim Wk_MeisaiNo_P(Lines.Length)
        ReDim Wk_Nyuka_Su_P(Lines.Length)
        ReDim Wk_Jisseki_Su_P(Lines.Length)
        For i = 1 To Lines.Length - 1
            f = Lines(i).Split(","c)
            If f(0) = "M" Then
                N_Meisai_Cnt += 1
                Wk_MeisaiNo(N_Meisai_Cnt) = CInt(f(1))
                Wk_Syohin_Cd(N_Meisai_Cnt) = f(2)
                Wk_Syohin_Nm(N_Meisai_Cnt) = f(3)
                Wk_Yotei_Su(N_Meisai_Cnt) = CInt(f(4))
                Wk_Nyuka_Su(N_Meisai_Cnt) = CInt(f(5))
            ElseIf f(0) = "P" Then
                Wk_P_Cnt += 1
                Wk_MeisaiNo_P(Wk_P_Cnt) = CInt(f(1))
                Wk_Nyuka_Su_P(Wk_P_Cnt) = CInt(f(2))
                Wk_Jisseki_Su_P(Wk_P_Cnt) = CInt(f(3))
            End If
        Next
        Return True
    End Function

    ''' <summary>The file's non-empty lines, or Nothing with a message when it is missing.</summary>
    Private Function Data_Read(ByVal FileName As String) As String()
        If Not File.Exists(FileName) Then
            MsgBox_K("データファイル " & FileName & " がありません。")
            Return Nothing
        End If
        Return Array.FindAll(File.ReadAllLines(FileName, System.Text.Encoding.UTF8), Function(s) s.Trim() <> "")
    End Function

End Module
