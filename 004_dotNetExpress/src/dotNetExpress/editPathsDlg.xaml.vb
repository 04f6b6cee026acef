' Provides the WPF content of a path-editing dialog shown inside the editPathsDlgCon form. The
' caller must set Edit_Container before any button is pressed, because OK and Cancel close that
' form. The user either types or browses to a folder, or picks "apply from found path". OK records
' the choice in folderPath and bAppFromFoundPath and sets the form's DialogResult, and the caller
' reads those fields afterwards.
Imports System.IO
Imports System.Windows.Forms
Imports System.Windows
Imports Microsoft.Win32
Namespace dotNetExpress
Public Class editPathsDlg
    ''' <summary>
    ''' This holds the path box text when OK is pressed, and is only checked for existence when the
    ''' found-path option is off.
    ''' </summary>
    Public folderPath As String
    Public bAppFromFoundPath As Boolean = False
    ''' <summary>
    ''' It is the hosting WinForms form; OK sets its DialogResult and closes it.
    ''' </summary>
    Public Edit_Container As Global.dotNetExpress.editPathsDlgCon
    Private Sub initRes()
        tbPath.Text = Utils.FromZRX.LoadRes(300, "New saved path:")
        OK.Content = Utils.FromZRX.LoadRes(142, "OK")
        Cancel.Content = Utils.FromZRX.LoadRes(143, "Cancel")
        rbFromFound.Content = Utils.FromZRX.LoadRes(252, "Apply from found path")
    End Sub
    Public Sub New()
        InitializeComponent()
        initRes()
    End Sub
    Private Sub Browse_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Browse.Click
        Dim foldbrowsedlg As New System.Windows.Forms.FolderBrowserDialog
        foldbrowsedlg.Description = Utils.FromZRX.LoadRes(299, "Browse for Folder")
        foldbrowsedlg.ShowNewFolderButton = False
        ' Browsing starts at the folder already typed, or at the desktop root when the box is
        ' empty.
        If TarPath.Text <> "" Then
            foldbrowsedlg.SelectedPath = TarPath.Text
        Else
            foldbrowsedlg.RootFolder = Environment.SpecialFolder.Desktop
        End If
        Dim res As System.Windows.Forms.DialogResult = foldbrowsedlg.ShowDialog
        If res = Windows.Forms.DialogResult.OK Then
            Dim sPath As String
            sPath = foldbrowsedlg.SelectedPath
            ' An empty selection leaves the typed path unchanged.
            If sPath <> "" Then
                TarPath.Text = sPath
            End If
        End If
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OK.Click
        folderPath = TarPath.Text
        ' With the found-path option, the dialog closes with OK without validating the path, so
        ' folderPath may be empty.
        If rbFromFound.IsChecked = True Then
            bAppFromFoundPath = True
            Edit_Container.DialogResult = Windows.Forms.DialogResult.OK
            Edit_Container.Close()
        Else
            ' Otherwise the path must be non-empty and an existing directory, or a message is
            ' shown and the dialog stays open.
            If folderPath <> "" Then
                If Directory.Exists(folderPath) Then
                    Edit_Container.DialogResult = Windows.Forms.DialogResult.OK
                    Edit_Container.Close()
                Else
                    MsgBox(Utils.FromZRX.LoadRes(297, "Specified path is not existed."), vbOKOnly, Utils.FromZRX.LoadRes(306, "Reference Manager"))
                End If
            Else
                MsgBox(Utils.FromZRX.LoadRes(298, "Please specify the path!"), vbOKOnly, Utils.FromZRX.LoadRes(306, "Reference Manager"))
            End If
        End If


    End Sub


    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Cancel.Click
        ' The form closes without setting DialogResult to OK, so the caller sees a non-OK result.
        Edit_Container.Close()
    End Sub
End Class
End Namespace
