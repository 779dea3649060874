Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' Runs the service-note command on the corridor drawing, saves the result and checks the layouts,
''' viewports, tables and model-space markers it produced for each sample line.
''' </summary>
Public Class NotaDeServicoTests

    <Fact>
    Public Sub CriarRelatorioDrawsALayoutPerSampleLineInRange()
        Dim folder As String = OpenDrawing("corridor.xml")
        RunCommand("NOTADESERVICO", Sub(f)
                                        Control(Of TextBox)(f, "EndStaEdit").Text = "1+00.000"
                                        Control(Of TextBox)(f, "TituloProjetoEdit").Text = "Canal"
                                        Control(Of TextBox)(f, "TrechoEdit").Text = "Trecho 1"
                                        Control(Of TextBox)(f, "TemplateEdit").Text = "NS-A4"
                                        Control(Of TextBox)(f, "PrefixoEdit").Text = "NS"
                                        Click(f, "ExecuteButton")
                                    End Sub)
        Dim layouts = SavedLayouts(folder)
        ' Each new layout is named with the prefix, an underscore and the sample line's name. The
        ' layouts follow Model in sample-line order, one for each sample line between the default
        ' start and 1+00.000.
        Assert.Equal({"Model", "NS_E0", "NS_E1"}, layouts.Select(Function(l) l.@Name))

        ' E1, station 20 (assembly A), profile at 100.4, ground at 99.4 across the ±6 swath. Its
        ' corridor section runs from -4 (101.4) to 9, up to 101.9, so its view (at 100,10) spans
        ' -6 to 9 and elevations 99 to 102, with the axis at x 106; the viewport is centred on the
        ' ground section. Datum points: left -2 (100.4) and -4 (101.4); right 0, 2 (100.4), 5 (101.9).
        Dim e1 = layouts(2).Elements().ToList()
        ' The first entity on E1's layout is the NS-A4 template block, inserted at 8.5,4.5.
        Assert.Equal({"NS-A4", "8.5,4.5,0"}, {e1(0).@Name, e1(0).@InsertionPoint})
        ' The view's x origin of 100 plus its 6 m left swath puts the axis at x 106. With
        ' elevation 99 at y 10, ground at 99.4 maps to y 10.4, which is the viewport centre. The
        ' viewport uses custom scale 5 and a locked display.
        Assert.Equal({"106,10.4,0", "5", "true"}, {e1(1).@ViewCenter, e1(1).@CustomScale, e1(1).@DisplayLocked})
        ' Flattens a table's cells into "row,column:value" strings, so a whole table can be
        ' compared in one assertion.
        Dim cells = Function(t As XElement) t.Elements("Cell").Select(Function(c) c.@Row & "," & c.@Column & ":" & c.@Value)
        ' The left datum table has point 1 at 2.000 m, elevation 100.400, and point 33 at 4.000 m,
        ' elevation 101.400. Offsets are written without their sign.
        Assert.Equal({"0,0:1", "1,0:2.000", "2,0:100.400", "0,1:33", "1,1:4.000", "2,1:101.400"}, cells(e1(2)))
        ' The right datum table ends with point 33 at 5.000 m, elevation 101.900.
        Assert.Equal({"0,0:1", "1,0:2.000", "2,0:100.400", "0,1:33", "1,1:5.000", "2,1:101.900"}, cells(e1(9)))
        ' The six texts after the tables are the station, the ground and profile elevations, the
        ' title, the trecho and the scale, in that order.
        Assert.Equal({"1+00.000", "99.400", "100.400", "Canal", "Trecho 1", "1:200"}, e1.Skip(3).Take(6).Select(Function(t) t.@TextString))

        ' Its markers, last in model space: a leader up or down from each point, a circle, a number.
        Dim markers = layouts(0).Elements().Skip(12).ToList()
        ' Each point maps to x 106 + offset and y 10 + (elevation - 99). For example, -2 at 100.4
        ' becomes 104,11.4, and its leader rises 2 to 13.4. The point at -4 (102,12.4) drops 5 to
        ' 7.4. The points at 2 and 5 get 108 and 111.
        Assert.Equal({"104,11.4,0>104,13.4,0", "102,12.4,0>102,7.4,0", "108,11.4,0>108,16.4,0", "111,12.9,0>111,10.9,0"},
                     markers.Where(Function(m) m.Name = "AcadLine").Select(Function(m) m.@StartPoint & ">" & m.@EndPoint))
        Assert.Equal({"1", "33", "1", "33"}, markers.Where(Function(m) m.Name = "AcadMText").Select(Function(m) m.@TextString))
        ' Twelve entities come before the markers, then three for each of the four leadered
        ' points: a line, a circle and a number.
        Assert.Equal(24, layouts(0).Elements().Count())
    End Sub

    ''' <summary>
    ''' Saves the active drawing's database as saved.xml in the test folder and returns the children
    ''' of its Layouts element in saved order.
    ''' </summary>
    Private Function SavedLayouts(ByVal folder As String) As List(Of XElement)
        Dim saved As String = IO.Path.Combine(folder, "saved.xml")
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.SaveAs(saved)
        Return XDocument.Load(saved).Root.Element("Layouts").Elements().ToList()
    End Function

    <Fact>
    Public Sub ALayoutNamedLikeASampleLineIsDrawnOn()
        Dim folder As String = OpenDrawing("corridor.xml")
        ' A layout called E0 already exists before the command runs, matching sample line E0's
        ' name.
        Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.Layouts.Add("E0")
        RunCommand("NOTADESERVICO", Sub(f)
                                        Control(Of TextBox)(f, "EndStaEdit").Text = "1+00.000"
                                        Control(Of TextBox)(f, "TemplateEdit").Text = "NS-A4"
                                        Control(Of TextBox)(f, "PrefixoEdit").Text = "NS"
                                        Click(f, "ExecuteButton")
                                    End Sub)
        Dim layouts = SavedLayouts(folder)
        ' No NS_E0 layout is created; the existing E0 is kept under its own name and drawn on,
        ' while E1 still gets a prefixed layout.
        Assert.Equal({"Model", "E0", "NS_E1"}, layouts.Select(Function(l) l.@Name))
        ' Each of the two layouts holds exactly one viewport. E0's is centred at 106,0 and NS_E1's
        ' at 106,10.4.
        Assert.Equal({"106,0,0", "106,10.4,0"}, layouts.Skip(1).Select(Function(l) l.Elements("AcadPViewport").Single().@ViewCenter))
    End Sub

    <Fact>
    Public Sub SampleLinesWithoutASectionViewGetNoLayout()
        Dim folder As String = OpenDrawing("corridor.xml")
        RunCommand("NOTADESERVICO", Sub(f)
                                        ' Index 1 picks the second sample line group, and the
                                        ' start of 1+00.000 sets where the range begins.
                                        Control(Of ComboBox)(f, "SampleLineGroupCombo").SelectedIndex = 1
                                        Control(Of TextBox)(f, "StartStaEdit").Text = "1+00.000"
                                        Control(Of TextBox)(f, "TemplateEdit").Text = "NS-A4"
                                        Control(Of TextBox)(f, "PrefixoEdit").Text = "NS"
                                        Click(f, "ExecuteButton")
                                    End Sub)
        ' Parcial from station 20: P0 (station 0, before it) and P2 (25) have no section view; P1
        ' (20) and P3 (40) are drawn from their own sections.
        Dim layouts = SavedLayouts(folder)
        Assert.Equal({"Model", "NS_P1", "NS_P3"}, layouts.Select(Function(l) l.@Name))
        Assert.Equal({"1+00.000", "2+00.000"}, layouts.Skip(1).Select(Function(l) l.Elements("AcadMText").First().@TextString))
        ' Both views share x 206, the axis of the views at x 200. Their y centres, 10.4 and 20.8,
        ' are 10.4 apart.
        Assert.Equal({"206,10.4,0", "206,20.8,0"}, layouts.Skip(1).Select(Function(l) l.Elements("AcadPViewport").Single().@ViewCenter))
        ' P1's markers repeat E1's pattern shifted 100 to the right. P3 adds one more leader at y
        ' 21.8, in its own view.
        Assert.Equal({"204,11.4,0>204,13.4,0", "202,12.4,0>202,7.4,0", "208,11.4,0>208,16.4,0", "211,12.9,0>211,10.9,0", "204,21.8,0>204,23.8,0"},
                     layouts(0).Elements("AcadLine").Select(Function(m) m.@StartPoint & ">" & m.@EndPoint))
    End Sub

End Class
