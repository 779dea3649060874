' Stand-in for the CAD host (Civil 3D's COM API): profiles. The drawing file gives the PVIs
' (AeccProfilePVI, or AeccProfilePVICurve with the length of a symmetric parabolic vertical
' curve); grades, curve ends and the elevation at any station are computed from them.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AECC.Interop.Land

    Public Class AeccProfiles
        Inherits AeccCollection(Of AeccProfile)
    End Class

    Public Class AeccProfile
        Public Property Name As String
        Public Property Description As String = ""
        Public Property Type As AeccProfileType = AeccProfileType.aeccFinishedGround
        Public Property Alignment As AeccAlignment
        Public Property PVIs As New AeccProfilePVIs()

        Public ReadOnly Property StartingStation As Double
            Get
                Return PVIs(0).Station
            End Get
        End Property

        Public ReadOnly Property EndingStation As Double
            Get
                Return PVIs(PVIs.Count - 1).Station
            End Get
        End Property

        ''' <summary>On a grade, the straight line between PVIs; inside a vertical curve, its parabola.</summary>
        Public Function ElevationAt(ByVal station As Double) As Double
            For Each pvi As AeccProfilePVI In PVIs
                Dim c As AeccProfilePVICurve = TryCast(pvi, AeccProfilePVICurve)
                If c IsNot Nothing AndAlso station >= c.BeginStation AndAlso station <= c.EndStation Then
                    Dim x As Double = station - c.BeginStation
                    Return c.BeginElevation + c.GradeIn * x + c.GradeChange * x * x / (2 * c.CurveLength)
                End If
            Next
            For i As Integer = 1 To PVIs.Count - 1
                If station <= PVIs(i).Station OrElse i = PVIs.Count - 1 Then
                    Return PVIs(i).Elevation - PVIs(i).GradeIn * (PVIs(i).Station - station)
                End If
            Next
            Return PVIs(0).Elevation
        End Function
    End Class

    Public Class AeccProfilePVIs
        Inherits AeccCollection(Of AeccProfilePVI)

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As AeccProfilePVI)
            MyBase.InsertItem(index, item)
            item.Owner = Me
        End Sub
    End Class

    Public Class AeccProfilePVI
        Public Property Station As Double
        Public Property Elevation As Double
        Friend Owner As AeccProfilePVIs

        Private Function Neighbour(ByVal stepBy As Integer) As AeccProfilePVI
            Dim i As Integer = Owner.IndexOf(Me) + stepBy
            Return If(i >= 0 AndAlso i < Owner.Count, Owner(i), Nothing)
        End Function

        ''' <summary>Grade (rise over run) from the previous PVI; 0 at the first.</summary>
        Public ReadOnly Property GradeIn As Double
            Get
                Dim p As AeccProfilePVI = Neighbour(-1)
                Return If(p Is Nothing, 0, (Elevation - p.Elevation) / (Station - p.Station))
            End Get
        End Property

        ''' <summary>Grade (rise over run) to the next PVI; 0 at the last.</summary>
        Public ReadOnly Property GradeOut As Double
            Get
                Dim n As AeccProfilePVI = Neighbour(1)
                Return If(n Is Nothing, 0, (n.Elevation - Elevation) / (n.Station - Station))
            End Get
        End Property
    End Class

    Public Class AeccProfilePVICurve
        Inherits AeccProfilePVI
        Public Property CurveLength As Double

        Public ReadOnly Property GradeChange As Double
            Get
                Return GradeOut - GradeIn
            End Get
        End Property

        Public ReadOnly Property BeginStation As Double
            Get
                Return Station - CurveLength / 2
            End Get
        End Property

        Public ReadOnly Property EndStation As Double
            Get
                Return Station + CurveLength / 2
            End Get
        End Property

        Public ReadOnly Property BeginElevation As Double
            Get
                Return Elevation - GradeIn * CurveLength / 2
            End Get
        End Property

        Public ReadOnly Property EndElevation As Double
            Get
                Return Elevation + GradeOut * CurveLength / 2
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Land
    ''' <summary>Declared for a form's unused local; nothing in the drawing file creates one.</summary>
    Public Class AeccProfileView
    End Class
End Namespace
