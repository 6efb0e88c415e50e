' Stand-ins for the CAD platform's own .NET pieces that the rule calls: the geometry point and
' the editor's temporary vectors (AutoCAD), and the screen DPI helper (DotNetRoots). The editor
' draws nothing here; it keeps the vectors.

Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        Public ReadOnly X, Y, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    Public Class Editor
        Public ReadOnly Vectors As New List(Of Tuple(Of Geometry.Point3d, Geometry.Point3d, Integer, Boolean))
        Public Sub DrawVector(fromPoint As Geometry.Point3d, toPoint As Geometry.Point3d, color As Integer, highlighted As Boolean)
            Vectors.Add(Tuple.Create(fromPoint, toPoint, color, highlighted))
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public Class Document
        Public ReadOnly Editor As New EditorInput.Editor
    End Class

    Public Class DocumentCollection
        Public ReadOnly MdiActiveDocument As New Document
    End Class

    Public NotInheritable Class Application
        Public Shared ReadOnly DocumentManager As New DocumentCollection
    End Class
End Namespace

Namespace Autodesk.AdvanceSteel.DotNetRoots
    Public NotInheritable Class AstDpi
        ''' <summary>Scales a position by the screen's DPI over 96.</summary>
        Public Shared Function Scale(p As Point) As Point
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return New Point(CInt(p.X * g.DpiX / 96), CInt(p.Y * g.DpiY / 96))
            End Using
        End Function
    End Class
End Namespace
