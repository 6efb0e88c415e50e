Imports AstSTEELAUTOMATIONLib
Imports DSCGEOMCOMLib

''' <summary>
''' A sloped roof panel (z = 3000 + y / 6) and the joint on it, inserted the way the host does it:
''' rafters L1 and R1 (R1 skewed), purlins P1 to P4 at y 500, 2000, 3500 and 5000.
''' </summary>
Public Class Roof
    Public Const Slope As Double = 1 / 6
    Public ReadOnly Beams As New List(Of StraightBeam)
    Public ReadOnly Joint As New Joint With {.Output = New StringWriter}
    Public ReadOnly Rule As New GaldaVan.GaldaVan.GaldaVan

    ''' <summary>Purlins past P4 are Z200-15, 1500 apart up the slope.</summary>
    Public Sub New(Optional p2Size As String = "C200-15", Optional purlinCount As Integer = 4)
        Beams.Add(Beam("L1", "UB305x165x40", 303, 165, 0, 0, 0, 6000))
        Beams.Add(Beam("R1", "UB305x165x40", 303, 165, 6000, 0, 6500, 6000))
        Beams.Add(Beam("P3", "Z250-20", 250, 75, -300, 3500, 6900, 3500))
        Beams.Add(Beam("P1", "Z200-15", 200, 65, -300, 500, 6900, 500))
        Beams.Add(Beam("P4", "Z200-15", 200, 65, -300, 5000, 6900, 5000))
        Beams.Add(Beam("P2", p2Size, 200, 65, -300, 2000, 6900, 2000))
        For k As Integer = 5 To purlinCount
            Beams.Add(Beam("P" & k, "Z200-15", 200, 65, -300, 1500 * k - 1000, 6900, 1500 * k - 1000))
        Next
        Rule.Joint = Joint
    End Sub

    Private Shared Function Beam(handle As String, size As String, height As Double, width As Double,
                                 x1 As Double, y1 As Double, x2 As Double, y2 As Double) As StraightBeam
        Return New StraightBeam(handle, "Z", size, height, width, At(x1, y1), At(x2, y2), New Vector3d With {.x = 0, .y = -1, .z = 6})
    End Function

    ''' <summary>The point of the roof plane above (x, y).</summary>
    Public Shared Function At(x As Double, y As Double) As IPoint3d
        Return New Point3d With {.x = x, .y = y, .z = 3000 + y * Slope}
    End Function

    ''' <summary>Query with these answers, one a line.</summary>
    Public Function Insert(ParamArray answers() As String) As Roof
        Rule.Query(New AstUI(New StringReader(String.Join(vbLf, answers)), New StringWriter, Beams))
        Return Me
    End Function

    ''' <summary>All four purlins, sorted by elevation, no girt foot.</summary>
    Public Function InsertAll() As Roof
        Return Insert("L1", "R1", "P3 P1 P4 P2", "y", "n")
    End Function

    Public Function Create() As List(Of StraightBeam)
        Rule.CreateObjects()
        Return CreatedBeams()
    End Function

    Public Function CreatedBeams() As List(Of StraightBeam)
        Return Joint.CreatedObjects.OfType(Of StraightBeam).ToList
    End Function

    Public ReadOnly Property Shown As String
        Get
            Return Joint.Output.ToString
        End Get
    End Property

    Public ReadOnly Property Names As DataTable
        Get
            Return Rule.m_dsBridgeName.Tables("CreatedNames")
        End Get
    End Property

    Public Shared Function Text(id As Integer) As String
        Return New DSCODBCCOMLib.OdbcUtils().GetUPSString(id)
    End Function
End Class
