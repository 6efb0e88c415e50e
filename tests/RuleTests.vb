Imports System.Runtime.InteropServices
Imports AstSTEELAUTOMATIONLib

''' <summary>The rule's jobs as the host calls them: Query, CreateObjects, OutField/InField, depth type, host queries.</summary>
Public Class RuleTests

    ''' <summary>The run between the rafters along P1, and the unit Y axis of the purlins (up the slope).</summary>
    Private Const Run As Double = 6000 + 500 * 500 / 6000.0
    ''' <summary>
    ''' The plane z = 3000 + y / 6 rises 1 for every 6 along y, so (0, 6, 1) divided by its length
    ''' √37 is the unit vector up the slope; it has no x part, so offsets along it never move x.
    ''' </summary>
    Private Shared ReadOnly UpSlope() As Double = {0, 6 / Math.Sqrt(37), 1 / Math.Sqrt(37)}

    ''' <summary>The point at distance d up the slope from the axis of the purlin at y.</summary>
    Private Shared Sub AssertAt(expectedX As Double, purlinY As Double, d As Double, p As IPoint3d)
        ' Starts from the purlin's axis point under the expected x, then adds d along UpSlope; for
        ' example, d = 32.5 (half of a 65 wide Z200-15) moves y by about 32.06 and z by about
        ' 5.34.
        Dim axis As IPoint3d = Roof.At(expectedX, purlinY)
        Assert.Equal(expectedX, p.x, 6)
        Assert.Equal(axis.y + d * UpSlope(1), p.y, 6)
        Assert.Equal(axis.z + d * UpSlope(2), p.z, 6)
    End Sub

    Private Shared Function Cuts(b As StraightBeam) As String
        ' Lists each shortening as end=length rounded to six places and separated by spaces; a
        ' beam with no shortenings gives an empty string.
        Return String.Join(" ", b.Shortenings.Select(Function(s) s.BeamEnd.ToString & "=" & Math.Round(s.Length, 6)))
    End Function

    Private Shared Function Column(t As DataTable, name As String) As String()
        ' Reads one column of every row as strings, in row order, so tables compare row by row.
        Return t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(name))).ToArray
    End Function

    <Fact>
    Public Sub Query_TakesMembersThenPurlinsByElevation_AndLoadsDefaults()
        Dim roof As Roof = New Roof().InsertAll()

        ' The purlins, given as P3 P1 P4 P2, come back after the two rafters sorted by elevation;
        ' P1 to P4 rise with y from 500 to 5000.
        Assert.Equal({"L1", "R1", "P1", "P2", "P3", "P4"}, roof.Joint.InputObjects.Cast(Of StraightBeam).Select(Function(b) b.Handle))
        Assert.Equal(4, roof.Rule.m_iPurlinCount)
        Assert.Equal(2, roof.Rule.m_iPurlinDepthType)
        Assert.Equal("RULE_GaldaVan_Spacing_A", roof.Rule.m_sSpacingTableName)
        Assert.True(roof.Rule.m_bFromLowPurlin)
        ' There is one names row per gap between the four purlins. With depth type 2, each size is
        ' the first two digits of a height: start sizes come from P1, P2 and P3 (200, 200, 250)
        ' and end sizes from P2, P3 and P4 (200, 250, 200).
        Assert.Equal({"Light", "Standard", "Heavy"}, Column(roof.Names, "BridgeType"))
        Assert.Equal({"Cleat", "Cleat", "Plate"}, Column(roof.Names, "StartType"))
        Assert.Equal({"20", "20", "25"}, Column(roof.Names, "StartSize"))
        Assert.Equal({"20", "25", "20"}, Column(roof.Names, "EndSize"))
    End Sub

    <Theory>
    <InlineData("", 190050)>
    <InlineData("L1||", 190051)>
    <InlineData("L1|X9", 190052)>
    <InlineData("L1|R1|", 190053)>
    <InlineData("L1|R1|P1 X9", 190054)>
    <InlineData("L1|R1|P1", 190056)>
    Public Sub Query_ShowsItsMessageAndAborts(answers As String, message As Integer)
        ' Each row gives the answers, split at '|', together with the message id the query should
        ' show when it stops there; the empty row gives a single empty answer.
        Dim roof As New Roof

        Assert.Throws(Of COMException)(Sub() roof.Insert(answers.Split("|"c)))

        ' The message must be the only output, and no input objects may remain after the abort.
        Assert.Equal(Roof.Text(message), roof.Shown.Trim)
        Assert.Equal(0, roof.Joint.InputObjects.Count)
    End Sub

    <Fact>
    Public Sub CreateObjects_BridgesEachPurlinGapAtEachSpacingRow()
        Dim roof As Roof = New Roof().InsertAll()

        Dim beams As List(Of StraightBeam) = roof.Create()

        Assert.True(roof.Joint.CreationStatus)
        ' The ids read BRIDGING#row-gap: two spacing rows times three purlin gaps give six
        ' bridges, listed row by row.
        Assert.Equal({"BRIDGING#1-1", "BRIDGING#1-2", "BRIDGING#1-3", "BRIDGING#2-1", "BRIDGING#2-2", "BRIDGING#2-3"}, beams.Select(Function(b) b.JointTransfer.Id))
        ' The sections follow the names table's default bridge types Light, Standard and Heavy.
        Assert.Equal({"C100-12", "C150-15", "C200-20"}, beams.Take(3).Select(Function(b) b.ProfileSize))
        ' Each item number joins the start size, the bridge type and the end size; the third
        ' bridge, which starts on a plate, also carries its start and end types.
        Assert.Equal({"20-Light-20", "20-Standard-25", "Plate/25-Heavy-Cleat/20"}, beams.Take(3).Select(Function(b) b.ItemNumber))
        Assert.All(beams, Sub(b) Assert.Equal("Bridging", b.Role))
        ' Centre to centre: from the upper face of P1 (Z up), the lower face of P2 (C down) and of
        ' P3 (not aligned), each shortened back to the face that the purlin's shape gives.
        AssertAt(Run * 0.3, 500, 32.5, beams(0).StartPoint)
        AssertAt(Run * 0.3, 2000, -32.5, beams(0).EndPoint)
        AssertAt(Run * 0.3, 2000, -32.5, beams(1).StartPoint)
        AssertAt(Run * 0.3, 3500, -37.5, beams(1).EndPoint)
        AssertAt(Run * 0.3, 5000, 32.5, beams(2).EndPoint)
        ' The second spacing row sits at 0.8 of the run and the first at 0.3; with Run =
        ' 6041.6667, these are about 4833.3 and 1812.5.
        AssertAt(Run * 0.8, 500, 32.5, beams(3).StartPoint)
        ' The first bridge is not cut; the others are cut by lengths equal to the 65 width of a
        ' Z200-15 and the 75 width of P3, a Z250-20.
        Assert.Equal({"", "eSE_End=65", "eSE_End=75 eFirst_End=65"}, beams.Take(3).Select(AddressOf Cuts))

        Dim holes As List(Of Hole) = roof.Joint.CreatedObjects.OfType(Of Hole).ToList
        ' There is one hole per purlin in each spacing row, listed row by row in purlin order, so
        ' eight in all.
        Assert.Equal({"P1", "P2", "P3", "P4", "P1", "P2", "P3", "P4"}, holes.Select(Function(h) h.Beam.Handle))
        ' The hole ids read Hole#row-purlin; this one is P4 in row 1, and it sits where the third
        ' bridge ends.
        Assert.Equal("Hole#1-4", holes(3).JointTransfer.Id)
        ' These check the default slot length of P2's hole, and the Ny, Dy and diameter of P3's
        ' hole.
        Assert.Equal({22.0, 3, 60, 18}, {holes(1).SlotLength, holes(2).Ny, holes(2).Dy, holes(2).Diameter})
        AssertAt(Run * 0.3, 5000, 32.5, holes(3).Origin)
    End Sub

    <Fact>
    Public Sub CreateObjects_WithoutAHoleRowForAPurlin_FailsWithItsMessage()
        ' The purlin name says a C300-30 P2 has no hole row, so creation should fail.
        Dim roof As Roof = New Roof(p2Size:="C300-30").InsertAll()

        roof.Create()

        Assert.False(roof.Joint.CreationStatus)
        ' The failure is reported in the output, prefixed "COM Exception: ", instead of being
        ' thrown out of Create.
        Assert.Equal("COM Exception: " & Roof.Text(190057), roof.Shown.Trim)
    End Sub

    ''' <summary>Where the two spacing rows fall along the purlins when one setting changes.</summary>
    <Theory>
    <InlineData("mirror", 0.2 * Run, 0.7 * Run)>
    <InlineData("from high purlin", 0.3 * 6416.666667, 0.8 * 6416.666667)>
    <InlineData("left offset", 100 + 0.3 * (Run - 100), 100 + 0.8 * (Run - 100))>
    <InlineData("right offset", 0.3 * (Run + 100 * 37124.79 / 37000), 0.8 * (Run + 100 * 37124.79 / 37000))>
    Public Sub CreateObjects_SpacingRowsFollowTheSettings(setting As String, firstRowX As Double, secondRowX As Double)
        Dim roof As Roof = New Roof().InsertAll()
        ' Each case changes one setting from the defaults of InsertAll.
        Select Case setting
            Case "mirror" : roof.Rule.m_bMirrorSpacing = True
            Case "from high purlin" : roof.Rule.m_bFromLowPurlin = False
            Case "left offset" : roof.Rule.m_dLeftOffset = 100
            Case "right offset" : roof.Rule.m_dRightOffset = 100
        End Select

        Dim beams As List(Of StraightBeam) = roof.Create()

        ' Each spacing row is checked on the start of its first bridge, to one decimal place; for
        ' example, from the high purlin the run is 6000 + 500 × 5000 / 6000 = 6416.667, where R1
        ' crosses P4.
        Assert.Equal(firstRowX, beams(0).StartPoint.x, 1)
        Assert.Equal(secondRowX, beams(3).StartPoint.x, 1)
    End Sub

    <Fact>
    Public Sub CreateObjects_FaceToFaceLayout_RunsFromFaceToFaceUnshortened()
        Dim roof As Roof = New Roof().InsertAll()
        ' With layout 1, the bridges run face to face.
        roof.Rule.m_iLayout = 1

        Dim beams As List(Of StraightBeam) = roof.Create()

        Assert.Equal(6, beams.Count)
        AssertAt(Run * 0.3, 500, 32.5, beams(0).StartPoint)
        AssertAt(Run * 0.3, 2000, -32.5, beams(0).EndPoint)
        ' Each bridge now starts on the upper face of its lower purlin instead of the centre line,
        ' so consecutive bridges no longer share a point.
        AssertAt(Run * 0.3, 2000, 32.5, beams(1).StartPoint)
        AssertAt(Run * 0.3, 3500, -37.5, beams(1).EndPoint)
        AssertAt(Run * 0.3, 3500, 37.5, beams(2).StartPoint)
        AssertAt(Run * 0.3, 5000, -32.5, beams(2).EndPoint)
        Assert.All(beams, Sub(b) Assert.Empty(b.Shortenings))
    End Sub

    <Fact>
    Public Sub CreateObjects_AlternativeSpacing_TakesTheAlternativeHoleSpacing()
        Dim roof As Roof = New Roof().InsertAll()
        roof.Rule.m_bUseAlternativeSpacing = True

        roof.Create()

        ' Alternative spacing sets the row 1 hole Dy values to 70, 70, 75 and 70, against 60 by
        ' default on P3.
        Assert.Equal({70.0, 70, 75, 70}, roof.Joint.CreatedObjects.OfType(Of Hole).Take(4).Select(Function(h) h.Dy))
    End Sub

    <Fact>
    Public Sub CreateObjects_GirtFoot_AddsABridgeFromTheGirtFootLevelToTheFirstPurlin()
        ' Three purlins are given out of order, and the last answer gives the girt foot point, at
        ' level 2500.
        Dim roof As Roof = New Roof().Insert("L1", "R1", "P2 P1 P3", "y", "y", "y", "0 0 2500")
        Assert.True(roof.Rule.m_bIncGirtFoot)
        Const level As Double = 2500

        Dim beams As List(Of StraightBeam) = roof.Create()

        Assert.True(roof.Joint.CreationStatus)
        Assert.Equal({"BRIDGING#1-1", "BRIDGING#1-2", "BRIDGING#1-3", "BRIDGING#2-1", "BRIDGING#2-2", "BRIDGING#2-3"}, beams.Select(Function(b) b.JointTransfer.Id))
        ' There are still six bridges, because each row gains a girt foot bridge to P1 but has
        ' only the gaps P1–P2 and P2–P3.
        Assert.Equal({"C100-12", "C200-20", "C200-20"}, beams.Take(3).Select(Function(b) b.ProfileSize))
        ' The girt foot bridge runs down the slope from P1's upper face to the plane square to the
        ' slope through (0, 0, level), and is shortened back to P1's lower face.
        Dim girt As StraightBeam = beams(0)
        AssertAt(Run * 0.3, 500, 32.5, girt.EndPoint)
        Dim foot As IPoint3d = girt.StartPoint
        Assert.Equal(Run * 0.3, foot.x, 6)
        ' The offset from (0, 0, level) must have no component up the slope; x drops out because
        ' UpSlope has no x part.
        Assert.Equal(0, foot.y * UpSlope(1) + (foot.z - level) * UpSlope(2), 6)
        Assert.Equal("eFirst_End=65", Cuts(girt))
        AssertAt(Run * 0.3, 500, 32.5, beams(1).StartPoint)
        ' Holes go only into the three purlins, two rows each; the girt foot adds none.
        Assert.Equal(6, roof.Joint.CreatedObjects.OfType(Of Hole).Count)
    End Sub

    <Fact>
    Public Sub OutFieldInField_BringsEveryFieldBack_AndRecomputesTheSections()
        Dim roof As Roof = New Roof().Insert("L1", "R1", "P2 P1 P3", "y", "y", "y", "0 0 2500")
        With roof.Rule
            .m_iLayout = 1
            .m_iSpacingIndex = 2
            .m_bMirrorSpacing = True
            .m_bUseAlternativeSpacing = True
            .m_bFromLowPurlin = False
            .m_dLeftOffset = 10.5
            .m_dRightOffset = -20
            .m_sNameDisplay = "BridgeType[1]"
        End With
        roof.Names.Rows(0)("BridgeType") = "Heavy"
        Dim saved As New Filer

        ' OutField writes the changed fields into the Filer, and a fresh rule on the same joint
        ' reads them back with InField.
        roof.Rule.OutField(saved)
        Dim loaded As New GaldaVan.GaldaVan.GaldaVan With {.Joint = roof.Joint}
        loaded.InField(saved)

        ' Fields are compared by name through reflection, so each listed name must stay a public
        ' field of the rule.
        For Each field As String In {"m_iVendor", "m_sNameDisplay", "m_iPurlinDepthType", "m_iLayout", "m_iSpacingIndex", "m_bMirrorSpacing",
                                     "m_bUseAlternativeSpacing", "m_bFromLowPurlin", "m_dLeftOffset", "m_dRightOffset", "m_dGirtFootZLevel",
                                     "m_bIncGirtFoot", "m_iPurlinCount", "m_sSpacingTableName"}
            Dim f As Reflection.FieldInfo = GetType(GaldaVan.GaldaVan.GaldaVan).GetField(field)
            Assert.Equal(f.GetValue(roof.Rule), f.GetValue(loaded))
        Next
        Dim names As DataTable = loaded.m_dsBridgeName.Tables("CreatedNames")
        For Each name As String In {"BName", "StartType", "StartSize", "BridgeType", "EndType", "EndSize", "CommCode"}
            Assert.Equal(Column(roof.Names, name), Column(names, name))
        Next
        ' The sections come back rebuilt from the bridge types: row 0, edited to Heavy, now gives
        ' C200-20 like the others.
        Assert.Equal({"C200-20", "C200-20", "C200-20"}, Column(names, "CrSectionSize"))
        ' The original table, which was edited directly, still holds C100-12.
        Assert.Equal("C100-12", roof.Names.Rows(0)("CrSectionSize"))
    End Sub

    <Fact>
    Public Sub PurlinDepthType_GivesThatManyDigitsOfTheHeight_WithFirstMiddleLastDefaults()
        Dim roof As Roof = New Roof().InsertAll()

        ' Setting the property, not the m_iPurlinDepthType field, rebuilds the names table.
        roof.Rule.IPurlinDepthType = 3

        ' Three digits give the full heights 200 and 250.
        Assert.Equal({"200", "200", "250"}, Column(roof.Names, "StartSize"))
        Assert.Equal({"200", "250", "200"}, Column(roof.Names, "EndSize"))
        ' The bridge types return to Light, Standard and Heavy for the first, middle and last
        ' gaps, and the sections follow them.
        Assert.Equal({"Light", "Standard", "Heavy"}, Column(roof.Names, "BridgeType"))
        Assert.Equal({"C100-12", "C150-15", "C200-20"}, Column(roof.Names, "CrSectionSize"))
    End Sub

    <Fact>
    Public Sub HostQueries_NameTheRuleTable_AndOfferNoFeatureOrConversion()
        Dim rule As IRule = New GaldaVan.GaldaVan.GaldaVan
        ' The string is preset so the test can see GetFeatureName overwrite it with an empty
        ' string.
        Dim feature As String = "old"

        Assert.Equal("AstorRules.RULE_GaldaVan", rule.GetTableName())
        Assert.False(rule.GetFeatureName(feature))
        Assert.Equal("", feature)
        Assert.False(rule.ConvertFromHRL(New HRLConvertFiler, "OldRule"))
    End Sub

End Class
