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
        ' Start, stations 11..20 (every 20 m; 10+5 is 205 m, past 10+0), then the geometry points and the end.
        Assert.Equal({"0+0.000 ", "11+0.000 ", "12+0.000 ", "12+10.000 PC", "13+0.000 ", "14+0.000 "}, table.Take(6).Select(Function(r) r(0)))
        Assert.Equal({"20+0.000 ", "26+8.189 PT", "36+8.925 TE", "39+8.925 EC", "47+11.045 CE", "50+11.045 ET", "63+14.092 "}, table.Skip(11).Select(Function(r) r(0)))
        ' PC = PI (1000, 1400) less T = 300 tan(26.565°) = 150 along north: station 250, (N 1250, E 1000).
        Assert.Equal({"1250", "1000"}, table(3).Skip(1))
        ' Station 20+0 = 400 m, 150 m into the arc centred at (N 1250, E 1300):
        ' N = 1250 + 300 sin 0.5 = 1393.828, E = 1300 - 300 cos 0.5 = 1036.725.
        Assert.Equal({1393.828, 1036.725}, table(11).Skip(1).Select(Function(v) Math.Round(CDbl(v), 3)))
        ' PT = PI + 150 × (sin, cos) of az 53.130° = (N 1490, E 1120), at 250 + 300 × 0.927295 = 528.189.
        Assert.Equal({"1490", "1120"}, table(12).Skip(1))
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

Public Class HorizontalPorEstacaClearedSelectionTests

    <Fact>
    Public Sub StationBoxTypedAndLeftAfterTheSelectionIsClearedIsEmptiedAndTheRowKept()
        OpenDrawing("drawing.xml")
        Dim failure As Exception = Nothing
        Dim row As String() = Nothing, rowAfter As String() = Nothing
        Dim afterEnd As String() = Nothing, afterStart As String() = Nothing
        ' Clicking an empty area of the list clears the selection; both boxes stay enabled.
        RunCommand("HORIZONTALPORESTACA", Sub(f)
                                              Dim item = Control(Of ListView)(f, "ListView").Items(1)
                                              Dim ini = Control(Of TextBox)(f, "StartStaEdit"), fim = Control(Of TextBox)(f, "EndStaEdit")
                                              item.Selected = True
                                              row = {item.SubItems(3).Text, item.SubItems(4).Text}
                                              item.Selected = False
                                              Try
                                                  fim.Text = "10+0.000" : Leave(fim)
                                                  afterEnd = {ini.Text, fim.Text}
                                                  ini.Text = "5+0.000" : Leave(ini)
                                                  afterStart = {ini.Text, fim.Text}
                                              Catch ex As Exception
                                                  failure = ex
                                              End Try
                                              rowAfter = {item.SubItems(3).Text, item.SubItems(4).Text}
                                          End Sub)
        Assert.Null(failure)
        Assert.Equal(row, rowAfter)
        ' With no row to check against, the box left is the one emptied.
        Assert.Equal({row(0), ""}, afterEnd)
        Assert.Equal({"", ""}, afterStart)
        Assert.Empty(Messages)
    End Sub

End Class
