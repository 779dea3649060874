Imports Xunit

Public Class VerticalPorEstacaTests

    <Fact>
    Public Sub VerticalPorEstacaWritesEveryStationAndGeometryPointInOrder()
        Dim folder As String = OpenDrawing("drawing.xml")
        RunCommand("VERTICALPORESTACA", Sub(f)
                                            Control(Of Windows.Forms.ListView)(f, "ListView").Items(1).Checked = False
                                            Click(f, "ExecuteButton")
                                        End Sub)
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelVerticalporEstaca.xls"))
        Dim data = rows.Skip(Array.FindIndex(rows, Function(r) r(0) = "Estaca") + 1).TakeWhile(Function(r) r(0) <> "").ToArray()
        Dim cota = Function(estaca As String) Val(data.First(Function(r) r(0) = estaca)(1))
        ' On the first grade (2 %): 100 + 0.02 * 100.
        Assert.Equal(102, cota("5+0.000 "))
        ' The horizontal PC at 250 is also where the vertical curve (PVI 300, L = 100) begins.
        Assert.Equal(105, cota("12+10.000 PC"))
        ' 30 into that curve (grades 2 % to -2.2 %): 105 + 0.02 * 30 - 0.042 * 30² / 200.
        Assert.Equal(105.411, cota("14+0.000 "), 6)
        ' Second curve (PVI 650, L = 120, from 590 at 99.62, grades -2.2 % to 1.08 %), 30 in.
        Assert.Equal(99.083, cota("31+0.000 "), 6)
        Assert.Equal(104, cota("60+0.000 "))
        Dim estacas = data.Select(Function(r) Val(r(0)) * 20 + Val(r(0).Split("+"c)(1))).ToList()
        Assert.Equal(estacas.OrderBy(Function(s) s), estacas)
        Assert.Equal(61 + 6, estacas.Where(Function(s) s <= 1200).Count())
    End Sub

End Class
