' Stand-in for the CAD host (Civil 3D's COM API): a sample line's sections and section views. After
' the ground section (SelveZa.vb), its section is the corridor's at its station: the points of the
' links applied there, by offset (left negative), with elevations from the baseline's profile;
' LengthLeft is the left end's offset and LengthRight the right end's. The drawing file places each
' section view by the lower-left corner of its graph in model space (X, Y); the graph spans its
' sections' offsets and elevations, rounded out to whole metres, at one drawing unit per metre.
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AECC.Interop.Land

    Partial Public Class AeccSampleLine
        Private _sections As List(Of AeccSection)
        Public ReadOnly Property SectionViews As New List(Of AeccSectionView)()

        Public ReadOnly Property Sections As List(Of AeccSection)
            Get
                If _sections Is Nothing Then _sections = New List(Of AeccSection) From {New AeccCorridorSection(Me)}
                Return _sections
            End Get
        End Property

        ''' <summary>The alignment whose sample line group holds it.</summary>
        Friend ReadOnly Property Alignment As AeccAlignment
            Get
                Dim doc As UiRoadway.AeccRoadwayDocument = UiRoadway.AeccRoadwayDocument.Active
                Return doc.AlignmentsSiteless.Concat(doc.Database.Sites.SelectMany(Function(s) s.Alignments)).First(
                    Function(a) a.SampleLineGroups.Any(Function(g) g.SampleLines.Contains(Me)))
            End Get
        End Property

        ''' <summary>The plan extent of the line across the alignment at its station, over its section's offsets.</summary>
        Public Sub GetBoundingBox(ByRef minPoint As Object, ByRef maxPoint As Object)
            Dim e1, n1, e2, n2, b As Double
            Alignment.PointLocationEx(Station, Sections(0).LengthLeft, 0, e1, n1, b)
            Alignment.PointLocationEx(Station, Sections(0).LengthRight, 0, e2, n2, b)
            minPoint = New Double() {Math.Min(e1, e2), Math.Min(n1, n2), 0}
            maxPoint = New Double() {Math.Max(e1, e2), Math.Max(n1, n2), 0}
        End Sub
    End Class

    Public Interface AeccSection
        ReadOnly Property ElevationMax As Double
        ReadOnly Property ElevationMin As Double
        ReadOnly Property LengthLeft As Double
        ReadOnly Property LengthRight As Double
        Function ElevationAt(ByVal offset As Double) As Double
    End Interface

    ''' <summary>The section of the first corridor with a baseline along the sample line's alignment.</summary>
    Friend Class AeccCorridorSection
        Implements AeccSection
        Private ReadOnly _line As AeccSampleLine

        Friend Sub New(ByVal line As AeccSampleLine)
            _line = line
        End Sub

        ''' <summary>(offset, elevation) of each point, by offset.</summary>
        Private Function Points() As List(Of Double())
            Dim name As String = _line.Alignment.Name
            Dim b As AeccBaseline = UiRoadway.AeccRoadwayDocument.Active.Corridors.SelectMany(Function(c) c.Baselines).First(Function(x) x.AlignmentName = name)
            Dim z As Double = b.Profile.ElevationAt(_line.Station)
            Return b(_line.Station).GetLinks().SelectMany(Function(l) l.CalculatedPoints).GroupBy(Function(p) p.Offset).
                Select(Function(g) New Double() {g.Key, z + g.First().Elevation}).OrderBy(Function(p) p(0)).ToList()
        End Function

        Public ReadOnly Property ElevationMax As Double Implements AeccSection.ElevationMax
            Get
                Return Points().Max(Function(p) p(1))
            End Get
        End Property

        Public ReadOnly Property ElevationMin As Double Implements AeccSection.ElevationMin
            Get
                Return Points().Min(Function(p) p(1))
            End Get
        End Property

        Public ReadOnly Property LengthLeft As Double Implements AeccSection.LengthLeft
            Get
                Return Points().First()(0)
            End Get
        End Property

        Public ReadOnly Property LengthRight As Double Implements AeccSection.LengthRight
            Get
                Return Points().Last()(0)
            End Get
        End Property

        Public ReadOnly Property DataType As AeccSectionDataType Implements AeccSection.DataType
            Get
                Return AeccSectionDataType.aeccSectionDataCorridor
            End Get
        End Property

        ''' <summary>One link between each point and the next.</summary>
        Public ReadOnly Property Links As AeccSectionLinks Implements AeccSection.Links
            Get
                Dim p As List(Of Double()) = Points()
                Dim result As New AeccSectionLinks()
                For k As Integer = 1 To p.Count - 1
                    result.Add(New AeccSectionLink With {.StartPointX = p(k - 1)(0), .StartPointY = p(k - 1)(1), .EndPointX = p(k)(0), .EndPointY = p(k)(1)})
                Next
                Return result
            End Get
        End Property

        ''' <summary>Along the straight line between the points either side of the offset.</summary>
        Public Function ElevationAt(ByVal offset As Double) As Double Implements AeccSection.ElevationAt
            Dim p As List(Of Double()) = Points()
            Dim k As Integer = 1
            While k < p.Count - 1 AndAlso p(k)(0) < offset
                k += 1
            End While
            Return p(k - 1)(1) + (p(k)(1) - p(k - 1)(1)) * (offset - p(k - 1)(0)) / (p(k)(0) - p(k - 1)(0))
        End Function
    End Class

    Public Class AeccSectionView
        Implements IDrawingObject
        Public Property X As Double
        Public Property Y As Double
        Private _line As AeccSampleLine

        Public Sub Loaded(ByVal parent As Object) Implements IDrawingObject.Loaded
            _line = parent
        End Sub

        ''' <summary>The graph spans all of the sample line's sections.</summary>
        Public ReadOnly Property ElevationMax As Double
            Get
                Return Math.Ceiling(_line.Sections.Max(Function(s) s.ElevationMax))
            End Get
        End Property

        Public ReadOnly Property ElevationMin As Double
            Get
                Return Math.Floor(_line.Sections.Min(Function(s) s.ElevationMin))
            End Get
        End Property

        Public ReadOnly Property LengthLeft As Double
            Get
                Return _line.Sections.Min(Function(s) s.LengthLeft)
            End Get
        End Property

        Public ReadOnly Property LengthRight As Double
            Get
                Return _line.Sections.Max(Function(s) s.LengthRight)
            End Get
        End Property

        ''' <summary>The graph's corners.</summary>
        Public Sub GetBoundingBox(ByRef minPoint As Object, ByRef maxPoint As Object)
            minPoint = New Double() {X, Y, 0}
            maxPoint = New Double() {X + LengthRight - LengthLeft, Y + ElevationMax - ElevationMin, 0}
        End Sub
    End Class

End Namespace
