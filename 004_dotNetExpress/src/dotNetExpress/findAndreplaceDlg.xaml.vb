' Provides the WPF content of a find-and-replace dialog shown inside the findAndreplaceDlgCon
' form. Replace_Container must be set before a button is pressed. The user fills a find path and a
' replacement path by typing or browsing. Replace All accepts the dialog only when both paths are
' non-empty existing directories; it copies them into OfolderPath and RfolderPath and sets the
' form's DialogResult to OK.
Imports System.IO
Imports System.Windows.Forms
Imports System.Windows.MessageBox
Imports System.Windows
Imports Microsoft.Win32
Namespace dotNetExpress
Public Class findAndreplaceDlg
    Public Replace_Container As Global.dotNetExpress.findAndreplaceDlgCon
    ''' <summary>
    ''' RfolderPath receives the replacement path box, and OfolderPath receives the find path box.
    ''' </summary>
    Public RfolderPath, OfolderPath As String
    Private Sub initRes()
        tbFind.Text = Utils.FromZRX.LoadRes(303, "Find saved path:")
        tbReplace.Text = Utils.FromZRX.LoadRes(304, "Replace with:")
        Replace_All.Content = Utils.FromZRX.LoadRes(305, "Replace All")
        Cancel.Content = Utils.FromZRX.LoadRes(143, "Cancel")
    End Sub
    Public Sub New()
        InitializeComponent()
        initRes()
    End Sub

    Private Sub Replace_All_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Replace_All.Click
        RfolderPath = ReplacePath.Text
        OfolderPath = FindPath.Text
        ' Both paths are required; if either is empty, the "specify the path" message is shown and
        ' the dialog stays open.
        If RfolderPath <> "" And OfolderPath <> "" Then
            ' Both folders must exist on disk; if only one exists, it is rejected the same way as
            ' if neither did.
            If Directory.Exists(RfolderPath) And Directory.Exists(OfolderPath) Then
                Replace_Container.DialogResult = System.Windows.Forms.DialogResult.OK
                Replace_Container.Close()
            Else
                MsgBox(Utils.FromZRX.LoadRes(297, "Specified path is not existed."), vbOKOnly, Utils.FromZRX.LoadRes(306, "Reference Manager"))
            End If
        Else
            MsgBox(Utils.FromZRX.LoadRes(298, "Please specify the path!"), vbOKOnly, Utils.FromZRX.LoadRes(306, "Reference Manager"))
        End If
    End Sub

    Private Sub BrowseFind_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BrowseFind.Click
        Dim foldbrowsedlg As New System.Windows.Forms.FolderBrowserDialog
        foldbrowsedlg.Description = Utils.FromZRX.LoadRes(299, "Browse for Folder")
        foldbrowsedlg.ShowNewFolderButton = False
        ' Browsing for the find path starts at the folder already typed, or at the desktop root
        ' when the box is empty.
        If FindPath.Text <> "" Then
            foldbrowsedlg.SelectedPath = FindPath.Text
        Else
            foldbrowsedlg.RootFolder = Environment.SpecialFolder.Desktop
        End If
        Dim res As System.Windows.Forms.DialogResult = foldbrowsedlg.ShowDialog
        If res = Windows.Forms.DialogResult.OK Then
            Dim sPath As String
            sPath = foldbrowsedlg.SelectedPath
            ' An empty selection leaves the find path unchanged.
            If sPath <> "" Then
                FindPath.Text = sPath
            End If
        End If
    End Sub

    Private Sub BrowseReplace_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BrowseReplace.Click
        Dim foldbrowsedlg As New System.Windows.Forms.FolderBrowserDialog
        foldbrowsedlg.Description = Utils.FromZRX.LoadRes(299, "Browse for Folder")
        foldbrowsedlg.ShowNewFolderButton = False
        ' Unlike the find browser, this one always starts at the desktop root and ignores any
        ' replacement path already typed.
        foldbrowsedlg.RootFolder = Environment.SpecialFolder.Desktop
        Dim res As System.Windows.Forms.DialogResult = foldbrowsedlg.ShowDialog
        If res = Windows.Forms.DialogResult.OK Then
            Dim sPath As String
            sPath = foldbrowsedlg.SelectedPath
            If sPath <> "" Then
                ReplacePath.Text = sPath
            End If
        End If
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Cancel.Click
        ' The form closes without an OK result, so the caller should treat the paths as not
        ' chosen.
        Replace_Container.Close()
    End Sub
End Class
End Namespace
