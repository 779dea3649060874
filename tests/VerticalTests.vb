Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Checks the VERTICAL form's profile list, its end-station validation and the curve report it
''' writes, including a comma culture and a one-PVI range.
''' </summary>
Public Class VerticalTests

    <Fact>
    Public Sub VerticalListsFinishedGroundAndWritesEachCurve()
        Dim folder As String = OpenDrawing("drawing.xml")
        Dim listed As String() = Nothing
        RunCommand("VERTICAL", Sub(f)
                                   ' Captures each list item's subitems after the first, joined by
                                   ' "|", before the report runs.
                                   listed = Control(Of ListView)(f, "ListView").Items.Cast(Of ListViewItem)().Select(
                                       Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Skip(1).Select(Function(s) s.Text))).ToArray()
                                   Click(f, "ExecuteButton")
                               End Sub)
        ' The existing-ground profile is not listed; 0 to 1200 at 20 per station index.
        Assert.Equal({"Greide|Projeto|0+00.00|60+00.00|Eixo Principal", "Trecho|Variante|7+10.50|56+10.50|Eixo Principal"}, listed)
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelAlinhamentoVertical.xls"))
        ' The report's curve table starts at the row whose second cell is "Inicial".
        Dim ini As Integer = Array.FindIndex(rows, Function(r) r.Length > 1 AndAlso r(1) = "Inicial")
        ' Grades: 6/300 = 2 %, -7.7/350 = -2.2 %, 2.7/250 = 1.08 %, 3/300 = 1 %.
        Assert.Equal({"", "Inicial", "0+0.000", "100", "2"}, rows(ini))
        ' PVI 300 with L = 100: PCV at 250 = 12 * 20 + 10, elevation 106 - 0.02 * 50.
        Dim pcv = rows(ini + 1)
        ' Curve 1's PCV row shows its station, elevation 105, an empty grade cell and the two 50 m
        ' halves of L = 100.
        Assert.Equal({"1", "PCV", "12+10.000", "105", "", "50", "50"}, pcv.Take(7))
        ' Fmáx = L (i2 - i1) / 800 = 100 * -4.2 / 800; K1 = L2 (i2 - i1) / (2 L1 (L1 + L2)) =
        ' 50 * -4.2 / (2 * 50 * 100), which is also 100 Fmáx / L1², and K2 the same on a symmetric curve.
        Assert.Equal(-0.525, Val(pcv(7)), 4)
        Assert.Equal(-0.021, Val(pcv(8)), 6)
        Assert.Equal(-0.021, Val(pcv(9)), 6)
        ' The PIV sits at 15 * 20 = 300 with elevation 106.
        Assert.Equal({"", "PIV", "15+0.000", "106"}, rows(ini + 2))
        ' The PTV at 350 is at 106 - 0.022 * 50 = 104.9, and the new grade is -2.2.
        Assert.Equal({"", "PTV", "17+10.000", "104.9", "-2.2"}, rows(ini + 3))
        ' PVI 650 with L = 120: PTV at 710, 98.3 + 0.0108 * 60.
        Assert.Equal({"", "PTV", "35+10.000", "98.948", "1.08"}, rows(ini + 6))
        ' The third curve's PIV is at 45 * 20 = 900, elevation 101.
        Assert.Equal({"3", "PIV", "45+0.000", "101"}, rows(ini + 7))
        ' The Final label is padded with spaces. The row ends the profile at 1200, elevation 104,
        ' on the 1% grade.
        Assert.Equal({"", " Final ", "60+0.000", "104", "1"}, rows(ini + 8))
    End Sub

    <Fact>
    Public Sub EndStationBelowStartIsRefusedAndReset()
        OpenDrawing("drawing.xml")
        Dim texts As String() = Nothing
        RunCommand("VERTICAL", Sub(f)
                                   Control(Of ListView)(f, "ListView").Items(0).Selected = True
                                   Dim ini = Control(Of TextBox)(f, "StartStaEdit"), fim = Control(Of TextBox)(f, "EndStaEdit")
                                   ' The start box is filled and left by moving focus to the end
                                   ' box. Typing the end and refocusing the start then commits the
                                   ' end.
                                   ini.Focus() : ini.Text = "10+00.00" : fim.Focus()
                                   fim.Text = "5+00.00" : ini.Focus()
                                   texts = {ini.Text, fim.Text}
                               End Sub)
        ' 10+00.00 (station 200) is kept; 5+00.00 (100) lies below it and goes back to the profile's end.
        Assert.Equal({"The EndStation Value is out of range"}, Messages)
        Assert.Equal({"10+00.00", "60+00.00"}, texts)
    End Sub

    <Fact>
    Public Sub VerticalUnderCommaCultureKeepsFractionalGrades()
        Dim folder As String = OpenDrawing("drawing.xml")
        RunCommandUnder("pt-BR", "VERTICAL", Sub(f) Click(f, "ExecuteButton"))
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelAlinhamentoVertical.xls"))
        Dim pcv = rows(Array.FindIndex(rows, Function(r) r.Length > 1 AndAlso r(1) = "PCV"))
        ' Grades 2 % and -2.2 % (not -2 %): Fmáx = 100 * -4.2 / 800, K = -4.2 / 200.
        Assert.Equal(-0.525, Double.Parse(pcv(7), New Globalization.CultureInfo("pt-BR")), 4)
        Assert.Equal(-0.021, Double.Parse(pcv(8), New Globalization.CultureInfo("pt-BR")), 6)
    End Sub

    <Fact>
    Public Sub VerticalRangeWithOnePVIEndsOnThatPVI()
        Dim folder As String = OpenDrawing("drawing.xml")
        RunCommand("VERTICAL", Sub(f)
                                   Dim list = Control(Of ListView)(f, "ListView")
                                   ' Only the first profile stays checked, and it is also selected
                                   ' so that the station boxes apply to it.
                                   list.Items(1).Checked = False
                                   list.Items(0).Selected = True
                                   ' 260 to 340 holds only the PVI at 300.
                                   Control(Of TextBox)(f, "StartStaEdit").Text = "13+00.00"
                                   ' Start 13 * 20 = 260 and end 17 * 20 = 340 bracket only the
                                   ' PVI at 300.
                                   Control(Of TextBox)(f, "EndStaEdit").Text = "17+00.00"
                                   Click(f, "ExecuteButton")
                               End Sub)
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelAlinhamentoVertical.xls"))
        Dim ini As Integer = Array.FindIndex(rows, Function(r) r.Length > 1 AndAlso r(1) = "Inicial")
        ' With a single PVI in range, the Inicial row is that PVI: 300, elevation 106.
        Assert.Equal({"", "Inicial", "15+0.000", "106"}, rows(ini).Take(4))
        ' The Final row repeats the same PVI station and elevation.
        Assert.Equal({"", " Final ", "15+0.000", "106"}, rows(ini + 1).Take(4))
    End Sub

End Class

Public Class VerticalClearedSelectionTests

    <Fact>
    Public Sub StationBoxTypedAndLeftAfterTheSelectionIsClearedIsEmptiedAndTheRowKept()
        ' Runs the shared cleared-selection check on list row 0 with a start of 10+00.00 and an
        ' end of 5+00.00.
        AssertStationBoxesIgnoreAClearedSelection("VERTICAL", 0, "10+00.00", "5+00.00")
    End Sub

End Class
