Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Drives the canal service-note form on the corridor drawing and reads the coded points it writes
''' for each station in range.
''' </summary>
Public Class NotaDeServicoCanalTests

    <Fact>
    Public Sub CriarRelatorioWritesEachStationsCodedPointsAroundEixo()
        Dim folder As String = OpenDrawing("corridor.xml")
        RunCommand("NOTADESERVICOCANAL", Sub(f)
                                             ' Only the start is set, to 1+00.000, so the range
                                             ' runs from station 20 to the default end.
                                             Control(Of TextBox)(f, "StartStaEdit").Text = "1+00.000"
                                             Click(f, "ExecuteButton")
                                         End Sub)
        Dim rows = ReadReport(IO.Path.Combine(folder, "RelNotaDeServico.xls"))
        Assert.Equal("Nota de Serviço - Canal Teste", rows(1)(0))
        ' Station 20 (assembly A), profile at 100.4: Crista 2 m up the 1:2 bank on the left, 3 m
        ' on the right; the ends give the outer bank's rise, run and slope.
        Assert.Equal({"Estaca:", "1+00.000"}, rows(3))
        ' Points are laid out around the EIXO column, left side first. The outer end cells C1.00
        ' and C1.50 carry each bank's rise, run and slope rather than a point.
        Assert.Equal({"Código", "C1.00", "Crista", "Pe", "EIXO", "Fundo", "Pe", "Crista", "C1.50"}, rows(4))
        ' On the left, Crista at -4 is 2 m beyond Pe at -2, and the 1:0.50 bank lifts it 1 m, from
        ' 100.4 to 101.4. On the right, Pe at 2 and Crista at 5 give a 3 m run and a 1.5 m rise,
        ' to 101.9.
        Assert.Equal({"Afastamento", "@2.00", "-4,000", "-2,000", "", "0,000", "2,000", "5,000", "@3.00"}, rows(5))
        Assert.Equal({"Cota", "1:0.50", "101,400", "100,400", "", "100,400", "100,400", "101,900", "1:0.50"}, rows(6))
        Assert.Equal({"Inclinação", "", "1:0.50", "0.00%", "", "0,00", "0.00%", "1:0.50"}, rows(7))
        ' Station 40 (assembly B, no left bank): its EIXO lines up with station 20's.
        Assert.Equal({"Estaca:", "2+00.000"}, rows(8))
        ' With no left bank, the left Crista cell stays empty so that EIXO keeps the same column
        ' as at station 20.
        Assert.Equal({"Código", "C0.00", "", "Pe", "EIXO", "Fundo", "C0.00"}, rows(9))
        Assert.Equal({"Cota", "0,00", "", "100,800", "", "100,800", "0,00"}, rows(11))
        ' Three header rows plus two five-row station blocks make 13 rows. No station after 40 is
        ' written.
        Assert.Equal(13, rows.Length)
    End Sub

    <Fact>
    Public Sub StartAfterEndIsRefused()
        OpenDrawing("corridor.xml")
        Dim start As String = Nothing
        RunCommand("NOTADESERVICOCANAL", Sub(f)
                                             Dim startEdit = Control(Of TextBox)(f, "StartStaEdit")
                                             Control(Of TextBox)(f, "EndStaEdit").Text = "2+00.000"
                                             Leave(Control(Of TextBox)(f, "EndStaEdit"))
                                             startEdit.Text = "3+00.000"
                                             Leave(startEdit)
                                             start = startEdit.Text
                                         End Sub)
        ' Leaving the start box raises a single range message and puts the start text back to
        ' 0+00.000.
        Assert.Equal({"The StartStation Value is out of range"}, Messages)
        Assert.Equal("0+00.000", start)
    End Sub

End Class
