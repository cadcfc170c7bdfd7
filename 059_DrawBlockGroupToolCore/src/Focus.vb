' Reads Win32 GUI state for the foreground thread and maps a window handle to the name of the
' process that owns it. GetForegroundInfo returns a filled GUITHREADINFO, and one of its handles,
' such as hwndFocus, can then be passed to GetFocusApplicationName.
Imports System.Runtime.InteropServices

Public Class Focus

    Private Declare Function apiGetGUIThreadInfo Lib "user32" Alias "GetGUIThreadInfo" (ByVal dwthreadid As Integer, ByRef lpguithreadinfo As GUITHREADINFO) As Integer
    Private Declare Function apiGetWindowThreadId Lib "user32" Alias "GetWindowThreadProcessId" (ByVal hWnd As Integer, ByVal lpdwProcessId As Integer) As Integer
    Private Declare Function apiGetWindowProcessId Lib "user32" Alias "GetWindowThreadProcessId" (ByVal hWnd As Integer, ByRef lpdwProcessId As Integer) As Integer

    Const Null As Long = 0&

    <StructLayout(LayoutKind.Sequential)>
    Structure RECT
        Dim rLeft As Integer
        Dim rTop As Integer
        Dim rRight As Integer
        Dim rBottom As Integer
    End Structure

    ''' <summary>
    ''' Sequential layout with IntPtr handle fields follows the field order and pointer size of the
    ''' native structure.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Structure GUITHREADINFO
        Dim cbSize As Integer
        Dim flags As Integer
        Dim hwndActive As IntPtr
        Dim hwndFocus As IntPtr
        Dim hwndCapture As IntPtr
        Dim hwndMenuOwner As IntPtr
        Dim hwndMoveSize As IntPtr
        Dim hwndCaret As IntPtr
        Dim rcCaret As RECT
    End Structure

    Public Shared Function GetForegroundInfo() As GUITHREADINFO
        Dim returnInfo As GUITHREADINFO

        ' GetGUIThreadInfo requires cbSize to hold the structure size before the call.
        returnInfo.cbSize = Marshal.SizeOf(returnInfo)
        ' A thread id of 0 makes GetGUIThreadInfo report on the foreground thread. The id here
        ' comes from GetWindowThreadProcessId called on window handle 0.
        Call apiGetGUIThreadInfo(apiGetWindowThreadId(0, 0), returnInfo)

        Return returnInfo
    End Function

    Public Shared Function GetFocusApplicationName(ByVal focusId As IntPtr) As String
        Dim intProcessId As Integer
        Call apiGetWindowProcessId(focusId, intProcessId)

        ' GetProcessById throws ArgumentException when no process with that id is running.
        Dim returnName As String = Process.GetProcessById(intProcessId).ProcessName
        Return returnName
    End Function

End Class
