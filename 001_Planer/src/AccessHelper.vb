' Declares two user32 functions: bring a window to the foreground and set its show state.
Imports System.Runtime.InteropServices
Module AccessHelper
    <DllImport("user32.dll")>
    Public Function SetForegroundWindow(hWnd As IntPtr) As Boolean
    End Function
    <DllImport("user32.dll")>
    Public Function ShowWindow(hWnd As IntPtr, nCmdShow As Integer) As Boolean
    End Function

End Module
