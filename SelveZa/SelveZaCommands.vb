''' <summary>The command the host runs to open the Notas de Serviço form.</summary>
Public Class SelveZaCommands
    <Autodesk.AutoCAD.Runtime.CommandMethod("SELVEZA")>
    Public Shared Sub NotasServico()
        ReportForm_NotasServico.Run()
    End Sub
End Class
