Imports Xunit

''' <summary>
''' Checks the station-by-station vertical report: the elevation at each sampled station and
''' geometry point, their order, and the report's first and last rows.
''' </summary>
Public Class VerticalPorEstacaTests

    <Fact>
    Public Sub VerticalPorEstacaWritesEveryStationAndGeometryPointInOrder()
        Dim folder As String = OpenDrawing("drawing.xml")
        RunCommand("VERTICALPORESTACA", Sub(f)
                                            ' Unchecking the second list item leaves only the
                                            ' first profile in the report.
                                            Control(Of Windows.Forms.ListView)(f, "ListView").Items(1).Checked = False
                                            Click(f, "ExecuteButton")
                                        End Sub)
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelVerticalporEstaca.xls"))
        ' Data rows run from just after the Estaca header row up to the first row with an empty
        ' first cell.
        Dim data = rows.Skip(Array.FindIndex(rows, Function(r) r(0) = "Estaca") + 1).TakeWhile(Function(r) r(0) <> "").ToArray()
        ' Looks a row up by its exact station text. That text ends in a space or a label such as "
        ' PC", and Val reads the elevation.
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
        ' Converts a station to metres as index * 20 plus the part after "+". Val stops at the
        ' "+", so "12+10.000" gives 240 + 10 = 250.
        Dim estacas = data.Select(Function(r) Val(r(0)) * 20 + Val(r(0).Split("+"c)(1))).ToList()
        ' Rows must already be in ascending station order.
        Assert.Equal(estacas.OrderBy(Function(s) s), estacas)
        ' 61 indexed stations from 0 to 60 (every 20 m up to 1200), plus six geometry points that
        ' fall between them.
        Assert.Equal(61 + 6, estacas.Where(Function(s) s <= 1200).Count())
        ' The profile ends at 1200, a sampled station, so that is its last row, written once.
        Assert.Equal({"60+0.000 ", "104"}, data.Last())
        Assert.Equal(1, estacas.Where(Function(s) s = 1200).Count())
    End Sub

    <Fact>
    Public Sub VerticalPorEstacaStartsAndEndsWithTheProfile()
        Dim folder As String = OpenDrawing("drawing.xml")
        RunCommand("VERTICALPORESTACA", Sub(f)
                                            ' Unchecking the first item reports only Trecho.
                                            Control(Of Windows.Forms.ListView)(f, "ListView").Items(0).Checked = False
                                            Click(f, "ExecuteButton")
                                        End Sub)
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelVerticalporEstaca.xls"))
        Dim data = rows.Skip(Array.FindIndex(rows, Function(r) r(0) = "Estaca") + 1).TakeWhile(Function(r) r(0) <> "").ToArray()
        ' Trecho runs at 1 % from 150.5 (7 + 10.5, past half way between indexed stations, on an
        ' alignment that starts at 0) to 1130.5, before the alignment's end.
        Assert.Equal({"7+10.500 ", "8+0.000 ", "9+0.000 "}, data.Take(3).Select(Function(r) r(0)))
        ' From 100 at 150.5, the next rows are 100 + 0.01 * 9.5 = 100.095 at 160 and 100.295 at
        ' 180.
        Assert.Equal({100, 100.095, 100.295}, data.Take(3).Select(Function(r) Math.Round(Val(r(1)), 6)))
        Assert.Equal({"56+0.000 ", "56+10.50 "}, data.Skip(data.Length - 2).Select(Function(r) r(0)))
        ' At 1120 the elevation is 100 + 0.01 * 969.5 = 109.695. The last row is the end at
        ' 1130.5, 109.8, and its station text has two decimals.
        Assert.Equal({109.695, 109.8}, data.Skip(data.Length - 2).Select(Function(r) Math.Round(Val(r(1)), 6)))
    End Sub

    <Fact>
    Public Sub VerticalPorEstacaUnderCommaCultureKeepsFractionalStations()
        Dim estacas As New List(Of String())
        For Each name As String In {"en-US", "pt-BR"}
            Dim folder As String = OpenDrawing("drawing.xml")
            RunCommandUnder(name, "VERTICALPORESTACA", Sub(f)
                                                           Control(Of Windows.Forms.ListView)(f, "ListView").Items(0).Checked = False
                                                           Click(f, "ExecuteButton")
                                                       End Sub)
            ' Commas become points, so the reports from both cultures can be compared cell by
            ' cell.
            estacas.Add(ReadReport(IO.Path.Combine(folder, "RelVerticalporEstaca.xls")).Select(Function(r) r(0).Replace(",", ".")).ToArray())
        Next
        ' Trecho's start (150.5) and end (1130.5) keep their half metre.
        Assert.Contains("7+10.500 ", estacas(1))
        Assert.Contains("56+10.50 ", estacas(1))
        ' The pt-BR report must match the en-US one row for row.
        Assert.Equal(estacas(0), estacas(1))
    End Sub

End Class

Public Class VerticalPorEstacaClearedSelectionTests

    <Fact>
    Public Sub StationBoxTypedAndLeftAfterTheSelectionIsClearedIsEmptiedAndTheRowKept()
        ' Runs the shared cleared-selection check on list row 0 with a start of 10+00.00 and an
        ' end of 5+00.00.
        AssertStationBoxesIgnoreAClearedSelection("VERTICALPORESTACA", 0, "10+00.00", "5+00.00")
    End Sub

End Class
