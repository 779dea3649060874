Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Runs the SelveZa command from its own command class after initialising the C3DDLL app, then
''' parses the HTML service notes it saves into cell rows.
''' </summary>
Public Class SelveZaTests

    <Fact>
    Public Sub CreateWritesPerStationTheAxisAndTheCodedPoints()
        Dim folder As String = OpenDrawing("selveza.xml")
        ' The app is initialised on a new instance before the command runs.
        Call New Global.C3DDLL.C3DDLL.DLLC3DDLLApp().Initialize()
        RunCommand("SELVEZA", Sub(f)
                                  Click(f, "Button_AddLink")
                                  Click(f, "Button_AddLink")
                                  Click(f, "Button_CreateReport")
                              End Sub, GetType(Global.SelveZa.SelveZaCommands))
        ' Adding the same link twice gives exactly one duplicate-code message.
        Assert.Equal({"Este código já foi adicionado para este corredor e alinhamento."}, Messages)
        Dim html As String = IO.File.ReadAllText(IO.Path.Combine(folder, "NotasServico.html"))
        ' The header names the corridor, its alignment and its station range.
        Assert.Contains("Corredor Eixo 0+0.000 9+11.416", html)
        ' Each table row becomes an array of its cells' texts, HTML-decoded and trimmed. Cells are
        ' matched within one line only.
        Dim rows = Regex.Matches(html, "<tr>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().Select(
            Function(r) Regex.Matches(r.Value, "<td[^>]*>(.*?)</td>").Cast(Of Match)().Select(
                Function(c) Net.WebUtility.HtmlDecode(c.Groups(1).Value).Trim()).ToArray()).ToArray()
        ' Five sample lines, 0 to 80. At 40, mid vertical curve (20 to 60, PVI 103 at 40, grades
        ' +5% and -2.5%): 102 + 1 - 0.075 * 400 / 80 = 102.625; ground 100 + 0.01 * 40; the Top
        ' links end 3.5 m each side, 0.07 m lower.
        Assert.Equal(8, rows.Length)
        ' The axis sits between the two point blocks, each with offset, elevation and slope. At
        ' station 40: profile 102.625, ground 100.4, difference 2.225. Edge elevation is 102.625 -
        ' 0.07 = 102.555, which is -2% over 3.5 m. North is 1040 and east is 1000.
        Assert.Equal({"-3.500", "102.555", "-2.00", "2+0.000", "", "", "0°00'00""", "1040", "1000",
                      "102.625", "100.400", "2.225", "3.500", "102.555", "-2.00"}, rows(5))
        ' The rows at 20 and 60 carry the vertical curve's start and end labels.
        Assert.Equal({"PCV", "PTV"}, {rows(4)(5), rows(6)(5)})
        ' At 80: profile 103 - 0.025 * 40 = 102, ground 100 + 0.01 * 80 = 100.8, giving a
        ' difference of 1.2 with the horizontal PC label.
        Assert.Equal({"4+0.000", "PC", "1080", "102.000", "100.800", "1.200"}, {rows(7)(3), rows(7)(4), rows(7)(7), rows(7)(9), rows(7)(10), rows(7)(11)})
    End Sub

    <Fact>
    Public Sub SampleLinesOutsideTheCorridorAreLeftOut()
        ' The corridor ends at 50: the sample lines at 60 and 80 have no links, and must not be
        ' reported with those of 40.
        Dim folder As String = OpenDrawing("selveza.xml")
        Dim drawing As String = IO.Path.Combine(folder, "selveza.xml")
        ' The corridor's end is rewritten from 100 to 50 in the drawing file, which is then
        ' reopened.
        IO.File.WriteAllText(drawing, IO.File.ReadAllText(drawing).Replace("EndStation=""100""", "EndStation=""50"""))
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Open(drawing)
        Call New Global.C3DDLL.C3DDLL.DLLC3DDLLApp().Initialize()
        RunCommand("SELVEZA", Sub(f)
                                  Click(f, "Button_AddLink")
                                  Click(f, "Button_CreateReport")
                              End Sub, GetType(Global.SelveZa.SelveZaCommands))
        Dim html As String = IO.File.ReadAllText(IO.Path.Combine(folder, "NotasServico.html"))
        ' Only cells holding just a station in index+metres form are collected.
        Dim stations = Regex.Matches(html, "<td[^>]*>\s*(\d+\+\d+\.\d+)\s*</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
        Assert.Equal({"0+0.000", "1+0.000", "2+0.000"}, stations)
    End Sub

    <Fact>
    Public Sub AReportThatCannotBeSavedIsToldAndEndsTheProgress()
        Dim folder As String = OpenDrawing("selveza.xml")
        Call New Global.C3DDLL.C3DDLL.DLLC3DDLLApp().Initialize()
        Dim bar As Windows.Forms.ProgressBar = Nothing
        ' The folder named missing is never created, so the report cannot be saved there.
        Dim path As String = IO.Path.Combine(folder, "missing", "NotasServico.html")
        RunCommand("SELVEZA", Sub(f)
                                  Click(f, "Button_AddLink")
                                  Control(Of Windows.Forms.TextBox)(f, "TextBox_SaveReport").Text = path
                                  Click(f, "Button_CreateReport")
                                  bar = Control(Of Windows.Forms.ProgressBar)(f, "ProgressBar_Creating")
                              End Sub, GetType(Global.SelveZa.SelveZaCommands))
        Assert.False(IO.File.Exists(path))
        Assert.Contains(Messages, Function(m) m.Contains(path))
        ' Even after the failed save, the progress bar has reached its maximum.
        Assert.Equal(bar.Maximum, bar.Value)
    End Sub

    <Fact>
    Public Sub ACodeOffTheCentrelineReportsAllItsPointsWithTheirOwnSlopes()
        ' Talude links 2 m out at -50% from both edges (3.5 m, 102.555 at 40): no point is on the
        ' centreline, the first right point is kept, and its slope is not taken from the far left.
        Dim folder As String = OpenDrawing("selveza.xml")
        Dim drawing As String = IO.Path.Combine(folder, "selveza.xml")
        ' The template appends a Talude link, 2 m wide at -0.5 slope, right after each Borda link.
        ' The {0} placeholder takes the side letter, D or E.
        Dim talude As String = "PointCode=""Borda{0}"" /><AeccRoadwayLink Code=""Talude"" Width=""2"" Slope=""-0.5"" PointCode=""Pe{0}"" />"
        IO.File.WriteAllText(drawing, IO.File.ReadAllText(drawing).Replace("PointCode=""BordaD"" />", String.Format(talude, "D")).
                                 Replace("PointCode=""BordaE"" />", String.Format(talude, "E")))
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Open(drawing)
        Call New Global.C3DDLL.C3DDLL.DLLC3DDLLApp().Initialize()
        RunCommand("SELVEZA", Sub(f)
                                  Control(Of Windows.Forms.ComboBox)(f, "Combo_Link").SelectedItem = "Talude"
                                  Click(f, "Button_AddLink")
                                  Click(f, "Button_CreateReport")
                              End Sub, GetType(Global.SelveZa.SelveZaCommands))
        Dim html As String = IO.File.ReadAllText(IO.Path.Combine(folder, "NotasServico.html"))
        Dim rows = Regex.Matches(html, "<tr>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().Select(
            Function(r) Regex.Matches(r.Value, "<td[^>]*>(.*?)</td>").Cast(Of Match)().Select(
                Function(c) Net.WebUtility.HtmlDecode(c.Groups(1).Value).Trim()).ToArray()).ToArray()
        ' The outer points are 3.5 + 2 = 5.5 m out at 102.555 - 0.5 * 2 = 101.555, with a slope of
        ' -50. The inner points at ±3.5 report 0.00. The axis cells match the Top report.
        Assert.Equal({"-5.500", "101.555", "-50.00", "-3.500", "102.555", "0.00",
                      "2+0.000", "", "", "0°00'00""", "1040", "1000", "102.625", "100.400", "2.225",
                      "3.500", "102.555", "0.00", "5.500", "101.555", "-50.00"}, rows(5))
    End Sub

    <Fact>
    Public Sub DrawingWithoutCorridorsGivesTheCommandsMessage()
        OpenDrawing("drawing.xml")
        Call New Global.C3DDLL.C3DDLL.DLLC3DDLLApp().Initialize()
        ' The drawing holds no corridors, so no form action is passed. The only message names the
        ' drawing file.
        RunCommand("SELVEZA", Nothing, GetType(Global.SelveZa.SelveZaCommands))
        Assert.Equal({"O desenho sample-drawing.dwg não contém corredores."}, Messages)
    End Sub

End Class
