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

Public Class HorizontalClearedSelectionTests

    <Fact>
    Public Sub StationBoxTypedAndLeftAfterTheSelectionIsClearedIsEmptiedAndTheRowKept()
        OpenDrawing("drawing.xml")
        Dim failure As Exception = Nothing
        Dim row As String() = Nothing, rowAfter As String() = Nothing
        Dim afterEnd As String() = Nothing, afterStart As String() = Nothing
        ' Clicking an empty area of the list clears the selection; both boxes stay enabled.
        RunCommand("HORIZONTAL", Sub(f)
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
