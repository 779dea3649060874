' Stand-in for the CAD host (Civil 3D's COM API): alignments and their entities, stations and
' profiles. The drawing file gives an alignment's PIs (with each curve's radius and spiral
' length) and a profile's PVIs (with each vertical curve's length); tangents, arcs, spirals,
' geometry points, coordinates at a station and offset, station strings and elevations are
' computed from them as Civil 3D would. Entity directions are azimuths in radians, clockwise
' from north; PointLocationEx gives its direction counterclockwise from east.
Imports System.Math
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AECC.Interop.Land

    Public Enum AeccAlignmentEntityType
        aeccTangent
        aeccArc
        aeccSpiral
        aeccSpiralCurveSpiralGroup
        aeccSpiralCurveGroup
        aeccCurveSpiralGroup
        aeccSpiralSpiralGroup
        aeccSpiralTangentGroup
        aeccSpiralTangentSpiralGroup
        aeccSpiralSpiralCurveGroup
        aeccCurveSpiralSpiralGroup
        aeccSpiralCurveSpiralCurveSpiralGroup
        aeccSpiralCurveSpiralSpiralCurveSpiralGroup
    End Enum

    Public Enum AeccGeometryPointType
        aeccBegOfAlign
        aeccEndOfAlign
        aeccTanCurve
        aeccCurveTan
        aeccLineSpiral
        aeccSpiralLine
        aeccSpiralCurve
        aeccCurveSpiral
        aeccCurveCompCurve
        aeccCurveRevCurve
        aeccPI
        aeccCPI
        aeccSPI
    End Enum

    Public Enum AeccStationType
        aeccAll
    End Enum

    Public Enum AeccAlignmentReturnValue
        aeccOK
        aeccStationOutOfRange
    End Enum

    Public Enum AeccProfileType
        aeccExistingGround
        aeccFinishedGround
    End Enum

    Public Class AeccAlignments
        Inherits AeccCollection(Of AeccAlignment)
    End Class

    ''' <summary>A PI of the drawing file: its point and the curve fitted at it.</summary>
    Public Class AeccAlignmentPI
        Public Property X As Double
        Public Property Y As Double
        Public Property Radius As Double
        Public Property SpiralLength As Double
    End Class

    Public Class AeccAlignmentPIs
        Inherits List(Of AeccAlignmentPI)
    End Class

    Public Class AeccAlignment
        Implements IDrawingObject

        Public Property Name As String
        Public Property Description As String = ""
        Public Property StartingStation As Double
        Public Property StationIndexIncrement As Double = 20
        Public Property PIs As New AeccAlignmentPIs()
        Public Property Profiles As New AeccProfiles()
        Public ReadOnly Property Entities As New AeccAlignmentEntities()
        Public ReadOnly Property Site As AeccSite
        Private ReadOnly _points As New List(Of AeccAlignmentStation)()

        Public ReadOnly Property EndingStation As Double
            Get
                Return Entities(Entities.Count - 1).EndingStation
            End Get
        End Property

        Public Sub Loaded(ByVal parent As Object) Implements IDrawingObject.Loaded
            _Site = TryCast(parent, AeccSite)
            For Each p As AeccProfile In Profiles
                p.Alignment = Me
            Next
            Dim sta As Double = StartingStation
            Dim e As Double = PIs(0).X, n As Double = PIs(0).Y
            AddPoint(AeccGeometryPointType.aeccBegOfAlign, sta, e, n)
            For i As Integer = 1 To PIs.Count - 1
                Dim vertex As AeccAlignmentPI = PIs(i)
                Dim azIn As Double = Azimuth(PIs(i - 1), vertex)
                Dim tanEndE As Double = vertex.X, tanEndN As Double = vertex.Y
                Dim curve As Curve = Nothing
                If i < PIs.Count - 1 AndAlso vertex.Radius > 0 Then
                    curve = New Curve(vertex, azIn, Azimuth(vertex, PIs(i + 1)))
                    tanEndE -= curve.T * Sin(azIn)
                    tanEndN -= curve.T * Cos(azIn)
                End If
                Dim len As Double = Sqrt((tanEndE - e) ^ 2 + (tanEndN - n) ^ 2)
                ' Civil 3D keeps no tangent of zero length: none is made before a curve that starts
                ' at the first PI or meets the previous curve, nor after one that ends at the last PI.
                If len > 0.000001 Then Entities.Add(New AeccAlignmentTangent(sta, len, azIn, e, n, vertex.Y, vertex.X))
                sta += len
                e = tanEndE : n = tanEndN
                If curve IsNot Nothing Then
                    Dim group As AeccAlignmentEntity = curve.Build(sta, e, n)
                    Entities.Add(group)
                    If curve.Ls > 0 Then
                        Dim scs As AeccAlignmentSCSGroup = group
                        AddPoint(AeccGeometryPointType.aeccLineSpiral, sta, e, n)
                        AddPoint(AeccGeometryPointType.aeccSpiralCurve, scs.Arc.StartingStation, scs.Arc.StartEasting, scs.Arc.StartNorthing)
                        AddPoint(AeccGeometryPointType.aeccCurveSpiral, scs.Arc.EndingStation, scs.Arc.EndEasting, scs.Arc.EndNorthing)
                    Else
                        AddPoint(AeccGeometryPointType.aeccTanCurve, sta, e, n)
                    End If
                    AddPoint(AeccGeometryPointType.aeccPI, sta + curve.T, vertex.X, vertex.Y)
                    sta = group.EndingStation
                    e = group.EndEasting : n = group.EndNorthing
                    AddPoint(If(curve.Ls > 0, AeccGeometryPointType.aeccSpiralLine, AeccGeometryPointType.aeccCurveTan), sta, e, n)
                End If
            Next
            AddPoint(AeccGeometryPointType.aeccEndOfAlign, sta, e, n)
            _points.Sort(Function(a, b) a.Station.CompareTo(b.Station))
        End Sub

        Private Sub AddPoint(ByVal type As AeccGeometryPointType, ByVal station As Double, ByVal easting As Double, ByVal northing As Double)
            _points.Add(New AeccAlignmentStation With {.GeometryPointType = type, .Station = station, .Easting = easting, .Northing = northing})
        End Sub

        Friend Shared Function Azimuth(ByVal a As AeccAlignmentPI, ByVal b As AeccAlignmentPI) As Double
            Dim az As Double = Atan2(b.X - a.X, b.Y - a.Y)
            Return If(az < 0, az + 2 * PI, az)
        End Function

        ''' <summary>The alignment's geometry points, in station order.</summary>
        Public Function GetStations(ByVal type As AeccStationType, Optional ByVal majorInterval As Double = 0, Optional ByVal minorInterval As Double = 0) As AeccAlignmentStations
            ' The type and both intervals are ignored and only geometry points come back; in Civil
            ' 3D, aeccAll with intervals also yields the major and minor interval stations.
            Return New AeccAlignmentStations(_points)
        End Function

        ''' <summary>
        ''' The point at a station and offset (positive to the right), and the direction there as an
        ''' angle counterclockwise from east, which is how the plug-ins read it.
        ''' </summary>
        Public Function PointLocationEx(ByVal station As Double, ByVal offset As Double, ByVal tolerance As Double,
                                        ByRef easting As Double, ByRef northing As Double, ByRef bearing As Double) As AeccAlignmentReturnValue
            If station < StartingStation - 0.000001 OrElse station > EndingStation + 0.000001 Then Return AeccAlignmentReturnValue.aeccStationOutOfRange
            For Each ent As AeccAlignmentEntity In Entities
                If station <= ent.EndingStation + 0.000001 Then
                    ent.Locate(station, easting, northing, bearing)
                    Exit For
                End If
            Next
            easting += offset * Cos(bearing)
            northing -= offset * Sin(bearing)
            bearing = PI / 2 - bearing
            If bearing < 0 Then bearing += 2 * PI
            Return AeccAlignmentReturnValue.aeccOK
        End Function

        ''' <summary>"N+offset": N whole station index increments, then the rest to the station settings' precision.</summary>
        Public Function GetStationStringWithEquations(ByVal station As Double) As String
            ' No station equations are applied here, so the text is the raw station; Civil 3D's
            ' method reflects any equations the alignment has.
            Dim settings As AeccSettingsStation = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.CivilDocument.Database.Settings.AlignmentSettings.AmbientSettings.StationSettings
            Dim prec As Integer = settings.Precision.Value
            Dim rounded As Double = Round(station, prec, MidpointRounding.AwayFromZero)
            Dim index As Double = Floor(rounded / StationIndexIncrement + 0.000000001)
            Dim rest As Double = Round(rounded - index * StationIndexIncrement, prec, MidpointRounding.AwayFromZero)
            Dim digits As Integer = CStr(CInt(StationIndexIncrement - 1)).Length
            Dim restText As String = rest.ToString(New String("0"c, digits) & If(prec > 0, "." & New String("0"c, prec), ""), Globalization.CultureInfo.CurrentCulture)
            Return index.ToString(Globalization.CultureInfo.InvariantCulture) & "+" & restText
        End Function
    End Class

    ''' <summary>Fits the curve at a PI: a circular arc, or a clothoid spiral in, arc and spiral out.</summary>
    Friend Class Curve
        Public ReadOnly R As Double, Ls As Double, T As Double, AzIn As Double, AzOut As Double
        Public ReadOnly Turn As Integer, Delta As Double, ThetaS As Double, Xc As Double, Yc As Double

        Public Sub New(ByVal vertex As AeccAlignmentPI, ByVal azIn As Double, ByVal azOut As Double)
            R = vertex.Radius : Ls = vertex.SpiralLength : Me.AzIn = azIn : Me.AzOut = azOut
            Dim d As Double = azOut - azIn
            While d > PI : d -= 2 * PI : End While
            While d <= -PI : d += 2 * PI : End While
            Turn = If(d >= 0, 1, -1)
            Delta = Abs(d)
            If Ls > 0 Then
                ThetaS = Ls / (2 * R)
                AeccAlignmentSpiral.Clothoid(Ls, R, Ls, Xc, Yc)
                Dim p As Double = Yc - R * (1 - Cos(ThetaS))
                Dim k As Double = Xc - R * Sin(ThetaS)
                T = (R + p) * Tan(Delta / 2) + k
            Else
                T = R * Tan(Delta / 2)
            End If
        End Sub

        Public Function Build(ByVal station As Double, ByVal e As Double, ByVal n As Double) As AeccAlignmentEntity
            If Ls = 0 Then Return New AeccAlignmentArc(station, e, n, AzIn, R, Delta, Turn)
            Dim spiralIn As New AeccAlignmentSpiral(station, e, n, AzIn, R, Ls, Turn, True)
            Dim arc As New AeccAlignmentArc(spiralIn.EndingStation, spiralIn.EndEasting, spiralIn.EndNorthing, spiralIn.EndDirection, R, Delta - 2 * ThetaS, Turn)
            Dim spiralOut As New AeccAlignmentSpiral(arc.EndingStation, arc.EndEasting, arc.EndNorthing, arc.EndDirection, R, Ls, Turn, False)
            Return New AeccAlignmentSCSGroup(spiralIn, arc, spiralOut)
        End Function
    End Class

    Public Class AeccAlignmentEntities
        Inherits AeccCollection(Of AeccAlignmentEntity)
    End Class

    Public MustInherit Class AeccAlignmentEntity
        Public ReadOnly Property Type As AeccAlignmentEntityType
        Public Property StartingStation As Double
        Public Property Length As Double
        Public Property StartEasting As Double
        Public Property StartNorthing As Double
        Public Property StartDirection As Double
        Public Property EndEasting As Double
        Public Property EndNorthing As Double
        Public Property EndDirection As Double

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal type As AeccAlignmentEntityType, ByVal station As Double, ByVal e As Double, ByVal n As Double, ByVal direction As Double, ByVal length As Double)
            _Type = type : StartingStation = station : StartEasting = e : StartNorthing = n : StartDirection = direction : Me.Length = length
            UpdateEnd()
        End Sub

        Protected Sub UpdateEnd()
            Locate(EndingStation, _EndEasting, _EndNorthing, _EndDirection)
        End Sub

        Public ReadOnly Property EndingStation As Double
            Get
                Return StartingStation + Length
            End Get
        End Property

        Friend MustOverride Sub Locate(ByVal station As Double, ByRef e As Double, ByRef n As Double, ByRef direction As Double)

        Protected Shared Function Normalize(ByVal az As Double) As Double
            az = az Mod (2 * PI)
            Return If(az < 0, az + 2 * PI, az)
        End Function
    End Class

    Public Class AeccAlignmentTangent
        Inherits AeccAlignmentEntity
        ''' <summary>The PI this tangent runs into.</summary>
        Public ReadOnly Property PINorthing As Double
        Public ReadOnly Property PIEasting As Double

        Friend Sub New(ByVal station As Double, ByVal length As Double, ByVal direction As Double, ByVal e As Double, ByVal n As Double, ByVal piN As Double, ByVal piE As Double)
            MyBase.New(AeccAlignmentEntityType.aeccTangent, station, e, n, direction, length)
            PINorthing = piN : PIEasting = piE
        End Sub

        Public ReadOnly Property Direction As Double
            Get
                Return StartDirection
            End Get
        End Property

        Friend Overrides Sub Locate(ByVal station As Double, ByRef e As Double, ByRef n As Double, ByRef direction As Double)
            Dim l As Double = station - StartingStation
            e = StartEasting + l * Sin(StartDirection)
            n = StartNorthing + l * Cos(StartDirection)
            direction = StartDirection
        End Sub
    End Class

    Public Class AeccAlignmentArc
        Inherits AeccAlignmentEntity
        Public ReadOnly Property Radius As Double
        ''' <summary>Central angle in radians.</summary>
        Public ReadOnly Property Delta As Double
        Public ReadOnly Property Clockwise As Boolean
        Public ReadOnly Property CenterEasting As Double
        Public ReadOnly Property CenterNorthing As Double

        Friend Sub New(ByVal station As Double, ByVal e As Double, ByVal n As Double, ByVal direction As Double, ByVal radius As Double, ByVal delta As Double, ByVal turn As Integer)
            MyBase.New(AeccAlignmentEntityType.aeccArc, station, e, n, direction, 0)
            _Radius = radius : _Delta = delta : _Clockwise = turn > 0
            _CenterEasting = e + turn * radius * Cos(direction)
            _CenterNorthing = n - turn * radius * Sin(direction)
            Length = radius * delta
            UpdateEnd()
        End Sub

        ''' <summary>The spiral-curve-spiral group the arc belongs to, if any.</summary>
        Friend Property Group As AeccAlignmentSCSGroup

        ''' <summary>The turn between the tangents either side of the curve: the arc's Delta, plus
        ''' both spirals' Deltas in a spiral-curve-spiral group.</summary>
        Public ReadOnly Property DeflectedAngle As Double
            Get
                If Group Is Nothing Then Return Delta
                Return Delta + Group.SpiralIn.Delta + Group.SpiralOut.Delta
            End Get
        End Property

        Public ReadOnly Property ExternalTangent As Double
            Get
                Return Radius * Tan(Delta / 2)
            End Get
        End Property

        Friend Overrides Sub Locate(ByVal station As Double, ByRef e As Double, ByRef n As Double, ByRef direction As Double)
            If Radius = 0 Then Return
            Dim turn As Integer = If(Clockwise, 1, -1)
            direction = Normalize(StartDirection + turn * (station - StartingStation) / Radius)
            e = CenterEasting - turn * Radius * Cos(direction)
            n = CenterNorthing + turn * Radius * Sin(direction)
        End Sub
    End Class

    ''' <summary>A clothoid between a tangent (radius infinite) and an arc of radius R.</summary>
    Public Class AeccAlignmentSpiral
        Inherits AeccAlignmentEntity
        Private ReadOnly _r As Double, _turn As Integer, _entering As Boolean

        Friend Sub New(ByVal station As Double, ByVal e As Double, ByVal n As Double, ByVal direction As Double, ByVal radius As Double, ByVal length As Double, ByVal turn As Integer, ByVal entering As Boolean)
            MyBase.New(AeccAlignmentEntityType.aeccSpiral, station, e, n, direction, 0)
            _r = radius : _turn = turn : _entering = entering
            Me.Length = length
            UpdateEnd()
        End Sub

        ''' <summary>The spiral's own angle, Ls / 2R.</summary>
        Public ReadOnly Property Delta As Double
            Get
                Return Length / (2 * _r)
            End Get
        End Property

        Public ReadOnly Property TotalX As Double
            Get
                Dim x, y As Double
                Clothoid(Length, _r, Length, x, y)
                Return x
            End Get
        End Property

        Public ReadOnly Property TotalY As Double
            Get
                Dim x, y As Double
                Clothoid(Length, _r, Length, x, y)
                Return y
            End Get
        End Property

        Public ReadOnly Property LongTangent As Double
            Get
                Return TotalX - TotalY / Tan(Delta)
            End Get
        End Property

        Public ReadOnly Property ShortTangent As Double
            Get
                Return TotalY / Sin(Delta)
            End Get
        End Property

        ''' <summary>Local coordinates at distance l from the tangent end, by Simpson's rule.</summary>
        Friend Shared Sub Clothoid(ByVal l As Double, ByVal r As Double, ByVal ls As Double, ByRef x As Double, ByRef y As Double)
            Const steps As Integer = 200
            x = 0 : y = 0
            Dim h As Double = l / steps
            For i As Integer = 0 To steps
                Dim s As Double = i * h
                Dim w As Double = If(i = 0 OrElse i = steps, 1, If(i Mod 2 = 1, 4, 2))
                Dim a As Double = s * s / (2 * r * ls)
                x += w * Cos(a) : y += w * Sin(a)
            Next
            x *= h / 3 : y *= h / 3
        End Sub

        Friend Overrides Sub Locate(ByVal station As Double, ByRef e As Double, ByRef n As Double, ByRef direction As Double)
            If _r = 0 Then Return
            Dim x, y As Double
            If _entering Then
                Dim l As Double = station - StartingStation
                Clothoid(l, _r, Length, x, y)
                e = StartEasting + x * Sin(StartDirection) + _turn * y * Cos(StartDirection)
                n = StartNorthing + x * Cos(StartDirection) - _turn * y * Sin(StartDirection)
                direction = Normalize(StartDirection + _turn * l * l / (2 * _r * Length))
            Else
                ' Laid back from the tangent end, where the start is at (TotalX, TotalY).
                Dim azOut As Double = Normalize(StartDirection + _turn * Delta)
                Dim xs, ys As Double
                Clothoid(Length, _r, Length, xs, ys)
                Dim endE As Double = StartEasting + xs * Sin(azOut) - _turn * ys * Cos(azOut)
                Dim endN As Double = StartNorthing + xs * Cos(azOut) + _turn * ys * Sin(azOut)
                Dim l As Double = EndingStation - station
                Clothoid(l, _r, Length, x, y)
                e = endE - x * Sin(azOut) + _turn * y * Cos(azOut)
                n = endN - x * Cos(azOut) - _turn * y * Sin(azOut)
                direction = Normalize(azOut - _turn * l * l / (2 * _r * Length))
            End If
        End Sub
    End Class

    Public Class AeccAlignmentSCSGroup
        Inherits AeccAlignmentEntity
        Public ReadOnly Property SpiralIn As AeccAlignmentSpiral
        Public ReadOnly Property Arc As AeccAlignmentArc
        Public ReadOnly Property SpiralOut As AeccAlignmentSpiral

        Friend Sub New(ByVal spiralIn As AeccAlignmentSpiral, ByVal arc As AeccAlignmentArc, ByVal spiralOut As AeccAlignmentSpiral)
            MyBase.New(AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup, spiralIn.StartingStation, spiralIn.StartEasting, spiralIn.StartNorthing, spiralIn.StartDirection, 0)
            _SpiralIn = spiralIn : _Arc = arc : _SpiralOut = spiralOut
            arc.Group = Me
            Length = spiralIn.Length + arc.Length + spiralOut.Length
            UpdateEnd()
        End Sub

        Friend Overrides Sub Locate(ByVal station As Double, ByRef e As Double, ByRef n As Double, ByRef direction As Double)
            If _SpiralOut Is Nothing Then Return
            Dim part As AeccAlignmentEntity = If(station <= _SpiralIn.EndingStation, _SpiralIn, If(station <= _Arc.EndingStation, CType(_Arc, AeccAlignmentEntity), _SpiralOut))
            part.Locate(station, e, n, direction)
        End Sub
    End Class

    ''' <summary>Declared for the extractors' Select Case; the drawing file fits no such group.</summary>
    Public MustInherit Class AeccAlignmentSCGroup
        Inherits AeccAlignmentEntity
        Public ReadOnly Property SpiralIn As AeccAlignmentSpiral
        Public ReadOnly Property ArcOut As AeccAlignmentArc
    End Class

    ''' <summary>Declared for the extractors' Select Case; the drawing file fits no such group.</summary>
    Public MustInherit Class AeccAlignmentCSGroup
        Inherits AeccAlignmentEntity
        Public ReadOnly Property ArcIn As AeccAlignmentArc
        Public ReadOnly Property SpiralOut As AeccAlignmentSpiral
    End Class

    Public Class AeccAlignmentStation
        Public Property Station As Double
        Public Property GeometryPointType As AeccGeometryPointType
        Public Property Easting As Double
        Public Property Northing As Double
    End Class

    Public Class AeccAlignmentStations
        Inherits AeccCollection(Of AeccAlignmentStation)
        Friend Sub New(ByVal points As IList(Of AeccAlignmentStation))
            MyBase.New()
            For Each p As AeccAlignmentStation In points
                Add(p)
            Next
        End Sub
    End Class

End Namespace
