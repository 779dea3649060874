Imports System.Windows.Forms
Imports Xunit

Public Class HorizontalPorEstacaTests

    ''' <summary>Selects Eixo Principal's row and types the stations, leaving each box as a user would.</summary>
    Private Shared Sub EditStations(ByVal f As Form, ByVal start As String, ByVal [end] As String)
        Control(Of ListView)(f, "ListView").Items(1).Selected = True
        Dim s = Control(Of TextBox)(f, "StartStaEdit"), e = Control(Of TextBox)(f, "EndStaEdit")
        s.Focus() : s.Text = start
        e.Focus() : e.Text = [end]
        s.Focus()
    End Sub

    <Fact>
    Public Sub HorizontalPorEstacaSamplesTheEditedRangeAndGeometryPoints()
        Dim folder As String = OpenDrawing("drawing.xml")
        RunCommand("HORIZONTALPORESTACA", Sub(f)
                                              EditStations(f, "10+5", "20+0.000")
                                              Click(f, "ExecuteButton")
                                          End Sub)
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelHorizontalporEstaca.xls"))
        Dim eixo As Integer = Array.FindIndex(rows, Function(r) r(0) = "Alinhamento: Eixo Principal")
        Dim table = rows.Skip(eixo + 3).TakeWhile(Function(r) r(0) <> "").ToArray()
        ' Start, stations 11..20 (every 20 m; 10+5 is 205 m, past 10+0) with the PC among them, and
        ' the end (N 1600, E 1800); no geometry point past 20+0. The stretch closes inside the
        ' curve, so the end row is labelled with the PT that would close it.
        Assert.Equal({"0+0.000 ", "11+0.000 ", "12+0.000 ", "12+10.000 PC", "13+0.000 ", "14+0.000 "}, table.Take(6).Select(Function(r) r(0)))
        Assert.Equal({"20+0.000 ", "63+14.092 PT"}, table.Skip(11).Select(Function(r) r(0)))
        Assert.Equal({"1600", "1800"}, table(12).Skip(1))
        ' PC = PI (1000, 1400) less T = 300 tan(26.565°) = 150 along north: station 250, (N 1250, E 1000).
        Assert.Equal({"1250", "1000"}, table(3).Skip(1))
        ' Station 20+0 = 400 m, 150 m into the arc centred at (N 1250, E 1300):
        ' N = 1250 + 300 sin 0.5 = 1393.828, E = 1300 - 300 cos 0.5 = 1036.725.
        Assert.Equal({1393.828, 1036.725}, table(11).Skip(1).Select(Function(v) Math.Round(CDbl(v), 3)))
    End Sub

    <Fact>
    Public Sub HorizontalPorEstacaRefusesAStartBeyondTheEnd()
        OpenDrawing("drawing.xml")
        Dim start As String = Nothing
        ' Station 70 is 1400 m; Eixo Principal ends at 1274.092 m (63+14.092).
        RunCommand("HORIZONTALPORESTACA", Sub(f)
                                              EditStations(f, "70+0.000", "63+14.092")
                                              start = Control(Of TextBox)(f, "StartStaEdit").Text
                                          End Sub)
        Assert.Contains("The StartStation Value is out of range", Messages)
        Assert.Equal("0+0.000", start)
    End Sub

End Class

Public Class HorizontalPorEstacaEndTests

    <Fact>
    Public Sub HorizontalPorEstacaWritesEachStationAndAnEndThatIsAlsoAStationOrPointOnce()
        Dim folder As String = OpenDrawing("horizontal.xml")
        RunCommand("HORIZONTALPORESTACA", Sub(f) Click(f, "ExecuteButton"))
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelHorizontalporEstaca.xls"))
        Dim stations = Function(name As String) rows.SkipWhile(Function(r) r(0) <> "Alinhamento: " & name).Skip(3).TakeWhile(Function(r) r(0) <> "").Select(Function(r) r(0)).ToArray()
        ' Reta is 400 m long in stations of 10 m: every one from its start 0+0 to its end 40+0.
        Assert.Equal({"0+0.000 ", "1+0.000 ", "2+0.000 "}, stations("Reta").Take(3))
        Assert.Equal({"39+0.000 ", "40+0.000 "}, stations("Reta").Skip(39))
        ' Curva, one arc from 1000 (50+0), ends at its PT.
        Assert.Equal({"57+0.000 ", "57+17.080 PT"}, stations("Curva").Skip(7))
    End Sub

    <Fact>
    Public Sub HorizontalPorEstacaKeepsTheEndStationsFractionUnderACommaCulture()
        Dim folder As String = OpenDrawing("drawing.xml")
        RunCommandUnder("pt-BR", "HORIZONTALPORESTACA", Sub(f) Click(f, "ExecuteButton"))
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelHorizontalporEstaca.xls"))
        Dim eixo As Integer = Array.FindIndex(rows, Function(r) r(0) = "Alinhamento: Eixo Principal")
        ' Eixo Principal ends at 1274.092 m, written with pt-BR's decimal comma.
        Assert.Equal("63+14,092 ", rows.Skip(eixo + 3).TakeWhile(Function(r) r(0) <> "").Last()(0))
    End Sub

End Class

Public Class HorizontalPorEstacaClearedSelectionTests

    <Fact>
    Public Sub StationBoxTypedAndLeftAfterTheSelectionIsClearedIsEmptiedAndTheRowKept()
        AssertStationBoxesIgnoreAClearedSelection("HORIZONTALPORESTACA", 1, "10+0.000", "5+0.000")
    End Sub

End Class
