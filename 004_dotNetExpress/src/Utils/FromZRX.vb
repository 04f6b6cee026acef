Imports EvnoTec.ZaldeLix.ApplicationServices

Namespace Utils
    ''' <summary>
    ''' Strings, help and display calls the plug-in makes into the host program.
    ''' </summary>
    Module FromZRX
        ''' <summary>
        ''' The host's localized text of string table entry id, or defaultText when the host has none.
        ''' The same id gives the same text for the whole run, because RefWindow compares stored labels
        ''' with fresh ones.
        ''' </summary>
        Public Function LoadRes(ByVal id As UInteger, ByVal defaultText As String) As String
            Dim text As String = Application.GetResourceString(id)
            If String.IsNullOrEmpty(text) Then
                Return defaultText
            End If
            Return text
        End Function

        ''' <summary>
        ''' Redraws the active drawing after a dialog changed it.
        ''' </summary>
        Public Sub FlushDisplay()
            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            If doc IsNot Nothing Then
                doc.Editor.UpdateScreen()
            End If
        End Sub

        ''' <summary>
        ''' Opens the help file at a topic.
        ''' </summary>
        Public Function zcedHelp(ByVal helpFile As String, ByVal topic As String, ByVal command As Integer) As Integer
            System.Windows.Forms.Help.ShowHelp(Nothing, helpFile, System.Windows.Forms.HelpNavigator.KeywordIndex, topic)
            Return 0
        End Function

        ''' <summary>
        ''' Registry key under HKEY_CURRENT_USER where the earth viewer import keeps its settings.
        ''' </summary>
        Public Function getConfigPath() As String
            Return "Software\EvnoTec\ZaldeLix\dotNetExpress"
        End Function

        ''' <summary>
        ''' True when the computer has a connection to the internet.
        ''' </summary>
        Public Declare Function InternetGetConnectedState Lib "wininet.dll" (ByRef lpdwFlags As Integer, ByVal dwReserved As Integer) As Boolean
    End Module
End Namespace
