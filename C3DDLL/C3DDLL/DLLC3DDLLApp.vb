' When the host loads this extension, Initialize creates the Civil land and roadway COM
' application objects and binds each to the running AutoCAD application, keeping both in shared
' fields. The shared properties then reach the active document and database through those fields
' on each call, so they fail with NullReferenceException if read before Initialize has run.
' InvokeHelp finds a help topic by name through reflection.
Imports Autodesk.AECC.Interop

Namespace C3DDLL
Public Class DLLC3DDLLApp
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    Private Shared _aeccXApplication As UiLand.AeccApplication
    Private Shared _aeccXRoadwayApplication As UiRoadway.AeccRoadwayApplication

    Public Sub New()

    End Sub

    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        Dim acApp As Autodesk.AutoCAD.Interop.IAcadApplication = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        _aeccXApplication = New UiLand.AeccApplication()
        _aeccXApplication.Init(acApp)

        _aeccXRoadwayApplication = New UiRoadway.AeccRoadwayApplication()
        _aeccXRoadwayApplication.Init(acApp)

    End Sub

    ''' <summary>The Civil document of the drawing open in the host, and its database.</summary>
    Public Shared ReadOnly Property AeccXDocument As UiLand.AeccDocument
        Get
            ' Read on every access, so it returns the drawing that is active when called, not the
            ' one active at load.
            Return _aeccXApplication.ActiveDocument
        End Get
    End Property

    Public Shared ReadOnly Property AeccXDatabase As Land.AeccDatabase
        Get
            Return AeccXDocument.Database
        End Get
    End Property

    ''' <summary>The same drawing seen by the roadway application: corridors and subassemblies.</summary>
    Public Shared ReadOnly Property AeccXRoadwayDocument As UiRoadway.AeccRoadwayDocument
        Get
            Return _aeccXRoadwayApplication.ActiveDocument
        End Get
    End Property

    Public Shared ReadOnly Property AeccXRoadwayDatabase As Land.AeccDatabase
        Get
            Return AeccXRoadwayDocument.Database
        End Get
    End Property

    ''' <summary>Opens the reports' help file at the topic named by one of General's IDH_ constants.</summary>
    Public Shared Sub InvokeHelp(ByVal sTopic As String)
        ' GetField needs a public General field named exactly sTopic, and GetValue(Nothing) needs
        ' it to be Shared or Const. An unknown name makes GetField return Nothing, so the GetValue
        ' call throws.
        General.ReportsHH_hWnd = General.ReportsHtmlHelp(0, General.getReportsHelpFile(), General.HH_HELP_CONTEXT,
                                                         GetType(General).GetField(sTopic).GetValue(Nothing))
    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate


    End Sub

End Class
End Namespace
