Imports System.Windows.Forms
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
        ' Acesso's first tangent runs due east: INÍCIO is its begin point (2000, 1000) heading 90°,
        ' PI 1 (2200, 1000) turns onto 26°33'54.18" with its curve, centred at N 1100.
        Dim acesso As Integer = Array.FindIndex(rows, Function(r) r(0) = "Alinhamento: Acesso")
        Assert.Equal({"INÍCIO", "Y", "1000"}, rows(acesso + 4).Take(3))
        Assert.Equal({"X", "2000", "90°00'00.00"""}, rows(acesso + 5).Skip(1).Take(3))
        Assert.Equal({"1", "Y", "1000", "", "1100"}, rows(acesso + 6).Take(5))
        Assert.Equal({"2200", "26°33'54.18"""}, rows(acesso + 7).Skip(2).Take(2))
    End Sub

End Class

Public Class HorizontalRangeTests

    <Fact>
    Public Sub StartBeyondEndIsRefusedAndOnlyCheckedRowsAreWritten()
        Dim folder As String = OpenDrawing("drawing.xml")
        Dim startText As String = Nothing
        RunCommand("HORIZONTAL", Sub(f)
                                     Dim list = Control(Of ListView)(f, "ListView")
                                     list.Items(1).Selected = True
                                     Control(Of TextBox)(f, "StartStaEdit").Text = "64+0.000"
                                     Leave(Control(Of TextBox)(f, "StartStaEdit"))
                                     startText = Control(Of TextBox)(f, "StartStaEdit").Text
                                     list.Items(0).Checked = False
                                     Click(f, "ExecuteButton")
                                 End Sub)
        Assert.Contains("The StartStation Value is out of range", Messages)
        Assert.Equal("0+0.000", startText)
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelAlinhamentoHorizontal.xls"))
        Assert.Contains(rows, Function(r) r(0) = "Alinhamento: Eixo Principal")
        Assert.DoesNotContain(rows, Function(r) r(0) = "Alinhamento: Acesso")
    End Sub

End Class

Public Class HorizontalShapeTests

    <Fact>
    Public Sub HorizontalLaysOutACurveOnlyAlignmentAndASingleTangent()
        Dim folder As String = OpenDrawing("horizontal.xml")
        RunCommand("HORIZONTAL", Sub(f) Click(f, "ExecuteButton"))
        Assert.Empty(Messages)
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelAlinhamentoHorizontal.xls"))
        ' Curva is one arc and no tangent, R 100 turning 90° right from 50+0 (1000 m): centre
        ' (N 5000, E 5100), PC (N 5000, E 5000), PT (N 5100, E 5100) at 1000 + 50π = 57+17.080.
        Dim curva As Integer = Array.FindIndex(rows, Function(r) r(0) = "Alinhamento: Curva")
        Assert.Equal({"5000", "5000", "", "", "5100", "50+0.000", "", "", "57+17.080"}, rows(curva + 6).Skip(4))
        Assert.Equal({"5100", "5000", "", "", "5100"}, rows(curva + 7).Skip(4))
        Assert.Equal({"FIM", "Y", "5100"}, rows(curva + 8).Take(3))
        ' Reta is a single tangent due north: INÍCIO at its begin point, FIM at its end 40+0 (400 m
        ' in stations of 10 m).
        Dim reta As Integer = Array.FindIndex(rows, Function(r) r(0) = "Alinhamento: Reta")
        Assert.Equal({"INÍCIO", "Y", "5000"}, rows(reta + 4).Take(3))
        Assert.Equal({"X", "6000", "0°00'00.00"""}, rows(reta + 5).Skip(1).Take(3))
        Assert.Equal({"FIM", "Y", "5400"}, rows(reta + 6).Take(3))
        Assert.Equal("40+0.000", rows(reta + 6)(12))
    End Sub

    <Fact>
    Public Sub TangentsOutOfStationOrderAreSortedAsWholeRowsByNumber()
        ' Tangent rows (start, end, direction, PI north, PI east) in the order an edited alignment
        ' may list its entities; each PI is 1000 north and 2000 east of its tangent's start.
        Dim starts As Double() = {0, 95.5, 310.2, 20.4, 1250.7}
        Dim m(starts.Length, 10) As Object
        For i As Integer = 0 To starts.Length - 1
            m(i, 0) = starts(i) : m(i, 1) = starts(i) + 10 : m(i, 2) = "az" & i
            m(i, 3) = starts(i) + 1000 : m(i, 4) = starts(i) + 2000
        Next
        Global.C3DDLL.C3DDLL.DataExtractorAlinhamentoHorizontal.matrizAzimute = m
        Global.C3DDLL.C3DDLL.DataExtractorAlinhamentoHorizontal.linhaAZM = starts.Length
        Global.C3DDLL.C3DDLL.DataExtractorAlinhamentoHorizontal.organizaAzimute()
        Assert.Equal({0, 20.4, 95.5, 310.2, 1250.7}, Enumerable.Range(0, 5).Select(Function(i) DirectCast(m(i, 0), Double)))
        Assert.Equal({"az0", "az3", "az1", "az2", "az4"}, Enumerable.Range(0, 5).Select(Function(i) m(i, 2)))
        For i As Integer = 0 To 4
            Assert.Equal({CDbl(m(i, 0)) + 1000, CDbl(m(i, 0)) + 2000}, {m(i, 3), m(i, 4)})
        Next
    End Sub

End Class

Public Class HorizontalCultureTests

    <Fact>
    Public Sub HorizontalKeepsTheEndStationsFractionUnderACommaCulture()
        Dim folder As String = OpenDrawing("horizontal.xml")
        RunCommandUnder("pt-BR", "HORIZONTAL", Sub(f) Click(f, "ExecuteButton"))
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelAlinhamentoHorizontal.xls"))
        ' Espiral ends at the ET of its spiral-curve-spiral, 533.833 m: its one row becomes FIM.
        Dim espiral As Integer = Array.FindIndex(rows, Function(r) r(0) = "Alinhamento: Espiral")
        Assert.Equal({"FIM", "8+19,673", "10+19,673", "24+13,833", "26+13,833"}, rows(espiral + 6).Take(1).Concat(rows(espiral + 6).Skip(9)))
    End Sub

End Class

Public Class HorizontalClearedSelectionTests

    <Fact>
    Public Sub StationBoxTypedAndLeftAfterTheSelectionIsClearedIsEmptiedAndTheRowKept()
        AssertStationBoxesIgnoreAClearedSelection("HORIZONTAL", 1, "10+0.000", "5+0.000")
    End Sub

End Class
