' Stand-in for the CAD host (Civil 3D's COM API): corridors and sample lines. The drawing file
' gives a corridor's baselines (an alignment and its profile, by name) and their regions, each
' applying one of the roadway document's assemblies. An assembly's subassemblies lay their links
' outward from the baseline point on their side, each subassembly starting where the one before
' on that side ended; a link is given by its code, width, slope (rise over run, outward) and its
' outer point's code. The links and points at a station are computed from that definition:
' offsets from the baseline, elevations relative to the baseline's profile there. An alignment's
' sample line groups list their sample lines.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AECC.Interop.UiRoadway

    Partial Public Class AeccRoadwayDocument
        Public Property Corridors As New AeccCorridors()
        Public Property Assemblies As New AeccAssemblies()

        ''' <summary>The drawing open in the host.</summary>
        Friend Shared ReadOnly Property Active As AeccRoadwayDocument
            Get
                Return Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.CivilDocument
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Roadway

    Public Class AeccCorridors
        Inherits AeccCollection(Of AeccCorridor)
    End Class

    Partial Public Class AeccCorridor
        Public Property Name As String
        Public Property Baselines As New AeccBaselines()
    End Class

    Public Class AeccBaselines
        Inherits AeccCollection(Of AeccBaseline)
    End Class

    Partial Public Class AeccBaseline
        Public Property AlignmentName As String
        Public Property ProfileName As String
        Public Property BaselineRegions As New AeccBaselineRegions()

        Public ReadOnly Property Alignment As AeccAlignment
            Get
                Dim doc As UiRoadway.AeccRoadwayDocument = UiRoadway.AeccRoadwayDocument.Active
                For Each a As AeccAlignment In doc.AlignmentsSiteless.Concat(doc.Database.Sites.SelectMany(Function(s) s.Alignments))
                    If a.Name = AlignmentName Then Return a
                Next
                Throw New ArgumentException("No alignment named " & AlignmentName)
            End Get
        End Property

        Public ReadOnly Property Profile As AeccProfile
            Get
                Return Alignment.Profiles(ProfileName)
            End Get
        End Property

        ''' <summary>The assembly applied at a station, by the region holding it.</summary>
        Default Public ReadOnly Property Item(ByVal station As Double) As AeccAppliedAssembly
            Get
                For Each r As AeccBaselineRegion In BaselineRegions
                    If station >= r.StartStation - 0.000001 AndAlso station <= r.EndStation + 0.000001 Then
                        Return New AeccAppliedAssembly(station, UiRoadway.AeccRoadwayDocument.Active.Assemblies(r.AssemblyName))
                    End If
                Next
                Throw New ArgumentException("Station " & station & " is outside the baseline's regions")
            End Get
        End Property
    End Class

    Public Class AeccBaselineRegions
        Inherits AeccCollection(Of AeccBaselineRegion)
    End Class

    Public Class AeccBaselineRegion
        Public Property StartStation As Double
        Public Property EndStation As Double
        Public Property AssemblyName As String
    End Class

    Public Class AeccAssemblies
        Inherits AeccCollection(Of AeccAssembly)
    End Class

    Partial Public Class AeccAssembly
        Public Property Name As String
        Public Property Subassemblies As New AeccSubassemblies()
    End Class

    Public Class AeccSubassemblies
        Inherits AeccCollection(Of AeccSubassembly)
    End Class

    ''' <summary>Side is Left or Right; PointCode codes its first point when it starts at the baseline.</summary>
    Partial Public Class AeccSubassembly
        Public Property Name As String
        Public Property Side As String = "Right"
        Public Property PointCode As String
        Public Property Links As New AeccRoadwayLinks()
    End Class

    Public Class AeccRoadwayLinks
        Inherits AeccCollection(Of AeccRoadwayLink)
    End Class

    ''' <summary>Code is the link's code, PointCode its outer point's.</summary>
    Partial Public Class AeccRoadwayLink
        Public Property Code As String
        Public Property Width As Double
        Public Property Slope As Double
        Public Property PointCode As String
    End Class

    ''' <summary>An assembly laid out at a station.</summary>
    Partial Public Class AeccAppliedAssembly
        Private ReadOnly _links As New AeccCalculatedLinks()

        Friend Sub New(ByVal station As Double, ByVal assembly As AeccAssembly)
            Dim ends As New Dictionary(Of String, AeccCalculatedPoint)()
            For Each s As AeccSubassembly In assembly.Subassemblies
                Dim p As AeccCalculatedPoint = Nothing
                If Not ends.TryGetValue(s.Side, p) Then p = New AeccCalculatedPoint(station, 0, 0, s.PointCode)
                For Each l As AeccRoadwayLink In s.Links
                    Dim q As New AeccCalculatedPoint(station, p.Offset + If(s.Side = "Left", -l.Width, l.Width), p.Elevation + l.Width * l.Slope, l.PointCode)
                    _links.Add(New AeccCalculatedLink(l.Code, p, q))
                    p = q
                Next
                ends(s.Side) = p
            Next
        End Sub

        Public Function GetLinks() As AeccCalculatedLinks
            Return _links
        End Function

        Public Function GetLinksByCode(ByVal code As String) As AeccCalculatedLinks
            Dim found As New AeccCalculatedLinks()
            For Each l As AeccCalculatedLink In _links
                If l.CorridorCodes.Contains(code) Then found.Add(l)
            Next
            Return found
        End Function
    End Class

    Public Class AeccCalculatedLinks
        Inherits List(Of AeccCalculatedLink)
    End Class

    Partial Public Class AeccCalculatedLink
        Public ReadOnly Property CorridorCodes As New List(Of String)()
        Public ReadOnly Property CalculatedPoints As New AeccCalculatedPoints()

        Friend Sub New(ByVal code As String, ByVal a As AeccCalculatedPoint, ByVal b As AeccCalculatedPoint)
            CorridorCodes.Add(code)
            CalculatedPoints.Add(a)
            CalculatedPoints.Add(b)
        End Sub
    End Class

    Public Class AeccCalculatedPoints
        Inherits List(Of AeccCalculatedPoint)
    End Class

    Partial Public Class AeccCalculatedPoint
        Public ReadOnly Property CorridorCodes As New List(Of String)()
        Friend ReadOnly Station As Double, Offset As Double, Elevation As Double

        Friend Sub New(ByVal station As Double, ByVal offset As Double, ByVal elevation As Double, ByVal code As String)
            Me.Station = station : Me.Offset = offset : Me.Elevation = elevation
            CorridorCodes.Add(code)
        End Sub

        ''' <summary>Station, offset (negative to the left) and elevation above the baseline's profile.</summary>
        Public Function GetStationOffsetElevationToBaseline() As Double()
            Return {Station, Offset, Elevation}
        End Function
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Land

    Partial Public Class AeccAlignment
        Public Property SampleLineGroups As New AeccSampleLineGroups()
    End Class

    Public Class AeccSampleLineGroups
        Inherits AeccCollection(Of AeccSampleLineGroup)
    End Class

    Partial Public Class AeccSampleLineGroup
        Implements IDrawingObject
        Public Property Name As String
        Public Property SampleLines As New AeccSampleLines()
        ''' <summary>The alignment the group belongs to.</summary>
        Public ReadOnly Property Parent As AeccAlignment

        Public Sub Loaded(ByVal parent As Object) Implements IDrawingObject.Loaded
            _Parent = parent
        End Sub
    End Class

    Public Class AeccSampleLines
        Inherits AeccCollection(Of AeccSampleLine)
    End Class

    Partial Public Class AeccSampleLine
        Public Property Name As String
        Public Property Station As Double
    End Class

End Namespace
