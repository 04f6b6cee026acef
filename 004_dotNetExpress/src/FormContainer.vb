' When the form closes, it asks the hosted reference window for pending modified and removed items
' and lets the user decide what happens to them. A Yes/No/Cancel prompt appears only when there
' are modified items. Yes applies both lists, Cancel keeps the form open, and No closes the form
' without applying anything.
Imports System.Windows.Forms
Imports System.Collections.ObjectModel

Public Class FormContainer
    Private Sub FormContainer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Utils.FromZRX.LoadRes(306, "Reference Manager")
    End Sub

    Private Sub FormContainer_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim modifiedItemList As New ObservableCollection(Of dotNetExpress.ObjectDatas)
        Dim RemovedItemList As New List(Of String)
        ' The hosted child is cast to RefWindow, so the element host is expected to hold that
        ' window.
        Dim RefW As dotNetExpress.RefWindow = Me.EHost.Child
        RefW.findChanges(modifiedItemList, RemovedItemList)
        ' Removals alone do not raise the prompt, because only the count of modified items is
        ' checked.
        If modifiedItemList.Count <> 0 Then
            Dim result As System.Windows.Forms.DialogResult

            Dim sQuestion As String = Utils.FromZRX.LoadRes(251, "Would you like to apply the unsaved changes?")
            ' The WPF result is cast straight to the WinForms enum; this works because Yes, No and
            ' Cancel have the same numeric values in both.
            result = CType(System.Windows.MessageBox.Show(sQuestion, Utils.FromZRX.LoadRes(306, "Reference Manager"), System.Windows.MessageBoxButton.YesNoCancel), System.Windows.Forms.DialogResult)
            If result = System.Windows.Forms.DialogResult.Yes Then
                RefW.applyAllChanges(modifiedItemList, RemovedItemList)
            ElseIf result = System.Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
            End If
        End If
    End Sub
End Class
