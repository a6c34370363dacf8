' Keeps one instance of the application per session by owning a named mutex, and lets a later
' instance hand over to the first. IsAlreadyRunning must be called first, and the module field
' keeps the mutex referenced after it returns. A later instance finds the other process's main
' window by process name. It then either restores and focuses that window or sends it a string
' through WM_COPYDATA, which the receiving window has to handle itself.
Imports System.Runtime.InteropServices

Public Module InstanceHelper
    Private appMutex As Threading.Mutex
    Private Const SW_RESTORE As Integer = 9
    Public Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure
    Public Const WM_COPYDATA As Integer = &H4A

    <DllImport("user32.dll", SetLastError:=True)>
    Private Function ShowWindow(hWnd As IntPtr, nCmdShow As Integer) As Boolean
    End Function
    <DllImport("user32.dll", SetLastError:=True)>
    Private Function SetForegroundWindow(hWnd As IntPtr) As Boolean
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Private Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As IntPtr, ByRef lParam As COPYDATASTRUCT) As IntPtr
    End Function

    Public Function IsAlreadyRunning() As Boolean
        Dim createdNew As Boolean
        ' With initiallyOwned True, the first caller gets createdNew True and owns the mutex; any
        ' later process that opens the same name gets False.
        appMutex = New Threading.Mutex(True, "ValtaRel_Instance", createdNew)
        Return Not createdNew
    End Function
    Public Function GetRunningInstanceWindow(processName As String) As IntPtr
        Dim current As Process = Process.GetCurrentProcess()
        For Each p As Process In Process.GetProcessesByName(processName)
            If p.Id <> current.Id Then
                ' Processes without a main window report a zero handle and are skipped, so the
                ' first other process that has a window is used.
                If p.MainWindowHandle <> IntPtr.Zero Then
                    Return p.MainWindowHandle
                End If
            End If
        Next
        Return IntPtr.Zero
    End Function
    Public Sub ActivateRunningInstance(processName As String)
        Dim hWnd As IntPtr = GetRunningInstanceWindow(processName)
        If hWnd = IntPtr.Zero Then Return
        ShowWindow(hWnd, SW_RESTORE)
        SetForegroundWindow(hWnd)
    End Sub
    Public Sub SendStringToRunningInstance(processName As String, text As String)
        Dim hWnd As IntPtr = GetRunningInstanceWindow(processName)
        If hWnd = IntPtr.Zero Then Return
        Dim lpData As IntPtr = Marshal.StringToHGlobalUni(text)
        Try
            Dim cds As COPYDATASTRUCT = New COPYDATASTRUCT()
            cds.dwData = IntPtr.Zero
            ' Byte count of the UTF-16 copy including its terminating null, e.g. "abc" gives (3 +
            ' 1) * 2 = 8.
            cds.cbData = (text.Length + 1) * 2
            cds.lpData = lpData
            SendMessage(hWnd, WM_COPYDATA, IntPtr.Zero, cds)
        Finally
            ' SendMessage blocks until the receiver has processed the message, so the buffer can
            ' be freed right after it returns.
            Marshal.FreeHGlobal(lpData)
        End Try
    End Sub
End Module
