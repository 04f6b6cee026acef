Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.EditorInput
Imports EvnoTec.ZaldeLix.Geometry
Imports EvnoTec.ZaldeLix.GraphicsInterface

''' <summary>
''' Rubber-band rectangle from the first corner to the cursor (the magenta window's other corner).
''' _curPt is the cursor in world coordinates.
''' </summary>
Public Class UCSGetCornerHelper
    Inherits DrawJig

    Public _curPt As Point3d
    Private ReadOnly _basePt As Point3d

    ''' <param name="basePt">First corner in UCS coordinates, as GetPoint gave it.</param>
    Public Sub New(ByVal basePt As Point3d)
        _basePt = basePt
        _curPt = basePt.TransformBy(Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem)
    End Sub

    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        Dim jppo As New JigPromptPointOptions(vbNewLine & Utils.FromZRX.LoadRes(AppRes.IDS_SPH_OtherCorner, "Other corner:"))
        jppo.UseBasePoint = True
        jppo.BasePoint = _basePt
        Return JigCursor.Acquire(prompts, jppo, _curPt)
    End Function

    ''' <summary>
    ''' Draws the rectangle with sides along the UCS axes.
    ''' </summary>
    Protected Overrides Function WorldDraw(ByVal draw As WorldDraw) As Boolean
        Dim ucs As Matrix3d = Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem
        Dim other As Point3d = _curPt.TransformBy(ucs.Inverse())
        Dim pts As New Point3dCollection()
        pts.Add(_basePt.TransformBy(ucs))
        pts.Add(New Point3d(other.X, _basePt.Y, _basePt.Z).TransformBy(ucs))
        pts.Add(_curPt)
        pts.Add(New Point3d(_basePt.X, other.Y, _basePt.Z).TransformBy(ucs))
        Return draw.Geometry.Polygon(pts)
    End Function
End Class

''' <summary>
''' Drags a reference to the block (or xref) to pick its insertion point. The preview is placed by
''' mtx (for xrefs the displacement by their insertion base) and then moved to the cursor. _curPt is
''' the cursor in world coordinates.
''' </summary>
Public Class BlockPreviewHelper
    Inherits EntityJig

    Public _curPt As Point3d
    Private ReadOnly _mtx As Matrix3d

    Public Sub New(ByVal btrId As ObjectId, ByVal mtx As Matrix3d, ByVal trans As Transaction)
        MyBase.New(New BlockReference(Point3d.Origin, btrId))
        _mtx = mtx
        Entity.TransformBy(mtx)
    End Sub

    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        Dim jppo As New JigPromptPointOptions(vbNewLine & Utils.FromZRX.LoadRes(AppRes.IDS_SPH_SpecifyInsertPoint, "Specify insertion point:"))
        Return JigCursor.Acquire(prompts, jppo, _curPt)
    End Function

    Protected Overrides Function Update() As Boolean
        Dim blkRef As BlockReference = CType(Entity, BlockReference)
        blkRef.Position = _curPt.TransformBy(_mtx)
        Return True
    End Function
End Class

Module JigCursor
    ''' <summary>
    ''' Takes the dragged cursor into curPt (world coordinates): Cancel when the prompt is not
    ''' answered, NoChange when the cursor has not moved.
    ''' </summary>
    Function Acquire(ByVal prompts As JigPrompts, ByVal jppo As JigPromptPointOptions, ByRef curPt As Point3d) As SamplerStatus
        Dim ppr As PromptPointResult = prompts.AcquirePoint(jppo)
        If ppr.Status <> PromptStatus.OK Then
            Return SamplerStatus.Cancel
        End If
        If ppr.Value = curPt Then
            Return SamplerStatus.NoChange
        End If
        curPt = ppr.Value
        Return SamplerStatus.OK
    End Function
End Module
