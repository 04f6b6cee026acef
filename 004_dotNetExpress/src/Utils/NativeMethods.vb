Imports System.Runtime.InteropServices

Namespace Utils
    ''' <summary>
    ''' Win32 calls that place, size and capture the earth viewer's window.
    ''' </summary>
    Public NotInheritable Class NativeMethods
        ''' <summary>
        ''' Message numbers as defined by the Win32 headers, for PostMessage and SendMessage.
        ''' </summary>
        Public Const WM_COMMAND As Integer = &H111
        Public Const WM_PAINT As Integer = &HF
        Public Const WM_SIZE As Integer = &H5
        ''' <summary>The viewer's own registered repaint message.</summary>
        Public Const WM_QT_PAINT As Integer = &HC2DC
        ''' <summary>
        ''' The zero handle passed as hWndInsertAfter to SetWindowPos places the window at the top
        ''' of the Z order.
        ''' </summary>
        Public Shared ReadOnly HWND_TOP As IntPtr = IntPtr.Zero
        ''' <summary>
        ''' Makes SetWindowPos recompute the window frame, as needed after a style or parent change.
        ''' </summary>
        Public Const SWP_FRAMECHANGED As Integer = &H20

        ''' <summary>
        ''' Sequential layout keeps the field order of the Win32 RECT (left, top, right, bottom)
        ''' that the native calls fill by reference.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Private Structure NativeRect
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure

        ''' <summary>
        ''' Auto picks the ANSI or Unicode entry point; PostMessage queues the message and returns
        ''' at once, while SendMessage waits for the window procedure's result.
        ''' </summary>
        Public Declare Auto Function PostMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
        Public Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
        ''' <summary>
        ''' The show request is posted, so the call does not wait on a window of another thread.
        ''' </summary>
        Public Declare Function ShowWindowAsync Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
        Public Declare Function GetParent Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
        Public Declare Function SetParent Lib "user32.dll" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
        Public Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
        ''' <summary>
        ''' GetWindowDC, CreateCompatibleDC, CreateCompatibleBitmap, SelectObject and BitBlt form a
        ''' window capture; each DC and bitmap they return must be freed with ReleaseDC, DeleteDC or
        ''' DeleteObject.
        ''' </summary>
        Public Declare Function GetWindowDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
        Public Declare Function CreateCompatibleBitmap Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr
        Public Declare Function CreateCompatibleDC Lib "gdi32.dll" (ByVal hdc As IntPtr) As IntPtr
        Public Declare Function SelectObject Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal hgdiobj As IntPtr) As IntPtr
        Public Declare Function BitBlt Lib "gdi32.dll" (ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
        Public Declare Function DeleteDC Lib "gdi32.dll" (ByVal hdc As IntPtr) As Boolean
        Public Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean
        Public Declare Function ReleaseDC Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hdc As IntPtr) As Integer
        ''' <summary>
        ''' These native forms stay private; the public wrappers below turn the result into a RECT.
        ''' </summary>
        Private Declare Function NativeGetWindowRect Lib "user32.dll" Alias "GetWindowRect" (ByVal hWnd As IntPtr, ByRef lpRect As NativeRect) As Boolean
        Private Declare Function NativeGetClientRect Lib "user32.dll" Alias "GetClientRect" (ByVal hWnd As IntPtr, ByRef lpRect As NativeRect) As Boolean

        ''' <summary>Window position and size (RECT holds width and height, not right and bottom).</summary>
        Public Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef rect As RECT) As Boolean
            Dim r As NativeRect
            Dim ok As Boolean = NativeGetWindowRect(hWnd, r)
            ' On failure r keeps its zero fields, so rect becomes all zeros; only the return value
            ' says whether it holds real values.
            rect = ToRect(r)
            Return ok
        End Function

        ''' <summary>
        ''' For the client area Win32 reports Left and Top as 0, so X and Y are 0 and Width and
        ''' Height give the client size.
        ''' </summary>
        Public Shared Function GetClientRect(ByVal hWnd As IntPtr, ByRef rect As RECT) As Boolean
            Dim r As NativeRect
            Dim ok As Boolean = NativeGetClientRect(hWnd, r)
            rect = ToRect(r)
            Return ok
        End Function

        ''' <summary>
        ''' Example: Left 100, Top 50, Right 900, Bottom 650 give X 100, Y 50, Width 800, Height
        ''' 600.
        ''' </summary>
        Private Shared Function ToRect(ByVal r As NativeRect) As RECT
            Dim result As RECT
            result.X = r.Left
            result.Y = r.Top
            result.Width = r.Right - r.Left
            result.Height = r.Bottom - r.Top
            Return result
        End Function
    End Class
End Namespace
