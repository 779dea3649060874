' Stand-in for the CAD host (AutoCAD's and Civil 3D's COM API): the drawing objects 001's layout
' code (ExtractDataNS, montaLayout, excluiViewports) names, declared so that C3DDLL.dll builds.
' The COM entity types are interfaces, as in the interop assemblies; what the Nota de Serviço
' command draws with them is not stood in for yet.
Imports Autodesk.AECC.Interop.Land

Namespace Autodesk.AutoCAD.Interop.Common

    Public Enum AcActiveSpace
        acPaperSpace
        acModelSpace
    End Enum

    Public Enum AcPlotRotation
        ac0degrees
        ac90degrees
        ac180degrees
        ac270degrees
    End Enum

    Public Enum AcRegenType
        acActiveViewport
        acAllViewports
    End Enum

    Public Enum AcCellAlignment
        acTopRight
    End Enum

    Public Enum AcAttachmentPoint
        acAttachmentPointMiddleCenter
        acAttachmentPointMiddleRight
    End Enum

    Public Interface AcadLayout
        ReadOnly Property Document As Object
    End Interface

    Public Interface AcadPViewport
        ReadOnly Property Document As Object
        Sub Display(ByVal status As Boolean)
    End Interface

    Public Interface AcadLine
    End Interface

    Public Interface AcadCircle
    End Interface

    Public Interface AcadMText
        Property Height As Double
        Property StyleName As String
        Property AttachmentPoint As AcAttachmentPoint
        Property TextString As String
    End Interface

    Public Interface AcadTable
        Property RowHeight As Double
        Sub DeleteRows(ByVal row As Integer, ByVal rows As Integer)
        Sub ScaleEntity(ByVal basePoint As Object, ByVal factor As Double)
        Sub SetCellValue(ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
        Sub SetCellTextHeight(ByVal row As Integer, ByVal col As Integer, ByVal height As Double)
        Sub SetCellTextStyle(ByVal row As Integer, ByVal col As Integer, ByVal style As String)
        Sub SetAlignment(ByVal rowTypes As Integer, ByVal alignment As AcCellAlignment)
        Sub SetCellGridVisibility(ByVal row As Integer, ByVal col As Integer, ByVal lineTypes As Integer, ByVal visible As Boolean)
    End Interface

End Namespace

Namespace Autodesk.AutoCAD.Interop
    Partial Public Class AcadApplication
        ''' <summary>The AutoCAD COM document.</summary>
        Public ReadOnly Property ActiveDocument As Object
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class
End Namespace

Namespace Autodesk.AECC.Interop.UiLand
    Partial Public Class AeccApplication
        Public Sub ZoomWindow(ByVal lowerLeft As Object, ByVal upperRight As Object)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace

Namespace Autodesk.AECC.Interop.Land

    Partial Public Class AeccDatabase
        ''' <summary>The roadway database: the one database here holds all the settings.</summary>
        Public ReadOnly Property AeccRoadDb As AeccDatabase
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Interface AeccSectionView
        ReadOnly Property ElevationMax As Double
        ReadOnly Property ElevationMin As Double
        ReadOnly Property LengthLeft As Double
        ReadOnly Property LengthRight As Double
        Sub GetBoundingBox(ByRef minPoint As Object, ByRef maxPoint As Object)
    End Interface

    Public Interface AeccSection
        ReadOnly Property ElevationMax As Double
        ReadOnly Property ElevationMin As Double
        ReadOnly Property LengthLeft As Double
        ReadOnly Property LengthRight As Double
        Function ElevationAt(ByVal offset As Double) As Double
    End Interface

    Partial Public Class AeccSampleLine
        Public ReadOnly Property SectionViews As New List(Of AeccSectionView)()
        Public ReadOnly Property Sections As New List(Of AeccSection)()

        Public Sub GetBoundingBox(ByRef minPoint As Object, ByRef maxPoint As Object)
            Throw New NotImplementedException()
        End Sub
    End Class

End Namespace
