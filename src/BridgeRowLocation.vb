' Collects one row of bridging members that runs across successive purlins, then builds them.
' Callers feed connection points purlin by purlin through AddC2CBridgePoint or AddF2FBridgePoint.
' Each call opens a new Bridge at its start point and closes the previously last Bridge by setting
' its end point, so the row always ends with one open bridge. A girt foot method may then put an
' extra bridge in front of the first one. Create runs last, after RoofNormal and BridgeCommCodes
' are set: it builds every closed bridge, and the final open bridge only receives purlin holes.
Imports GaldaVan.AttributeUtils
Public Class BridgeRowLocation
#Region "Declarations"
  Private m_createdObjectsArr As AstSTEELAUTOMATIONLib.AstObjectsArr
  Private m_Joint As AstSTEELAUTOMATIONLib.Joint
  Private mBridges As New List(Of Bridge)
  Private m_sNamingFilter As String = ""
  Private m_iRowIndex As Integer
  ''' <summary>
  ''' Numeric suffix for BridgeCreateName. It rises once for every added bridge, girt foot bridges
  ''' included, and is not reset, so names within a row do not repeat.
  ''' </summary>
  Private m_iBridgeCount As Integer = 0
  ''' <summary>
  ''' Bridge.Create receives one row of this table per bridge, chosen by the bridge's position in
  ''' the list.
  ''' </summary>
  Private m_dsBridgeComCodes As Data.DataTable
  Private mRoofNormal As AstSTEELAUTOMATIONLib.IVector3d
#End Region

#Region "Constructores"

  Public Sub New(ByRef CurrentJoint As AstSTEELAUTOMATIONLib.Joint, ByRef createdObjectsArr As AstSTEELAUTOMATIONLib.AstObjectsArr)
    m_Joint = CurrentJoint
    m_createdObjectsArr = createdObjectsArr
  End Sub

#End Region

#Region "Public Properties Functions"

  Public Property RoofNormal() As AstSTEELAUTOMATIONLib.IVector3d
    Get
      Return mRoofNormal
    End Get
    Set(ByVal value As AstSTEELAUTOMATIONLib.IVector3d)
      mRoofNormal = value
    End Set
  End Property

  Public Property BridgeCommCodes() As Data.DataTable
    Get
      Return m_dsBridgeComCodes
    End Get
    Set(ByVal value As Data.DataTable)
      m_dsBridgeComCodes = value
    End Set
  End Property

  Public Property RowIndex() As Integer
    Get
      Return m_iRowIndex
    End Get
    Set(ByVal value As Integer)
      m_iRowIndex = value
    End Set
  End Property


  ''' <summary>
  ''' Includes the open last bridge and any girt foot bridge. Callers test for 1 to spot the first
  ''' purlin of a row.
  ''' </summary>
  Public ReadOnly Property CurrentBridgeCount() As Integer
    Get
      Return mBridges.Count
    End Get
  End Property

#End Region

#Region "Create Girt Foot Extension Bridge"
  ''' <summary>
  ''' Puts a bridge in front that runs from a point on the girt foot plane to the first bridge's
  ''' start. The direction runs from VectorEdPoint toward VectorStPoint. At least one bridge must
  ''' already exist.
  ''' </summary>
  Public Sub AddC2CGirtFootBridge(ByVal BridgeGirtFootDistance As Double, ByVal ShorteningPoint As AstSTEELAUTOMATIONLib.IPoint3d, ByVal VectorStPoint As AstSTEELAUTOMATIONLib.IPoint3d, ByVal VectorEdPoint As AstSTEELAUTOMATIONLib.IPoint3d)
    Dim bridge As Bridge = Nothing
    Dim BridgeStPoint As AstSTEELAUTOMATIONLib.IPoint3d = New DSCGEOMCOMLib.Point3dClass
    BridgeStPoint.setFrom(mBridges(0).StartPoint)
    Dim GirtFootDirection As AstSTEELAUTOMATIONLib.IVector3d = VectorStPoint.Subtract(VectorEdPoint)
    ' A point 10000 units along the direction gives the line its second point. BridgeStPoint is
    ' then overwritten by the intersection result.
    BridgeStPoint = BridgeStPoint.GetPointInDirection(GirtFootDirection, 10000)
    Dim GirtFootLine As AstSTEELAUTOMATIONLib.ILine3d = New DSCGEOMCOMLib.Line3dClass
    GirtFootLine.CreateFromPoints(mBridges(0).StartPoint, BridgeStPoint)

    Dim GirtFootLevelPoint As AstSTEELAUTOMATIONLib.IPoint3d = New DSCGEOMCOMLib.Point3dClass
    ' The plane passes through (0, 0, BridgeGirtFootDistance) and is perpendicular to the girt
    ' foot direction. Its intersection with the line becomes the new bridge's start.
    GirtFootLevelPoint.Create(0, 0, BridgeGirtFootDistance)
    Dim GirtFootPlane As AstSTEELAUTOMATIONLib.IPlane = New DSCGEOMCOMLib.planeClass
    GirtFootPlane.CreateFromPointAndNormal(GirtFootLevelPoint, GirtFootDirection)
    If GirtFootPlane.intersectWithLine(GirtFootLine, BridgeStPoint) = True Then
      bridge = New Bridge(m_Joint, BridgeStPoint, mBridges(0).StartPoint)
      ' Upper shortening is set only when the first bridge has no lower shortening. It is measured
      ' from that bridge's start to ShorteningPoint.
      If mBridges(0).ShorteningDistLower = 0 Then
        bridge.ShorteningDistUpper = mBridges(0).StartPoint.DistanceTo(ShorteningPoint)
      End If
      ' The new front bridge takes over the old first name, and the former first bridge gets a
      ' fresh number. For example, in row 2 with BRIDGING#2-1 alone, the girt foot bridge becomes
      ' BRIDGING#2-1 and the old bridge becomes BRIDGING#2-2.
      Dim OldBridgeCreateName As String = mBridges(0).BridgeCreateName
      m_iBridgeCount += 1
      mBridges(0).BridgeCreateName = "BRIDGING#" & m_iRowIndex.ToString & "-" & m_iBridgeCount.ToString
      bridge.BridgeCreateName = OldBridgeCreateName

      bridge.LowerPurlin = Nothing          'LowerPurlin
      mBridges.Insert(0, bridge)
    Else
      ' No intersection: the message is shown on the joint and a COMException ends the caller's
      ' row.
      Dim objError As New DSCODBCCOMLib.OdbcUtils
      'Write Error to Puffer 
      m_Joint.DisplayStringMessage(objError.GetUPSString(190057), False)
      'Throw Exeption
      Throw New System.Runtime.InteropServices.COMException()
    End If
  End Sub
  ''' <summary>
  ''' Face-to-face variant. The direction runs from GirtFootEndPoint toward the first bridge's
  ''' start, the new bridge ends at GirtFootEndPoint, and no shortening is copied.
  ''' </summary>
  Public Sub AddF2FGirtFootBridge(ByVal BridgeGirtFootDistance As Double, ByVal GirtFootEndPoint As AstSTEELAUTOMATIONLib.IPoint3d)
    Dim bridge As Bridge = Nothing
    Dim BridgeStPoint As AstSTEELAUTOMATIONLib.IPoint3d = New DSCGEOMCOMLib.Point3dClass
    BridgeStPoint.setFrom(mBridges(0).StartPoint)
    Dim GirtFootDirection As AstSTEELAUTOMATIONLib.IVector3d = mBridges(0).StartPoint.Subtract(GirtFootEndPoint)
    BridgeStPoint = BridgeStPoint.GetPointInDirection(GirtFootDirection, 10000)
    Dim GirtFootLine As AstSTEELAUTOMATIONLib.ILine3d = New DSCGEOMCOMLib.Line3dClass
    GirtFootLine.CreateFromPoints(mBridges(0).StartPoint, BridgeStPoint)

    Dim GirtFootLevelPoint As AstSTEELAUTOMATIONLib.IPoint3d = New DSCGEOMCOMLib.Point3dClass
    GirtFootLevelPoint.Create(0, 0, BridgeGirtFootDistance)
    Dim GirtFootPlane As AstSTEELAUTOMATIONLib.IPlane = New DSCGEOMCOMLib.planeClass
    GirtFootPlane.CreateFromPointAndNormal(GirtFootLevelPoint, GirtFootDirection)
    If GirtFootPlane.intersectWithLine(GirtFootLine, BridgeStPoint) = True Then
      bridge = New Bridge(m_Joint, BridgeStPoint, GirtFootEndPoint)

      Dim OldBridgeCreateName As String = mBridges(0).BridgeCreateName
      m_iBridgeCount += 1
      mBridges(0).BridgeCreateName = "BRIDGING#" & m_iRowIndex.ToString & "-" & m_iBridgeCount.ToString
      bridge.BridgeCreateName = OldBridgeCreateName

      bridge.LowerPurlin = Nothing          'LowerPurlin
      mBridges.Insert(0, bridge)
    Else
      Dim objError As New DSCODBCCOMLib.OdbcUtils
      'Write Error to Puffer 
      m_Joint.DisplayStringMessage(objError.GetUPSString(190057), False)
      'Throw Exeption
      Throw New System.Runtime.InteropServices.COMException()
    End If

  End Sub

#End Region


#Region "Create Bridging Bridge"
  'Adds Point without Ray Information
  'Add first Singel Source Point to a list
  Public Sub AddC2CBridgePoint(ByVal BridgeConnectPoint As AstSTEELAUTOMATIONLib.IPoint3d, ByVal CurrentPurlin As AstSTEELAUTOMATIONLib.IStraightBeam, ByVal BridgeSecondaryPoint As AstSTEELAUTOMATIONLib.IPoint3d, ByVal AddShorteningOnNowLower As Boolean, ByVal AddShorteningOnPrevUpper As Boolean)
    ' From the second call on, the open last bridge is closed at BridgeConnectPoint, so
    ' neighbouring bridges meet at one point. Each shortening equals the distance from
    ' BridgeConnectPoint to BridgeSecondaryPoint.
    Dim newBridge As Bridge = Nothing
    Select Case mBridges.Count
      Case 0
        newBridge = New Bridge(m_Joint, BridgeConnectPoint, Nothing)
        If AddShorteningOnNowLower = True Then newBridge.ShorteningDistLower = BridgeConnectPoint.DistanceTo(BridgeSecondaryPoint)
      Case Is > 0
        newBridge = New Bridge(m_Joint, BridgeConnectPoint, Nothing)
        mBridges(mBridges.Count - 1).EndPoint = BridgeConnectPoint
        If AddShorteningOnNowLower = True Then newBridge.ShorteningDistLower = BridgeConnectPoint.DistanceTo(BridgeSecondaryPoint)
        If AddShorteningOnPrevUpper = True Then mBridges(mBridges.Count - 1).ShorteningDistUpper = BridgeConnectPoint.DistanceTo(BridgeSecondaryPoint)
    End Select
    m_iBridgeCount += 1
    newBridge.BridgeCreateName = "BRIDGING#" & m_iRowIndex.ToString & "-" & m_iBridgeCount.ToString
    newBridge.LowerPurlin = CurrentPurlin          'LowerPurlin
    mBridges.Add(newBridge)
  End Sub

  ''' <summary>
  ''' The previous bridge ends at PrevBridgeEndPoint rather than at the new start, so consecutive
  ''' bridges span face to face with a gap across the purlin.
  ''' </summary>
  Public Sub AddF2FBridgePoint(ByVal BridgeStartPoint As AstSTEELAUTOMATIONLib.IPoint3d, ByVal PrevBridgeEndPoint As AstSTEELAUTOMATIONLib.IPoint3d, ByVal CurrentPurlin As AstSTEELAUTOMATIONLib.IStraightBeam)
    Dim newBridge As Bridge = Nothing
    Select Case mBridges.Count
      Case 0
        newBridge = New Bridge(m_Joint, BridgeStartPoint, Nothing)
      Case Is > 0
        mBridges(mBridges.Count - 1).EndPoint = PrevBridgeEndPoint
        newBridge = New Bridge(m_Joint, BridgeStartPoint, Nothing)
    End Select
    m_iBridgeCount += 1
    newBridge.BridgeCreateName = "BRIDGING#" & m_iRowIndex.ToString & "-" & m_iBridgeCount.ToString
    newBridge.LowerPurlin = CurrentPurlin          'LowerPurlin
    mBridges.Add(newBridge)

  End Sub

  ''' <summary>
  ''' Create Bridging Bridge at BridgeCConnection Point
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Create(ByVal UseAlternativeSpace As Boolean)
    Dim BridgeCounter As Integer = 0
    m_Joint.CreateObjectsArray()
    m_Joint.CreateObjectsArray()
    m_Joint.CreateObjectsArray()
    ' The loop stops at Count - 2 so the open last bridge is not built, and afterwards
    ' BridgeCounter holds Count - 1. For example, with 4 bridges, indexes 0 to 2 are built and
    ' BridgeCounter ends at 3.
    For BridgeCounter = 0 To mBridges.Count - 2
      mBridges(BridgeCounter).RoofNormal = RoofNormal
      If Not IsNothing(mBridges(BridgeCounter).LowerPurlin) Then
        ' The hole label is the row index and the 1-based position, for example 3-1 for row 3's
        ' first bridge.
        mBridges(BridgeCounter).AddPurlinHoles(m_createdObjectsArr, m_iRowIndex.ToString & "-" & (BridgeCounter + 1).ToString, UseAlternativeSpace)
      End If
      mBridges(BridgeCounter).Create(m_createdObjectsArr, m_dsBridgeComCodes.Rows(BridgeCounter))

    Next
    ' The last bridge is never created. It only adds holes on its purlin, without the LowerPurlin
    ' check used in the loop.
    mBridges(BridgeCounter).RoofNormal = RoofNormal
    mBridges(BridgeCounter).AddPurlinHoles(m_createdObjectsArr, m_iRowIndex.ToString & "-" & (BridgeCounter + 1).ToString, UseAlternativeSpace)
  End Sub


#End Region
End Class
