' Wraps Windows CE coredll.dll calls to bring a form to the front and to set the system clock.
' GetHWnd finds a form's native handle by briefly giving it mouse capture, and SetForeground
' passes that handle to SetForegroundWindow. SetSystemTime copies a Date into the SYSTEMTIME
' structure and hands it to the native call.
Imports System.Runtime.InteropServices
Imports System.Diagnostics.CodeAnalysis

''' <summary>
''' Win32 interop operations.
''' </summary>
<AttributeUsage(AttributeTargets.Method), ComVisible(False)> _
Public Class WinApi

    Private Declare Function SetCapture Lib "coredll.dll" Alias "SetCapture" (ByVal hWnd As IntPtr) As IntPtr
    Private Declare Function GetCapture Lib "coredll.dll" Alias "GetCapture" () As IntPtr
    Private Declare Function SetForegroundWindow Lib "coredll.dll" (ByVal hwnd As IntPtr) As Boolean

    ''' <summary>
    ''' Give the focus to a window
    ''' </summary>
    ''' <param name="ctrl">The window to be set focus on</param>
    ''' <remarks>This work even if the app is not realy the primary app. (event from other dotnet)</remarks>
    Public Shared Sub SetForeground(ByVal ctrl As Form)
        Dim hWnd As IntPtr = GetHWnd(ctrl)

        SetForegroundWindow(hWnd)
    End Sub
    ''' <summary>
    ''' Reads the form's handle as the capture owner while the form holds capture. It then hands
    ''' capture back to whichever window held it before.
    ''' </summary>
    Public Shared Function GetHWnd(ByVal ctrl As Form) As IntPtr
        Dim previousCapture As IntPtr = GetCapture()

        ctrl.Capture = True
        Dim hWnd As IntPtr = GetCapture()
        ctrl.Capture = False


        SetCapture(previousCapture)

        Return hWnd
    End Function

    <Runtime.InteropServices.DllImport("coredll.dll", SetLastError:=False)> _
    Private Shared Function SetSystemTime(ByRef time As SYSTEMTIME) As Boolean
    End Function
    ''' <summary>
    ''' Sequential layout with eight Shorts in this order matches the native SYSTEMTIME, so
    ''' reordering fields would put values in the wrong slots.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SYSTEMTIME
        Public year As Short
        Public month As Short
        Public dayOfWeek As Short
        Public day As Short
        Public hour As Short
        Public minute As Short
        Public second As Short
        Public milliseconds As Short
    End Structure
    Public Shared Sub SetSystemTime(ByVal dt As Date)
        Dim Time As SYSTEMTIME = New SYSTEMTIME()

        ' Each field is copied as given, with no conversion to UTC, which the native call expects.
        Time.year = CType(dt.Year, Int16)
        Time.month = CType(dt.Month, Int16)
        Time.dayOfWeek = CType(dt.DayOfWeek, Int16)
        Time.day = CType(dt.Day, Int16)
        Time.hour = CType(dt.Hour, Int16)
        Time.minute = CType(dt.Minute, Int16)
        Time.second = CType(dt.Second, Int16)
        Time.milliseconds = CType(dt.Millisecond, Int16)

        SetSystemTime(Time)
    End Sub

End Class
