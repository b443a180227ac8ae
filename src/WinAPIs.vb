Imports System.Runtime.InteropServices

' The user32.dll calls that Board makes, declared as Board makes them.
Public Class WinAPIs

    ''' <summary>
    ''' Sequential layout keeps the four fields in the order user32 lays out a RECT, so
    ''' GetWindowRect can fill this structure through its ByRef parameter.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure Rect
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer

        ''' <summary>
        ''' Right and Bottom are edges, not sizes, so the width is their difference: Left 100 and
        ''' Right 740 give 640.
        ''' </summary>
        Public ReadOnly Property Width() As Integer
            Get
                Return Right - Left
            End Get
        End Property

        ''' <summary>
        ''' Same rule as Width: Top 50 and Bottom 530 give a height of 480.
        ''' </summary>
        Public ReadOnly Property Height() As Integer
            Get
                Return Bottom - Top
            End Get
        End Property
    End Structure

    <DllImport("user32.dll")> _
    Public Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    <DllImport("user32.dll")> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' The handle comes as a HandleRef, which keeps its wrapper object alive until the call
    ''' returns; the Rect is only meaningful when the result is True.
    ''' </summary>
    <DllImport("user32.dll")> _
    Public Shared Function GetWindowRect(ByVal hWnd As HandleRef, ByRef lpRect As Rect) As Boolean
    End Function

    ''' <summary>
    ''' hWndInsertAfter picks the window's place in the z-order, and uFlags choose which of
    ''' position, size and z-order the call applies.
    ''' </summary>
    <DllImport("user32.dll")> _
    Public Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    End Function

    <DllImport("user32.dll")> _
    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' PrintWindow has the window draw itself into the device context hdcBlt; nFlags adjusts what
    ''' is drawn.
    ''' </summary>
    <DllImport("user32.dll")> _
    Public Shared Function PrintWindow(ByVal hWnd As IntPtr, ByVal hdcBlt As IntPtr, ByVal nFlags As Integer) As Boolean
    End Function

    <DllImport("user32.dll")> _
    Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    End Function

End Class
