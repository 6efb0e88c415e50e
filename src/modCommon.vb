' Reads rule tables through the DSCODBCCOMLib ODBC wrappers and turns them into ADO.NET DataTables
' that describe the bridges between consecutive beams of a joint and the hole pattern of a purlin.
' GetTableValues is the shared reader: it searches one column, copies chosen columns of every
' matching record into a DataTable, and throws a COMException when nothing matches.
' GetBridgname_DS drives the bridge path. It fills lookup tables for bridge types and end
' connections, gets per-vendor defaults from GetBridgeNameDefaults, then writes one CreatedNames
' row per beam pair, using GetSubDSTableValue to turn keys into text. GetValuesForHolesFromRules
' and its wrapper GetPurlinAlignmentType read hole settings keyed by the purlin's profile.
Imports System.Runtime.InteropServices

Module modCommon
    ''' <summary>
    ''' The rule table names used below start with this same text but are written out in full, so
    ''' changing this constant does not change which tables they read.
    ''' </summary>
    Public Const cIRULETABLENAME As String = "RULE_GaldaVan"

    ''' <summary>
    ''' Returns the ReturnColumnIndex value of the first record whose ColumnToSearch equals
    ''' SearchValue, or Nothing when Search reports -1. Unlike GetTableValues, it does not throw on
    ''' a miss, and it ignores any further matches.
    ''' </summary>
    Public Function GetDatabaseTableValue(SearchTableName As String, ColumnToSearch As Integer, SearchValue As Object, ReturnColumnIndex As Integer) As Object
        Dim odbcDatabaseTable As DSCODBCCOMLib.IOdbcTable = New DSCODBCCOMLib.OdbcTableClass
        Dim Value As Object = Nothing
        ' The plain table name gets the rules DSN added before SetCurrent, the same way
        ' GetTableValues opens its table.
        odbcDatabaseTable.SetCurrent(ASBaseLibrary.GeneralHelpers.AddAstorRulesDSNToTableName(SearchTableName))
        odbcDatabaseTable.AddSearchCriteria(ColumnToSearch, SearchValue)
        Dim SearchTableResult As Integer = odbcDatabaseTable.Search()
        If -1 <> SearchTableResult Then
            ' As in GetTableValues, the cursor is moved to the found key before GetAt reads from it.
            odbcDatabaseTable.SetCurrentKey(SearchTableResult)
            Value = odbcDatabaseTable.GetAt(ReturnColumnIndex)
        End If
        Return Value
    End Function

    ''' <summary>
    ''' Turns the single Def_Types rule record for a vendor subtype into a three-row table. Keys 0,
    ''' 1 and 2 hold the first, middle and last bridge defaults, which GetBridgname_DS picks by row
    ''' index.
    ''' </summary>
    Public Function GetBridgeNameDefaults(VendorSubTypeIndex As Integer) As DataTable
        Dim SourceDT As New DataTable("Def_Types")
        SourceDT.Columns.Add("Key", GetType(Integer)) 'key
        SourceDT.Columns.Add("First", GetType(String)) 'first
        SourceDT.Columns.Add("Middle", GetType(String)) 'middle
        SourceDT.Columns.Add("Last", GetType(String)) 'last
        SourceDT.Columns.Add("MiddleAsInter", GetType(Integer)) 'Middle is inter Check
        ' The record is found by matching rule column 5 against VendorSubTypeIndex. Rule columns 0
        ' to 4 then land by position in Key, First, Middle, Last and MiddleAsInter.
        If GetTableValues("RULE_GaldaVan_Def_Types",
                          VendorSubTypeIndex,
                          5,
                          New Integer() {0, 1, 2, 3, 4},
                          SourceDT) = True Then
            Dim DestinationDT As New DataTable("Def_Types")
            DestinationDT.Columns.Add("Key", GetType(Integer)) 'key
            DestinationDT.Columns.Add("BType", GetType(Integer)) 'key
            DestinationDT.Columns.Add("Start", GetType(Integer)) 'start
            DestinationDT.Columns.Add("End", GetType(Integer)) 'end
            DestinationDT.Columns.Add("MiddleAsInter", GetType(Integer)) 'Middle is inter Check

            ' With five source columns this loop runs i = 1 to 3, so only First, Middle and Last
            ' are unpacked. Only Rows(0) is read, so any extra matching records are ignored.
            For i = 1 To SourceDT.Columns.Count - 2
                Dim NewDR As DataRow = DestinationDT.NewRow
                NewDR(0) = i - 1
                ' Each position cell is a comma list of three integers: BType, Start and End. For
                ' example, a First cell of "4,2,7" gives row Key 0 with BType 4, Start 2 and End
                ' 7. A cell with fewer than three parts throws IndexOutOfRangeException, and a
                ' non-numeric part fails in CInt.
                NewDR(1) = CInt(SourceDT.Rows(0)(i).ToString.Split(","c)(0))
                NewDR(2) = CInt(SourceDT.Rows(0)(i).ToString.Split(","c)(1))
                NewDR(3) = CInt(SourceDT.Rows(0)(i).ToString.Split(","c)(2))
                ' MiddleAsInter is repeated on every row, so later code can read it from any of
                ' the three rows.
                NewDR(4) = SourceDT.Rows(0)(SourceDT.Columns.Count - 1)

                DestinationDT.Rows.Add(NewDR)
            Next

            DestinationDT.AcceptChanges()
            ' The reshaped copy replaces the raw table, so callers get BType, Start and End
            ' columns rather than the comma strings.
            SourceDT = DestinationDT.Copy
        End If

        Return SourceDT
    End Function

    ''' <summary>
    ''' Copies the ColumnsToReturn values of every record in ASTableName whose SearchColummn equals
    ''' SearchObj into new rows of DT_Store. Values are placed by position: ColumnsToReturn(k) fills
    ''' DT_Store column k, so DT_Store needs at least that many columns, with compatible types.
    ''' Returns True once at least one row is added. A search with no match throws a COMException
    ''' instead of returning False.
    ''' </summary>
    Public Function GetTableValues(ASTableName As String,
                               SearchObj As Object,
                               SearchColummn As Integer,
                               ColumnsToReturn() As Integer,
                               ByRef DT_Store As DataTable,
                               Optional ResetTableRecords As Boolean = False) As Boolean
        Dim ReturnValue As Boolean = False
        ' ResetTableRecords clears old rows first, so repeated calls on the same table do not pile
        ' up duplicate records.
        If ResetTableRecords Then DT_Store.Rows.Clear()
        ' odbcUtils is only used to build the message text of the exception raised when the search
        ' finds nothing.
        Dim odbcUtils As DSCODBCCOMLib.IOdbcUtils = New DSCODBCCOMLib.OdbcUtilsClass
        Dim ODBCTable As DSCODBCCOMLib.IOdbcTable = New DSCODBCCOMLib.OdbcTableClass
        ODBCTable.SetCurrent(ASBaseLibrary.GeneralHelpers.AddAstorRulesDSNToTableName(ASTableName))
        ODBCTable.AddSearchCriteria(SearchColummn, SearchObj)
        ' Search gives the key of the first match or -1; later matches come from GetNextFoundKey.
        Dim tableKey As Integer = ODBCTable.Search

        If Not (-1 = tableKey) Then
            Do
                ' SetCurrentKey must come before the GetAt calls, or they would read whichever
                ' record was current before.
                ODBCTable.SetCurrentKey(tableKey)
                Dim NDR As DataRow = DT_Store.NewRow
                Dim SearchIndex As Integer = 0
                For Each ColumnIndex In ColumnsToReturn
                    NDR(SearchIndex) = ODBCTable.GetAt(ColumnIndex)
                    SearchIndex = SearchIndex + 1
                Next
                ' Rows are added in the order the search yields keys, so Rows(0) is the first
                ' found record, which is the one GetBridgeNameDefaults and
                ' GetValuesForHolesFromRules read.
                DT_Store.Rows.Add(NDR)
                tableKey = ODBCTable.GetNextFoundKey()
            Loop Until tableKey = -1
            ReturnValue = True
        Else
            'throw COMException with UPS translation
            Throw New COMException(odbcUtils.GetUPSString(190057))
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Builds or refreshes the DataSet describing the bridges of CurrentJoint. Input objects from
    ''' index 2 onward are straight beams, and each consecutive pair gives one CreatedNames row.
    ''' Sizes come from the beams, and types come from the vendor's Def_Types defaults looked up in
    ''' BridgeType, StartType and EndType. A DataSet passed in must already hold CreatedNames,
    ''' EndType and BridgeType with these columns, as one returned by an earlier call does, or the
    ''' table lookups return Nothing.
    ''' </summary>
    Public Function GetBridgname_DS(CurrentJoint As AstSTEELAUTOMATIONLib.Joint,
                                    CurrentVendor As Integer,
                                    DepthType As Integer,
                                    GirtFootBuild As Boolean,
                                    Optional Current_DS As DataSet = Nothing) As DataSet
        Dim AddedDataSet As Boolean = False
        If IsNothing(Current_DS) Then
            Current_DS = New DataSet("Data")
            AddedDataSet = True
        End If

        ' BridgeCount counts beams, not bridges, because the first two input objects are left out.
        ' For example, 6 input objects give BridgeCount 4, with beams at indexes 2 to 5 and three
        ' bridge rows.
        Dim BridgeCount As Integer = CurrentJoint.InputObjects.Count - 2
        If AddedDataSet = True Then
            'Add data sets as they are not exist
            Dim NewDT As DataTable = New DataTable("CreatedNames")
            ' CreatedNames holds one text row per bridge. Its CommCode column is filled only when
            ' GirtFootBuild is set.
            With NewDT
                .Columns.Add("BName", GetType(String))
                .Columns.Add("StartType", GetType(String))
                .Columns.Add("StartSize", GetType(String))
                .Columns.Add("BridgeType", GetType(String))
                .Columns.Add("EndType", GetType(String))
                .Columns.Add("EndSize", GetType(String))
                .Columns.Add("CrSectionClass", GetType(String))
                .Columns.Add("CrSectionSize", GetType(String))
                .Columns.Add("CommCode", GetType(String))
                .Columns.Add("CodeFormat", GetType(String))
            End With
            Current_DS.Tables.Add(NewDT)

            Dim EndTypeDT As DataTable = New DataTable("EndType")
            With EndTypeDT
                .Columns.Add("EndConsKey", GetType(Integer))
                .Columns.Add("EndConsDisplayname", GetType(String))
                .Columns.Add("EndCons", GetType(String))
            End With
            Current_DS.Tables.Add(EndTypeDT)

            Dim BridgeTypeDT As DataTable = New DataTable("BridgeType")
            With BridgeTypeDT
                .Columns.Add("PTypeKey", GetType(Integer))
                .Columns.Add("PTypeDisplayname", GetType(String))
                .Columns.Add("PType", GetType(String))
                .Columns.Add("PSectionClass", GetType(String))
                .Columns.Add("PSectionSize", GetType(String))
                .Columns.Add("CodeFormat", GetType(String))
            End With
            Current_DS.Tables.Add(BridgeTypeDT)
        End If
        'Add Names Types to dataset
        Dim DefaultNames As DataTable = GetBridgeNameDefaults(CurrentVendor)
        ' Def_Types rows 0, 1 and 2 are read below as the first, middle and last bridge defaults.
        ' In each row, column 1 is a PTypeKey, column 2 a StartConsKey and column 3 an EndConsKey.
        ' BridgeType and EndType are then refilled from the vendor's rule records, and old rows
        ' are cleared first when the DataSet is reused. Without that clearing, keys would repeat
        ' and the SingleOrDefault in GetSubDSTableValue would throw.
        AddOverwrite(Current_DS.Tables, DefaultNames)
        'Add column of BridgeTypes
        If GetTableValues("RULE_GaldaVan_BType",
                      CurrentVendor,
                      3,
                      New Integer() {0, 1, 2, 4, 5, 6},
                      Current_DS.Tables("BridgeType"),
                      Current_DS.Tables("BridgeType").Rows.Count > 0) = False Then
            'The request Name Table is empty Add a single blank record This will be the first record
            Current_DS.Tables.Add("BridgeType").Rows.Add(AddEmptyRow(Current_DS.Tables.Add("BridgeType"), "No Bridge Types"))
        End If
        'Add bottom girt ends
        If GetTableValues("RULE_GaldaVan_EndCons",
                      CurrentVendor,
                      3,
                      New Integer() {0, 1, 2},
                      Current_DS.Tables("EndType"),
                      Current_DS.Tables("EndType").Rows.Count > 0) = False Then
            'The request Name Table is empty Add a single blank record This will be the first record
            Current_DS.Tables.Add("EndType").Rows.Add(AddEmptyRow(Current_DS.Tables.Add("EndType"), "No End Cons"))
        End If
        'Clone to Start BTM Girts
        Dim NDT As DataTable = Current_DS.Tables("EndType").Copy
        ' StartType is a copy of EndType with each column renamed from EndCons to StartCons. Start
        ' and end connection choices therefore share the same rows but are looked up by
        ' StartConsKey and StartCons.
        NDT.TableName = "StartType"
        For Each DC As DataColumn In NDT.Columns
            DC.ColumnName = DC.ColumnName.Replace("EndCons", "StartCons")
        Next
        ' On a reused DataSet, a StartType table from the earlier call already exists, and it goes
        ' through AddOverwrite the same way Def_Types does.
        AddOverwrite(Current_DS.Tables, NDT)


        ' Old bridge rows are dropped, so each call rebuilds the list from the current beams.
        If Current_DS.Tables("CreatedNames").Rows.Count > 0 Then Current_DS.Tables("CreatedNames").Rows.Clear()
        ' i runs over bridges 0 to BridgeCount - 2, and bridge i joins the beams at input indexes
        ' i + 2 and i + 3.
        For i As Integer = 0 To BridgeCount - 2
            Dim NewDR As DataRow = Current_DS.Tables("CreatedNames").NewRow
            NewDR("BName") = (i + 1).ToString
            ' Select Case takes the first matching case. With only two beams, the single bridge is
            ' i = 0 and gets the first-bridge defaults, not the last. With more beams, i = 0 uses
            ' Def_Types row 0, i = BridgeCount - 2 uses row 2, and the rest fall to Case Else.
            Select Case i
                Case 0
                    Dim CurrentBeam_S As AstSTEELAUTOMATIONLib.IStraightBeam = CType(CurrentJoint.InputObjects.Item(i + 2), AstSTEELAUTOMATIONLib.IStraightBeam)
                    Dim CurrentBeam_E As AstSTEELAUTOMATIONLib.IStraightBeam = CType(CurrentJoint.InputObjects.Item(i + 3), AstSTEELAUTOMATIONLib.IStraightBeam)
                    ' Sizes come from each beam's DSTV H1 value as text, formatted by
                    ' ToBeamTypeString with DepthType.
                    NewDR("StartSize") = ToBeamTypeString(CurrentBeam_S.ProfType.DSTVValues.H1.ToString, DepthType)
                    NewDR("EndSize") = ToBeamTypeString(CurrentBeam_E.ProfType.DSTVValues.H1.ToString, DepthType)
                    ' Each type field turns a Def_Types key into text from the matching lookup
                    ' table. A key missing from that table gives an empty string.
                    NewDR("BridgeType") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "PType")
                    NewDR("StartType") = GetSubDSTableValue(Current_DS.Tables("StartType"), Current_DS.Tables("Def_Types").Rows(0).Item(2), "StartConsKey", "StartCons")
                    NewDR("EndType") = GetSubDSTableValue(Current_DS.Tables("EndType"), Current_DS.Tables("Def_Types").Rows(0).Item(3), "EndConsKey", "EndCons")
                    NewDR("CrSectionClass") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "PSectionClass")
                    NewDR("CrSectionSize") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "PSectionSize")
                    NewDR("CodeFormat") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "CodeFormat")
                Case BridgeCount - 2
                    Dim CurrentBeam_S As AstSTEELAUTOMATIONLib.IStraightBeam = CType(CurrentJoint.InputObjects.Item(i + 2), AstSTEELAUTOMATIONLib.IStraightBeam)
                    Dim CurrentBeam_E As AstSTEELAUTOMATIONLib.IStraightBeam = CType(CurrentJoint.InputObjects.Item(i + 3), AstSTEELAUTOMATIONLib.IStraightBeam)
                    NewDR("StartSize") = ToBeamTypeString(CurrentBeam_S.ProfType.DSTVValues.H1.ToString, DepthType)
                    NewDR("EndSize") = ToBeamTypeString(CurrentBeam_E.ProfType.DSTVValues.H1.ToString, DepthType)
                    ' The last bridge reads Def_Types row 2, which holds the Last defaults.
                    NewDR("BridgeType") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(2).Item(1), "PTypeKey", "PType")
                    NewDR("StartType") = GetSubDSTableValue(Current_DS.Tables("StartType"), Current_DS.Tables("Def_Types").Rows(2).Item(2), "StartConsKey", "StartCons")
                    NewDR("EndType") = GetSubDSTableValue(Current_DS.Tables("EndType"), Current_DS.Tables("Def_Types").Rows(2).Item(3), "EndConsKey", "EndCons")
                    NewDR("CrSectionClass") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(2).Item(1), "PTypeKey", "PSectionClass")
                    NewDR("CrSectionSize") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(2).Item(1), "PTypeKey", "PSectionSize")
                    NewDR("CodeFormat") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(2).Item(1), "PTypeKey", "CodeFormat")

                Case BridgeCount - 1
                    ' Do Nothing as the rows has already been added
                    'Handles all bridges with a count above 2
                Case Else
                    Dim CurrentBeam_S As AstSTEELAUTOMATIONLib.IStraightBeam = CType(CurrentJoint.InputObjects.Item(i + 2), AstSTEELAUTOMATIONLib.IStraightBeam)
                    Dim CurrentBeam_E As AstSTEELAUTOMATIONLib.IStraightBeam = CType(CurrentJoint.InputObjects.Item(i + 3), AstSTEELAUTOMATIONLib.IStraightBeam)
                    ' MiddleAsInter is the same on every Def_Types row, so reading it from row 2
                    ' gives the record's setting. A value of 0 gives every middle bridge the
                    ' Middle defaults, and 1 alternates between Middle and First. Any other value
                    ' leaves the row with only BName set.
                    Dim InterCheck As Object = Current_DS.Tables("Def_Types").Rows(2).Item(4)
                    Select Case InterCheck
                        Case 0
                            NewDR("StartSize") = ToBeamTypeString(CurrentBeam_S.ProfType.DSTVValues.H1.ToString, DepthType)
                            NewDR("EndSize") = ToBeamTypeString(CurrentBeam_E.ProfType.DSTVValues.H1.ToString, DepthType)
                            NewDR("BridgeType") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "PType")
                            NewDR("StartType") = GetSubDSTableValue(Current_DS.Tables("StartType"), Current_DS.Tables("Def_Types").Rows(1).Item(2), "StartConsKey", "StartCons")
                            NewDR("EndType") = GetSubDSTableValue(Current_DS.Tables("EndType"), Current_DS.Tables("Def_Types").Rows(1).Item(3), "EndConsKey", "EndCons")
                            NewDR("CrSectionClass") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "PSectionClass")
                            NewDR("CrSectionSize") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "PSectionSize")
                            NewDR("CodeFormat") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "CodeFormat")
                        Case 1
                            ' Middle bridges with odd i take the Middle defaults, and even i take
                            ' the First defaults. For example, i = 1 gives (1 + 1) Mod 2 = 0, so
                            ' row 1; i = 2 gives 1, so row 0; i = 3 gives 0, so row 1 again.
                            Dim CheckIndex As Integer = (i + 1) Mod 2
                            If CheckIndex = 0 Then
                                NewDR("StartSize") = ToBeamTypeString(CurrentBeam_S.ProfType.DSTVValues.H1.ToString, DepthType)
                                NewDR("EndSize") = ToBeamTypeString(CurrentBeam_E.ProfType.DSTVValues.H1.ToString, DepthType)
                                NewDR("BridgeType") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "PType")
                                NewDR("StartType") = GetSubDSTableValue(Current_DS.Tables("StartType"), Current_DS.Tables("Def_Types").Rows(1).Item(2), "StartConsKey", "StartCons")
                                NewDR("EndType") = GetSubDSTableValue(Current_DS.Tables("EndType"), Current_DS.Tables("Def_Types").Rows(1).Item(3), "EndConsKey", "EndCons")
                                NewDR("CrSectionClass") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "PSectionClass")
                                NewDR("CrSectionSize") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "PSectionSize")
                                NewDR("CodeFormat") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(1).Item(1), "PTypeKey", "CodeFormat")
                            Else
                                NewDR("StartSize") = ToBeamTypeString(CurrentBeam_S.ProfType.DSTVValues.H1.ToString, DepthType)
                                NewDR("EndSize") = ToBeamTypeString(CurrentBeam_E.ProfType.DSTVValues.H1.ToString, DepthType)
                                NewDR("BridgeType") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "PType")
                                NewDR("StartType") = GetSubDSTableValue(Current_DS.Tables("StartType"), Current_DS.Tables("Def_Types").Rows(0).Item(2), "StartConsKey", "StartCons")
                                NewDR("EndType") = GetSubDSTableValue(Current_DS.Tables("EndType"), Current_DS.Tables("Def_Types").Rows(0).Item(3), "EndConsKey", "EndCons")
                                NewDR("CrSectionClass") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "PSectionClass")
                                NewDR("CrSectionSize") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "PSectionSize")
                                NewDR("CodeFormat") = GetSubDSTableValue(Current_DS.Tables("BridgeType"), Current_DS.Tables("Def_Types").Rows(0).Item(1), "PTypeKey", "CodeFormat")
                            End If
                    End Select
            End Select
            ' Every bridge adds exactly one row, even when no branch filled its fields.
            Current_DS.Tables("CreatedNames").Rows.Add(NewDR)
            NewDR = Nothing
        Next

        'After Names have been entered add the Bottom girt Start Name
        If GirtFootBuild Then
            ' Row 1 is the second bridge, so at least two bridge rows (three beams) are needed or
            ' Rows(1) throws.
            Dim CurrentBTMGirtStartNM As DataRow = Current_DS.Tables("CreatedNames").Rows(1)
            'Clone the row
            Dim BTMGirtStartNM As DataRow = Current_DS.Tables("CreatedNames").NewRow
            ' The copy needs a fresh row from NewRow, because a DataRow already in the table
            ' cannot be added again. Cloning ItemArray gives the copy its own value array.
            BTMGirtStartNM.ItemArray = CType(CurrentBTMGirtStartNM.ItemArray.Clone, Object())
            'Insert the row
            Current_DS.Tables("CreatedNames").Rows.InsertAt(BTMGirtStartNM, 1)
            ' The copy is inserted before the original second bridge, so BName is renumbered from
            ' 1 across all rows. For example, rows 1, 2, 3 become 1, copy of 2, 2, 3, which then
            ' get BName 1, 2, 3, 4.
            Dim RowCount As Integer = 0
            For Each dr As DataRow In Current_DS.Tables("CreatedNames").Rows
                dr("BName") = (RowCount + 1).ToString
                ' GetCommCode gets each row after its BName has been renumbered, so it sees the
                ' final name.
                dr("CommCode") = GetCommCode(dr)
                RowCount = RowCount + 1
            Next

        End If

        Return Current_DS

    End Function

    ''' <summary>
    ''' Finds the RefDT row whose SearchColumn equals SearchValue and returns its ReturnColumn as
    ''' text, or an empty string when no row matches. SingleOrDefault throws
    ''' InvalidOperationException if more than one row matches, so keys in the lookup tables must be
    ''' unique.
    ''' </summary>
    Public Function GetSubDSTableValue(RefDT As DataTable, SearchValue As Object, SearchColumn As String, ReturnColumn As String) As String
        Dim returnString As String = ""

        Dim SearchResult As DataRow = RefDT.AsEnumerable().SingleOrDefault(Function(r) r.Item(SearchColumn) = SearchValue)


        If Not IsNothing(SearchResult) Then
            returnString = SearchResult(ReturnColumn)
        End If

        Return returnString

    End Function

    ''' <summary>
    ''' NameDisplay is a colon-separated list of entries of the form Name[value]. The first entry
    ''' whose text contains FieldName, ignoring case, decides the result from the text between its
    ''' brackets. No matching entry gives False.
    ''' </summary>
    Public Function GetNameDisplayStatus(FieldName As String, NameDisplay As String) As Boolean
        Dim ReturnValue As Boolean = False

        Dim NameStatuses = NameDisplay.Split(":").ToList

        For Each Status In NameStatuses
            ' Matching is by substring, so a short FieldName can hit an earlier entry whose name
            ' merely contains it. The loop stops at that first hit whether or not its value
            ' parses.
            If Status.ToLower.Contains(FieldName.ToLower) Then
                Try
                    ' For example, the entry "EndType[True]" passes the bracketed text "True" to
                    ' ToBoolean. Without brackets, both IndexOf calls return -1, giving start 0
                    ' and length -1, so Substring throws and the Catch returns False.
                    ReturnValue = (Status.Substring(Status.IndexOf("[") + 1, Status.IndexOf("]") - Status.IndexOf("[") - 1).ToBoolean)
                Catch ex As Exception
                    ReturnValue = False
                End Try
                Exit For

            End If
        Next
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Extension on a straight beam that returns only the ShapeAlignment value from the hole rule
    ''' record for its profile, discarding the other hole values.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function GetPurlinAlignmentType(CurrentPurlin As AstSTEELAUTOMATIONLib.IStraightBeam) As Integer
        Dim Dm As Double = 0.0
        Dim DmL As Double = 0.0
        Dim Nx As Integer = 0
        Dim Ny As Integer = 0
        Dim Dx As Double = 0.0
        Dim Dy As Double = 0.0
        Dim PurlinAlignmentType As Integer = -1
        ' Passing Nothing for UseAlternative gives False, which only affects Dy, and Dy is
        ' discarded here. PurlinAlignmentType keeps -1 unless the record loads. A profile without
        ' a record surfaces as the COMException from GetTableValues.
        GetValuesForHolesFromRules(CurrentPurlin, Dm, DmL, Dx, Dy, Nx, Ny, PurlinAlignmentType, Nothing)

        Return PurlinAlignmentType
    End Function

    ''' <summary>
    ''' Fills the hole outputs from the RULE_GaldaVan_HoleDef record whose column 1 equals the
    ''' purlin's profile size string. Outputs are left unchanged when no record is loaded, so
    ''' callers should set them first; the return value tells whether they were filled.
    ''' </summary>
    Public Function GetValuesForHolesFromRules(CurrentPurlin As AstSTEELAUTOMATIONLib.IStraightBeam,
                                               ByRef Dm As Double,
                                               ByRef DmL As Double,
                                               ByRef Dx As Double,
                                               ByRef Dy As Double,
                                               ByRef Nx As Integer,
                                               ByRef Ny As Integer,
                                               ByRef ShapeAlignmentX As Integer,
                                               UseAlternative As Boolean) As Boolean

        Dim ProfSizeWithType As String = ""
        Dim Profile As String = ""
        Dim recordLoadedFromRuleTable As Boolean = False

        Dim HoleInformation As New DataTable("HoleInformation")
        HoleInformation.Columns.Add("YCount", GetType(Integer))
        HoleInformation.Columns.Add("YSpace", GetType(Double))
        HoleInformation.Columns.Add("YSpaceAlt", GetType(Double))
        HoleInformation.Columns.Add("HoleDia", GetType(Double))
        HoleInformation.Columns.Add("HoleSlotLengthOA", GetType(Double))
        HoleInformation.Columns.Add("ShapeAlignment", GetType(Integer))

        ' GetProfile fills both strings, but only ProfSizeWithType is used, as the search key.
        CurrentPurlin.GetProfile(Profile, ProfSizeWithType)
        ' Rule columns 2 to 7 map by position to YCount, YSpace, YSpaceAlt, HoleDia,
        ' HoleSlotLengthOA and ShapeAlignment.
        recordLoadedFromRuleTable = GetTableValues("RULE_GaldaVan_HoleDef",
                                                   ProfSizeWithType,
                                                   1,
                                                   New Integer() {2, 3, 4, 5, 6, 7},
                                                   HoleInformation)

        If recordLoadedFromRuleTable = True Then
            ' Only the first matching record is used if the profile appears more than once.
            Dm = HoleInformation.Rows(0)("HoleDia")
            DmL = HoleInformation.Rows(0)("HoleSlotLengthOA")
            ' Dx = 50 and Nx = 1 are set as constants here, not read from the rule record.
            Dx = 50
            ' UseAlternative only switches Dy between the YSpaceAlt and YSpace columns. Dm, DmL,
            ' Ny and ShapeAlignmentX are the same either way.
            Select Case UseAlternative
                Case True
                    Dy = HoleInformation.Rows(0)("YSpaceAlt")
                Case False
                    Dy = HoleInformation.Rows(0)("YSpace")
            End Select
            Nx = 1
            Ny = HoleInformation.Rows(0)("YCount")
            ShapeAlignmentX = HoleInformation.Rows(0)("ShapeAlignment")
        End If
        Return recordLoadedFromRuleTable
    End Function

End Module
