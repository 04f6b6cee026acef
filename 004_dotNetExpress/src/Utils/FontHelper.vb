' Resolves a font family name to the path of its file in the system Fonts folder, and keeps
' name-to-path pairs in a shared table. getFontFileName returns a stored hit, or else scans the
' folder and asks getFontName to read each file's family name, stopping at the first match.
Imports System.IO
Imports System.Drawing.Text

Namespace Utils
    Public Class FontHelper

        ''' <summary>
        ''' Created on the first lookup and filled as files are scanned; when several files report
        ''' the same family name, the first one scanned is kept.
        ''' </summary>
        Private Shared mapFontFile As System.Collections.Hashtable = Nothing

        Public Shared Function getFontFileName(ByVal fontname As String) As String
            If mapFontFile Is Nothing Then
                mapFontFile = New System.Collections.Hashtable()
            ElseIf mapFontFile.Contains(fontname) Then
                Return CStr(mapFontFile.Item(fontname))
            End If

            Dim fontdir As String = getFontDir()

            Dim diFont As New DirectoryInfo(fontdir)
            Dim tmpfontname As String = ""
            Dim finfo As FileInfo
            For Each finfo In diFont.GetFiles()
                If Not finfo.Exists Then
                    Continue For
                End If
                tmpfontname = getFontName(finfo.FullName)
                If Not mapFontFile.Contains(tmpfontname) Then
                    mapFontFile.Add(tmpfontname, finfo.FullName)
                    ' Returning here leaves later files unscanned, so a later miss scans the
                    ' folder again and stores only names not yet in the table.
                    If fontname = tmpfontname Then
                        Return finfo.FullName
                    End If
                End If

            Next finfo

            ' An empty string means no file in the folder reported the requested name.
            Return ""

        End Function
        Private Shared Function getFontName(ByVal fontfilename As String) As String
            Using fonts As New PrivateFontCollection()
                Try
                    fonts.AddFontFile(fontfilename)
                Catch ex As Exception
                    ' Files that cannot be loaded as fonts report an empty name.
                    Return ""
                End Try
                Return fonts.Families(0).Name
            End Using
        End Function

        Public Shared Function getFontDir() As String
            ' The Fonts folder is taken as a sibling of the system folder, so C:\Windows\System32
            ' gives C:\Windows\Fonts.
            Dim dirinfo As DirectoryInfo = Directory.GetParent(Environment.GetFolderPath(Environment.SpecialFolder.System))
            Return System.IO.Path.Combine(dirinfo.FullName, "Fonts")
        End Function

    End Class
End Namespace
