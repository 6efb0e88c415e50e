' Exposes the rule to COM and ties its parts together. CreateObjects hands the current settings to
' CreateBridgeUtil and reports success and the created objects to the joint. SetColor and
' ResetColor highlight created beams for a grid row. The remaining helpers pause, rebind and
' resume the grid on Page2.
Imports System.Linq
Imports AstSTEELAUTOMATIONLib
Imports System.Runtime.InteropServices
Imports DSCODBCCOMLib
Imports DSCGEOMCOMLib
Imports ASBaseLibrary
<ComVisible(True)>
<Guid("DFB7A86F-7E86-40F2-8E58-C16C776F7464")>
Partial Public Class GaldaVan
    Implements IRule

    ''' <summary>
    ''' This is the same table that loadDefaultValues reads its Default row from.
    ''' </summary>
    Public Function GetTableName() As String Implements IRule.GetTableName
        Return "AstorRules.RULE_GaldaVan"
    End Function

    Public Function GetFeatureName(ByRef FeatureName As String) As Boolean Implements IRule.GetFeatureName
        FeatureName = ""
        Return False
    End Function

    Public Sub GetExportData(pExportFiler As AstSTEELAUTOMATIONLib.IRuleExportFiler) Implements IRule.GetExportData

    End Sub

    ''' <summary>
    ''' Colors are restored before the pages are closed, and both pages must have been created by
    ''' GetUserPages.
    ''' </summary>
    Public Sub FreeUserPages() Implements IRulePages.FreeUserPages
        ResetColor()
        m_Page1.Close()
        m_Page1.Dispose()
        m_Page2.Close()
        m_Page2.Dispose()

    End Sub


    Public Sub CreateObjects() Implements IRuleCreate.CreateObjects
        Dim status As Boolean = True
        ' objs is given to CreateBridgeUtil and assigned to CreatedObjects whether or not creation
        ' succeeds.
        Dim objs As AstSTEELAUTOMATIONLib.AstObjectsArr = m_Joint.CreateObjectsArray
        Try
            Dim pCreate As CreateBridgeUtil = New CreateBridgeUtil(m_Joint, objs)
            pCreate.BridgeLayout = m_iLayout
            pCreate.BridgeCreationDataSet = m_dsBridgeName
            ' Indexed property: the table name is the argument and m_iSpacingIndex is the assigned
            ' value.
            pCreate.SpacingTblName(m_sSpacingTableName) = m_iSpacingIndex
            pCreate.SetGirtFootZLevel(m_dGirtFootZLevel, m_bIncGirtFoot)
            pCreate.SetLeftOffset = m_dLeftOffset
            pCreate.SetRightOffset = m_dRightOffset


            pCreate.Create(m_bFromLowPurlin, m_bMirrorSpacing, m_bUseAlternativeSpacing)

        Catch ex As COMException
            ' Errors are not rethrown; the message is shown and CreationStatus becomes False.
            m_Joint.DisplayStringMessage("COM Exception: " & ex.Message, False)
            status = False
        Catch ex As Exception
            m_Joint.DisplayStringMessage("System.Exception: " & ex.Message, False)
            status = False
        End Try
        m_Joint.CreationStatus = status
        m_Joint.CreatedObjects = objs

    End Sub

    Public Function ConvertFromHRL(filer As AstSTEELAUTOMATIONLib.HRLConvertFiler, OldHRLRuleName As String) As Boolean Implements IRuleCreate.ConvertFromHRL
        ConvertFromHRL = False
    End Function

    Public Property Joint As AstSTEELAUTOMATIONLib.Joint Implements IRuleCreate.Joint
        Get
            Return m_Joint
        End Get
        Set(value As AstSTEELAUTOMATIONLib.Joint)
            m_Joint = value
        End Set
    End Property


    ''' <summary>
    ''' Highlights the created straight beams of grid row BridgeRowIndex (zero-based) using color
    ''' index 7. A beam matches when its JointTransfer id ends with a dash and the one-based row number.
    ''' </summary>
    Public Sub SetColor(BridgeRowIndex As Integer)

        ' A negative row index skips highlighting, yet the joint's focus call at the end still
        ' runs.
        If m_Joint.CreatedObjects.Count > 0 AndAlso BridgeRowIndex > -1 Then

            Dim NewColor As IAstColor = m_Joint.CreateAstColor(eAstColorMethod.eByColorMethod)
            NewColor.ColorMethod = eAstColorMethod.eByColorIndex
            NewColor.ColorIndex = 7

            For index As Integer = 0 To m_Joint.CreatedObjects.Count - 1

                Dim x As IAstObject = m_Joint.CreatedObjects(index)

                If TypeOf x Is IStraightBeam Then
                    ' The dash keeps row 0 ("-1") from also matching an id ending in "-11".
                    If CType(x, IStraightBeam).JointTransfer.Id.EndsWith("-" & (BridgeRowIndex + 1).ToString) = True Then


                        ' The original color is taken only from the first highlighted beam and
                        ' then used to restore every beam, so all created beams are treated as
                        ' sharing one color. For row index 2 the matching suffix is "-3".
                        If Not (m_bColorsSet) Then
                            mOrginalColor = CType(x, IStraightBeam).Color
                        End If

                        CType(x, IStraightBeam).Color = NewColor
                        ' The flag is never cleared here or in ResetColor, so later calls keep
                        ' using the first captured color.
                        m_bColorsSet = True
                    Else
                        ' Beams outside the row are restored only after some beam has been
                        ' highlighted.
                        If m_bColorsSet Then

                            CType(x, IStraightBeam).Color = mOrginalColor

                        End If
                    End If
                End If
            Next
        End If

        m_Joint.FocusToAcad()


    End Sub

    Public Sub ResetColor()
        ' Every created straight beam gets the saved color, not only the ones last highlighted.
        If m_Joint.CreatedObjects.Count > 0 AndAlso (m_bColorsSet = True) Then
            For index As Integer = 0 To m_Joint.CreatedObjects.Count - 1

                Dim x As IAstObject = m_Joint.CreatedObjects(index)
                If TypeOf x Is IStraightBeam Then

                    CType(x, IStraightBeam).Color = mOrginalColor
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Must be paired with ResumeDataGridView, which rebinds the data set before updates are
    ''' re-enabled.
    ''' </summary>
    Public Sub SuspendDataGridView()
        ResetColor()

        m_Page2.SuspendDataLayout()
        m_Page2.mDisableUpdate = True

    End Sub
    Public Sub ResumeDataGridView()

        m_Page2.BridgeNameDataSet(m_dsBridgeName)
        m_Page2.mDisableUpdate = False
        m_Page2.ResumeDataLayout()
    End Sub

    Public Sub UpdateDataSourceInPageTwo()
        m_Page2.BridgeNameDataSet(m_dsBridgeName)

    End Sub


End Class
