' Checks that appending to a report whose folder does not exist returns non-empty, non-numeric
' text instead of a result.
Imports Xunit

Public Class ReportWriterTests

    <Fact>
    Public Sub AppendToAReportThatCannotBeOpenedReturnsTheOpenError()
        OpenDrawing("drawing.xml")
        ' The random GUID folder is never created here, so the report file at this path cannot be
        ' opened.
        Dim missing As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Rel.xls")
        Dim result As String = Global.C3DDLL.C3DDLL.ReportWriter.AppendReportVerticalPorEstaca(Nothing, 0, 100, missing, 4)
        Assert.False(IsNumeric(result))
        Assert.NotEqual("", result)
    End Sub

End Class
