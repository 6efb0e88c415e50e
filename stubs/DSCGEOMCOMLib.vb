' Stand-in for the CAD host's geometry library (DSCGEOMCOMLib): points, vectors, coordinate
' systems, planes and lines with real vector math, behind the interfaces that
' AstSTEELAUTOMATIONLib declares. Add, Multiply, Normalize and orthoProject change the object
' itself; Subtract and CrossProduct return new objects.
Imports AstSTEELAUTOMATIONLib

Namespace DSCGEOMCOMLib

    Public Class Point3d
        Implements IPoint3d

        Public Property x As Double Implements IPoint3d.x
        Public Property y As Double Implements IPoint3d.y
        Public Property z As Double Implements IPoint3d.z

        Public Sub Create(x As Double, y As Double, z As Double) Implements IPoint3d.Create
            Me.x = x
            Me.y = y
            Me.z = z
        End Sub

        Public Sub setFrom(p As IPoint3d) Implements IPoint3d.setFrom
            Create(p.x, p.y, p.z)
        End Sub

        Public Sub Add(v As IVector3d) Implements IPoint3d.Add
            Create(x + v.x, y + v.y, z + v.z)
        End Sub

        Public Function Subtract(p As IPoint3d) As IVector3d Implements IPoint3d.Subtract
            Return Vector3d.Make(x - p.x, y - p.y, z - p.z)
        End Function

        Public Function DistanceTo(p As IPoint3d) As Double Implements IPoint3d.DistanceTo
            Return Subtract(p).Length
        End Function

        Public Sub orthoProject(plane As IPlane) Implements IPoint3d.orthoProject
            Dim pl As planeClass = DirectCast(plane, planeClass)
            Dim n As IVector3d = pl.Normal
            Dim d As Double = Vector3d.Dot(Subtract(pl.Origin), n) / Vector3d.Dot(n, n)
            Create(x - d * n.x, y - d * n.y, z - d * n.z)
        End Sub

        Friend Shared Function Make(x As Double, y As Double, z As Double) As Point3d
            Dim p As New Point3d
            p.Create(x, y, z)
            Return p
        End Function
    End Class

    Public Class Point3dClass
        Inherits Point3d
    End Class

    Public Class Vector3d
        Implements IVector3d

        Public Property x As Double Implements IVector3d.x
        Public Property y As Double Implements IVector3d.y
        Public Property z As Double Implements IVector3d.z

        Public Sub setFrom(v As IVector3d) Implements IVector3d.setFrom
            x = v.x
            y = v.y
            z = v.z
        End Sub

        Public ReadOnly Property Length As Double Implements IVector3d.Length
            Get
                Return Math.Sqrt(Dot(Me, Me))
            End Get
        End Property

        ''' <summary>A zero vector stays as it is.</summary>
        Public Sub Normalize() Implements IVector3d.Normalize
            Dim l As Double = Length
            If l > 0 Then Multiply(1 / l)
        End Sub

        Public Sub Multiply(factor As Double) Implements IVector3d.Multiply
            x *= factor
            y *= factor
            z *= factor
        End Sub

        Public Function CrossProduct(v As IVector3d) As IVector3d Implements IVector3d.CrossProduct
            Return Make(y * v.z - z * v.y, z * v.x - x * v.z, x * v.y - y * v.x)
        End Function

        ''' <summary>True when both point the same way: their unit vectors differ by tol or less.</summary>
        Public Function IsCodirectionalWithTol(v As IVector3d, tol As Double) As Boolean Implements IVector3d.IsCodirectionalWithTol
            Dim a As New Vector3d
            a.setFrom(Me)
            a.Normalize()
            Dim b As New Vector3d
            b.setFrom(v)
            b.Normalize()
            Return Make(a.x - b.x, a.y - b.y, a.z - b.z).Length <= tol
        End Function

        Friend Shared Function Make(x As Double, y As Double, z As Double) As Vector3d
            Return New Vector3d With {.x = x, .y = y, .z = z}
        End Function

        Friend Shared Function Dot(a As IVector3d, b As IVector3d) As Double
            Return a.x * b.x + a.y * b.y + a.z * b.z
        End Function
    End Class

    Public Class Vector3dClass
        Inherits Vector3d
    End Class

    Public Class CS3dClass
        Implements ICS3d

        Public Property Origin As IPoint3d Implements ICS3d.Origin
        Public Property XAxis As IVector3d Implements ICS3d.XAxis
        Public Property YAxis As IVector3d Implements ICS3d.YAxis
        Public Property ZAxis As IVector3d Implements ICS3d.ZAxis
    End Class

    Public Class planeClass
        Implements IPlane

        Friend Origin As New Point3d
        Friend Normal As New Vector3d

        Public Sub CreateFromPointAndNormal(p As IPoint3d, normal As IVector3d) Implements IPlane.CreateFromPointAndNormal
            Origin.setFrom(p)
            Me.Normal.setFrom(normal)
        End Sub

        ''' <summary>
        ''' The line counts as infinite. Only a line parallel to the plane gives False; otherwise pt
        ''' is a new point where the two meet.
        ''' </summary>
        Public Function intersectWithLine(line As ILine3d, ByRef pt As IPoint3d) As Boolean Implements IPlane.intersectWithLine
            Dim l As Line3dClass = DirectCast(line, Line3dClass)
            Dim d As IVector3d = l.EndPoint.Subtract(l.StartPoint)
            Dim denominator As Double = Vector3d.Dot(d, Normal)
            If Math.Abs(denominator) < 0.000000001 * d.Length * Normal.Length Then Return False
            Dim t As Double = Vector3d.Dot(Origin.Subtract(l.StartPoint), Normal) / denominator
            d.Multiply(t)
            Dim hit As New Point3d
            hit.setFrom(l.StartPoint)
            hit.Add(d)
            pt = hit
            Return True
        End Function
    End Class

    Public Class Line3dClass
        Implements ILine3d

        Friend StartPoint As New Point3d
        Friend EndPoint As New Point3d

        Public Sub CreateFromPoints(p1 As IPoint3d, p2 As IPoint3d) Implements ILine3d.CreateFromPoints
            StartPoint.setFrom(p1)
            EndPoint.setFrom(p2)
        End Sub
    End Class

    Public Class Point3dArrayClass
        Implements IPoint3dArray

        Private ReadOnly m_Points As New List(Of IPoint3d)

        Default Public ReadOnly Property Item(index As Integer) As IPoint3d Implements IPoint3dArray.Item
            Get
                Return m_Points(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements IPoint3dArray.Count
            Get
                Return m_Points.Count
            End Get
        End Property

        Public Sub Add(p As IPoint3d) Implements IPoint3dArray.Add
            m_Points.Add(p)
        End Sub

        Public Sub Clear() Implements IPoint3dArray.Clear
            m_Points.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Points.GetEnumerator()
        End Function
    End Class

End Namespace
