' Stand-in for the CAD host (AutoCAD's COM API and Civil 3D's application): the document's layouts
' and what the Nota de Serviço command draws on them. The drawing file keeps them in its Layouts
' element: one AcadLayout element per layout, Model first, each holding its entities as elements
' whose attributes are their properties (points as "x,y,z"). What the code adds goes there, so SAVE
' writes it out with the drawing, and a saved drawing opens with its layouts.
Imports System.Xml
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common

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

    ''' <summary>An object of the drawing: its element in the drawing file.</summary>
    Public Class AcadEntity
        Friend ReadOnly E As XElement

        Friend Sub New(ByVal e As XElement)
            Me.E = e
        End Sub

        Friend Shared Function Pt(ByVal p As Object) As String
            ' Coordinates are written rounded to six decimals, so a point read back from the
            ' drawing file can differ slightly from the one passed in, unlike AutoCAD, which keeps
            ' full double precision.
            Return String.Join(",", CType(p, Double()).Select(Function(d) XmlConvert.ToString(Math.Round(d, 6))))
        End Function

        ''' <summary>The document holding it: the one drawing open.</summary>
        Public ReadOnly Property Document As Object
            Get
                Return Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument
            End Get
        End Property

        Public Sub Delete()
            E.Remove()
        End Sub
    End Class

    ''' <summary>A layout prints on the full-bleed A4 sheet of its plot device, which has no margins.</summary>
    Public Class AcadLayout
        Inherits AcadEntity

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return E.@Name
            End Get
        End Property

        Public Property ConfigName As String
            Get
                Return E.@ConfigName
            End Get
            Set(ByVal value As String)
                E.@ConfigName = value
            End Set
        End Property

        Public ReadOnly Property CanonicalMediaName As String
            Get
                Return E.@CanonicalMediaName
            End Get
        End Property

        Public Property PlotRotation As AcPlotRotation
            Get
                Return [Enum].Parse(GetType(AcPlotRotation), E.@PlotRotation)
            End Get
            Set(ByVal value As AcPlotRotation)
                E.@PlotRotation = value.ToString()
            End Set
        End Property

        ''' <summary>
        ''' Margins are zero here whatever the layout's ConfigName or media, whereas AutoCAD reports
        ''' the printable margins of the layout's plot device and paper.
        ''' </summary>
        Public Sub GetPaperMargins(ByRef lowerLeft As Object, ByRef upperRight As Object)
            lowerLeft = New Double() {0, 0}
            upperRight = New Double() {0, 0}
        End Sub
    End Class

    Public Class AcadLayouts
        Private ReadOnly _e As XElement

        Friend Sub New(ByVal e As XElement)
            _e = e
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _e.Elements().Count()
            End Get
        End Property

        ''' <summary>By zero-based index or by name.</summary>
        Default Public ReadOnly Property Item(ByVal index As Object) As AcadLayout
            Get
                If TypeOf index Is String Then Return New AcadLayout(_e.Elements().First(Function(l) l.@Name = index))
                Return New AcadLayout(_e.Elements().ElementAt(index))
            End Get
        End Property

        Public Function Add(ByVal name As String) As AcadLayout
            ' A new layout always gets this A4 media and no rotation, and it has no ConfigName
            ' until one is set, whereas AutoCAD takes a new layout's plot settings from the
            ' drawing's page setup defaults.
            Dim l As XElement = <AcadLayout Name=<%= name %> CanonicalMediaName="ISO_full_bleed_A4_(297.00_x_210.00_MM)" PlotRotation="ac0degrees"/>
            _e.Add(l)
            Return New AcadLayout(l)
        End Function
    End Class

    ''' <summary>A layout's space: Model's is model space, a paper layout's its paper space.</summary>
    Public Class AcadBlock
        Inherits AcadEntity

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return E.Elements().Count()
            End Get
        End Property

        Private Function Added(ByVal entity As XElement) As XElement
            E.Add(entity)
            Return entity
        End Function

        Public Function AddPViewport(ByVal center As Object, ByVal width As Double, ByVal height As Double) As AcadPViewport
            Return New AcadPViewport(Added(<AcadPViewport Center=<%= Pt(center) %> Width=<%= width %> Height=<%= height %>/>))
        End Function

        Public Function AddTable(ByVal insertionPoint As Object, ByVal rows As Integer, ByVal columns As Integer, ByVal rowHeight As Double, ByVal columnWidth As Double) As AcadTable
            Return New AcadTable(Added(<AcadTable InsertionPoint=<%= Pt(insertionPoint) %> Rows=<%= rows %> Columns=<%= columns %>
                                           RowHeight=<%= rowHeight %> ColumnWidth=<%= columnWidth %>/>))
        End Function

        Public Function AddMText(ByVal insertionPoint As Object, ByVal width As Double, ByVal text As String) As AcadMText
            Return New AcadMText(Added(<AcadMText InsertionPoint=<%= Pt(insertionPoint) %> Width=<%= width %> TextString=<%= text %>/>))
        End Function

        Public Function AddLine(ByVal startPoint As Object, ByVal endPoint As Object) As AcadLine
            Return New AcadLine(Added(<AcadLine StartPoint=<%= Pt(startPoint) %> EndPoint=<%= Pt(endPoint) %>/>))
        End Function

        Public Function AddCircle(ByVal center As Object, ByVal radius As Double) As AcadCircle
            Return New AcadCircle(Added(<AcadCircle Center=<%= Pt(center) %> Radius=<%= radius %>/>))
        End Function

        Public Function InsertBlock(ByVal insertionPoint As Object, ByVal name As String, ByVal xScale As Double, ByVal yScale As Double,
                                    ByVal zScale As Double, ByVal rotation As Double) As AcadEntity
            Return New AcadEntity(Added(<AcadBlockReference Name=<%= name %> InsertionPoint=<%= Pt(insertionPoint) %> XScaleFactor=<%= xScale %>
                                            YScaleFactor=<%= yScale %> ZScaleFactor=<%= zScale %> Rotation=<%= rotation %>/>))
        End Function
    End Class

    ''' <summary>ViewCenter is the model-space point at its centre; CustomScale paper units per drawing unit.</summary>
    Public Class AcadPViewport
        Inherits AcadEntity

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub Display(ByVal status As Boolean)
            E.SetAttributeValue("ViewportOn", status)
        End Sub

        Public WriteOnly Property CustomScale As Double
            Set(ByVal value As Double)
                E.SetAttributeValue("CustomScale", value)
            End Set
        End Property

        Public WriteOnly Property DisplayLocked As Boolean
            Set(ByVal value As Boolean)
                E.SetAttributeValue("DisplayLocked", value)
            End Set
        End Property

        ''' <summary>Centres the view on the window, at the largest scale that shows it whole.</summary>
        Friend Sub Zoom(ByVal lowerLeft As Double(), ByVal upperRight As Double())
            E.SetAttributeValue("ViewCenter", Pt(New Double() {(lowerLeft(0) + upperRight(0)) / 2, (lowerLeft(1) + upperRight(1)) / 2, 0}))
            CustomScale = Math.Min(CDbl(E.Attribute("Width")) / (upperRight(0) - lowerLeft(0)), CDbl(E.Attribute("Height")) / (upperRight(1) - lowerLeft(1)))
        End Sub
    End Class

    Public Class AcadLine
        Inherits AcadEntity

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class

    Public Class AcadCircle
        Inherits AcadEntity

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class

    Public Class AcadMText
        Inherits AcadEntity

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public WriteOnly Property Height As Double
            Set(ByVal value As Double)
                E.SetAttributeValue("Height", value)
            End Set
        End Property

        Public WriteOnly Property StyleName As String
            Set(ByVal value As String)
                E.@StyleName = value
            End Set
        End Property

        Public WriteOnly Property AttachmentPoint As AcAttachmentPoint
            Set(ByVal value As AcAttachmentPoint)
                E.@AttachmentPoint = value.ToString()
            End Set
        End Property

        Public WriteOnly Property TextString As String
            Set(ByVal value As String)
                E.@TextString = value
            End Set
        End Property
    End Class

    ''' <summary>Cells are Cell elements by row and column; alignment and grid lines are dropped.</summary>
    Public Class AcadTable
        Inherits AcadEntity

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Private Function Cell(ByVal row As Integer, ByVal col As Integer) As XElement
            Dim c As XElement = E.Elements("Cell").FirstOrDefault(Function(x) CInt(x.Attribute("Row")) = row AndAlso CInt(x.Attribute("Column")) = col)
            If c Is Nothing Then
                c = <Cell Row=<%= row %> Column=<%= col %>/>
                E.Add(c)
            End If
            Return c
        End Function

        Public WriteOnly Property RowHeight As Double
            Set(ByVal value As Double)
                E.SetAttributeValue("RowHeight", value)
            End Set
        End Property

        Public Sub DeleteRows(ByVal row As Integer, ByVal rows As Integer)
            E.Elements("Cell").Where(Function(c) CInt(c.Attribute("Row")) >= row AndAlso CInt(c.Attribute("Row")) < row + rows).Remove()
            For Each c As XElement In E.Elements("Cell").Where(Function(x) CInt(x.Attribute("Row")) >= row + rows)
                c.SetAttributeValue("Row", CInt(c.Attribute("Row")) - rows)
            Next
            E.SetAttributeValue("Rows", CInt(E.Attribute("Rows")) - rows)
        End Sub

        ''' <summary>Scales about the base point: the insertion point moves, heights and widths scale.</summary>
        Public Sub ScaleEntity(ByVal basePoint As Object, ByVal factor As Double)
            Dim b As Double() = basePoint
            Dim p As Double() = E.@InsertionPoint.Split(","c).Select(Function(v) XmlConvert.ToDouble(v)).ToArray()
            E.@InsertionPoint = Pt(p.Select(Function(v, k) b(k) + (v - b(k)) * factor).ToArray())
            ' Only the insertion point, row height and column width are scaled, so text heights
            ' set by SetCellTextHeight keep their values, whereas AutoCAD scales a table's text
            ' along with the rest of it.
            E.SetAttributeValue("RowHeight", CDbl(E.Attribute("RowHeight")) * factor)
            E.SetAttributeValue("ColumnWidth", CDbl(E.Attribute("ColumnWidth")) * factor)
        End Sub

        Public Sub SetCellValue(ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
            Cell(row, col).@Value = CStr(value)
        End Sub

        Public Sub SetCellTextHeight(ByVal row As Integer, ByVal col As Integer, ByVal height As Double)
            Cell(row, col).SetAttributeValue("TextHeight", height)
        End Sub

        Public Sub SetCellTextStyle(ByVal row As Integer, ByVal col As Integer, ByVal style As String)
            Cell(row, col).@TextStyle = style
        End Sub

        Public Sub SetAlignment(ByVal rowTypes As Integer, ByVal alignment As AcCellAlignment)
        End Sub

        Public Sub SetCellGridVisibility(ByVal row As Integer, ByVal col As Integer, ByVal lineTypes As Integer, ByVal visible As Boolean)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Interop
    Partial Public Class AcadApplication
        Private _doc As AcadDocument

        ''' <summary>The COM document of the drawing open in the host.</summary>
        Public ReadOnly Property ActiveDocument As Object
            Get
                Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
                If _doc Is Nothing OrElse _doc.Db IsNot db Then _doc = New AcadDocument(db)
                Return _doc
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The COM document. Model is the active layout until another is made active. ActiveSpace is
    ''' model space on Model and paper space on any other layout; PaperSpace is the last paper layout
    ''' made active (or the first). The active viewport is the last one on the active layout.
    ''' </summary>
    Public Class AcadDocument
        Friend ReadOnly Db As Database
        Private ReadOnly _layouts As XElement
        Private _active As XElement, _paper As XElement
        ''' <summary>
        ''' The value is only stored and nothing here reads it, whereas in AutoCAD setting it on a
        ''' paper layout switches between paper space and model space through a viewport.
        ''' </summary>
        Public Property MSpace As Boolean

        Friend Sub New(ByVal db As Database)
            Me.Db = db
            _layouts = db.CivilDocument.Layouts
            If _layouts Is Nothing Then
                ' A drawing file without a Layouts element gets only Model here, so PaperSpace
                ' fails until a layout is added, whereas an AutoCAD drawing always has at least
                ' one paper layout besides Model.
                _layouts = <Layouts><AcadLayout Name="Model" PlotRotation="ac0degrees"/></Layouts>
                db.Xml.Root.Add(_layouts)
                db.CivilDocument.Layouts = _layouts
            End If
            ' Every newly opened drawing starts on Model here, whatever layout was active when it
            ' was saved, whereas AutoCAD reopens a drawing on its saved current layout.
            _active = Model
        End Sub

        Private ReadOnly Property Model As XElement
            Get
                Return _layouts.Elements().First()
            End Get
        End Property

        Public ReadOnly Property Layouts As AcadLayouts
            Get
                Return New AcadLayouts(_layouts)
            End Get
        End Property

        Public Property ActiveLayout As Object
            Get
                Return New AcadLayout(_active)
            End Get
            Set(ByVal value As Object)
                _active = CType(value, AcadLayout).E
                If _active IsNot Model Then _paper = _active
            End Set
        End Property

        Public Property ActiveSpace As AcActiveSpace
            Get
                Return If(_active Is Model, AcActiveSpace.acModelSpace, AcActiveSpace.acPaperSpace)
            End Get
            Set(ByVal value As AcActiveSpace)
                _active = If(value = AcActiveSpace.acModelSpace, Model, PaperSpace.E)
            End Set
        End Property

        Public ReadOnly Property PaperSpace As AcadBlock
            Get
                Return New AcadBlock(If(_paper, _layouts.Elements().ElementAt(1)))
            End Get
        End Property

        Public ReadOnly Property ModelSpace As AcadBlock
            Get
                Return New AcadBlock(Model)
            End Get
        End Property

        Public ReadOnly Property ActivePViewport As AcadPViewport
            Get
                Return New AcadPViewport(_active.Elements("AcadPViewport").Last())
            End Get
        End Property

        ''' <summary>Nothing is displayed here, so there is nothing to regenerate.</summary>
        Public Sub Regen(ByVal type As AcRegenType)
        End Sub

        ''' <summary>The one drawing open is always the active one.</summary>
        Public Sub Activate()
        End Sub
    End Class
End Namespace

Namespace Autodesk.AECC.Interop.UiLand
    Partial Public Class AeccApplication
        Public Sub ZoomWindow(ByVal lowerLeft As Object, ByVal upperRight As Object)
            ' The zoom always goes to the last viewport of the active layout, whatever MSpace or
            ' DisplayLocked say, whereas in AutoCAD a zoom in paper space with MSpace off changes
            ' the paper space view rather than a viewport.
            CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument, Autodesk.AutoCAD.Interop.AcadDocument).ActivePViewport.Zoom(lowerLeft, upperRight)
        End Sub
    End Class

    Partial Public Class AeccDocument
        ''' <summary>The drawing file's Layouts element, kept as it is (see Autodesk.AutoCAD.Interop.AcadDocument).</summary>
        Public Property Layouts As XElement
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

End Namespace
