' Stand-in for the CAD host (AutoCAD): the .NET API's runtime, application services and database,
' and the COM application object, with only the members the plug-ins call. The open drawing is
' the drawing file read by DocumentCollection.Open.
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AutoCAD.Runtime

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(ByVal globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Class Exception
        Inherits System.Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>The drawing's data: the file it was read from and the Civil document read from it.</summary>
    Public Class Database
        Public ReadOnly Property Xml As XDocument
        Public ReadOnly Property CivilDocument As Object
        Public ReadOnly Property Filename As String

        Public Sub New(ByVal fileName As String)
            Me.Filename = fileName
            Xml = XDocument.Load(fileName)
            CivilDocument = DrawingReader.Read(Xml.Root)
        End Sub

        Public Sub SaveAs(ByVal fileName As String)
            Xml.Save(fileName)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices

    Public Class Document
        Public ReadOnly Property Name As String
        Public ReadOnly Property Database As Database

        ''' <summary>Name is the drawing's full path written as on Windows, with backslashes.</summary>
        Public Sub New(ByVal fileName As String)
            Database = New Database(IO.Path.GetFullPath(fileName))
            Name = IO.Path.GetFullPath(fileName).Replace("/"c, "\"c)
        End Sub
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document

        Public Function Open(ByVal fileName As String) As Document
            MdiActiveDocument = New Document(fileName)
            Return MdiActiveDocument
        End Function
    End Class

    Public NotInheritable Class Application
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property DocumentManager As DocumentCollection = New DocumentCollection()
        Public Shared ReadOnly Property AcadApplication As Object = New Autodesk.AutoCAD.Interop.AcadApplication()

        Public Shared Function ShowModalDialog(ByVal form As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult
            Return form.ShowDialog()
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public NotInheritable Class Application
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager
            End Get
        End Property
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Interop

    Public Interface IAcadApplication
        ReadOnly Property Path As String
        Function GetInterfaceObject(ByVal progId As String) As Object
    End Interface

    ''' <summary>The host's COM application object.</summary>
    Public Class AcadApplication
        Implements IAcadApplication

        ''' <summary>The folder of the host program.</summary>
        Public ReadOnly Property Path As String Implements IAcadApplication.Path
            Get
                Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
            End Get
        End Property

        ''' <summary>Answers the Civil applications' ProgIDs the plug-ins name, as a registered install would.</summary>
        Public Function GetInterfaceObject(ByVal progId As String) As Object Implements IAcadApplication.GetInterfaceObject
            Dim app As Object
            Select Case progId
                Case "AeccXUiLand.AeccApplication.10.4", "AeccXUiLand.AeccApplication.6.0" : app = New Autodesk.AECC.Interop.UiLand.AeccApplication()
                Case "AeccXUiRoadway.AeccRoadwayApplication.10.4" : app = New Autodesk.AECC.Interop.UiRoadway.AeccRoadwayApplication()
                Case Else : Throw New System.Runtime.InteropServices.COMException("Problem in loading application " & progId)
            End Select
            app.Init(Me)
            Return app
        End Function
    End Class

End Namespace
