Imports Autodesk.AECC.Interop

Namespace C3DDLL
''' <summary>
''' AutoCAD calls Initialize when it loads this assembly and calls Terminate on shutdown.
''' </summary>
Public Class DLLC3DDLLApp
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    Private Shared _aeccXApplication As UiLand.AeccApplication
    Private Shared _aeccXRoadwayApplication As UiRoadway.AeccRoadwayApplication

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Both COM objects are bound to the running AutoCAD application, and the shared fields keep
    ''' them for the whole session.
    ''' </summary>
    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        Dim acApp As Autodesk.AutoCAD.Interop.IAcadApplication = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        _aeccXApplication = New UiLand.AeccApplication()
        _aeccXApplication.Init(acApp)

        _aeccXRoadwayApplication = New UiRoadway.AeccRoadwayApplication()
        _aeccXRoadwayApplication.Init(acApp)

    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate


    End Sub

End Class
End Namespace
