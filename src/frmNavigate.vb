' Sends the text in TextBox1, followed by a carriage return, to another application's window. When
' Button1 is clicked, it finds a top-level window titled "Report Navigation" and then that
' window's first child window. It sends the text to that child as message 12.
Imports System.Runtime.InteropServices

Public Class FrmNavigate
    Structure CopyDataStruct
        Dim dwData As IntPtr
        Dim cbData As Integer
        Dim lpData As Integer
    End Structure

    ' Declare the WM_COPYDATA constant as defined under WinUser.h in  
    ' the Platform SDK, since .NET does not provide such constants. 
    Public Const WM_COPYDATA As Integer = &H4A

    ' Declare API functions 
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    Private Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hWnd1 As Integer, ByVal hWnd2 As Integer, ByVal lpsz1 As String, ByVal lpsz2 As String) As Integer

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Chr(13) adds a carriage return, so the text arrives ending in a carriage return.
        Dim strParam As String = TextBox1.Text + Chr(13)
        Dim myTarget As Integer
        Dim hWndNavigation As Integer
        hWndNavigation = FindWindow(vbNullString, "Report Navigation")
        ' With a zero hWnd2 and null class and title, FindWindowEx returns the first child window
        ' of the navigation window.
        myTarget = FindWindowEx(hWndNavigation, 0, vbNullString, vbNullString)
        ' If either lookup returns 0, nothing is sent.
        If hWndNavigation = 0 Or myTarget = 0 Then
            Exit Sub
        Else
            ' The wParam holds this form's handle. The string goes in lParam, marshalled as ANSI
            ' because of the SendMessageA alias.
            SendMessage(myTarget, 12, CInt(Me.Handle), strParam)
        End If
    End Sub
End Class
