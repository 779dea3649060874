' Registers Civil 3D report commands with AutoCAD and keeps matching entries in the AutoCAD
' toolbox file ToolBoxCfg.xml. criaMenu first calls RemoveMenu, which strips this assembly's Tool
' elements and any empty Relatorios category from that file. criaMenu then rebuilds the category
' with seven tools whose macro names are the command subs at the end of the class. Both methods
' find the file through RegValue. Each command sub calls InitCivil3D, which reloads the separator
' settings and the shared Civil 3D COM objects, and only on success opens its form modally.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Microsoft.Win32
Imports System.Xml


Namespace C3DDLL
    ''' <summary>
    ''' Every member is Shared, so the COM references and separator settings are process-wide and
    ''' each command run overwrites them.
    ''' </summary>
    Public Class DLLC3DDLLCommands

        ''' <summary>
        ''' These five are Public and are filled by InitCivil3D at the start of every command. Until
        ''' a first successful call they hold Nothing.
        ''' </summary>
        Public Shared g_oCivilApp As Autodesk.AECC.Interop.UiLand.AeccApplication
        Public Shared g_oAeccDoc As Autodesk.AECC.Interop.UiLand.AeccDocument
        Public Shared g_oAeccDb As Autodesk.AECC.Interop.Land.AeccDatabase
        Public Shared g_oCivilRoadwayApp As Autodesk.AECC.Interop.UiRoadway.AeccRoadwayApplication
        Public Shared g_oRoadwayDocument As Autodesk.AECC.Interop.UiRoadway.AeccRoadwayDocument


        Private Shared mRoadApp As Autodesk.AECC.Interop.UiRoadway.AeccRoadwayApplication = New Autodesk.AECC.Interop.UiRoadway.AeccRoadwayApplication
        ''' <summary>
        ''' ProgIDs that InitCivil3D passes to the host's GetInterfaceObject to obtain the Civil
        ''' land and roadway COM applications.
        ''' </summary>
        Const sAppName As String = "AeccXUiLand.AeccApplication.10.4"
        Const sRoadwayAppName As String = "AeccXUiRoadway.AeccRoadwayApplication.10.4"
        ''' <summary>
        ''' Holds the attribute values that criaMenu copies onto one Tool element. Each macroname is
        ''' the name of a command sub in this class, so renaming a sub means changing its macroname
        ''' too.
        ''' </summary>
        Public Structure MenuNode
            Public name As String
            Public helpfile As String
            Public helptopic As String
            Public tooltip As String
            Public macroname As String
            Public description As String
        End Structure

        ''' <summary>
        ''' These are only starting values. InitCivil3D overwrites sThousand and rplPara from the
        ''' user's regional settings and always leaves rplDe as ".".
        ''' </summary>
        Public Shared rplDe As String = "."
        Public Shared rplPara As String = ","
        Public Shared sThousand As String = "."
        Public Shared Licenca As String = "EXEMPLOSISTEMAS"
        ''' <summary>
        ''' Read once, when the class is initialized, from the .NET current culture rather than from
        ''' the registry, so InitCivil3D does not change it.
        ''' </summary>
        Public Shared Ponto As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

        ''' <summary>
        ''' Controls whether RemoveMenu shows its success message box. It starts as True.
        ''' </summary>
        Private Shared exibeMsg As Boolean = True
        Public Shared oApp As AcadApplication


        ''' <summary>
        ''' Returns a registry value as a String and reports any exception through the ByRef ErrInfo
        ''' instead of throwing. The caller's variable is not reset first, so a message from an
        ''' earlier call survives a later successful one.
        ''' </summary>
        Private Shared Function RegValue(ByVal Hive As  _
            RegistryHive, ByVal Key As String, ByVal ValueName As  _
            String, Optional ByRef ErrInfo As String = "") As String

            Dim RK As RegistryKey
            Dim result As String
            Select Case Hive
                Case RegistryHive.ClassesRoot
                    RK = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    RK = Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    RK = Registry.CurrentUser
                Case RegistryHive.DynData
                    RK = Registry.DynData
                Case RegistryHive.LocalMachine
                    RK = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    RK = Registry.PerformanceData
                Case RegistryHive.Users
                    RK = Registry.Users
            End Select

            Dim RSK As RegistryKey
            Try
                ' OpenSubKey opens the key read-only. If the key is absent, result stays Nothing
                ' and ErrInfo is left untouched.
                RSK = RK.OpenSubKey(Key)
                If Not RSK Is Nothing Then
                    ' GetValue returns an Object, which is converted implicitly to String here. A
                    ' missing value name yields Nothing.
                    result = RSK.GetValue(ValueName)
                    RSK.Close()
                End If
            Catch Ex As Exception
                ErrInfo = Ex.Message
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Entry point that installs the Relatorios toolbox category. Every error ends in a message
        ''' box instead of propagating.
        ''' </summary>
        Public Shared Sub criaMenu()

            Try
                ' Clearing this assembly's old entries first is what lets the category be rebuilt.
                ' For example, if the category holds only this DLL's seven tools, RemoveMenu
                ' deletes all seven, then drops the now-empty category, and the Count test below
                ' sees 0 and recreates it.
                Dim strError As String = RemoveMenu()
                If strError <> "" Then
                    MsgBox(strError)
                    Return
                End If


                Dim MyAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                Dim AppLocation As String = MyAssembly.Location
                Dim strRoot As String = ""
                Dim Parte As String = RegValue(RegistryHive.LocalMachine, "SOFTWARE\Autodesk\AutoCAD\R17.2\ACAD-7000:409", "AllUsersRootFolder", strRoot)
                ' An empty strRoot means RegValue caught nothing, so execution falls through the
                ' empty branch. Any message stops here.
                If strRoot = "" Then
                    
                Else
                    MsgBox("Erro na leitura das variaveis de registro")
                    Return
                End If


                ' The toolbox file sits under the AllUsersRootFolder value read above. Load throws
                ' if the file is absent, and the outer Catch shows that message.
                Dim toolboxfile As String = Parte & "\enu\Data\ToolBox\ToolBoxCfg.xml"
                Dim ToolboxDoc As System.Xml.XmlDocument = New Xml.XmlDocument
                ToolboxDoc.Load(toolboxfile)

                ' If a Relatorios category survived RemoveMenu because it still has tools from
                ' other executables, nothing is added and the file is not saved here.
                Dim lstCategoria As XmlNodeList = ToolboxDoc.SelectNodes("ToolBox/RootCategory/Category[@name='Relatorios']")
                If lstCategoria.Count = 0 Then


                    Dim newCategory As XmlElement = ToolboxDoc.CreateElement("Category")
                    newCategory.SetAttribute("name", "Relatorios")
                    newCategory.SetAttribute("helpfile", "")
                    newCategory.SetAttribute("helptopic", "")
                    newCategory.SetAttribute("tooltip", "Relatorios Customizados pela Exemplo Sistemas")
                    newCategory.SetAttribute("description", "Relatorios Customizados pela Exemplo Sistemas")
                    newCategory.SetAttribute("readonly", "false")

                    Dim lstRaiz As XmlNodeList = ToolboxDoc.SelectNodes("ToolBox/RootCategory")
                    ' The new category goes under the last RootCategory. If there is none,
                    ' Item(-1) gives Nothing, AppendChild throws, and the Catch reports it.
                    Dim vRaiz As XmlElement = lstRaiz.Item(lstRaiz.Count - 1)
                    vRaiz.AppendChild(newCategory)

                    ' Bounds 0 to 6 give seven entries, and the loop below must use the same upper
                    ' bound.
                    Dim nodes(6) As MenuNode

                    nodes(0).name = "Curvas Horizontais - Coordenadas"
                    nodes(0).helpfile = ""
                    nodes(0).helptopic = ""
                    nodes(0).tooltip = "Curvas Horizontais - Coordenadas"
                    nodes(0).macroname = "executarAlinhamentoHorizontal"
                    nodes(0).description = "Tabela de Coordenadas e Estacas"

                    nodes(1).name = "Curvas Horizontais - Dados"
                    nodes(1).helpfile = ""
                    nodes(1).helptopic = ""
                    nodes(1).tooltip = "Curvas Horizontais - Dados"
                    nodes(1).macroname = "executarAlinhamentoHorizontalCompl"
                    nodes(1).description = "Tabela de elementos Planimetricos-25.05.09"

                    nodes(2).name = "Horizontal por Estaca"
                    nodes(2).helpfile = ""
                    nodes(2).helptopic = ""
                    nodes(2).tooltip = "Horizontal por Estaca"
                    nodes(2).macroname = "executarhorizontalestaca"
                    nodes(2).description = "Tabela de locação Planimétrica"

                    nodes(3).name = "Alinhamento Vertical"
                    nodes(3).helpfile = ""
                    nodes(3).helptopic = ""
                    nodes(3).tooltip = "Alinhamento Vertical"
                    nodes(3).macroname = "executarAlinhamentoVertical"
                    nodes(3).description = "Elementos geométricos de Altimetria"

                    nodes(4).name = "Vertical por Estaca"
                    nodes(4).helpfile = ""
                    nodes(4).helptopic = ""
                    nodes(4).tooltip = "Vertical por Estaca"
                    nodes(4).macroname = "executarVerticalEstaca"
                    nodes(4).description = "Nivelamento Altimétrico"

                    nodes(5).name = "Nota de Serviço"
                    nodes(5).helpfile = ""
                    nodes(5).helptopic = ""
                    nodes(5).tooltip = "Nota de Serviço"
                    nodes(5).macroname = "executarNS"
                    nodes(5).description = "Nota de Serviço"

                    nodes(6).name = "Nota de Serviço-Tabela"
                    nodes(6).helpfile = ""
                    nodes(6).helptopic = ""
                    nodes(6).tooltip = "Nota de Serviço-Tabela"
                    nodes(6).macroname = "executarNSCanal"
                    nodes(6).description = "Nota de Serviço-Tabela"

                    Dim iReg As Integer = 0

                    For iReg = 0 To 6
                        Dim newNode As XmlElement = ToolboxDoc.CreateElement("Tool")
                        newNode.SetAttribute("name", nodes(iReg).name)
                        newNode.SetAttribute("helpfile", nodes(iReg).helpfile)
                        newNode.SetAttribute("helptopic", nodes(iReg).helptopic)
                        newNode.SetAttribute("tooltip", nodes(iReg).tooltip)
                        newNode.SetAttribute("macroname", nodes(iReg).macroname)
                        newNode.SetAttribute("description", nodes(iReg).description)
                        ' Writing this assembly's own path here is what RemoveMenu later matches
                        ' on, so the two methods stay paired.
                        newNode.SetAttribute("executefile", AppLocation)
                        newNode.SetAttribute("executetype", ".NET")
                        newNode.SetAttribute("readonly", "false")

                        newCategory.AppendChild(newNode)
                    Next

                    ' Saving overwrites ToolBoxCfg.xml in place. The message asks for a restart
                    ' because the host reads the toolbox configuration elsewhere.
                    ToolboxDoc.Save(toolboxfile)
                    MsgBox("Menu Relatorios adicionado com sucesso. Reinicie o aplicativo")
                End If

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Returns "" on success or an error message, which criaMenu treats as a reason to stop. It
        ''' saves the file even when nothing matched.
        ''' </summary>
        Private Shared Function RemoveMenu() As String
            Try

                Dim MyAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                Dim AppLocation As String = MyAssembly.Location
                Dim strRoot As String = ""
                Dim Parte As String = RegValue(RegistryHive.LocalMachine, "SOFTWARE\Autodesk\AutoCAD\R17.2\ACAD-7000:409", "AllUsersRootFolder", strRoot)
                If strRoot = "" Then

                Else
                    MsgBox("Erro na leitura das variaveis de registro")
                    ' The read's error goes back, so criaMenu stops too.
                    Return strRoot
                End If


                Dim i As Integer = 0
                Dim toolboxfile As String = Parte & "\enu\Data\ToolBox\ToolBoxCfg.xml"
                Dim ToolboxDoc As System.Xml.XmlDocument = New Xml.XmlDocument
                ToolboxDoc.Load(toolboxfile)

                ' Matches Tool elements by exact executefile text. When the assembly path contains
                ' "C3DMENU.EXE", that part is swapped for "C3DDLL.DLL"; otherwise the path is used
                ' as is. Every removal goes through the parent of the first match.
                Dim lstMenu As XmlNodeList = ToolboxDoc.SelectNodes("ToolBox/RootCategory/Category/Tool[@executefile='" + AppLocation.Replace("C3DMENU.EXE", "C3DDLL.DLL") + "']")
                If lstMenu.Count > 0 Then
                    Dim pai As XmlNode = lstMenu(0).ParentNode
                    ' Walks the matches from last to first while detaching them.
                    For i = lstMenu.Count - 1 To 0 Step -1
                        pai.RemoveChild(lstMenu(i))
                    Next
                End If

                ' A category is removed only when it has no child nodes left. Any remaining Tool,
                ' including one from another executable, keeps it.
                lstMenu = ToolboxDoc.SelectNodes("ToolBox/RootCategory/Category[@name='Relatorios']")
                If lstMenu.Count > 0 Then
                    For i = lstMenu.Count - 1 To 0 Step -1
                        If lstMenu(i).ChildNodes.Count = 0 Then
                            lstMenu(i).ParentNode.RemoveChild(lstMenu(i))
                        End If
                    Next
                End If

                ToolboxDoc.Save(toolboxfile)

                If exibeMsg Then
                    MsgBox("Menu Relatorios removido com sucesso.")
                End If
                Return ""


            Catch ex As Exception
                ' Exceptions from loading, matching or saving become the return value, so criaMenu
                ' shows them and does not continue.
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Must succeed before any form opens, because it fills the shared fields that all callers
        ''' rely on. Returns False on any failure.
        ''' </summary>
        Private Shared Function InitCivil3D() As Boolean
            Try
                Dim sErrInfo As String = ""

                ' Both reads share sErrInfo, and the second read does not clear it. A failure in
                ' either one therefore leads to the fallback branch.
                sThousand = RegValue(RegistryHive.CurrentUser, "Control Panel\International", "sThousand", sErrInfo)
                rplPara = RegValue(RegistryHive.CurrentUser, "Control Panel\International", "sDecimal", sErrInfo)

                If sErrInfo = "" Then
                    ' With a regional decimal setting of ",", this leaves rplDe = "." and rplPara
                    ' = ",". A locale using "." gives "." for both.
                    rplDe = "."
                Else
                    rplDe = "."
                    rplPara = ","
                    MsgBox("Erro ao inicializar variaveis")
                    Return False
                End If

                ' The managed application object is taken as the COM AcadApplication so that
                ' GetInterfaceObject can be called on it.
                oApp = Application.AcadApplication


                ' The host hands out the Civil application by its ProgID. An unregistered ProgID
                ' throws, and the Catch returns False with no message.
                g_oCivilApp = oApp.GetInterfaceObject(sAppName)

                If g_oCivilApp Is Nothing Then
                    MsgBox("Error creating AeccXUiLand.AeccApplication.10.4, exit.")
                    InitCivil3D = False
                    Exit Function
                End If

                ' These fields are replaced on every call, so they follow whichever drawing is
                ' active when the command starts.
                g_oAeccDoc = g_oCivilApp.ActiveDocument
                g_oAeccDb = g_oCivilApp.ActiveDocument.Database
                g_oCivilRoadwayApp = oApp.GetInterfaceObject(sRoadwayAppName)
                g_oRoadwayDocument = g_oCivilRoadwayApp.ActiveDocument

                Return True
            Catch ex As Exception
                ' Any exception, including a missing roadway application, returns False silently.
                ' The calling command then shows its generic message.
                Return False
            End Try
        End Function

        ' 1 Alinhamento Horizontal 
        <Autodesk.AutoCAD.Runtime.CommandMethod("HORIZONTAL")> _
         Public Shared Sub executarAlinhamentoHorizontal()

            ' Every command follows this pattern: initialize the shared Civil objects, then block
            ' on a modal form. The sub returns only after the form closes.
            If InitCivil3D() Then
                Dim frm As frmAlinhamentoHorizontal = New frmAlinhamentoHorizontal
                Application.ShowModalDialog(frm)
            Else
                MsgBox("Erro ao iniciar DLL")
            End If
        End Sub

        ''' <summary>
        ''' Registered as HORIZONTALCOMPLEMENTAR and listed in the toolbox by criaMenu as the data
        ''' table for horizontal curves.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HORIZONTALCOMPLEMENTAR")> _
        Public Shared Sub executarAlinhamentoHorizontalCompl()

            If InitCivil3D() Then
                Dim frm As frmAlinhamentoHorizontalComplementar = New frmAlinhamentoHorizontalComplementar
                Application.ShowModalDialog(frm)
            Else
                MsgBox("Erro ao iniciar DLL")
            End If
        End Sub

        ''' <summary>
        ''' Registered as HORIZONTALPORESTACA. Its toolbox macroname is lower-case, so it must stay
        ''' in step with this sub's name.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HORIZONTALPORESTACA")> _
        Public Shared Sub executarhorizontalestaca()

            If InitCivil3D() Then
                Dim frm As frmHorizontalporEstaca = New frmHorizontalporEstaca
                Application.ShowModalDialog(frm)
            Else
                MsgBox("Erro ao iniciar DLL")
            End If
        End Sub

        ' 2 Alinhamento Vertical 
        <Autodesk.AutoCAD.Runtime.CommandMethod("VERTICAL")> _
         Public Shared Sub executarAlinhamentoVertical()

            If InitCivil3D() Then
                Dim frm As frmAlinhamentoVertical = New frmAlinhamentoVertical
                Application.ShowModalDialog(frm)
            Else
                MsgBox("Erro ao iniciar DLL")
            End If
        End Sub


        ''' <summary>
        ''' Registered as VERTICALPORESTACA and listed in the toolbox under "Vertical por Estaca".
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("VERTICALPORESTACA")> _
        Public Shared Sub executarVerticalEstaca()

            If InitCivil3D() Then
                Dim frm As frmVerticalporEstaca = New frmVerticalporEstaca
                Application.ShowModalDialog(frm)
            Else
                MsgBox("Erro ao iniciar DLL")
            End If
        End Sub

        ''' <summary>
        ''' NOTADESERVICO and NOTADESERVICOCANAL open the same form class and differ only in the
        ''' Tabela flag.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("NOTADESERVICO")> _
        Public Shared Sub executarNS()

            If InitCivil3D() Then
                Dim frm As frmNotaDeServico = New frmNotaDeServico
                Application.ShowModalDialog(frm)
            Else
                MsgBox("Erro ao iniciar DLL")
            End If
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("NOTADESERVICOCANAL")> _
        Public Shared Sub executarNSCanal()

            If InitCivil3D() Then
                Dim frm As frmNotaDeServico = New frmNotaDeServico
                ' The flag is set before the form is shown, so it is already in place when the
                ' form loads.
                frm.Tabela = True
                Application.ShowModalDialog(frm)
            Else
                MsgBox("Erro ao iniciar DLL")
            End If
        End Sub

    End Class
End Namespace
