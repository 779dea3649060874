' Stand-in for the CAD host (AutoCAD and Civil 3D's COM and .NET APIs): what the Notas de Serviço
' report asks beyond the rest. The command line's entity pick (answered with the entity's name on
' standard input), object ids, the drawing's abbreviation settings (read from the drawing file),
' the COM interfaces the report names, the roadway document's subassemblies and their links'
' codes, and a sample line's section of the ground. The stand-in has no surfaces: a section is the
' alignment's existing-ground profile at the sample line's station, level across the sample line
' group's swath.
Imports System.Runtime.CompilerServices
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Structure ObjectId
        Public ReadOnly Property OldIdPtr As IntPtr
        Public Sub New(ByVal id As IntPtr)
            OldIdPtr = id
        End Sub
    End Structure
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Partial Public Class Document
        Public ReadOnly Property Editor As New EditorInput.Editor()
    End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput

    ''' <summary>
    ''' Only OK and Cancel, unlike AutoCAD's PromptStatus, which also has None, Error and Keyword
    ''' among others; GetEntity here never returns any other status.
    ''' </summary>
    Public Enum PromptStatus
        OK
        Cancel
    End Enum

    Public Class PromptEntityOptions
        Public ReadOnly Property Message As String
        Public Property RejectMessage As String = ""

        Public Sub New(ByVal message As String)
            Me.Message = message
        End Sub

        Public Sub SetRejectMessage(ByVal message As String)
            RejectMessage = message
        End Sub

        ''' <summary>Corridors are the only entities the stand-in lets one pick.</summary>
        Public Sub AddAllowedClass(ByVal type As Type, ByVal exactMatch As Boolean)
        End Sub
    End Class

    Public Class PromptEntityResult
        Public Property Status As PromptStatus
        Public Property ObjectId As ObjectId
    End Class

    ''' <summary>The command line: prompts go to standard output, answers come from standard input.</summary>
    Public Class Editor
        Public Sub WriteMessage(ByVal format As String, ByVal ParamArray args() As Object)
            Console.Write(format, args)
        End Sub

        ''' <summary>Answered with a corridor's name; an empty answer or the end of input cancels.</summary>
        Public Function GetEntity(ByVal options As PromptEntityOptions) As PromptEntityResult
            ' Unlike AutoCAD, where the user picks on screen and the reject message answers a pick
            ' of a class that is not allowed, here any trimmed name that matches no corridor shows
            ' the reject message and asks again. The loop ends only on a match (the first corridor
            ' with that name), on a blank answer or at the end of input.
            Do
                Console.Write(options.Message)
                Dim name As String = Console.ReadLine()
                If String.IsNullOrWhiteSpace(name) Then Return New PromptEntityResult With {.Status = PromptStatus.Cancel}
                For Each c As AeccCorridor In Autodesk.AECC.Interop.UiRoadway.AeccRoadwayDocument.Active.Corridors
                    If c.Name = name.Trim() Then Return New PromptEntityResult With {.Status = PromptStatus.OK, .ObjectId = New ObjectId(New IntPtr(c.ObjectID))}
                Next
                Console.Write(options.RejectMessage)
            Loop
        End Function
    End Class

End Namespace

Namespace Autodesk.Civil.DatabaseServices
    ''' <summary>The managed corridor class, named when picking; the drawing's corridors are AeccCorridor.</summary>
    Public Class Corridor
    End Class
End Namespace

Namespace Autodesk.Civil.ApplicationServices
    Public NotInheritable Class CivilApplication
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property ActiveDocument As CivilDocument = New CivilDocument()
    End Class

    Public Class CivilDocument
        Public ReadOnly Property Settings As New Settings.SettingsRoot()
    End Class
End Namespace

Namespace Autodesk.Civil.Settings

    Public Enum AbbreviationAlignmentType
        StartDirection
        geoPCPoint
        geoPTPoint
        geoPCCPoint
        geoPCRPoint
        geoTSPoint
        geoSTPoint
        geoCSPoint
        geoSCPoint
    End Enum

    Public Enum AbbreviationProfileType
        geoPVCPoint
        geoPVTPoint
    End Enum

    Public Class SettingsRoot
        Public ReadOnly Property DrawingSettings As New SettingsDrawing()
    End Class

    Public Class SettingsDrawing
        ''' <summary>The open drawing's, as its file gives them.</summary>
        Public ReadOnly Property AbbreviationsSettings As SettingsAbbreviation
            Get
                Return Autodesk.AECC.Interop.UiRoadway.AeccRoadwayDocument.Active.AbbreviationsSettings
            End Get
        End Property
    End Class

    Public Class SettingsAbbreviation
        Public Property AlignmentGeoPointText As New SettingsAbbreviationAlignment()
        Public Property Profile As New SettingsAbbreviationProfile()
    End Class

    ''' <summary>Each geometry point's label, an attribute of the drawing file named after its type.</summary>
    Public Class SettingsAbbreviationAlignment
        Public Property geoPCPoint As String
        Public Property geoPTPoint As String
        Public Property geoPCCPoint As String
        Public Property geoPCRPoint As String
        Public Property geoTSPoint As String
        Public Property geoSTPoint As String
        Public Property geoCSPoint As String
        Public Property geoSCPoint As String

        Public Function GetAlignmentAbbreviation(ByVal type As AbbreviationAlignmentType) As String
            Return CallByName(Me, type.ToString(), CallType.Get)
        End Function
    End Class

    Public Class SettingsAbbreviationProfile
        Public Property geoPVCPoint As String
        Public Property geoPVTPoint As String

        Public Function GetProfileAbbreviation(ByVal type As AbbreviationProfileType) As String
            Return CallByName(Me, type.ToString(), CallType.Get)
        End Function
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.UiLand
    Partial Public Class AeccDocument
        Public Property AbbreviationsSettings As New Autodesk.Civil.Settings.SettingsAbbreviation()
    End Class
End Namespace

Namespace Autodesk.AECC.Interop.UiRoadway
    Partial Public Class AeccRoadwayDocument
        ''' <summary>The subassemblies of all the document's assemblies.</summary>
        Public ReadOnly Property Subassemblies As IEnumerable(Of AeccSubassembly)
            Get
                Return Assemblies.SelectMany(Function(a) a.Subassemblies)
            End Get
        End Property
    End Class
End Namespace

Namespace Autodesk.AECC.Interop.Roadway

    Public Interface IAeccCorridor
        Function Name() As String
        Function Baselines() As AeccBaselines
    End Interface

    Partial Public Class AeccCorridor
        Implements IAeccCorridor

        ''' <summary>The corridor's identity in this session.</summary>
        Public ReadOnly Property ObjectID As Integer
            Get
                ' Unlike Civil 3D, where ObjectID is the object's id in the drawing database, this
                ' is the runtime's identity hash of the instance. It holds only for this process,
                ' and GetEntity passes it on as the ObjectId's OldIdPtr.
                Return RuntimeHelpers.GetHashCode(Me)
            End Get
        End Property

        Private Function IAeccCorridor_Name() As String Implements IAeccCorridor.Name
            Return Name
        End Function

        Private Function IAeccCorridor_Baselines() As AeccBaselines Implements IAeccCorridor.Baselines
            Return Baselines
        End Function
    End Class

    Public Interface IAeccBaseline
        Function Alignment() As AeccAlignment
        Function Profile() As AeccProfile
        Function BaselineRegions() As AeccBaselineRegions
        Default ReadOnly Property Item(ByVal station As Double) As AeccAppliedAssembly
    End Interface

    Partial Public Class AeccBaseline
        Implements IAeccBaseline

        Private Function IAeccBaseline_Alignment() As AeccAlignment Implements IAeccBaseline.Alignment
            Return Alignment
        End Function

        Private Function IAeccBaseline_Profile() As AeccProfile Implements IAeccBaseline.Profile
            Return Profile
        End Function

        Private Function IAeccBaseline_BaselineRegions() As AeccBaselineRegions Implements IAeccBaseline.BaselineRegions
            Return BaselineRegions
        End Function

        Private ReadOnly Property IAeccBaseline_Item(ByVal station As Double) As AeccAppliedAssembly Implements IAeccBaseline.Item
            Get
                Return Item(station)
            End Get
        End Property
    End Class

    Partial Public Class AeccRoadwayLink
        Public Function RoadwayCodes() As List(Of String)
            ' Civil 3D gives all of a link's codes; this stub gives a list holding just its one
            ' Code.
            Return New List(Of String) From {Code}
        End Function
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Land

    Public Interface IAeccAlignment
    End Interface

    Partial Public Class AeccAlignment
        Implements IAeccAlignment
    End Class

    Public Interface IAeccSampleLineGroup
        Function SampleLines() As AeccSampleLines
        Function Parent() As AeccAlignment
    End Interface

    ''' <summary>The swath widths give the extent of its sample lines' sections.</summary>
    Partial Public Class AeccSampleLineGroup
        Implements IAeccSampleLineGroup
        Public Property LeftSwathWidth As Double
        Public Property RightSwathWidth As Double

        Private Function IAeccSampleLineGroup_SampleLines() As AeccSampleLines Implements IAeccSampleLineGroup.SampleLines
            Return SampleLines
        End Function

        Private Function IAeccSampleLineGroup_Parent() As AeccAlignment Implements IAeccSampleLineGroup.Parent
            Return Parent
        End Function
    End Class

    Public Interface IAeccSampleLine
        Function Station() As Double
    End Interface

    Partial Public Class AeccSampleLine
        Implements IAeccSampleLine, IDrawingObject

        ''' <summary>A sample line's first section is the ground of its group's alignment.</summary>
        Public Sub Loaded(ByVal parent As Object) Implements IDrawingObject.Loaded
            Sections.Insert(0, New AeccGroundSection(Me, parent))
        End Sub

        Private Function IAeccSampleLine_Station() As Double Implements IAeccSampleLine.Station
            Return Station
        End Function
    End Class

    Public Enum AeccSectionDataType
        aeccSectionDataTIN
        aeccSectionDataGridSurface
        aeccSectionDataCorridor
    End Enum

    Partial Public Interface AeccSection
        ReadOnly Property DataType As AeccSectionDataType
        ReadOnly Property Links As AeccSectionLinks
    End Interface

    ''' <summary>
    ''' The alignment's existing-ground profile at the sample line's station, level across the
    ''' group's swath: one link from the left end to the right end.
    ''' </summary>
    Friend Class AeccGroundSection
        Implements AeccSection
        Private ReadOnly _line As AeccSampleLine, _group As AeccSampleLineGroup

        Friend Sub New(ByVal line As AeccSampleLine, ByVal group As AeccSampleLineGroup)
            _line = line : _group = group
        End Sub

        Public ReadOnly Property DataType As AeccSectionDataType Implements AeccSection.DataType
            Get
                Return AeccSectionDataType.aeccSectionDataTIN
            End Get
        End Property

        Public Function ElevationAt(ByVal offset As Double) As Double Implements AeccSection.ElevationAt
            ' The offset is ignored, so every offset gives the first existing-ground profile's
            ' elevation at the sample line's station; First throws when the alignment has no such
            ' profile.
            Return _group.Parent.Profiles.First(Function(p) p.Type = AeccProfileType.aeccExistingGround).ElevationAt(_line.Station)
        End Function

        ''' <summary>
        ''' One getter serves both ElevationMin and ElevationMax, so the ground section's vertical
        ''' extent is a single elevation.
        ''' </summary>
        Public ReadOnly Property ElevationMin As Double Implements AeccSection.ElevationMin, AeccSection.ElevationMax
            Get
                Return ElevationAt(0)
            End Get
        End Property

        Public ReadOnly Property LengthLeft As Double Implements AeccSection.LengthLeft
            Get
                Return -_group.LeftSwathWidth
            End Get
        End Property

        Public ReadOnly Property LengthRight As Double Implements AeccSection.LengthRight
            Get
                Return _group.RightSwathWidth
            End Get
        End Property

        Public ReadOnly Property Links As AeccSectionLinks Implements AeccSection.Links
            Get
                Return New AeccSectionLinks From {New AeccSectionLink With {.StartPointX = LengthLeft, .StartPointY = ElevationMin, .EndPointX = LengthRight, .EndPointY = ElevationMin}}
            End Get
        End Property
    End Class

    Public Class AeccSectionLinks
        Inherits AeccCollection(Of AeccSectionLink)
    End Class

    ''' <summary>X is the offset, Y the elevation.</summary>
    Public Class AeccSectionLink
        Public Property StartPointX As Double
        Public Property StartPointY As Double
        Public Property EndPointX As Double
        Public Property EndPointY As Double
    End Class

    Public Interface IAeccSettingsDistance
        Function Unit() As AeccSettingsProperty(Of AeccCoordinateUnitType)
        Function Rounding() As AeccSettingsProperty(Of AeccRoundingType)
        Function Sign() As AeccSettingsProperty(Of AeccSignType)
    End Interface

    Partial Public Class AeccSettingsDistance
        Implements IAeccSettingsDistance

        Private Function IAeccSettingsDistance_Unit() As AeccSettingsProperty(Of AeccCoordinateUnitType) Implements IAeccSettingsDistance.Unit
            Return Unit
        End Function

        Private Function IAeccSettingsDistance_Rounding() As AeccSettingsProperty(Of AeccRoundingType) Implements IAeccSettingsDistance.Rounding
            Return Rounding
        End Function

        Private Function IAeccSettingsDistance_Sign() As AeccSettingsProperty(Of AeccSignType) Implements IAeccSettingsDistance.Sign
            Return Sign
        End Function
    End Class

    ''' <summary>Declared for an unused helper's parameters; the drawing file holds no points.</summary>
    Public MustInherit Class AeccPoint
        Public Property Northing As Double
        Public Property Easting As Double
    End Class

    Partial Public Class AeccAlignmentSpiral
        ''' <summary>The way the spiral turns: 1 to the right, -1 to the left.</summary>
        Public ReadOnly Property Direction As Integer
            Get
                Return _turn
            End Get
        End Property
    End Class

    ' Declared for the extractors' Select Case; the drawing file fits no such group.
    Public MustInherit Class AeccAlignmentCSSGroup
        Inherits AeccAlignmentEntity
        Public ReadOnly Property Arc As AeccAlignmentArc
    End Class

    Public MustInherit Class AeccAlignmentSSCGroup
        Inherits AeccAlignmentEntity
        Public ReadOnly Property Arc As AeccAlignmentArc
    End Class

    Public MustInherit Class AeccAlignmentSCSCSGroup
        Inherits AeccAlignmentEntity
        Public ReadOnly Property Arc1 As AeccAlignmentArc
    End Class

    Public MustInherit Class AeccAlignmentSCSSCSGroup
        Inherits AeccAlignmentEntity
        Public ReadOnly Property Arc1 As AeccAlignmentArc
    End Class

    Public MustInherit Class AeccAlignmentSSGroup
        Inherits AeccAlignmentEntity
        Public ReadOnly Property Spiral1 As AeccAlignmentSpiral
    End Class

    Public MustInherit Class AeccAlignmentSTGroup
        Inherits AeccAlignmentEntity
        Public ReadOnly Property SpiralIn As AeccAlignmentSpiral
    End Class

    Public MustInherit Class AeccAlignmentSTSGroup
        Inherits AeccAlignmentEntity
        Public ReadOnly Property SpiralIn As AeccAlignmentSpiral
    End Class

End Namespace
