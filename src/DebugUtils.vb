''' <summary>
''' Draws temporary debug geometry in the active AutoCAD editor, and only when the build defines
''' DEBUG; otherwise each call does nothing. AddCircle approximates a circle with straight chords:
''' it asks PointOnCircle for the points at consecutive segment indices and hands each pair to
''' AddLine, which draws it with Editor.DrawVector.
''' </summary>
Module DebugUtils
#If DEBUG Then
    Public Const InDebugMode As Boolean = True
#Else
    Public Const InDebugMode As Boolean = False
#End If

    Private Const cDebugColor As Integer = 1
    ''' <summary>
    ''' Number of chords AddCircle uses; a larger value gives a smoother circle but draws more
    ''' vectors.
    ''' </summary>
    Private Const cCircleSegments As Integer = 24

    ''' <summary>
    ''' Draws a temporary vector in the CAD editor.
    ''' </summary>
    Public Sub AddLine(StartPoint As Autodesk.AutoCAD.Geometry.Point3d, EndPoint As Autodesk.AutoCAD.Geometry.Point3d, Highlighted As Boolean)
        If InDebugMode Then
            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.DrawVector(StartPoint, EndPoint, cDebugColor, Highlighted)
        End If
    End Sub

    ''' <summary>
    ''' Draws a temporary circle in the XY plane as a polygon of vectors.
    ''' </summary>
    Public Sub AddCircle(CenterPoint As Autodesk.AutoCAD.Geometry.Point3d, Radius As Double, Highlighted As Boolean)
        If InDebugMode Then
            For i As Integer = 0 To cCircleSegments - 1
                ' For the last segment, i + 1 equals cCircleSegments, which gives an angle of 2π,
                ' so the final chord ends at the first point and closes the polygon.
                AddLine(PointOnCircle(CenterPoint, Radius, i), PointOnCircle(CenterPoint, Radius, i + 1), Highlighted)
            Next
        End If
    End Sub

    Private Function PointOnCircle(CenterPoint As Autodesk.AutoCAD.Geometry.Point3d, Radius As Double, Segment As Integer) As Autodesk.AutoCAD.Geometry.Point3d
        ' With 24 segments, segment 6 gives 2π·6/24 = π/2, so the point is (X, Y + Radius, Z). Z
        ' stays at the center's height, which keeps the circle in the XY plane.
        Dim Angle As Double = 2 * Math.PI * Segment / cCircleSegments
        Return New Autodesk.AutoCAD.Geometry.Point3d(CenterPoint.X + Radius * Math.Cos(Angle), CenterPoint.Y + Radius * Math.Sin(Angle), CenterPoint.Z)
    End Function

End Module
