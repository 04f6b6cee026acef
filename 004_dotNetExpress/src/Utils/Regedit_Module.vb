' Reads and writes registry string values through the ANSI advapi32 functions, passing key handles
' as 32-bit integers. GetString opens a key, queries once for the value's type and size, then
' reads the value into a buffer of that size. SetString creates or opens the key and writes a
' REG_SZ value. Both methods close the handle they opened before returning.
Namespace Utils
    Module Regedit_Module

        Private Declare Function RegCreateKey Lib "advapi32.dll" Alias "RegCreateKeyA" _
       (ByVal hKey As Integer, ByVal lpSubKey As String, ByRef phkResult As Integer) _
       As Integer
        Private Declare Function RegOpenKey Lib "advapi32.dll" Alias "RegOpenKeyA" _
            (ByVal hKey As Integer, ByVal lpSubKey As String, ByRef phkResult As Integer) _
            As Integer
        Private Declare Function RegCloseKey Lib "advapi32.dll" _
            (ByVal hKey As Integer) As Integer
        Private Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" _
           (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, _
           ByVal lpData As String, ByVal cbData As Integer) As Integer
        Private Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" _
           (ByVal hKey As Integer, ByVal lpValueName As String, _
           ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
        ''' <summary>
        ''' Predefined root handle for the current user's hive, usable as the hKey argument to both
        ''' methods.
        ''' </summary>
        Public Const HKEY_CURRENT_USER As Integer = &H80000001

        Private Const REG_SZ As Short = 1
        Private Const REG_EXPAND_SZ As Short = 2
        Private Const ERROR_SUCCESS As Short = 0
        Public Function GetString(ByRef hKey As Integer, ByRef strPath As String, ByRef strValue As String) As String
            Dim Ret As Integer, lValueType As Integer, strBuf As String, lResult As Integer, lDataBufferSize As Integer
            Dim nullpos As Short
            Dim result As String = Nothing

            RegOpenKey(hKey, strPath, Ret)
            ' This first query passes a zero-sized buffer only to learn the value's type and the
            ' byte count needed.
            lResult = RegQueryValueEx(Ret, strValue, 0, lValueType, CStr(0), lDataBufferSize)
            ' For non-string types the read is skipped and GetString returns Nothing; it also
            ' returns Nothing when the second query fails.
            Select Case lValueType ' Search data types.
                Case REG_SZ, REG_EXPAND_SZ  ' For strings
                    strBuf = New String(" "c, lDataBufferSize)
                    lResult = RegQueryValueEx(Ret, strValue, 0, lValueType, strBuf, lDataBufferSize)
                    If lResult = 0 Then
                        ' The API writes a null-terminated string, so the text ends before the
                        ' first null: for "abc" plus a null in a 4-byte buffer, nullpos is 4 and
                        ' Left keeps 3 characters.
                        nullpos = CShort(InStr(strBuf, vbNullChar))
                        If nullpos > 0 Then
                            result = Left(strBuf, nullpos - 1)
                        Else
                            result = strBuf
                        End If
                    End If
            End Select
            RegCloseKey(Ret)
            Return result
        End Function
        Public Sub SetString(ByRef hKey As Integer, ByRef strPath As String, ByRef strValue As String, ByRef strdata As String)
            Dim keyhand As Integer
            RegCreateKey(hKey, strPath, keyhand)
            ' Type 1 is REG_SZ, and the data length passed is the string's character count.
            RegSetValueEx(keyhand, strValue, 0, 1, strdata, Len(strdata))
            RegCloseKey(keyhand)
        End Sub

    End Module
End Namespace
