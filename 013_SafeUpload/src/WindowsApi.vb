Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Public Class WindowsApi

    ''' <summary>
    ''' Sequential layout keeps the field order the native call expects.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure FLASHWINFO
        Public cbSize As UInteger
        Public hwnd As IntPtr
        Public dwFlags As FlashWindowFlags
        Public uCount As UInteger
        Public dwTimeout As UInteger
    End Structure

    <Flags>
    Public Enum FlashWindowFlags As UInteger
        ''' <summary>
        ''' Stop flashing. The system restores the window to its original state.
        ''' </summary>
        FLASHW_STOP = 0
        ''' <summary>
        ''' Flash the window caption.
        ''' </summary>
        FLASHW_CAPTION = 1
        ''' <summary>
        ''' Flash the taskbar button.
        ''' </summary>
        FLASHW_TRAY = 2
        ''' <summary>
        ''' Flash both the window caption and taskbar button.
        ''' This is equivalent to setting the FLASHW_CAPTION Or FLASHW_TRAY flags.
        ''' </summary>
        FLASHW_ALL = 3
        ''' <summary>
        ''' Flash continuously, until the FLASHW_STOP flag is set.
        ''' </summary>
        FLASHW_TIMER = 4
        ''' <summary>
        ''' Flash continuously until the window comes to the foreground.
        ''' </summary>
        FLASHW_TIMERNOFG = 12
    End Enum

    <DllImport("User32", EntryPoint:="FlashWindowEx", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function FlashWindowEx(ByRef fwInfo As FLASHWINFO) As Boolean
    End Function

    ''' <summary>
    ''' With both flags False and a nonzero count, dwFlags stays 0, which is FLASHW_STOP and ends
    ''' any flashing.
    ''' </summary>
    Public Shared Function FlashWindow(ByRef handle As IntPtr, FlashTitleBar As Boolean, FlashTray As Boolean, FlashCount As Integer) As Boolean
        ' A zero handle returns False without calling the API.
        If handle = Nothing Then Return False
        Try
            Dim FlashInfo As New FLASHWINFO
            FlashInfo.hwnd = handle
            ' Flash the title
            If FlashTitleBar Then FlashInfo.dwFlags = FlashInfo.dwFlags Or FlashWindowFlags.FLASHW_CAPTION
            ' Flash the Taskbar
            If FlashTray Then FlashInfo.dwFlags = FlashInfo.dwFlags Or FlashWindowFlags.FLASHW_TRAY
            ' Set number of times to flash
            FlashInfo.uCount = CUInt(FlashCount)
            ' A count of 0 means flash until the window comes to the foreground; FLASHW_TIMERNOFG
            ' (12) includes the FLASHW_TIMER bit (4).
            If FlashCount = 0 Then FlashInfo.dwFlags = FlashInfo.dwFlags Or FlashWindowFlags.FLASHW_TIMERNOFG
            ' Rate of flash. 0 will use systems default
            FlashInfo.dwTimeout = 0
            ' Size of this structure in bytes
            FlashInfo.cbSize = CUInt(Marshal.SizeOf(FlashInfo))
            ' Flash it
            Return FlashWindowEx(FlashInfo)
        Catch ex As Exception
            ' A negative FlashCount makes CUInt throw an OverflowException, which lands here and
            ' returns False.
            Return False
        End Try
    End Function
End Class
