' Stand-in for the CAD host's automation API (AstSTEELAUTOMATIONLib). The host program is not
' here: this holds the interfaces and classes that the rule and the example host call, so that
' the rule runs. Model beams are boxes around their system line; a joint keeps what the rule
' creates; the user's picks come from a TextReader. Nothing is drawn: the example host prints.
Imports DSCGEOMCOMLib

Namespace AstSTEELAUTOMATIONLib

    Public Enum eClassType
        eClassBeam = 203
    End Enum

    Public Enum eUIErrorCodes
        eNoErr
        eAbort
        eBadObject
    End Enum

    Public Enum eAstColorMethod
        eByColorMethod
        eByColorIndex
    End Enum

    Public Enum eProfRefAxis
        profCenterOfGravity
        eProfXaxis
    End Enum

    Public Enum eBodyContext
        eModelResolution
        nsBody
    End Enum

    Public Enum eHoleType
        eBoltHole
        eSlottedHole
    End Enum

    Public Enum ePatternArranger
        eRectangularPattern
    End Enum

    ''' <summary>eSE_End is the beam's start point and eFirst_End its end point.</summary>
    Public Enum eBeamEnd
        eSE_End
        eFirst_End
    End Enum

    Public Enum eGUIDimension
        eNone
    End Enum

    Public Enum eAttributeCodes
        eAttrOrientation
        eAttrPosition
        eAttrFaceNormal
        eAttrJustify
        eAttrRotation
        eAttrSingleTextElem_
        eAttrOffset
        eAttrTaperAngle_
        eAttrNumberOfBoltHole
        eAttrFoldPlanesForAllBends
        eAttrBoltDiameter
        eAttrCreationStatus
        eAttrShorten
        eAttrShortenAtStart
        eAttrShortenAtEnd
        eAttrLeadingGauge
        eAttrCreaseAngle
        eAttrBend
    End Enum

#Region "Geometry interfaces (DSCGEOMCOMLib implements them)"
    Public Interface IPoint3d
        Property x As Double
        Property y As Double
        Property z As Double
        Sub Create(x As Double, y As Double, z As Double)
        Sub setFrom(p As IPoint3d)
        Sub Add(v As IVector3d)
        Function Subtract(p As IPoint3d) As IVector3d
        Function DistanceTo(p As IPoint3d) As Double
        Sub orthoProject(plane As IPlane)
    End Interface

    Public Interface IVector3d
        Property x As Double
        Property y As Double
        Property z As Double
        ReadOnly Property Length As Double
        Sub setFrom(v As IVector3d)
        Sub Normalize()
        Sub Multiply(factor As Double)
        Function CrossProduct(v As IVector3d) As IVector3d
        Function IsCodirectionalWithTol(v As IVector3d, tol As Double) As Boolean
    End Interface

    Public Interface ICS3d
        Property Origin As IPoint3d
        Property XAxis As IVector3d
        Property YAxis As IVector3d
        Property ZAxis As IVector3d
    End Interface

    Public Interface IPlane
        Sub CreateFromPointAndNormal(p As IPoint3d, normal As IVector3d)
        Function intersectWithLine(line As ILine3d, ByRef pt As IPoint3d) As Boolean
    End Interface

    Public Interface ILine3d
        Sub CreateFromPoints(p1 As IPoint3d, p2 As IPoint3d)
    End Interface

    Public Interface IPoint3dArray
        Inherits IEnumerable
        Default ReadOnly Property Item(index As Integer) As IPoint3d
        ReadOnly Property Count As Integer
        Sub Add(p As IPoint3d)
        Sub Clear()
    End Interface
#End Region

#Region "Model objects"
    Public Interface IAstObject
    End Interface

    Public Interface IAstObjectsArr
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(index As Integer) As IAstObject
    End Interface

    ''' <summary>An index past the end gives Nothing.</summary>
    Public Class AstObjectsArr
        Implements IAstObjectsArr

        Private ReadOnly m_Items As New List(Of IAstObject)

        Public Sub New()
        End Sub

        Friend Sub New(items As IEnumerable(Of IAstObject))
            m_Items.AddRange(items)
        End Sub

        Public ReadOnly Property Count As Integer Implements IAstObjectsArr.Count
            Get
                Return m_Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As IAstObject Implements IAstObjectsArr.Item
            Get
                Return If(index < m_Items.Count, m_Items(index), Nothing)
            End Get
        End Property

        Public Sub Add(obj As IAstObject)
            m_Items.Add(obj)
        End Sub

        Public Sub Remove(obj As IAstObject)
            m_Items.Remove(obj)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Items.GetEnumerator()
        End Function
    End Class

    Public Interface IRole
    End Interface

    Public Class Role
        Implements IRole
    End Class

    Public Interface IAstColor
        Property ColorMethod As eAstColorMethod
        Property ColorIndex As Integer
    End Interface

    Public Class AstColor
        Implements IAstColor
        Public Property ColorMethod As eAstColorMethod Implements IAstColor.ColorMethod
        Public Property ColorIndex As Integer Implements IAstColor.ColorIndex
    End Class

    Public Interface IJointTransfer
        ReadOnly Property Id As String
        Property ClassType As eClassType
        Property Attribute(code As eAttributeCodes) As Integer
    End Interface

    Public Class JointTransfer
        Implements IJointTransfer

        Private ReadOnly m_Attributes As New Dictionary(Of eAttributeCodes, Integer)

        Public Sub New(id As String)
            Me.Id = id
        End Sub

        Public ReadOnly Property Id As String Implements IJointTransfer.Id
        Public Property ClassType As eClassType Implements IJointTransfer.ClassType

        Public Property Attribute(code As eAttributeCodes) As Integer Implements IJointTransfer.Attribute
            Get
                Dim value As Integer = 0
                m_Attributes.TryGetValue(code, value)
                Return value
            End Get
            Set(value As Integer)
                m_Attributes(code) = value
            End Set
        End Property
    End Class

    Public Class DSTVValues
        Public ReadOnly H1 As Double
        Public Sub New(h1 As Double)
            Me.H1 = h1
        End Sub
    End Class

    Public Class ProfType
        Public ReadOnly DSTVValues As DSTVValues
        Public Sub New(height As Double)
            DSTVValues = New DSTVValues(height)
        End Sub
        Public Function getDSTVValues() As DSTVValues
            Return DSTVValues
        End Function
    End Class

    Public Interface IAstModeler
        Function intersectWithLine(line As ILine3d) As IPoint3dArray
    End Interface

    Public Interface IBeam
        Inherits IAstObject
        Function getAstModeler(context As eBodyContext) As IAstModeler
    End Interface

    Public Interface IBeamShortening
        Inherits IAstObject
    End Interface

    Public Interface IStraightBeam
        Inherits IBeam
        ReadOnly Property StartPoint As IPoint3d
        ReadOnly Property EndPoint As IPoint3d
        ReadOnly Property CenterPoint As IPoint3d
        ReadOnly Property cs As ICS3d
        Function getSysCSStart() As ICS3d
        Function PhysicalCSAt(beamEnd As eBeamEnd) As ICS3d
        Function BeamRefAxis(axis As eProfRefAxis, ByRef direction As IVector3d) As IPoint3d
        Sub SetBeamRefAxis(axis As eProfRefAxis)
        ReadOnly Property ProfType As ProfType
        Function getProfType() As ProfType
        Sub GetProfile(ByRef profileClass As String, ByRef profileSize As String)
        Function CreateHolePattern(role As IRole, holeType As eHoleType, arranger As ePatternArranger, diameter As Double, refEnd As eBeamEnd, holeCS As ICS3d) As Hole
        Function addBeamShortening(beamEnd As eBeamEnd, plane As IPlane) As IBeamShortening
        Property Role As String
        Property ItemNumber As String
        Property ItemNumberUsedForNumbering As Integer
        Property JointTransfer As IJointTransfer
        Property Color As IAstColor
    End Interface

    ''' <summary>
    ''' A straight beam: a box of the profile's width (along Y) and height (along Z) around the
    ''' system line from StartPoint to EndPoint. X runs along the beam, Z is the given direction
    ''' made square to X, and Y is Z x X.
    ''' </summary>
    Public Class StraightBeam
        Implements IStraightBeam

        Public ReadOnly Handle As String
        Public ReadOnly ProfileClass As String
        Public ReadOnly ProfileSize As String
        Public ReadOnly Height As Double
        Public ReadOnly Width As Double
        Public ReadOnly Shortenings As New List(Of BeamShortening)
        Private ReadOnly m_Start As New Point3d
        Private ReadOnly m_End As New Point3d
        Private ReadOnly m_X As New Vector3d
        Private ReadOnly m_Y As IVector3d
        Private ReadOnly m_Z As New Vector3d

        Public Sub New(handle As String, profileClass As String, profileSize As String, height As Double, width As Double,
                       startPoint As IPoint3d, endPoint As IPoint3d, zDirection As IVector3d)
            Me.Handle = handle
            Me.ProfileClass = profileClass
            Me.ProfileSize = profileSize
            Me.Height = height
            Me.Width = width
            m_Start.setFrom(startPoint)
            m_End.setFrom(endPoint)
            m_X.setFrom(m_End.Subtract(m_Start))
            m_X.Normalize()
            Dim along As Double = Vector3d.Dot(zDirection, m_X)
            m_Z.setFrom(Vector3d.Make(zDirection.x - along * m_X.x, zDirection.y - along * m_X.y, zDirection.z - along * m_X.z))
            m_Z.Normalize()
            m_Y = m_Z.CrossProduct(m_X)
            Color = New AstColor
        End Sub

        Public ReadOnly Property StartPoint As IPoint3d Implements IStraightBeam.StartPoint
            Get
                Return Copy(m_Start)
            End Get
        End Property

        Public ReadOnly Property EndPoint As IPoint3d Implements IStraightBeam.EndPoint
            Get
                Return Copy(m_End)
            End Get
        End Property

        Public ReadOnly Property CenterPoint As IPoint3d Implements IStraightBeam.CenterPoint
            Get
                Return Point3d.Make((m_Start.x + m_End.x) / 2, (m_Start.y + m_End.y) / 2, (m_Start.z + m_End.z) / 2)
            End Get
        End Property

        Public ReadOnly Property cs As ICS3d Implements IStraightBeam.cs
            Get
                Return PhysicalCSAt(eBeamEnd.eSE_End)
            End Get
        End Property

        Public Function getSysCSStart() As ICS3d Implements IStraightBeam.getSysCSStart
            Return PhysicalCSAt(eBeamEnd.eSE_End)
        End Function

        Public Function PhysicalCSAt(beamEnd As eBeamEnd) As ICS3d Implements IStraightBeam.PhysicalCSAt
            Dim result As New CS3dClass
            result.Origin = Copy(If(beamEnd = eBeamEnd.eSE_End, m_Start, m_End))
            result.XAxis = Vector3d.Make(m_X.x, m_X.y, m_X.z)
            result.YAxis = Vector3d.Make(m_Y.x, m_Y.y, m_Y.z)
            result.ZAxis = Vector3d.Make(m_Z.x, m_Z.y, m_Z.z)
            Return result
        End Function

        ''' <summary>The system line is the centre of gravity axis: its start point and direction.</summary>
        Public Function BeamRefAxis(axis As eProfRefAxis, ByRef direction As IVector3d) As IPoint3d Implements IStraightBeam.BeamRefAxis
            ' The axis argument is ignored, and so is the value SetBeamRefAxis stores, so every
            ' call returns the system line's start and direction. In the host, the axis asked for
            ' decides which line is returned.
            direction = Vector3d.Make(m_X.x, m_X.y, m_X.z)
            Return Copy(m_Start)
        End Function

        Public Sub SetBeamRefAxis(axis As eProfRefAxis) Implements IStraightBeam.SetBeamRefAxis
            m_RefAxis = axis
        End Sub

        Private m_RefAxis As eProfRefAxis

        Public ReadOnly Property ProfType As ProfType Implements IStraightBeam.ProfType
            Get
                Return New ProfType(Height)
            End Get
        End Property

        Public Function getProfType() As ProfType Implements IStraightBeam.getProfType
            Return ProfType
        End Function

        Public Sub GetProfile(ByRef profileClass As String, ByRef profileSize As String) Implements IStraightBeam.GetProfile
            profileClass = Me.ProfileClass
            profileSize = Me.ProfileSize
        End Sub

        Public Function CreateHolePattern(role As IRole, holeType As eHoleType, arranger As ePatternArranger, diameter As Double, refEnd As eBeamEnd, holeCS As ICS3d) As Hole Implements IStraightBeam.CreateHolePattern
            ' The role, hole type, arranger and reference end are ignored. Only the diameter and
            ' the origin of holeCS are kept, whereas in the host these arguments shape the hole
            ' pattern.
            Return New Hole(Me, diameter, holeCS)
        End Function

        Public Function addBeamShortening(beamEnd As eBeamEnd, plane As IPlane) As IBeamShortening Implements IStraightBeam.addBeamShortening
            Dim shortening As New BeamShortening(Me, beamEnd, DirectCast(plane, planeClass))
            Shortenings.Add(shortening)
            Return shortening
        End Function

        Public Property Role As String Implements IStraightBeam.Role
        Public Property ItemNumber As String Implements IStraightBeam.ItemNumber
        Public Property ItemNumberUsedForNumbering As Integer Implements IStraightBeam.ItemNumberUsedForNumbering
        Public Property JointTransfer As IJointTransfer Implements IStraightBeam.JointTransfer
        Public Property Color As IAstColor Implements IStraightBeam.Color

        Public Function getAstModeler(context As eBodyContext) As IAstModeler Implements IBeam.getAstModeler
            Return New BeamBody(Me)
        End Function

        Private Shared Function Copy(p As IPoint3d) As IPoint3d
            Return Point3d.Make(p.x, p.y, p.z)
        End Function

        ''' <summary>The beam's box, cut by the segment between a line's two points.</summary>
        Private Class BeamBody
            Implements IAstModeler

            Private ReadOnly m_Beam As StraightBeam

            Public Sub New(beam As StraightBeam)
                m_Beam = beam
            End Sub

            ''' <summary>The points where the segment enters and leaves the box, in that order.</summary>
            Public Function intersectWithLine(line As ILine3d) As IPoint3dArray Implements IAstModeler.intersectWithLine
                Dim l As Line3dClass = DirectCast(line, Line3dClass)
                Dim b As StraightBeam = m_Beam
                Dim d As IVector3d = l.EndPoint.Subtract(l.StartPoint)
                Dim o As IVector3d = l.StartPoint.Subtract(b.m_Start)
                Dim axes() As IVector3d = {b.m_X, b.m_Y, b.m_Z}
                Dim low() As Double = {0, -b.Width / 2, -b.Height / 2}
                Dim high() As Double = {b.m_Start.DistanceTo(b.m_End), b.Width / 2, b.Height / 2}
                Dim tIn As Double = 0
                Dim tOut As Double = 1
                Dim hits As New Point3dArrayClass
                For i As Integer = 0 To 2
                    Dim p As Double = Vector3d.Dot(o, axes(i))
                    Dim v As Double = Vector3d.Dot(d, axes(i))
                    If Math.Abs(v) < 0.000000001 Then
                        If p < low(i) OrElse p > high(i) Then Return hits
                    Else
                        Dim t1 As Double = (low(i) - p) / v
                        Dim t2 As Double = (high(i) - p) / v
                        tIn = Math.Max(tIn, Math.Min(t1, t2))
                        tOut = Math.Min(tOut, Math.Max(t1, t2))
                    End If
                Next
                If tIn > tOut Then Return hits
                For Each t As Double In {tIn, tOut}
                    If t > 0 AndAlso t < 1 Then
                        Dim hit As New Point3d
                        hit.setFrom(l.StartPoint)
                        hit.Add(Vector3d.Make(d.x * t, d.y * t, d.z * t))
                        hits.Add(hit)
                    End If
                Next
                Return hits
            End Function
        End Class
    End Class

    ''' <summary>A cut of a beam end at a plane. Length is how far the plane lies inside that end.</summary>
    Public Class BeamShortening
        Implements IBeamShortening

        Public ReadOnly Beam As StraightBeam
        Public ReadOnly BeamEnd As eBeamEnd
        Public ReadOnly Length As Double

        Public Sub New(beam As StraightBeam, beamEnd As eBeamEnd, plane As planeClass)
            Me.Beam = beam
            Me.BeamEnd = beamEnd
            Dim endPoint As IPoint3d = beam.PhysicalCSAt(beamEnd).Origin
            Dim other As IPoint3d = If(beamEnd = eBeamEnd.eSE_End, beam.EndPoint, beam.StartPoint)
            Dim inward As IVector3d = other.Subtract(endPoint)
            inward.Normalize()
            Length = Vector3d.Dot(plane.Origin.Subtract(endPoint), inward)
        End Sub
    End Class

    ''' <summary>A rectangular pattern of holes in a beam.</summary>
    Public Class Hole
        Implements IAstObject

        Public ReadOnly Beam As StraightBeam
        Public ReadOnly Diameter As Double
        Public ReadOnly Origin As IPoint3d
        Public SlotLength As Double
        Public Dx, Dy As Double
        Public Nx, Ny As Integer
        Public JointTransfer As IJointTransfer

        Public Sub New(beam As StraightBeam, diameter As Double, holeCS As ICS3d)
            Me.Beam = beam
            Me.Diameter = diameter
            Origin = Point3d.Make(holeCS.Origin.x, holeCS.Origin.y, holeCS.Origin.z)
        End Sub

        Public Sub SetHoleSlotLength(length As Double)
            SlotLength = length
        End Sub

        Public Sub SetRectangularArrangerInfo(dx As Double, dy As Double, nx As Integer, ny As Integer)
            Me.Dx = dx
            Me.Dy = dy
            Me.Nx = nx
            Me.Ny = ny
        End Sub
    End Class
#End Region

#Region "Rule and joint"
    Public Interface IFiler
        Sub writeVersion(version As Integer)
        Function readVersion() As Integer
        Sub writeItem(value As Object, name As String)
        Function readItem(name As String) As Object
    End Interface

    ''' <summary>The joint's saved items, by name, in the order they were written.</summary>
    Public Class Filer
        Implements IFiler

        Public Version As Integer
        Public ReadOnly Items As New List(Of KeyValuePair(Of String, Object))

        Public Sub writeVersion(version As Integer) Implements IFiler.writeVersion
            Me.Version = version
        End Sub

        Public Function readVersion() As Integer Implements IFiler.readVersion
            Return Version
        End Function

        Public Sub writeItem(value As Object, name As String) Implements IFiler.writeItem
            Items.Add(New KeyValuePair(Of String, Object)(name, value))
        End Sub

        Public Function readItem(name As String) As Object Implements IFiler.readItem
            Return Items.First(Function(i) i.Key = name).Value
        End Function
    End Class

    Public Interface IRuleExportFiler
    End Interface

    Public Class HRLConvertFiler
    End Class

    Public Class RulePage
        Public title As Integer
        Public hWnd As Long
    End Class

    Public Class RulePageArray
        Inherits List(Of RulePage)
    End Class

    Public Class PropertySheetData
        Public SheetPrompt As Integer
        Public FirstPageBitmapIndex As Integer
        Public ResizeOption As eGUIDimension
    End Class

    Public Interface IRuleCreate
        Sub CreateObjects()
        Function ConvertFromHRL(filer As HRLConvertFiler, OldHRLRuleName As String) As Boolean
        Property Joint As Joint
    End Interface

    Public Interface IRuleField
        Sub OutField(pFiler As IFiler)
        Sub InField(pFiler As IFiler)
        Sub InvalidFeature(reserved As Integer)
    End Interface

    Public Interface IRulePages
        Sub GetUserPages(pagesRet As RulePageArray, pPropSheetData As PropertySheetData)
        Sub FreeUserPages()
    End Interface

    Public Interface IRule
        Inherits IRuleCreate, IRuleField, IRulePages
        Sub Query(pAstUI As AstUI)
        Function GetTableName() As String
        Function GetFeatureName(ByRef FeatureName As String) As Boolean
        Sub GetExportData(pExportFiler As IRuleExportFiler)
    End Interface

    Public Interface IJoint
        Sub SaveData(rule As IRule)
        Sub UpdateDrivenConstruction()
    End Interface

    ''' <summary>
    ''' The joint in the model: its input objects, what its rule created, and the rule's saved
    ''' items. InputObjects and CreatedObjects hand out a new array each time.
    ''' </summary>
    Public Class Joint
        Implements IJoint

        ''' <summary>Where the host shows messages and the drawing.</summary>
        Public Output As TextWriter = Console.Out
        Public CreationStatus As Boolean
        ''' <summary>The class of the rule that saved Data; UpdateDrivenConstruction makes a new one.</summary>
        Public RuleClass As Type
        Public Data As Filer
        ''' <summary>Raised after each UpdateDrivenConstruction, with the new created objects in place.</summary>
        Public Event Updated As EventHandler

        Private m_Input As New List(Of IAstObject)
        Private m_Created As New List(Of IAstObject)

        Public Property InputObjects As AstObjectsArr
            Get
                Return New AstObjectsArr(m_Input)
            End Get
            Set(value As AstObjectsArr)
                m_Input = value.Cast(Of IAstObject).ToList
            End Set
        End Property

        Public Property CreatedObjects As AstObjectsArr
            Get
                Return New AstObjectsArr(m_Created)
            End Get
            Set(value As AstObjectsArr)
                m_Created = value.Cast(Of IAstObject).ToList
            End Set
        End Property

        Public Function CreateObjectsArray() As AstObjectsArr
            Return New AstObjectsArr
        End Function

        Public Function CreateRole(name As String) As IRole
            Return New Role
        End Function

        Public Function CreateJointTransfer(name As String) As IJointTransfer
            Return New JointTransfer(name)
        End Function

        Public Function CreateAstColor(method As eAstColorMethod) As IAstColor
            Return New AstColor With {.ColorMethod = method}
        End Function

        Public Function CreateRulePage() As RulePage
            Return New RulePage
        End Function

        ''' <summary>Nothing when the section class or size is empty.</summary>
        Public Function CreateStraightBeam(sectionClass As String, sectionSize As String, role As IRole,
                                           startPoint As IPoint3d, endPoint As IPoint3d, beamCS As ICS3d) As IStraightBeam
            If String.IsNullOrEmpty(sectionClass) OrElse String.IsNullOrEmpty(sectionSize) Then Return Nothing
            ' The handle is empty and the height and width are zero, so the new beam is a box of
            ' no size and its section class and size say nothing about its shape. In the host, a
            ' created beam takes its section's dimensions.
            Return New StraightBeam("", sectionClass, sectionSize, 0, 0, startPoint, endPoint, beamCS.ZAxis)
        End Function

        Public Sub DisplayStringMessage(message As String, modal As Boolean)
            Output.WriteLine(message)
        End Sub

        ''' <summary>Shows the drawing again: each created beam with its colour.</summary>
        Public Sub FocusToAcad()
            For Each beam As StraightBeam In m_Created.OfType(Of StraightBeam)
                Output.WriteLine("  {0} colour {1}", beam.JointTransfer.Id, beam.Color.ColorIndex)
            Next
        End Sub

        Public Sub SaveData(rule As IRule) Implements IJoint.SaveData
            Data = New Filer
            rule.OutField(Data)
            RuleClass = rule.GetType
        End Sub

        ''' <summary>What the host does on an update: a new rule loads the saved items and creates.</summary>
        Public Sub UpdateDrivenConstruction() Implements IJoint.UpdateDrivenConstruction
            Dim rule As IRule = DirectCast(Activator.CreateInstance(RuleClass), IRule)
            rule.Joint = Me
            rule.InField(Data)
            rule.CreateObjects()
            RaiseEvent Updated(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ClassFilter
        Friend ReadOnly Accepted As New List(Of eClassType)
        Public Sub AppendAcceptedClass(classType As eClassType)
            Accepted.Add(classType)
        End Sub
    End Class

    ''' <summary>
    ''' The user's side of a command: prompts (their UPS texts) go to the output, answers come from
    ''' the input, one line each. An object is picked by its handle.
    ''' </summary>
    Public Class AstUI
        Private ReadOnly m_Input As TextReader
        Private ReadOnly m_Output As TextWriter
        Private ReadOnly m_Model As List(Of StraightBeam)
        Private ReadOnly m_Filter As New ClassFilter
        Private ReadOnly m_Texts As New DSCODBCCOMLib.OdbcUtils

        Public Sub New(input As TextReader, output As TextWriter, model As IEnumerable(Of StraightBeam))
            m_Input = input
            m_Output = output
            m_Model = model.ToList
        End Sub

        Public Function GetClassFilter() As ClassFilter
            Return m_Filter
        End Function

        Public Sub PrintMessage(prompt As Integer)
            m_Output.WriteLine(m_Texts.GetUPSString(prompt))
        End Sub

        ''' <summary>An empty answer aborts; an unknown or filtered-out handle is a bad object.</summary>
        Public Function AcquireSingleObject(prompt As Integer, ByRef rc As eUIErrorCodes) As IAstObject
            Dim picked As AstObjectsArr = Pick(prompt, rc)
            Return If(rc = eUIErrorCodes.eNoErr, picked(0), Nothing)
        End Function

        ''' <summary>Handles on one line.</summary>
        Public Function AcquireMultipleObjects(prompt As Integer, ByRef rc As eUIErrorCodes) As IAstObjectsArr
            Return Pick(prompt, rc)
        End Function

        Public Function AcquireYesOrNo(prompt As Integer, ByRef rc As eUIErrorCodes) As Boolean
            Dim answer As String = Ask(prompt, " (y/n)")
            rc = If(answer = "", eUIErrorCodes.eAbort, eUIErrorCodes.eNoErr)
            Return answer.StartsWith("y", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>A point is typed as "x y z".</summary>
        Public Function AcquirePoint(withBasePoint As Boolean, basePoint As IPoint3d, rubberBand As Boolean, allowNone As Boolean,
                                     prompt As Integer, ByRef rc As eUIErrorCodes) As IPoint3d
            Dim parts() As String = Ask(prompt, " (x y z)").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim xyz(2) As Double
            If parts.Length = 0 Then
                rc = eUIErrorCodes.eAbort
            ElseIf parts.Length = 3 AndAlso Enumerable.Range(0, 3).All(Function(i) Double.TryParse(parts(i), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, xyz(i))) Then
                rc = eUIErrorCodes.eNoErr
                Return Point3d.Make(xyz(0), xyz(1), xyz(2))
            Else
                rc = eUIErrorCodes.eBadObject
            End If
            Return Nothing
        End Function

        Private Function Pick(prompt As Integer, ByRef rc As eUIErrorCodes) As AstObjectsArr
            Dim picked As New AstObjectsArr
            Dim typed() As String = Ask(prompt, "").Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            rc = If(typed.Length = 0, eUIErrorCodes.eAbort, eUIErrorCodes.eNoErr)
            For Each handle As String In typed
                Dim beam As StraightBeam = m_Model.FirstOrDefault(Function(b) b.Handle = handle)
                If beam Is Nothing OrElse (m_Filter.Accepted.Count > 0 AndAlso Not m_Filter.Accepted.Contains(eClassType.eClassBeam)) Then
                    rc = eUIErrorCodes.eBadObject
                Else
                    picked.Add(beam)
                End If
            Next
            Return picked
        End Function

        Private Function Ask(prompt As Integer, hint As String) As String
            m_Output.Write(m_Texts.GetUPSString(prompt) & hint & ": ")
            Dim answer As String = If(m_Input.ReadLine(), "").Trim
            ' A typed answer is already on the screen; one read from elsewhere is shown.
            m_Output.WriteLine(If(m_Input Is Console.In AndAlso Not Console.IsInputRedirected, "", answer))
            Return answer
        End Function
    End Class
#End Region

End Namespace
