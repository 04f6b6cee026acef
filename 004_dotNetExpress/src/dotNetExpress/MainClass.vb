' Registers three modal commands under the DOTNETEXPRESS group. GEIn and RefManager each put a
' control into a host form's Child, link the control back through m_Container, show the form
' modally and dispose of it afterwards. SuperHatch shows MainDlg and then restores the UCS.
Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.Geometry
Imports EvnoTec.ZaldeLix.Runtime
Imports EvnotecApp = EvnoTec.ZaldeLix.ApplicationServices.Application

Namespace dotNetExpress
Public Class MainClass

    <EvnoTec.ZaldeLix.Runtime.CommandMethod("DOTNETEXPRESS", "GEIn", CommandFlags.Modal)> _
    Public Sub ImportGE()
        Dim ge As New GEViewer()
        ' A viewer that failed to start ends the command before any window is created.
        If Not ge.isGeStarted Then Exit Sub

        Dim gt As New GeContainer()
        ge.m_Container = gt
        gt.Host1.Child = ge
        gt.ShowInTaskbar = False

        EvnotecApp.ShowModalDialog(gt)
        gt.Dispose()
        ge = Nothing
        Utils.FromZRX.FlushDisplay()
    End Sub

    <EvnoTec.ZaldeLix.Runtime.CommandMethod("DOTNETEXPRESS", "RefManager", CommandFlags.Modal)> _
    Public Sub mainRef()
        Dim w As New RefWindow()

        Dim ft = New FormContainer()
        w.m_Container = ft
        ft.EHost.Child = w
        ft.ShowInTaskbar = False

        EvnotecApp.ShowModalDialog(ft)
        ft.Dispose()
        w = Nothing
    End Sub
    <EvnoTec.ZaldeLix.Runtime.CommandMethod("DOTNETEXPRESS", "SuperHatch", CommandFlags.Modal)> _
    Public Sub SuperHatch()
        Dim doc As Document = EvnotecApp.DocumentManager.MdiActiveDocument
        Dim ucs As Matrix3d = doc.Editor.CurrentUserCoordinateSystem
        Dim zt As New MainDlg()
        EvnotecApp.ShowModalWindow(zt)
        zt = Nothing
        ' Puts back the UCS saved before the dialog, undoing any change the dialog made to it.
        doc.Editor.CurrentUserCoordinateSystem = ucs
    End Sub
End Class
End Namespace
