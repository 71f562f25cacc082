Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Public Class IniFile

    '-----------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------
#Region " API宣言 "

    Private Declare Function GetPrivateProfileString Lib "KERNEL32" Alias "GetPrivateProfileStringA" ( _
        ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As System.Text.StringBuilder, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer

    'Nothing を渡す宣言は DllImport で (Declare の ByRef 文字列は Mono では Nothing を渡せない)
    <DllImport("KERNEL32", EntryPoint:="GetPrivateProfileStringA", CharSet:=CharSet.Ansi)> _
    Private Shared Function GetPrivateProfileStringB( _
        ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As IntPtr, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer
    End Function

    <DllImport("KERNEL32", EntryPoint:="WritePrivateProfileStringA", CharSet:=CharSet.Ansi)> _
    Private Shared Function WritePrivateProfileString( _
        ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpString As String, _
        ByVal lpFileName As String) As Integer
    End Function

    Private Declare Function GetPrivateProfileSectionNames Lib "KERNEL32" Alias "GetPrivateProfileSectionNamesA" ( _
        ByVal lpszReturnBuffer As IntPtr, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer


#End Region
    '-----------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------
#Region " INIに書き込み関数 "
    '-----------------------------------------------------------------------------------
    Public Shared Sub Wini( _
        ByVal SecN As String, _
        ByVal KeyN As String, _
        ByVal txt As String, _
        ByVal FN As String)

        If txt = "" Then txt = Nothing

        Dim result As Integer
        result = WritePrivateProfileString(SecN, KeyN, txt, FN)

        If result = 0 Then
            MsgBox(FN & vbCr & "への書き込みに失敗しました", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End If

    End Sub
#End Region


#Region " INIから読み込み関数 "

    Public Shared Function Gini( _
        ByVal SecN As String, _
        ByVal KeyN As String, _
        ByVal DefTxt As String, _
        ByVal FN As String) As String

        Dim n As Integer
        Dim p As System.Text.StringBuilder = New System.Text.StringBuilder("", 256)
        n = GetPrivateProfileString(SecN, KeyN, DefTxt, p, 256, FN)
        Gini = p.ToString

    End Function

    Public Sub ini_Del_SecN(ByVal SecN As String, ByVal FN As String)
        Wini(SecN, Nothing, Nothing, FN)
    End Sub

#End Region
    '-----------------------------------------------------------------------------------
#Region " Key Namesの取得関数 "
    '-----------------------------------------------------------------------------------


    Private Shared Function GiniKeyN0(ByVal Size As Integer, ByVal SecN As String, ByVal FN As String) As String()
        Dim n As Integer
        Dim p As IntPtr
        p = Marshal.AllocHGlobal(Size)
        n = GetPrivateProfileStringB(SecN, Nothing, Nothing, p, Size, FN)
        GiniKeyN0 = Buf2StrH(p, n)

        Marshal.FreeHGlobal(p)

    End Function

    Public Shared Function GiniKeyN(ByVal SecN As String, ByVal FN As String) As String()
        GiniKeyN = GiniKeyN0(1024, SecN, FN)
    End Function

    Public Shared Function GiniKeyN2(ByVal SecN As String, ByVal FN As String) As String()
        GiniKeyN2 = GiniKeyN0(2048, SecN, FN)
    End Function

#End Region
    '-----------------------------------------------------------------------------------
#Region " Sec Namesの取得関数 "
    '-----------------------------------------------------------------------------------
    Public Shared Function GiniSec(ByVal FN As String) As String()

        Dim n As Integer
        Dim p As IntPtr
        p = Marshal.AllocHGlobal(1024)
        n = GetPrivateProfileSectionNames(p, 1024, FN)
        GiniSec = Buf2StrH(p, n)

        Marshal.FreeHGlobal(p)

    End Function

#End Region
    '-----------------------------------------------------------------------------------
#Region " メモリ内容の空白区切り配列置き換え "
    '-----------------------------------------------------------------------------------
    Private Shared Function Buf2StrH(ByVal pt As IntPtr, ByVal Len As Integer) As String()

        Dim s As String
        Dim Buf() As Byte = New Byte((Len)) {}
        Dim i, c As Integer

        Marshal.Copy(pt, Buf, 0, Len)

        c = 0
        For i = 0 To Len
            If Buf(i) = 0 Then
                s = s & System.Text.Encoding.Default.GetString(Buf, c, i - c) & vbTab
                c = i + 1
            End If
        Next

        If Len > 0 Then
            s = Left(s, InStr(s, vbTab & vbTab) - 1)
            Buf2StrH = Split(s, vbTab)
        Else
            ReDim Buf2StrH(0)
            Buf2StrH = New String() {""}
        End If

    End Function

#End Region

End Class
