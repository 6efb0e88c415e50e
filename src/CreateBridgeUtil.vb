''' <summary>
''' Lays out bridging rows on a roof between two bounding beams and the purlins that run between
''' them, taking the first two input objects as the left and right beams and the rest as purlins.
''' Create offsets a plane from each beam and cuts a reference purlin's line with both planes to get
''' the usable roof length. It then splits that length with the spacing fractions into one start
''' point per row. For each row point it walks the purlins in order, projects the point onto each
''' one, casts a ray across the purlin for two face points, and passes them to a BridgeRowLocation
''' according to layout and purlin alignment before building that row. Layout, offsets, spacing,
''' girt foot settings and the data set are read by Create, so they are set before it runs.
''' </summary>
Public Class CreateBridgeUtil

#Region "Declarations"
  Private m_Joint As AstSTEELAUTOMATIONLib.Joint
  Private m_LeftBeam As AstSTEELAUTOMATIONLib.IStraightBeam
  Private m_RightBeam As AstSTEELAUTOMATIONLib.IStraightBeam
  Private m_LeftPoint As AstSTEELAUTOMATIONLib.IPoint3d
  Private m_RightPoint As AstSTEELAUTOMATIONLib.IPoint3d
  Private m_sNameingFilter As String = ""
  ''' <summary>
  ''' Comma-separated fractions of the roof length. Every entry except the last places a row at the
  ''' running total measured from the left point. For example, with the default on a roof 6000 long,
  ''' rows fall at 1800 and 4800, and the final 0.2 is not used.
  ''' </summary>
  Private m_sSpacing As String = "0.3, 0.5, 0.2"
  ''' <summary>
  ''' 0 selects connection-to-connection bridges and 1 face-to-face bridges. Any other value adds no
  ''' bridge points, so rows stay empty.
  ''' </summary>
  Private m_iBridgeLayout As Integer = 0
  Private m_dMaxPurlinDistance As Double = 0
  ''' <summary>
  ''' Level passed to the girt foot methods; it is used only when m_bIncGirtFoot is set.
  ''' </summary>
  Private m_dGirtFootZLevel As Double = 0
  Private m_dLeftOffset As Double = 0
  Private m_dRightOffset As Double = 0
  Private m_bIncGirtFoot As Boolean = False
  ''' <summary>
  ''' Purlins in input order. Create uses the first or the last entry as the reference purlin,
  ''' depending on FromLow.
  ''' </summary>
  Private m_Purlins As AstSTEELAUTOMATIONLib.AstObjectsArr
  Private m_createdObjectsArr As AstSTEELAUTOMATIONLib.AstObjectsArr
  Private m_dsBridgeCreationDataSet As System.Data.DataSet
#End Region

#Region "Constructors"

  ''' <summary>
  ''' Starts with an empty purlin array that NextPurlin fills. This constructor sets no joint and no
  ''' created-objects array.
  ''' </summary>
  Public Sub New(ByVal LeftBeam As AstSTEELAUTOMATIONLib.IStraightBeam, ByVal RightBeam As AstSTEELAUTOMATIONLib.IStraightBeam)
    m_LeftBeam = LeftBeam
    m_RightBeam = RightBeam
    m_Purlins = New AstSTEELAUTOMATIONLib.AstObjectsArr
  End Sub

  Public Sub New(ByVal InputObjects As AstSTEELAUTOMATIONLib.AstObjectsArr, ByRef createdObjectsArr As AstSTEELAUTOMATIONLib.AstObjectsArr)
    Dim objA As AstSTEELAUTOMATIONLib.IAstObject
    Dim objB As AstSTEELAUTOMATIONLib.IAstObject
    objA = InputObjects(0)
    m_LeftBeam = DirectCast(objA, AstSTEELAUTOMATIONLib.IStraightBeam)

    objB = InputObjects(1)
    m_RightBeam = DirectCast(objB, AstSTEELAUTOMATIONLib.IStraightBeam)

    ' m_Purlins refers to the passed array itself, so removing the two beams also removes them
    ' from InputObjects.
    m_Purlins = InputObjects
    m_Purlins.Remove(objA)
    m_Purlins.Remove(objB)
    m_createdObjectsArr = createdObjectsArr


  End Sub

  Public Sub New(ByRef CurrentJoint As AstSTEELAUTOMATIONLib.Joint, ByRef createdObjectsArr As AstSTEELAUTOMATIONLib.AstObjectsArr)
    Dim objA As AstSTEELAUTOMATIONLib.IAstObject
    Dim objB As AstSTEELAUTOMATIONLib.IAstObject

    Dim inputObjects As AstSTEELAUTOMATIONLib.AstObjectsArr
    m_Joint = CurrentJoint
    ' Item 0 is the left beam, item 1 the right beam, and the remaining items are purlins.
    inputObjects = m_Joint.InputObjects
    objA = inputObjects.Item(0)
    m_LeftBeam = DirectCast(objA, AstSTEELAUTOMATIONLib.IStraightBeam)

    objB = inputObjects.Item(1)
    m_RightBeam = DirectCast(objB, AstSTEELAUTOMATIONLib.IStraightBeam)
    m_Purlins = inputObjects

    m_Purlins.Remove(objA)
    m_Purlins.Remove(objB)
    m_createdObjectsArr = createdObjectsArr
  End Sub

#End Region

#Region "Public Properties Functions"

  ''' <summary>
  ''' Add Purlin Object to Secend Extenstion Beam
  ''' </summary>
  ''' <remarks></remarks>
  Public WriteOnly Property NextPurlin() As AstSTEELAUTOMATIONLib.IAstObject
    Set(value As AstSTEELAUTOMATIONLib.IAstObject)
      ' DirectCast throws for any object that is not a straight beam, so only beams enter the
      ' purlin list.
      m_Purlins.Add(DirectCast(value, AstSTEELAUTOMATIONLib.IStraightBeam))
    End Set
  End Property

  Public WriteOnly Property BridgeLayout() As Integer
    Set(ByVal value As Integer)
      m_iBridgeLayout = value
    End Set
  End Property

  Public WriteOnly Property BridgeCreationDataSet() As System.Data.DataSet
    Set(ByVal value As DataSet)
      m_dsBridgeCreationDataSet = value
    End Set
  End Property

  Public WriteOnly Property SpacingTblName(Tablename As String) As Integer
    Set(ByVal index As Integer)
      ' The spacing string changes only when GetDatabaseTableValue returns a value. Otherwise the
      ' previous spacing stays in force.
      Dim tempVal = GetDatabaseTableValue(Tablename, 0, index, 2)
      If tempVal <> Nothing Then
        m_sSpacing = DirectCast(tempVal, String)
      End If
    End Set
  End Property

  Public WriteOnly Property SetLeftOffset() As Double
    Set(value As Double)
      m_dLeftOffset = value
    End Set
  End Property
  Public WriteOnly Property SetRightOffset() As Double
    Set(value As Double)
      m_dRightOffset = value
    End Set
  End Property

  ''' <summary>
  ''' Both values are read in Create only right after a row's first bridge has been added.
  ''' </summary>
  Public Sub SetGirtFootZLevel(ByVal GirtFootZLevel As Double, ByVal IncludeGirtFoot As Boolean)
    m_dGirtFootZLevel = GirtFootZLevel
    m_bIncGirtFoot = IncludeGirtFoot
  End Sub

#End Region

#Region "Create Bridge"

  'Gets Spacing from DB table and calcucates Row Offsets from spacing. Create a Building for every row
  Public Sub Create(ByVal FromLow As Boolean, ByVal SpacingMirrored As Boolean, ByVal UseAlternativeSpace As Boolean)
    Dim BridgeRowList As List(Of BridgeRowLocation)
    Dim counter As Integer
    Dim StartPurlinPoint As AstSTEELAUTOMATIONLib.IPoint3d = Nothing
    Dim EndPurlinPoint As AstSTEELAUTOMATIONLib.IPoint3d = Nothing
    Dim CurrNormal As AstSTEELAUTOMATIONLib.IVector3d = Nothing
    Dim vect As AstSTEELAUTOMATIONLib.IVector3d
    Dim CurrLine As AstSTEELAUTOMATIONLib.ILine3d
    Dim firstPurlin As AstSTEELAUTOMATIONLib.IStraightBeam
    Dim lastPurlin As AstSTEELAUTOMATIONLib.IStraightBeam
    ' At least one purlin is required. With a single purlin, first and last are the same beam.
    firstPurlin = DirectCast(m_Purlins.Item(0), AstSTEELAUTOMATIONLib.IStraightBeam)
    lastPurlin = DirectCast(m_Purlins.Item(m_Purlins.Count - 1), AstSTEELAUTOMATIONLib.IStraightBeam)
    Dim RoofNormal As AstSTEELAUTOMATIONLib.IVector3d = New DSCGEOMCOMLib.Vector3dClass
    RoofNormal.setFrom(firstPurlin.getSysCSStart.ZAxis)

    ' Crossing each beam's X axis with the roof normal gives a direction in the roof plane that is
    ' perpendicular to that beam.
    Dim LeftVector As AstSTEELAUTOMATIONLib.IVector3d = m_LeftBeam.getSysCSStart.XAxis.CrossProduct(RoofNormal)
    Dim rightVector As AstSTEELAUTOMATIONLib.IVector3d = m_RightBeam.getSysCSStart.XAxis.CrossProduct(RoofNormal)

    Dim LeftPlane As AstSTEELAUTOMATIONLib.IPlane = New DSCGEOMCOMLib.planeClass
    ' Each plane passes through the beam's start point, moved by its offset along that direction,
    ' and is perpendicular to the direction.
    LeftPlane.CreateFromPointAndNormal(m_LeftBeam.StartPoint.GetPointInDirection(LeftVector, m_dLeftOffset), LeftVector)
    Dim RightPlane As AstSTEELAUTOMATIONLib.IPlane = New DSCGEOMCOMLib.planeClass
    RightPlane.CreateFromPointAndNormal(m_RightBeam.StartPoint.GetPointInDirection(rightVector, m_dRightOffset), rightVector)
    m_dMaxPurlinDistance = firstPurlin.CenterPoint.DistanceTo(lastPurlin.CenterPoint)
    ' The chosen purlin's line is cut by both planes, and its Z axis becomes the normal for row
    ' projection and for each BridgeRowLocation.
    If FromLow = True Then
      StartPurlinPoint = firstPurlin.StartPoint
      EndPurlinPoint = firstPurlin.EndPoint
      CurrNormal = firstPurlin.cs.ZAxis
    Else
      StartPurlinPoint = lastPurlin.StartPoint
      EndPurlinPoint = lastPurlin.EndPoint
      CurrNormal = lastPurlin.cs.ZAxis
    End If
    CurrLine = New DSCGEOMCOMLib.Line3dClass
    CurrLine.CreateFromPoints(StartPurlinPoint, EndPurlinPoint)
    ' Both planes must cut the reference line, or no row is created. The two hits supply
    ' m_LeftPoint and m_RightPoint.
    If LeftPlane.intersectWithLine(CurrLine, m_LeftPoint) = True AndAlso RightPlane.intersectWithLine(CurrLine, m_RightPoint) = True Then
      vect = m_RightPoint.Subtract(m_LeftPoint)
      Dim RoofLen = vect.Length
      vect.Normalize()
      ' RoofCrossVect is perpendicular to both the left-to-right direction and the purlin normal,
      ' so it points across the purlins. Row projection and purlin orientation tests use it.
      Dim RoofCrossVect = vect.CrossProduct(CurrNormal)

      'Spacing
      Dim SpacingArr = Array.ConvertAll(Of String, Double)(m_sSpacing.Split({","c}, System.StringSplitOptions.None), New Converter(Of String, Double)(AddressOf System.Double.Parse))
      ' Reversing flips the pattern while distances are still measured from the left point. For
      ' example, 0.3, 0.5, 0.2 becomes 0.2, 0.5, 0.3, giving rows at 1200 and 4200 on a roof 6000
      ' long.
      If SpacingMirrored = True Then Array.Reverse(SpacingArr)
      'Spacing
      Dim SpacingPoints As AstSTEELAUTOMATIONLib.IPoint3dArray = New DSCGEOMCOMLib.Point3dArrayClass
      Dim iLowerLineFact As Double = 0
      ' N fractions give N - 1 rows. iLowerLineFact accumulates the distance, so each point is
      ' offset from m_LeftPoint rather than from the previous point.
      For counter = 0 To SpacingArr.Count - 2
        Dim StartPoint As AstSTEELAUTOMATIONLib.IPoint3d = New DSCGEOMCOMLib.Point3dClass
        StartPoint.setFrom(m_LeftPoint)
        Dim CurrVect As AstSTEELAUTOMATIONLib.IVector3d = New DSCGEOMCOMLib.Vector3dClass
        CurrVect.setFrom(vect)
        CurrVect.Normalize()
        Dim reellSpace = RoofLen * SpacingArr(counter)
        iLowerLineFact = iLowerLineFact + reellSpace
        CurrVect.Multiply(iLowerLineFact)
        StartPoint.Add(CurrVect)
        SpacingPoints.Add(StartPoint)
        'DEBUGTOOL
        DebugUtils.AddCircle(StartPoint.AsAcadPoint, 50 * (counter + 1), False)
        'DEBUGTool
      Next

      BridgeRowList = New List(Of BridgeRowLocation)
      Dim startRow As Integer = 0

      For Each BridgeRowModeLocation As AstSTEELAUTOMATIONLib.IPoint3d In SpacingPoints
        ' Each row shares the joint and the created-objects array. Row indexes start at 1, and
        ' every row reads the same CreatedNames table.
        Dim bridgeRow As New BridgeRowLocation(m_Joint, m_createdObjectsArr)
        bridgeRow.RoofNormal = CurrNormal
        bridgeRow.BridgeCommCodes = m_dsBridgeCreationDataSet.Tables("CreatedNames")
        startRow += 1
        bridgeRow.RowIndex = startRow
        '***** Move and Create Point along protile line ******
        For Each Purlin As AstSTEELAUTOMATIONLib.IStraightBeam In m_Purlins
          ' The point is projected onto a plane through the purlin's centre-of-gravity axis with
          ' normal RoofCrossVect, which moves it across the roof onto this purlin. It is then
          ' projected onto a plane with the purlin normal. The same point object is changed in
          ' place and carried on to the next purlin.
          Dim PurlinRefAxis As AstSTEELAUTOMATIONLib.IVector3d = New DSCGEOMCOMLib.Vector3dClass
          Dim currentPurlinPlane As AstSTEELAUTOMATIONLib.IPlane = New DSCGEOMCOMLib.planeClass
          currentPurlinPlane.CreateFromPointAndNormal(Purlin.BeamRefAxis(AstSTEELAUTOMATIONLib.eProfRefAxis.profCenterOfGravity, PurlinRefAxis), RoofCrossVect)
          BridgeRowModeLocation.orthoProject(currentPurlinPlane)

          Dim currRowNormalPlane As AstSTEELAUTOMATIONLib.IPlane = New DSCGEOMCOMLib.planeClass
          currRowNormalPlane.CreateFromPointAndNormal(Purlin.BeamRefAxis(AstSTEELAUTOMATIONLib.eProfRefAxis.profCenterOfGravity, PurlinRefAxis), CurrNormal)
          BridgeRowModeLocation.orthoProject(currRowNormalPlane)

          ' This array stays empty when the ray reports no hit, so the Count = 2 checks below skip
          ' the purlin.
          Dim BridgeConnectionPoints As AstSTEELAUTOMATIONLib.IPoint3dArray = New DSCGEOMCOMLib.Point3dArrayClass
          Dim iRayObj = New IntersectionRay(Purlin, -100, 100)
          If iRayObj.IntersectWith(BridgeRowModeLocation, Purlin.cs.YAxis, 0) = True Then
            BridgeConnectionPoints = iRayObj.GetHitPointArray
          End If

          Dim PurlinAlignType = Purlin.GetPurlinAlignmentType
          Select Case m_iBridgeLayout
            Case 0 'before Bridge Direct Bridge layout general form

              If BridgeConnectionPoints.Count = 2 Then

                Select Case PurlinAlignType
                  ' Hit 0 connects and hit 1 is the secondary point. The new bridge gets a lower
                  ' shortening when the purlin's Y axis points along RoofCrossVect, and the
                  ' previous bridge gets an upper shortening when it does not.
                  Case AttributeUtils.enumPurlinAlignment.eUBeamUp
                    '  'Create upper bridge Option
                    bridgeRow.AddC2CBridgePoint(BridgeConnectionPoints(0), Purlin, BridgeConnectionPoints(1), Purlin.getSysCSStart.YAxis.IsCodirectionalWithTol(RoofCrossVect, 0.0001), Not Purlin.getSysCSStart.YAxis.IsCodirectionalWithTol(RoofCrossVect, 0.00001))

                    ' Once the first bridge of the row exists, a girt foot bridge is put in front,
                    ' directed from hit 1 toward hit 0 and shortened to hit 1.
                    If m_bIncGirtFoot = True AndAlso bridgeRow.CurrentBridgeCount = 1 Then
                      bridgeRow.AddC2CGirtFootBridge(m_dGirtFootZLevel, BridgeConnectionPoints(1), BridgeConnectionPoints(0), BridgeConnectionPoints(1))
                    End If

                  ' Down-facing purlins swap the two hits and the two shortening conditions.
                  Case AttributeUtils.enumPurlinAlignment.eUBeamDown
                    '  'Create lower bridge Option
                    bridgeRow.AddC2CBridgePoint(BridgeConnectionPoints(1), Purlin, BridgeConnectionPoints(0), Not Purlin.getSysCSStart.YAxis.IsCodirectionalWithTol(RoofCrossVect, 0.0001), Purlin.getSysCSStart.YAxis.IsCodirectionalWithTol(RoofCrossVect, 0.00001))
                    If m_bIncGirtFoot = True AndAlso bridgeRow.CurrentBridgeCount = 1 Then
                      bridgeRow.AddC2CGirtFootBridge(m_dGirtFootZLevel, BridgeConnectionPoints(0), BridgeConnectionPoints(0), BridgeConnectionPoints(1))
                    End If
                  ' The first hit is copied before the ray is re-cast against the body. The new
                  ' second hit connects, and the copy serves as secondary point and girt foot
                  ' reference. If re-casting fails, this purlin adds nothing.
                  Case AttributeUtils.enumPurlinAlignment.eBeamNotAligned
                    Dim StartPointMod As AstSTEELAUTOMATIONLib.IPoint3d = New DSCGEOMCOMLib.Point3dClass
                    StartPointMod.setFrom(BridgeConnectionPoints(0))

                    If (iRayObj.ReIntersectAs(AstSTEELAUTOMATIONLib.eBodyContext.nsBody, 0)) Then
                      Dim HitsList As AstSTEELAUTOMATIONLib.IPoint3dArray = iRayObj.GetHitPointArray
                      'Add C2C Connection Point from Ray Center
                      bridgeRow.AddC2CBridgePoint(HitsList(1), Purlin, StartPointMod, Not Purlin.getSysCSStart.YAxis.IsCodirectionalWithTol(RoofCrossVect, 0.0001), Purlin.getSysCSStart.YAxis.IsCodirectionalWithTol(RoofCrossVect, 0.00001))
                      If m_bIncGirtFoot = True AndAlso bridgeRow.CurrentBridgeCount = 1 Then
                        bridgeRow.AddC2CGirtFootBridge(m_dGirtFootZLevel, StartPointMod, StartPointMod, HitsList(1))
                      End If
                    End If
                End Select

              End If
            ' Up and down purlins are handled alike here. When the Y axis points along
            ' RoofCrossVect, the new bridge starts at hit 1 and the previous bridge ends at hit 0;
            ' otherwise the roles swap. The girt foot bridge ends at the point passed as the
            ' previous end.
            Case 1  'before Bridge Direct Bridge layout Face to Face to Face form
              If BridgeConnectionPoints.Count = 2 Then

                Select Case PurlinAlignType
                  Case AttributeUtils.enumPurlinAlignment.eUBeamUp
                    If Purlin.getSysCSStart.YAxis.IsCodirectionalWithTol(RoofCrossVect, 0.0001) Then
                      bridgeRow.AddF2FBridgePoint(BridgeConnectionPoints(1), BridgeConnectionPoints(0), Purlin)
                      If m_bIncGirtFoot = True AndAlso bridgeRow.CurrentBridgeCount = 1 Then
                        bridgeRow.AddF2FGirtFootBridge(m_dGirtFootZLevel, BridgeConnectionPoints(0))
                      End If
                    Else
                      bridgeRow.AddF2FBridgePoint(BridgeConnectionPoints(0), BridgeConnectionPoints(1), Purlin)
                      If m_bIncGirtFoot = True AndAlso bridgeRow.CurrentBridgeCount = 1 Then
                        bridgeRow.AddF2FGirtFootBridge(m_dGirtFootZLevel, BridgeConnectionPoints(1))
                      End If
                    End If

                  Case AttributeUtils.enumPurlinAlignment.eUBeamDown
                    If Purlin.getSysCSStart.YAxis.IsCodirectionalWithTol(RoofCrossVect, 0.0001) Then
                      bridgeRow.AddF2FBridgePoint(BridgeConnectionPoints(1), BridgeConnectionPoints(0), Purlin)
                      If m_bIncGirtFoot = True AndAlso bridgeRow.CurrentBridgeCount = 1 Then
                        bridgeRow.AddF2FGirtFootBridge(m_dGirtFootZLevel, BridgeConnectionPoints(0))
                      End If
                    Else
                      bridgeRow.AddF2FBridgePoint(BridgeConnectionPoints(0), BridgeConnectionPoints(1), Purlin)
                      If m_bIncGirtFoot = True AndAlso bridgeRow.CurrentBridgeCount = 1 Then
                        bridgeRow.AddF2FGirtFootBridge(m_dGirtFootZLevel, BridgeConnectionPoints(1))
                      End If
                    End If

                  Case AttributeUtils.enumPurlinAlignment.eBeamNotAligned

                    Dim StartPointMod As AstSTEELAUTOMATIONLib.IPoint3d = New DSCGEOMCOMLib.Point3dClass
                    StartPointMod.setFrom(BridgeConnectionPoints(0))

                    If (iRayObj.ReIntersectAs(AstSTEELAUTOMATIONLib.eBodyContext.nsBody, 0)) Then
                      Dim HitsList As AstSTEELAUTOMATIONLib.IPoint3dArray = iRayObj.GetHitPointArray
                      ' Same rule as above, with the re-cast second hit and the copied first hit
                      ' taking the places of hit 1 and hit 0.
                      If Purlin.getSysCSStart.YAxis.IsCodirectionalWithTol(RoofCrossVect, 0.0001) Then
                        'Add F2F Connection Starting at Web of C C A Section C Purlin
                        bridgeRow.AddF2FBridgePoint(HitsList(1), StartPointMod, Purlin)
                        If m_bIncGirtFoot = True AndAlso bridgeRow.CurrentBridgeCount = 1 Then
                          bridgeRow.AddF2FGirtFootBridge(m_dGirtFootZLevel, StartPointMod)
                        End If
                      Else
                        'Add F2F Connection Point to Web of C C A Section C Purlin
                        bridgeRow.AddF2FBridgePoint(StartPointMod, HitsList(1), Purlin)
                        If m_bIncGirtFoot = True AndAlso bridgeRow.CurrentBridgeCount = 1 Then
                          bridgeRow.AddF2FGirtFootBridge(m_dGirtFootZLevel, HitsList(1))
                        End If
                      End If

                    End If
                End Select

              End If


          End Select
        Next
        ' Each row is built only after every purlin has been offered to it, and rows are built in
        ' spacing order.
        bridgeRow.Create(UseAlternativeSpace)
        BridgeRowList.Add(bridgeRow)

      Next
    End If

  End Sub
#End Region
End Class
