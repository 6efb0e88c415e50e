Imports AstSTEELAUTOMATIONLib

''' <summary>The rule's pages as the host shows them, changed as the user changes them (needs a display: Xvfb).</summary>
Public Class PageTests

    ''' <summary>The joint inserted, created and saved, and its pages open.</summary>
    Private Shared Function Open(roof As Roof) As List(Of Form)
        ' Objects are created and the joint data saved before the pages are requested, so the
        ' pages open on a joint whose bridges already exist and whose beams the tests can read
        ' back through CreatedBeams.
        roof.Rule.CreateObjects()
        roof.Joint.SaveData(roof.Rule)
        Dim pages As New RulePageArray
        roof.Rule.GetUserPages(pages, New PropertySheetData)
        ' Each page's window handle is turned back into the WinForms Form behind it, so controls
        ' can be reached by name; the list keeps the page array's order, and the tests use index 0
        ' for the first page and index 1 for the second.
        Return pages.Select(Function(p) DirectCast(Control.FromHandle(New IntPtr(p.hWnd)), Form)).ToList
    End Function

    Private Shared Function Find(Of T As Control)(page As Form, name As String) As T
        ' Searches all nested controls; Single fails the test if the name matches no control or
        ' more than one.
        Return DirectCast(page.Controls.Find(name, True).Single, T)
    End Function

    <Fact>
    Public Sub Page1_SpacingAndVendorPicks_ReachTheRule_AndRebuildTheJoint()
        Dim roof As Roof = New Roof().InsertAll()
        Dim pages As List(Of Form) = Open(roof)

        ' The spacing pick is the inner ComboBox of the ActiveX combo-table wrapper, so setting
        ' its index stands in for the user's choice.
        Dim spacings As ComboBox = Find(Of AxASTCONTROLSLib.AxAstComboTableControl)(pages(0), "AxAstCTC_Spacing").Controls.OfType(Of ComboBox).Single
        spacings.SelectedIndex = 2
        Assert.Equal(2, roof.Rule.m_iSpacingIndex)
        Assert.Equal("RULE_GaldaVan_Spacing_A", roof.Rule.m_sSpacingTableName)

        Dim vendors As ComboBox = Find(Of AxASTCONTROLSLib.AxAstComboTableControl)(pages(0), "AxAstCTC_Vendor").Controls.OfType(Of ComboBox).Single
        Assert.Equal({"Vendor A", "Vendor B"}, vendors.Items.Cast(Of String))
        vendors.SelectedIndex = 1

        ' Switching vendor resets the spacing index to 0 and moves to the B table; the rebuilt
        ' joint has three bridges, all at half the run 6000 + 500 × 500 / 6000 = 6041.6667 where
        ' the skewed R1 crosses P1.
        Assert.Equal(1, roof.Rule.m_iVendor)
        Assert.Equal(0, roof.Rule.m_iSpacingIndex)
        Assert.Equal("RULE_GaldaVan_Spacing_B", roof.Rule.m_sSpacingTableName)
        Dim beams As List(Of StraightBeam) = roof.CreatedBeams()
        Assert.Equal({"L75x75x6", "SHS50x3", "L75x75x6"}, beams.Select(Function(b) b.ProfileSize))
        Assert.Equal({"Angle-200", "Tube-200", "Angle-250"}, beams.Select(Function(b) b.ItemNumber))
        Assert.All(beams, Sub(b) Assert.Equal(6041.6667 * 0.5, b.StartPoint.x, 3))
        roof.Rule.FreeUserPages()
    End Sub

    <Fact>
    Public Sub Page2_BridgeTypeChoiceRebuilds_AndARowSelectionHighlightsThatRowsBeams()
        ' Twelve purlins give 11 gaps, one grid row each.
        Dim roof As Roof = New Roof(purlinCount:=12).Insert("L1", "R1", String.Join(" ", Enumerable.Range(1, 12).Select(Function(k) "P" & k)), "y", "n")
        Dim pages As List(Of Form) = Open(roof)
        Dim grid As DataGridView = Find(Of DataGridView)(pages(1), "dgvBridgeNames")
        Assert.Equal(11, grid.RowCount)

        ' Editing a row's bridge type cell rebuilds at once: only the second bridge becomes
        ' C200-20, while its neighbours keep their sections.
        grid.Rows(1).Cells(3).Value = "Heavy"

        Assert.Equal({"C100-12", "C200-20", "C150-15"}, roof.CreatedBeams().Take(3).Select(Function(b) b.ProfileSize))

        ' Passing through row 1 makes the move to row 0 a real change of current row, whatever
        ' cell was current before.
        grid.CurrentCell = grid.Rows(1).Cells(0)
        grid.CurrentCell = grid.Rows(0).Cells(0)

        ' Colour index 7 marks the selected row's bridges: the first gap's bridge in each of the
        ' two spacing rows.
        Dim highlighted = roof.CreatedBeams().Where(Function(b) b.Color.ColorIndex = 7).Select(Function(b) b.JointTransfer.Id)
        Assert.Equal({"BRIDGING#1-1", "BRIDGING#2-1"}, highlighted)
        roof.Rule.FreeUserPages()
        ' After the pages are freed, every created beam is expected back at colour index 0.
        Assert.All(roof.CreatedBeams(), Sub(b) Assert.Equal(0, b.Color.ColorIndex))
    End Sub

End Class
