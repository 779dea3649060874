Imports Xunit

Public Class HorizontalTests

    <Fact>
    Public Sub HorizontalWritesInicioOnePairPerPIAndFim()
        Dim folder As String = OpenDrawing("drawing.xml")
        RunCommand("HORIZONTAL", Sub(f) Click(f, "ExecuteButton"))
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelAlinhamentoHorizontal.xls"))
        Assert.Equal("Relatório de Alinhamento Horizontal", rows(1)(0))
        Dim eixo As Integer = Array.FindIndex(rows, Function(r) r(0) = "Alinhamento: Eixo Principal")
        ' PI 1 of the drawing: (1000, 1400), radius 300, turning 53°07'48" onto the next tangent.
        Dim pi1 = rows(eixo + 6)
        Assert.Equal({"1", "Y", "1400"}, pi1.Take(3))
        Assert.Equal("53°07'48.37""", rows(eixo + 7)(3))
        Assert.Equal("1250", pi1(4))
        Assert.Equal("12+10.000", pi1(9))
        Assert.Equal("FIM", rows(eixo + 10)(0))
    End Sub

End Class
