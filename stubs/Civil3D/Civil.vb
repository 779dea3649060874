' Stand-in for the CAD host (Civil 3D's COM API): the Civil applications and documents, the
' database with its ambient settings and sites, with only the members the plug-ins call.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AECC.Interop.UiLand

    Public Class AeccApplication
        Private _acad As Object

        Public Sub Init(ByVal acadApp As Object)
            _acad = acadApp
        End Sub

        Public ReadOnly Property Path As String
            Get
                Return _acad.Path
            End Get
        End Property

        ''' <summary>The Civil document of the drawing open in the host.</summary>
        Public ReadOnly Property ActiveDocument As AeccDocument
            Get
                Dim doc As AeccDocument = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.CivilDocument
                doc.Application = Me
                Return doc
            End Get
        End Property
    End Class

    Public Class AeccDocument
        Public Property Name As String
        Public Property Application As AeccApplication
        Public Property Database As AeccDatabase = New AeccDatabase()
        Public Property AlignmentsSiteless As AeccAlignments = New AeccAlignments()
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.UiRoadway

    Public Class AeccRoadwayApplication
        Inherits Autodesk.AECC.Interop.UiLand.AeccApplication
    End Class

    Public Class AeccRoadwayDocument
        Inherits Autodesk.AECC.Interop.UiLand.AeccDocument
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Land

    ''' <summary>A COM collection: items by zero-based index or by name.</summary>
    Public Class AeccCollection(Of T)
        Inherits System.Collections.ObjectModel.Collection(Of T)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                For Each o As Object In Me
                    If o.Name = name Then Return o
                Next
                Throw New ArgumentException("No item named " & name)
            End Get
        End Property
    End Class

    Public Class AeccDatabase
        Public Property Settings As AeccSettingsRoot = New AeccSettingsRoot()
        Public Property Sites As AeccSites = New AeccSites()
    End Class

    Public Class AeccSites
        Inherits AeccCollection(Of AeccSite)
    End Class

    Public Class AeccSite
        Public Property Name As String
        Public Property Alignments As AeccAlignments = New AeccAlignments()
    End Class

    Public Enum AeccCoordinateUnitType
        aeccCoordinateUnitFoot
        aeccCoordinateUnitMeter
    End Enum

    Public Enum AeccAngleUnitType
        aeccAngleUnitDegree
        aeccAngleUnitRadian
        aeccAngleUnitGrad
    End Enum

    Public Enum AeccRoundingType
        aeccRoundingNormal
        aeccRoundingUp
        aeccRoundingTruncate
    End Enum

    Public Enum AeccSignType
        aeccSignNegative
        aeccSignAlwaysPositive
    End Enum

    Public Enum AeccFormatType
        aeccFormatDecimal
        aeccFormatDegreeMinuteSecond
    End Enum

    Public Enum AeccDirectionType
        aeccDirectionShortName
        aeccDirectionLongName
    End Enum

    Public Enum AeccCapitalizationType
        aeccCapitalizationUpperCase
        aeccCapitalizationLowerCase
    End Enum

    Public Enum AeccDirectionMeasurementType
        aeccDirectionMeasurementBearing
        aeccDirectionMeasurementAzimuthNorth
        aeccDirectionMeasurementAzimuthSouth
    End Enum

    Public Enum AeccBearingQuadrantType
        aeccBearingQuadrantNE
    End Enum

    Public Enum AeccGradeSlopeFormatType
        aeccGradeSlopeFormatPercent
        aeccGradeSlopeFormatDecimal
    End Enum

    Public Class AeccSettingsProperty(Of T)
        Public Property Value As T
        Public Sub New(ByVal value As T)
            Me.Value = value
        End Sub

        ' Compares as its Value, as the COM property's default member does.
        Public Shared Operator =(ByVal p As AeccSettingsProperty(Of T), ByVal v As T) As Boolean
            Return EqualityComparer(Of T).Default.Equals(p.Value, v)
        End Operator

        Public Shared Operator <>(ByVal p As AeccSettingsProperty(Of T), ByVal v As T) As Boolean
            Return Not p = v
        End Operator
    End Class

    Public Class AeccSettingsRoot
        Public Property DrawingSettings As AeccSettingsFeature = New AeccSettingsFeature()
        Public Property AlignmentSettings As AeccSettingsFeature = New AeccSettingsFeature()
        Public Property ProfileSettings As AeccSettingsFeature = New AeccSettingsFeature()
        Public Property SectionSettings As AeccSettingsFeature = New AeccSettingsFeature()
    End Class

    Public Class AeccSettingsFeature
        Public Property AmbientSettings As AeccSettingsAmbient = New AeccSettingsAmbient()
    End Class

    Public Class AeccSettingsAmbient
        Public Property CoordinateSettings As AeccSettingsCoordinate = New AeccSettingsCoordinate()
        Public Property DistanceSettings As AeccSettingsDistance = New AeccSettingsDistance()
        Public Property ElevationSettings As AeccSettingsElevation = New AeccSettingsElevation()
        Public Property StationSettings As AeccSettingsStation = New AeccSettingsStation()
        Public Property DirectionSettings As AeccSettingsDirection = New AeccSettingsDirection()
        Public Property AngleSettings As AeccSettingsAngle = New AeccSettingsAngle()
        Public Property GradeSlopeSettings As AeccSettingsGradeSlope = New AeccSettingsGradeSlope()
    End Class

    ''' <summary>A distance-like setting: unit, precision, rounding and sign.</summary>
    Public Class AeccSettingsDistance
        ''' <summary>
        ''' Settings the drawing file doesn't set keep these starting values, and the other settings
        ''' classes below have their own, whereas in Civil 3D every ambient setting comes from the
        ''' drawing's own saved settings.
        ''' </summary>
        Public Property Unit As New AeccSettingsProperty(Of AeccCoordinateUnitType)(AeccCoordinateUnitType.aeccCoordinateUnitMeter)
        Public Property Precision As New AeccSettingsProperty(Of Integer)(3)
        Public Property Rounding As New AeccSettingsProperty(Of AeccRoundingType)(AeccRoundingType.aeccRoundingNormal)
        Public Property Sign As New AeccSettingsProperty(Of AeccSignType)(AeccSignType.aeccSignNegative)
    End Class

    Public Class AeccSettingsCoordinate
        Inherits AeccSettingsDistance
    End Class

    Public Class AeccSettingsElevation
        Inherits AeccSettingsDistance
    End Class

    Public Class AeccSettingsStation
        Inherits AeccSettingsDistance
    End Class

    Public Class AeccSettingsAngle
        Public Property Unit As New AeccSettingsProperty(Of AeccAngleUnitType)(AeccAngleUnitType.aeccAngleUnitDegree)
        Public Property Precision As New AeccSettingsProperty(Of Integer)(4)
        Public Property Rounding As New AeccSettingsProperty(Of AeccRoundingType)(AeccRoundingType.aeccRoundingNormal)
        Public Property Format As New AeccSettingsProperty(Of AeccFormatType)(AeccFormatType.aeccFormatDegreeMinuteSecond)
        Public Property Sign As New AeccSettingsProperty(Of AeccSignType)(AeccSignType.aeccSignNegative)
    End Class

    Public Class AeccSettingsDirection
        Inherits AeccSettingsAngle
        Public Property Direction As New AeccSettingsProperty(Of AeccDirectionType)(AeccDirectionType.aeccDirectionShortName)
        Public Property Capitalization As New AeccSettingsProperty(Of AeccCapitalizationType)(AeccCapitalizationType.aeccCapitalizationUpperCase)
        Public Property MeasurementType As New AeccSettingsProperty(Of AeccDirectionMeasurementType)(AeccDirectionMeasurementType.aeccDirectionMeasurementAzimuthNorth)
        Public Property BearingQuadrant As New AeccSettingsProperty(Of AeccBearingQuadrantType)(AeccBearingQuadrantType.aeccBearingQuadrantNE)
    End Class

    Public Class AeccSettingsGradeSlope
        Public Property Format As New AeccSettingsProperty(Of AeccGradeSlopeFormatType)(AeccGradeSlopeFormatType.aeccGradeSlopeFormatPercent)
        Public Property Precision As New AeccSettingsProperty(Of Integer)(3)
        Public Property Rounding As New AeccSettingsProperty(Of AeccRoundingType)(AeccRoundingType.aeccRoundingNormal)
        Public Property Sign As New AeccSettingsProperty(Of AeccSignType)(AeccSignType.aeccSignNegative)
    End Class

End Namespace
