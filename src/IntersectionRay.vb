' Casts a line through a beam's solid body and keeps the hit points ordered by distance from one
' end of that line. Each IntersectWith stores a copy of the ray, so ReIntersectAs can repeat the
' same ray at a different body resolution. The hits are read back through the default indexer or
' as the whole array.
Imports AstSTEELAUTOMATIONLib

Public Class IntersectionRay
 Private m_IntersectionObject As IBeam
 ''' <summary>
 ''' The model resolution is the default when the tolerance constructor is used.
 ''' </summary>
 Private m_eResolution As eBodyContext = eBodyContext.eModelResolution
 Private m_HitPoints As IPoint3dArray
 Public Sub New(IntBody As IBeam, MinVectorDistance As Double, MaxVectorDistance As Double)
  IntersectionBody = IntBody
  SetTolerance(MinVectorDistance, MaxVectorDistance)
 End Sub
 Public Sub New(IntBody As IBeam, Res As eBodyContext)
  IntersectionBody = IntBody
  BodyResolution = Res
 End Sub
 Public WriteOnly Property IntersectionBody() As IBeam
  Set(value As IBeam)
   m_IntersectionObject = value
   ' Setting a new body discards old hits, so the indexer returns Nothing until the next
   ' intersection.
   m_HitPoints = New DSCGEOMCOMLib.Point3dArrayClass
  End Set
 End Property
 Public WriteOnly Property BodyResolution() As eBodyContext
  Set(value As eBodyContext)
   m_eResolution = value
  End Set
 End Property
 ''' <summary>
 ''' These are multipliers of RayDirection rather than lengths, so a non-unit direction stretches
 ''' the segment.
 ''' </summary>
 Dim m_Min As Double = -100
 Dim m_Max As Double = 100

 Public Sub SetTolerance(MinVectorDistance As Double, MaxVectorDistance As Double)
  m_Min = MinVectorDistance
  m_Max = MaxVectorDistance
 End Sub
 Dim m_RayPoint As IPoint3d
 Dim m_RayDirection As IVector3d
 Dim m_RayDataStored As Boolean = False
 ''' <summary>
 ''' Builds a finite segment from RayPoint+dir×m_Max to RayPoint+dir×m_Min and intersects it with
 ''' the body at the current resolution. It returns True when at least one hit is found, and
 ''' HitPointCount receives the number of hits.
 ''' </summary>
 Public Function IntersectWith(RayPoint As IPoint3d, RayDirection As IVector3d, Optional ByRef HitPointCount As Integer = Nothing) As Boolean
  Dim retVal = False
  m_RayPoint = New DSCGEOMCOMLib.Point3dClass
  m_RayPoint.setFrom(RayPoint)
  m_RayDirection = New DSCGEOMCOMLib.Vector3dClass
  m_RayDirection.setFrom(RayDirection)
  m_RayDataStored = True

  ' Example with point (0,0,0), direction (0,0,1) and the defaults: max is (0,0,100) and min is
  ' (0,0,-100).
  Dim max As IPoint3d = New DSCGEOMCOMLib.Point3dClass
  Dim min As IPoint3d = New DSCGEOMCOMLib.Point3dClass
  Dim MaxV As IVector3d = New DSCGEOMCOMLib.Vector3dClass
  Dim MinV As IVector3d = New DSCGEOMCOMLib.Vector3dClass
  MaxV.setFrom(RayDirection)
  MaxV.Multiply(m_Max)
  MinV.setFrom(RayDirection)
  MinV.Multiply(m_Min)
  max.setFrom(RayPoint)
  max.Add(MaxV)

  min.setFrom(RayPoint)
  min.Add(MinV)

  Dim line As ILine3d = New DSCGEOMCOMLib.Line3dClass
  line.CreateFromPoints(max, min)

  Dim m As IAstModeler = m_IntersectionObject.getAstModeler(m_eResolution)
  m_HitPoints = m.intersectWithLine(line)

  HitPointCount = m_HitPoints.Count
  If HitPointCount > 0 Then
   retVal = True
   ' Sorting is relative to the max end, so index 0 is the hit closest to RayPoint+dir×m_Max.
   SortHitPointsByDistanceTo(max)

  End If
  Return retVal
 End Function
 Private Sub SortHitPointsByDistanceTo(RefPoint As IPoint3d)
  Dim HitList As New List(Of MyPointInfo)
  Dim p As IPoint3d
  For Each p In m_HitPoints
   HitList.Add(New MyPointInfo(p, RefPoint))
  Next
  HitList = HitList.OrderBy(Function(i As MyPointInfo) i.m_Distance).ToList
  m_HitPoints.Clear()
  For ctr = 0 To HitList.Count - 1
   m_HitPoints.Add(HitList(ctr).m_Point)
  Next

 End Sub

 ''' <summary>
 ''' Returns False without doing anything if IntersectWith has never run. Otherwise it clears the
 ''' hits and recasts the stored ray at BodyCon, which stays the resolution for later calls.
 ''' </summary>
 Public Function ReIntersectAs(BodyCon As eBodyContext, Optional ByRef HitPointCount As Integer = Nothing) As Boolean
  Dim retVal As Boolean = m_RayDataStored
  If retVal Then
   m_HitPoints.Clear()
   BodyResolution = BodyCon
   retVal = IntersectWith(m_RayPoint, m_RayDirection, HitPointCount)

  End If
  Return retVal
 End Function

 ''' <summary>
 ''' Any index at or beyond Count yields Nothing instead of failing.
 ''' </summary>
 Default Public ReadOnly Property GetHitPoint(PointIndex As Integer) As IPoint3d
  Get
   If m_HitPoints.Count <= PointIndex Then
    Return Nothing
   Else
    Return m_HitPoints.Item(PointIndex)
   End If
  End Get
 End Property
 Public ReadOnly Property GetHitPointArray() As IPoint3dArray
  Get
   Return m_HitPoints

  End Get
 End Property
End Class
''' <summary>
''' Pairs a hit point with its distance to the reference point, computed once at construction, and
''' serves as the sort key.
''' </summary>
Friend Class MyPointInfo
 Public m_Point As IPoint3d
 Public m_RefPoint As IPoint3d
 Public m_Distance As Double
 Public Sub New(HitPoint As IPoint3d, RefPoint As IPoint3d)
  Me.m_RefPoint = RefPoint
  Me.m_Point = HitPoint
  Me.m_Distance = m_Point.DistanceTo(Me.m_RefPoint)
 End Sub
End Class
