' Asks the user for a start member, an end member and at least two purlins, accepting beams only.
' It stores them as the joint's input objects in that order. Any abort or bad pick shows a message
' and ends Query with a COMException. The user may order the purlins by height, and only then is
' asked whether to include a girt foot and at which level. Defaults load last, so they see the
' girt foot flag chosen here.
Imports AstSTEELAUTOMATIONLib
Imports DSCODBCCOMLib
Imports System.Linq
Imports ASBaseLibrary

''' <summary>
''' Pairs a picked object with its center point, so the purlins can be sorted by height and still
''' hand back the original object.
''' </summary>
Friend Class MyBeamInfo

    Public m_AstObj As AstSTEELAUTOMATIONLib.IAstObject
    Public m_CenterPoint As AstSTEELAUTOMATIONLib.IPoint3d

    Public Sub New(ByVal MyObject As AstSTEELAUTOMATIONLib.IAstObject, CenPoint As AstSTEELAUTOMATIONLib.IPoint3d)
        m_AstObj = MyObject
        m_CenterPoint = CenPoint
    End Sub


End Class

Partial Public Class GaldaVan
    Public Sub Query(pAstUI As AstSTEELAUTOMATIONLib.AstUI) Implements IRule.Query

        Dim pOdbcUtils As DSCODBCCOMLib.IOdbcUtils

        pOdbcUtils = New DSCODBCCOMLib.OdbcUtils

        pAstUI.GetClassFilter.AppendAcceptedClass(eClassType.eClassBeam)

        Dim pObjs As AstSTEELAUTOMATIONLib.AstObjectsArr = m_Joint.CreateObjectsArray

        ' rc is set to eAbort before each prompt, so a status left by an earlier prompt never
        ' carries over.
        Dim rc As AstSTEELAUTOMATIONLib.eUIErrorCodes = eUIErrorCodes.eAbort
        Dim mStartMember As IAstObject = pAstUI.AcquireSingleObject(163, rc)

        Select Case rc
            Case eUIErrorCodes.eAbort, eUIErrorCodes.eBadObject
                m_Joint.DisplayStringMessage(pOdbcUtils.GetUPSString(190050), False)
                Throw New System.Runtime.InteropServices.COMException
            Case eUIErrorCodes.eNoErr
            Case Else

        End Select

        ' A Nothing member is skipped, which shifts later objects down in pObjs.
        If Not IsNothing(mStartMember) Then pObjs.Add(mStartMember)

        rc = AstSTEELAUTOMATIONLib.eUIErrorCodes.eAbort
        Dim mEndMember As IAstObject = pAstUI.AcquireSingleObject(163, rc)

        Select Case rc
            Case eUIErrorCodes.eAbort
                m_Joint.DisplayStringMessage(pOdbcUtils.GetUPSString(190051), False)
                Throw New System.Runtime.InteropServices.COMException
            Case eUIErrorCodes.eBadObject
                m_Joint.DisplayStringMessage(pOdbcUtils.GetUPSString(190052), False)
                Throw New System.Runtime.InteropServices.COMException
            Case eUIErrorCodes.eNoErr
            Case Else

        End Select

        If Not IsNothing(mEndMember) Then pObjs.Add(mEndMember)

        'Prompt for selection of many (min 2) Purlins
        rc = eUIErrorCodes.eAbort
        Dim mobjs As AstSTEELAUTOMATIONLib.IAstObjectsArr = pAstUI.AcquireMultipleObjects(163, rc)

        Select Case rc
            Case eUIErrorCodes.eAbort
                m_Joint.DisplayStringMessage(pOdbcUtils.GetUPSString(190053), False)
                Throw New System.Runtime.InteropServices.COMException
            Case eUIErrorCodes.eBadObject
                m_Joint.DisplayStringMessage(pOdbcUtils.GetUPSString(190054), False)
                Throw New System.Runtime.InteropServices.COMException
            Case eUIErrorCodes.eNoErr
            Case Else

        End Select

        If mobjs.Count < 2 Then
            m_Joint.DisplayStringMessage(pOdbcUtils.GetUPSString(190056), False)
            Throw New System.Runtime.InteropServices.COMException
        Else
            ' Reset so the count covers only this selection.
            m_iPurlinCount = 0

            Dim TempListInfo As New List(Of MyBeamInfo)
            For i As Integer = 0 To mobjs.Count - 1
                ' Each picked purlin must be a straight beam, because CType throws for anything
                ' else.
                Dim MyBeam As IStraightBeam = CType(mobjs(i), IStraightBeam)
                TempListInfo.Add(New MyBeamInfo(mobjs(i), MyBeam.CenterPoint))
            Next

            Dim mObjsSortByElevation As New List(Of MyBeamInfo)
            rc = eUIErrorCodes.eAbort
            pAstUI.PrintMessage(190000)
            ' Answering No keeps the pick order and leaves the girt foot settings as they were.
            If pAstUI.AcquireYesOrNo(190001, rc) Then

                ' Ascending z puts the lowest purlin first, so center heights 3000, 1000 and 2000
                ' come out as 1000, 2000, 3000.
                mObjsSortByElevation = (From x In TempListInfo Order By x.m_CenterPoint.z Select x).ToList
                If pAstUI.AcquireYesOrNo(190002, rc) Then
                    m_bIncGirtFoot = True

                    If pAstUI.AcquireYesOrNo(190003, rc) Then

                        Dim pt As AstSTEELAUTOMATIONLib.IPoint3d = pAstUI.AcquirePoint(False, Nothing, False, True, 190004, rc)

                        ' If the point pick fails, the level keeps its previous value even though
                        ' m_bIncGirtFoot is already True.
                        If rc = eUIErrorCodes.eNoErr Then
                            m_dGirtFootZLevel = pt.z
                        End If


                    Else
                        m_dGirtFootZLevel = 0
                    End If

                Else
                    m_bIncGirtFoot = False
                End If

            Else
                mObjsSortByElevation = TempListInfo.ToList
            End If

            ' Purlins follow the start and end members, and m_iPurlinCount ends up equal to the
            ' number of purlins picked.
            For i As Integer = 0 To mObjsSortByElevation.Count - 1

                pObjs.Add(mObjsSortByElevation.Item(i).m_AstObj)
                m_iPurlinCount += 1

            Next

            m_Joint.InputObjects = pObjs
        End If

        'initialize variables to default values
        loadDefaultValues()
    End Sub
End Class
