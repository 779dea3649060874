Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Points the host's all-users folder at a temporary copy of the toolbox file and runs the menu
''' installer twice. This checks that repeated installs replace the Relatorios category instead of
''' piling up copies.
''' </summary>
Public Class MenuTests

    <Fact>
    Public Sub CriaMenuTwiceLeavesOneRelatoriosCategoryWithSevenTools()
        ' The fresh folder stands for the host's all-users folder, holding a copy of its toolbox file.
        Dim root As String = OpenDrawing("drawing.xml")
        ' criaMenu is expected to find the toolbox under enu\Data\ToolBox below the folder named
        ' in the registry, so the copy is placed at that same relative path.
        Dim toolbox As String = IO.Path.Combine(root, "enu", "Data", "ToolBox", "ToolBoxCfg.xml")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(toolbox))
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ToolBoxCfg.xml"), toolbox)
        ' The key is opened for writing and its current AllUsersRootFolder value is kept, so the
        ' Finally block can restore the installed setting after both runs.
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Autodesk\AutoCAD\R17.2\ACAD-7000:409")
        Dim installed As Object = key.GetValue("AllUsersRootFolder")
        key.SetValue("AllUsersRootFolder", root & "/")
        Try
            ' On the first run the folder value ends in "/", so root & "/" is joined to the
            ' relative toolbox path.
            Global.C3DDLL.C3DDLL.DLLC3DDLLCommands.criaMenu()
            ' The folder may also be written without its trailing separator.
            key.SetValue("AllUsersRootFolder", root)
            Global.C3DDLL.C3DDLL.DLLC3DDLLCommands.criaMenu()
        Finally
            If installed IsNot Nothing Then key.SetValue("AllUsersRootFolder", installed)
        End Try
        Dim removed As String = "Menu Relatorios removido com sucesso."
        Dim added As String = "Menu Relatorios adicionado com sucesso. Reinicie o aplicativo"
        ' Each of the two calls reported a removal followed by an addition, in that order, and
        ' nothing else was reported.
        Assert.Equal({removed, added, removed, added}, Messages)
        Dim categories = XDocument.Load(toolbox).Root.Element("RootCategory").Elements("Category")
        ' After two runs there are exactly two categories: the existing Reports Manager and a
        ' single Relatorios appended after it.
        Assert.Equal({"Reports Manager", "Relatorios"}, categories.Select(Function(c) c.@name))
        Dim tools = categories.Last().Elements("Tool")
        Assert.Equal({"executarAlinhamentoHorizontal", "executarAlinhamentoHorizontalCompl", "executarhorizontalestaca",
                      "executarAlinhamentoVertical", "executarVerticalEstaca", "executarNS", "executarNSCanal"},
                     tools.Select(Function(t) t.@macroname))
        Assert.Equal("Curvas Horizontais - Coordenadas", tools.First().@name)
        Assert.Equal("Nota de Serviço-Tabela", tools.Last().@name)
        Dim dll As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "C3DDLL.dll")
        ' Every tool launches the C3DDLL.dll that sits beside the test assembly, as a .NET
        ' executable.
        Assert.All(tools, Sub(t) Assert.Equal({dll, ".NET"}, {t.@executefile, t.@executetype}))
    End Sub

End Class
