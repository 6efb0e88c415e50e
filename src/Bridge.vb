' Builds one bridging member between two points for a steel connection joint, and can add a
' rule-driven hole pattern to a separate lower purlin. The caller sets the points, the roof
' normal, the shortening distances, the purlin and the creation name, then calls Create,
' AddPurlinHoles or CreateAsLines. Each creating method makes its own role and joint transfer on
' the shared joint and appends what it builds to the caller's AstObjectsArr. If EndPoint is
' Nothing, Create and CreateAsLines do nothing.
Imports AstSTEELAUTOMATIONLib

Public Class Bridge
 Private m_Joint As Joint
 ''' <summary>
 ''' Must be set before AddPurlinHoles runs, because that method uses this beam both as the host of
 ''' the hole pattern and as the source of its axes.
 ''' </summary>
 Private mLowerPurlinBeam As IStraightBeam = Nothing
 Private mStartPoint As IPoint3d
 Private mEndPoint As IPoint3d
 ''' <summary>
 ''' Becomes the Z axis of the member's coordinate system in Create, so it must be set before that
 ''' call.
 ''' </summary>
 Private mRoofNormal As IVector3d
 ''' <summary>
 ''' Only values above zero add a shortening plane: Lower cuts at the member's end (eSE_End), Upper
 ''' at its start (eFirst_End).
 ''' </summary>
 Private mShortDistLower As Double = 0
 Private mShortDistUpper As Double = 0
 ''' <summary>
 ''' Create uses this as the name for both the role and the joint transfer.
 ''' </summary>
 Private mBridgeCreateName As String = ""
 ''' <summary>
 ''' EndPoint is optional, and leaving it as Nothing turns Create and CreateAsLines into no-ops.
 ''' </summary>
 Public Sub New(ByRef CurrentJoint As Joint, NewStartPoint As IPoint3d, Optional NewEndPoint As IPoint3d = Nothing)
  m_Joint = CurrentJoint
  StartPoint = NewStartPoint
  EndPoint = NewEndPoint
 End Sub
 Public Property BridgeCreateName() As String
  Get
   Return mBridgeCreateName
  End Get
  Set(value As String)
   mBridgeCreateName = value
  End Set
 End Property
 Public Property RoofNormal() As IVector3d
  Get
   Return mRoofNormal
  End Get
  Set(value As IVector3d)
   mRoofNormal = value
  End Set
 End Property

 Public Property StartPoint() As IPoint3d
  Get
   Return mStartPoint
  End Get
  Set(value As IPoint3d)
   mStartPoint = value
  End Set
 End Property
 Public Property EndPoint() As IPoint3d
  Get
   Return mEndPoint
  End Get
  Set(value As IPoint3d)
   mEndPoint = value
  End Set
 End Property
 Public Property ShorteningDistLower() As Double
  Get
   Return mShortDistLower
  End Get
  Set(value As Double)
   mShortDistLower = value
  End Set
 End Property
 Public Property ShorteningDistUpper() As Double
  Get
   Return mShortDistUpper
  End Get
  Set(value As Double)
   mShortDistUpper = value
  End Set
 End Property
 Public Property LowerPurlin() As IStraightBeam
  Get
   Return mLowerPurlinBeam
  End Get
  Set(value As IStraightBeam)
   mLowerPurlinBeam = value
  End Set
 End Property
 Public Sub CreateAsLines()
  If IsNothing(EndPoint) = False Then
   DebugUtils.AddLine(StartPoint.AsAcadPoint, EndPoint.AsAcadPoint, True)
  End If
 End Sub
 ''' <summary>
 ''' Places the hole frame at StartPoint, gets the hole geometry from the rules, and builds the
 ''' pattern at the purlin's eSE_End. The role and transfer are named "Hole#" plus HoleRoleIndex, so
 ''' the index should differ between calls on the same joint.
 ''' </summary>
 Public Sub AddPurlinHoles(ByRef createdObjectsArr As AstObjectsArr, HoleRoleIndex As String, UseAlternativeSpace As Boolean)
  Dim role As IRole = m_Joint.CreateRole("Hole#" + HoleRoleIndex)
  Dim transfer As IJointTransfer = m_Joint.CreateJointTransfer("Hole#" + HoleRoleIndex)
  Dim csForHole As ICS3d = New DSCGEOMCOMLib.CS3dClass
  csForHole.Origin = StartPoint
  ' X runs from the purlin's end toward its start, Z is the purlin's own Y axis, and Y is X cross
  ' Z, which completes the frame.
  csForHole.XAxis = mLowerPurlinBeam.StartPoint.Subtract(mLowerPurlinBeam.EndPoint)
  csForHole.ZAxis = mLowerPurlinBeam.cs.YAxis
  csForHole.YAxis = csForHole.XAxis.CrossProduct(csForHole.ZAxis)
  Dim pitchA As Double
  Dim leadingGaugeA As Double
  Dim holesAcross As Integer
  Dim holesInRowA As Integer
  Dim slotLength As Double
  Dim holeDiam As Double
  Dim shapeAlignment As Integer = -1

  ' The ByRef arguments are filled from the rules. When this returns False, no hole is created,
  ' although the role and transfer above already exist.
  Dim HoleRulesFound As Boolean = modCommon.GetValuesForHolesFromRules(mLowerPurlinBeam, holeDiam, slotLength, pitchA, leadingGaugeA, holesInRowA, holesAcross, shapeAlignment, UseAlternativeSpace)

  If HoleRulesFound Then
   Dim createdHoles As Hole
   ' A positive slot length selects slotted holes, and anything else gives round bolt holes; the
   ' slot length is still applied afterwards in both cases.
   If slotLength > 0 Then
    createdHoles = mLowerPurlinBeam.CreateHolePattern(role, eHoleType.eSlottedHole, ePatternArranger.eRectangularPattern, holeDiam, eBeamEnd.eSE_End, csForHole)
   Else
    createdHoles = mLowerPurlinBeam.CreateHolePattern(role, eHoleType.eBoltHole, ePatternArranger.eRectangularPattern, holeDiam, eBeamEnd.eSE_End, csForHole)

   End If
   createdHoles.SetHoleSlotLength(slotLength)
   createdHoles.SetRectangularArrangerInfo(pitchA, leadingGaugeA, holesInRowA, holesAcross)
   createdHoles.JointTransfer = transfer
   createdObjectsArr.Add(createdHoles)
  End If
 End Sub
 ''' <summary>
 ''' Reads the section class and size from the row, builds the straight member from StartPoint to
 ''' EndPoint, adds any shortenings, and then appends the shortenings and the member to
 ''' createdObjectsArr in that order.
 ''' </summary>
 Public Sub Create(ByRef createdObjectsArr As AstObjectsArr, ComCodeRow As DataRow)
  If IsNothing(EndPoint) = False Then
   Dim CrSectionClass As String = ""
   Dim CrSectionSize As String = ""
   CrSectionClass = ComCodeRow("CrSectionClass")
   CrSectionSize = ComCodeRow("CrSectionSize")

   Dim newRole As IRole = m_Joint.CreateRole(BridgeCreateName)
   Dim newJointTransfer As IJointTransfer = m_Joint.CreateJointTransfer(BridgeCreateName)
   setJointTransferForBeam(newJointTransfer, eClassType.eClassBeam)
   Dim csForBeam As ICS3d = New DSCGEOMCOMLib.CS3dClass
   ' X points from EndPoint back to StartPoint, and RoofNormal supplies Z.
   csForBeam.XAxis = StartPoint.Subtract(EndPoint)
   csForBeam.ZAxis = RoofNormal
   Dim createdStraightBeam As IStraightBeam = m_Joint.CreateStraightBeam(CrSectionClass, CrSectionSize, newRole, StartPoint, EndPoint, csForBeam)
   If createdStraightBeam IsNot Nothing Then
    createdStraightBeam.Role = "Bridging"
    createdStraightBeam.ItemNumberUsedForNumbering = 1
    createdStraightBeam.ItemNumber = modExtensions.GetCommCode(ComCodeRow)

    createdStraightBeam.SetBeamRefAxis(eProfRefAxis.eProfXaxis)

    ' Example with start (0,0,0), end (1000,0,0) and Lower 50: the unit of start minus end is
    ' (-1,0,0), and multiplying by -50 gives (50,0,0). The plane therefore passes 50 past the
    ' end's physical origin, with normal (50,0,0).
    If mShortDistLower > 0 Then
     Dim endCs As ICS3d = createdStraightBeam.PhysicalCSAt(eBeamEnd.eSE_End)

     Dim newMoveOrigin As IPoint3d = New DSCGEOMCOMLib.Point3dClass
     newMoveOrigin.setFrom(endCs.Origin)

     Dim newNormalPlane As IVector3d = New DSCGEOMCOMLib.Vector3dClass
     newNormalPlane.setFrom(StartPoint.Subtract(EndPoint))
     newNormalPlane.Normalize()
     newNormalPlane.Multiply(-(mShortDistLower))
     newMoveOrigin.Add(newNormalPlane)

     Dim shortenAtPlane As IPlane = New DSCGEOMCOMLib.planeClass
     shortenAtPlane.CreateFromPointAndNormal(newMoveOrigin, newNormalPlane)

     Dim Shorten As IBeamShortening = createdStraightBeam.addBeamShortening(eBeamEnd.eSE_End, shortenAtPlane)
     createdObjectsArr.Add(Shorten)
    End If

    ' With the same points and Upper 50, the offset is (-1,0,0)×50 = (-50,0,0), which puts the
    ' plane 50 before the start's physical origin.
    If mShortDistUpper > 0 Then
     Dim startCs As ICS3d = createdStraightBeam.PhysicalCSAt(eBeamEnd.eFirst_End)

     Dim newMoveOrigin As IPoint3d = New DSCGEOMCOMLib.Point3dClass
     newMoveOrigin.setFrom(startCs.Origin)

     Dim newNormalPlane As IVector3d = New DSCGEOMCOMLib.Vector3dClass
     newNormalPlane.setFrom(StartPoint.Subtract(EndPoint))
     newNormalPlane.Normalize()
     newNormalPlane.Multiply(mShortDistUpper)
     newMoveOrigin.Add(newNormalPlane)

     Dim shortenAtPlane As IPlane = New DSCGEOMCOMLib.planeClass
     shortenAtPlane.CreateFromPointAndNormal(newMoveOrigin, newNormalPlane)

     Dim Shorten As IBeamShortening = createdStraightBeam.addBeamShortening(eBeamEnd.eFirst_End, shortenAtPlane)
     createdObjectsArr.Add(Shorten)

    End If

    ' The transfer is attached only once the shortenings are in place, and the member goes into
    ' the array after them.
    createdStraightBeam.JointTransfer = newJointTransfer
    createdObjectsArr.Add(createdStraightBeam)
   End If
  End If
 End Sub

 ''' <summary>
 ''' Flags every listed attribute with 1, except the bolt hole count, which gets 0.
 ''' </summary>
 Private Sub setJointTransferForBeam(ByRef jointTrans As IJointTransfer, classType As eClassType)
  jointTrans.ClassType = classType
  jointTrans.Attribute(eAttributeCodes.eAttrOrientation) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrPosition) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrFaceNormal) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrJustify) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrRotation) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrSingleTextElem_) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrOffset) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrTaperAngle_) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrNumberOfBoltHole) = 0
  jointTrans.Attribute(eAttributeCodes.eAttrFoldPlanesForAllBends) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrBoltDiameter) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrCreationStatus) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrShorten) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrShortenAtStart) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrShortenAtEnd) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrLeadingGauge) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrCreaseAngle) = 1
  jointTrans.Attribute(eAttributeCodes.eAttrBend) = 1
 End Sub

End Class
