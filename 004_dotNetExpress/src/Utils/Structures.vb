' Plain value layouts: MSG holds a window message's handle, code, parameters, time and point, and
' RECT holds a position plus a width and height.
Namespace Utils
    Public Structure MSG
        Public HWND As IntPtr
        Public MESSAGE As UInteger
        Public WPARAM As IntPtr
        Public LPARAM As IntPtr
        Public Time As Long
        Public PT As Point
    End Structure

    Public Structure RECT
        Public X As Integer
        Public Y As Integer
        Public Width As Integer
        Public Height As Integer
    End Structure
End Namespace
