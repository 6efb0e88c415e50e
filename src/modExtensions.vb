' Extension helpers for the steel automation COM geometry types and for ADO.NET DataSets that hold
' naming tables and code formats. AdjustNames joins the two: it reads the profile height of each
' beam in a joint's input objects, shortens it with ToBeamTypeString, and writes it, along with
' values fetched through modCommon.GetSubDSTableValue, into the CreatedNames table. GetCommCode
' builds a code string from a format list stored in one column of a row. The module keeps no state
' of its own; PlusPlus is the only member that changes a variable belonging to its caller.
Imports Autodesk.AutoCAD.Geometry
Imports System.Data
Imports AstSTEELAUTOMATIONLib

Module modExtensions

    <Runtime.CompilerServices.Extension()>
    Public Function AsAcadPoint(ASPointI As AstSTEELAUTOMATIONLib.IPoint3d) As Autodesk.AutoCAD.Geometry.Point3d
        ' Builds an AutoCAD Point3d value from the x, y and z of the COM point, so the two
        ' libraries can share the same coordinates.
        Return New Autodesk.AutoCAD.Geometry.Point3d(ASPointI.x, ASPointI.y, ASPointI.z)

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetClosestPointTo(SearchPoints As AstSTEELAUTOMATIONLib.IPoint3dArray, TestPoint As AstSTEELAUTOMATIONLib.IPoint3d) As AstSTEELAUTOMATIONLib.IPoint3d
        ' The result is a new point filled through setFrom, not an element of SearchPoints. If
        ' SearchPoints is empty, or every point lies at least 100000000 away, this freshly made
        ' point is returned unchanged.
        Dim ClosestPoint As AstSTEELAUTOMATIONLib.IPoint3d = New DSCGEOMCOMLib.Point3d
        Dim ClosestDistance As Double = 100000000
        For Each SPoint As AstSTEELAUTOMATIONLib.IPoint3d In SearchPoints
            Dim CDistance As Double = SPoint.DistanceTo(TestPoint)
            ' The strict comparison keeps the first point found when distances tie; distances 5,
            ' 3, 3 pick the second point.
            If CDistance < ClosestDistance Then
                ClosestDistance = CDistance
                ClosestPoint.setFrom(SPoint)
            End If
        Next
        Return ClosestPoint
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function AddEmptyRow(CurrentTable As DataTable, InsertValue As String) As DataRow

        ' NewRow gives a row with the table's columns but does not add it to Rows; the caller must
        ' add it. Only column 0 is set.
        Dim EmptyRow As DataRow = CurrentTable.NewRow
        EmptyRow(0) = InsertValue
        Return EmptyRow

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub AddOverwrite(CurrentDataTables As DataTableCollection, NewDataTable As DataTable)
        ' Removing by name first means a table with the same name is replaced, where Add alone
        ' would throw a DuplicateNameException.
        If CurrentDataTables.Contains(NewDataTable.TableName) Then CurrentDataTables.Remove(NewDataTable.TableName)
        CurrentDataTables.Add(NewDataTable)
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function GetXmlWithNull(ds As DataSet) As String
        Dim _xml As String = ""

        Try
            Dim stringWriter As New IO.StringWriter()
            ' WriteSchema puts the table schema into the XML with the data, so column types
            ' survive a read back. Any exception leaves the result as an empty string.
            ds.WriteXml(stringWriter, XmlWriteMode.WriteSchema)
            _xml = stringWriter.ToString()
        Catch ex As Exception
        End Try
        Return _xml
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetCommCode(CurrentDataRow As DataRow) As String
        Dim CodeString As String = ""      'This is the function and join commands

        ' Column 9 holds comma-separated tokens; "%SC,-,%EC", with "A" in column 1 and "B" in
        ' column 4, gives "A-B". This read sits outside the Try, so a failure here reaches the
        ' caller.
        Dim CodeFormat As List(Of String) = CurrentDataRow.Item(9).ToString.Split(",").ToList
        Try
            For Each Division In CodeFormat
                If Division.StartsWith("%") = True Then 'This a variable setting
                    ' A token that starts with % but matches none of these five cases adds nothing
                    ' to the string.
                    Select Case Division
                        Case "%SC"
                            CodeString += CurrentDataRow.Item(1)
                        Case "%SS"
                            CodeString += CurrentDataRow.Item(2)
                        Case "%BT"
                            CodeString += CurrentDataRow.Item(3)
                        Case "%EC"
                            CodeString += CurrentDataRow.Item(4)
                        Case "%ES"
                            CodeString += CurrentDataRow.Item(5)
                    End Select
                Else
                    CodeString += Division        'Must be a string used to code.
                End If
            Next
        Catch ex As Exception
            ' Any exception while building discards the partial string and returns a marker that
            ' carries column 0, so the failing row can be found.
            CodeString = "ErrorInCodeFormat-" & CurrentDataRow.Item(0).ToString
        End Try
        Return CodeString
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ToBoolean(BoolStr As String) As Boolean
        Dim BoolReturn As Boolean = False
        Dim Intreturn As Integer = 0
        ' Numeric input gives True only for 1; 0, -1 and every other integer give False.
        If Integer.TryParse(BoolStr, Intreturn) Then
            Select Case Intreturn
                Case -1, 0
                    BoolReturn = False
                Case 1
                    BoolReturn = True
            End Select
        End If
        ' Text containing "true" or "false" is passed to Boolean.Parse, so " True " parses, but
        ' text such as "untrue" makes Parse throw a FormatException. Any other text gives False,
        ' and Nothing throws at ToLower.
        If BoolStr.ToLower.Contains("true") = True Or BoolStr.ToLower.Contains("false") = True Then
            BoolReturn = Boolean.Parse(BoolStr)
        End If
        Return BoolReturn
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ToBeamTypeString(BeamDepthName As String, DepthType As Integer) As String
        Dim ReturnString As String = ""
        ' -1 gives an empty string; any other value keeps that many leading characters, so "457.2"
        ' with 3 gives "457". A longer count than the text, or another negative, throws an
        ' ArgumentOutOfRangeException.
        Select Case DepthType
            Case -1
                ReturnString = ""
            Case Else
                ReturnString = BeamDepthName.Substring(0, DepthType)
        End Select
        Return ReturnString
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function AdjustNames(ds As DataSet, CurrentJoint As AstSTEELAUTOMATIONLib.Joint, DepthType As Integer) As DataSet
        ' Input objects 0 and 1 are skipped; each pass pairs object BeamIndex+2 as start with
        ' BeamIndex+3 as end, so the last index pairs the last two input objects. With 6 input
        ' objects there are indices 0 to 2: index 0 uses Def_Types row 0 (first), index 1 row 1
        ' (middle) and index 2 row 2 (last).
        ' CreatedNames needs a row for each index that is written. The DataSet is changed in place
        ' and the same instance is returned.
        Dim TestInputEndsCount As Integer = CurrentJoint.InputObjects.Count - 2 'Starts from the first haunch
        ' With fewer than four input objects the loop runs zero times and nothing is written.
        For BeamIndex As Integer = 0 To TestInputEndsCount - 2
            Dim CurrentStartBeam As AstSTEELAUTOMATIONLib.IStraightBeam = CurrentJoint.InputObjects(BeamIndex + 2)
            Dim CurrentEndBeam As AstSTEELAUTOMATIONLib.IStraightBeam = CurrentJoint.InputObjects(BeamIndex + 3)
            ' Cases are tested in order, so with exactly four input objects the single index 0
            ' matches Case 0 and takes Def_Types row 0, not row 2.
            Select Case BeamIndex
                Case 0
                    ' Column 1 of the chosen Def_Types row is the key for the BridgeType lookups,
                    ' column 2 for StartType, and column 3 for EndType.
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("BridgeType") = modCommon.GetSubDSTableValue(ds.Tables("BridgeType"), ds.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "PType")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("StartType") = modCommon.GetSubDSTableValue(ds.Tables("StartType"), ds.Tables("Def_Types").Rows(0).Item(2), "StartConsKey", "StartCons")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("EndType") = modCommon.GetSubDSTableValue(ds.Tables("EndType"), ds.Tables("Def_Types").Rows(0).Item(3), "EndConsKey", "EndCons")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("CrSectionClass") = modCommon.GetSubDSTableValue(ds.Tables("BridgeType"), ds.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "PSectionClass")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("CrSectionSize") = modCommon.GetSubDSTableValue(ds.Tables("BridgeType"), ds.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "PSectionSize")
                    ' H1 of the profile's DSTV values becomes a string and is cut to DepthType
                    ' characters by ToBeamTypeString.
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("StartSize") = CurrentStartBeam.getProfType.getDSTVValues.H1.ToString.ToBeamTypeString(DepthType)
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("EndSize") = CurrentEndBeam.getProfType.getDSTVValues.H1.ToString.ToBeamTypeString(DepthType)
                Case TestInputEndsCount - 2
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("BridgeType") = modCommon.GetSubDSTableValue(ds.Tables("BridgeType"), ds.Tables("Def_Types").Rows(2).Item(1), "PTypeKey", "PType")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("StartType") = modCommon.GetSubDSTableValue(ds.Tables("StartType"), ds.Tables("Def_Types").Rows(2).Item(2), "StartConsKey", "StartCons")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("EndType") = modCommon.GetSubDSTableValue(ds.Tables("EndType"), ds.Tables("Def_Types").Rows(2).Item(3), "EndConsKey", "EndCons")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("CrSectionClass") = modCommon.GetSubDSTableValue(ds.Tables("BridgeType"), ds.Tables("Def_Types").Rows(2).Item(1), "PTypeKey", "PSectionClass")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("CrSectionSize") = modCommon.GetSubDSTableValue(ds.Tables("BridgeType"), ds.Tables("Def_Types").Rows(2).Item(1), "PTypeKey", "PSectionSize")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("StartSize") = CurrentStartBeam.getProfType.getDSTVValues.H1.ToString.ToBeamTypeString(DepthType)
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("EndSize") = CurrentEndBeam.getProfType.getDSTVValues.H1.ToString.ToBeamTypeString(DepthType)
                Case TestInputEndsCount - 1
                Case Else
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("BridgeType") = modCommon.GetSubDSTableValue(ds.Tables("BridgeType"), ds.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "PType")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("StartType") = modCommon.GetSubDSTableValue(ds.Tables("StartType"), ds.Tables("Def_Types").Rows(1).Item(2), "StartConsKey", "StartCons")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("EndType") = modCommon.GetSubDSTableValue(ds.Tables("EndType"), ds.Tables("Def_Types").Rows(1).Item(3), "EndConsKey", "EndCons")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("CrSectionClass") = modCommon.GetSubDSTableValue(ds.Tables("BridgeType"), ds.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "PSectionClass")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("CrSectionSize") = modCommon.GetSubDSTableValue(ds.Tables("BridgeType"), ds.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "PSectionSize")
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("StartSize") = CurrentStartBeam.getProfType.getDSTVValues.H1.ToString.ToBeamTypeString(DepthType)
                    ds.Tables("CreatedNames").Rows(BeamIndex).Item("EndSize") = CurrentEndBeam.getProfType.getDSTVValues.H1.ToString.ToBeamTypeString(DepthType)
            End Select
        Next
        Return ds
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetPointInDirection(OriginPoint As AstSTEELAUTOMATIONLib.IPoint3d, Direction As AstSTEELAUTOMATIONLib.IVector3d, Distance As Double) As AstSTEELAUTOMATIONLib.IPoint3d
        ' Copying both inputs before changing anything leaves OriginPoint and Direction unchanged.
        Dim NewPoint As AstSTEELAUTOMATIONLib.IPoint3d = New DSCGEOMCOMLib.Point3d
        NewPoint.setFrom(OriginPoint)
        Dim TDirection As AstSTEELAUTOMATIONLib.IVector3d = New DSCGEOMCOMLib.Vector3d
        TDirection.setFrom(Direction)
        ' Normalizing first makes Distance the real length moved: origin (0,0,0), direction
        ' (0,0,2) and distance 5 give (0,0,5).
        TDirection.Normalize()
        TDirection.Multiply(Distance)
        NewPoint.Add(TDirection)
        Return NewPoint
    End Function

    ''' <summary>
    ''' Works as a post-increment on the caller's variable: with i = 3, PlusPlus(i) returns 3 and
    ''' leaves i at 4. It is not an extension, so it is called as a plain function.
    ''' </summary>
    Public Function PlusPlus(ByRef OrginalValue As Integer) As Integer
        Dim ReturnValue As Integer = OrginalValue
        OrginalValue += 1
        Return ReturnValue
    End Function

End Module
