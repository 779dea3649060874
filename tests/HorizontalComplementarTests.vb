Imports Xunit

Public Class HorizontalComplementarTests

    <Fact>
    Public Sub HorizontalComplementarWritesArcAndSpiralElementsPerCurve()
        Dim folder As String = OpenDrawing("drawing.xml")
        RunCommand("HORIZONTALCOMPLEMENTAR", Sub(f) Click(f, "ExecuteButton"))
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelAlinhamentoHorizontalComplementar.xls"))
        Assert.Equal("Relatório de Alinhamento Horizontal Complementar", rows(1)(0))
        Dim eixo As Integer = Array.FindIndex(rows, Function(r) r(0) = "Alinhamento: Eixo Principal")
        ' Curve 1 at PI (1000, 1400): north (az 0) onto az 53.130°, R 300, no spirals.
        ' T = 300 tan(26.565°) = 150, D = 300 × 0.927295 = 278.189.
        Dim c1 = rows(eixo + 4)
        Assert.Equal({"1", "53°07'48.37"""}, c1.Take(2))
        Assert.Equal({"300", "53°07'48.37""", "150"}, c1.Skip(9).Take(3))
        Assert.Equal(278.189, CDbl(c1(12)), 3)
        ' Curve 2 at PI (1400, 1700): az 53.130° onto 104.036°, R 250, Ls 60 each side.
        ' θs = 60/500 = 0.12 rad; Xc = Ls(1 - θ²/10 + θ⁴/216) = 59.914, Yc = Ls(θ/3 - θ³/42) = 2.398,
        ' TL = Xc - Yc/tan θ = 40.030, TC = Yc/sin θ = 20.027; Deflexão is the PI's turn 50°54'22.11",
        ' Ac the arc's 50°54'22" - 2θs = 37°09'18.55", T = 250 tan(Ac/2) = 84.025, D = 250 Ac = 162.120.
        For Each r In {rows(eixo + 6), rows(eixo + 7)}
            Assert.Equal({"60", "6°52'31.78"""}, r.Skip(2).Take(2))
            Assert.Equal({59.914, 2.398, 40.03, 20.027}, r.Skip(4).Take(4).Select(Function(v) Math.Round(CDbl(v), 3)))
        Next
        Assert.Equal({"2", "50°54'22.11"""}, rows(eixo + 6).Take(2))
        Assert.Equal("37°09'18.55""", rows(eixo + 6)(10))
        Assert.Equal({250, 84.025, 162.12}, {9, 11, 12}.Select(Function(j) Math.Round(CDbl(rows(eixo + 6)(j)), 3)))
    End Sub

End Class

Public Class HorizontalComplementarClearedSelectionTests

    <Fact>
    Public Sub StationBoxTypedAndLeftAfterTheSelectionIsClearedIsEmptiedAndTheRowKept()
        AssertStationBoxesIgnoreAClearedSelection("HORIZONTALCOMPLEMENTAR", 1, "10+0.000", "5+0.000")
    End Sub

End Class
