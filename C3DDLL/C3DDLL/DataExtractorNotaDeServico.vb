' Extracts corridor cross-section points for each sample line of a sample line group and lays out
' one printed sheet per section. ExtractDataNS walks the sample lines that have a section view. It
' collects calculated points whose link carries a given code, splits them by offset sign, sorts
' and thins them, and writes offset/elevation pairs plus section and view extents into
' matrizPontoCota and summaries into g_oSlopeStakeData. It then calls montaLayout, which reads
' matrizPontoCota row by row and, per sample line in the station range, builds a paper layout with
' template, zoomed viewport, point tables, texts and numbered model-space markers.
' ExtractDataNSCanal fills only g_oSlopeStakeData, and the Format helpers format numbers from the
' drawing's ambient settings.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway
Imports System.Runtime.InteropServices

Namespace C3DDLL
Module DataExtractorNotaDeServico
    ''' <summary>
    ''' One row per sample line that has a section view, in sample-line order. From column 0 come
    ''' the left offset/elevation pairs, then the right pairs. Columns 190 to 205 hold the section
    ''' view's box, the section and view lengths and elevations, the left point count (198), the
    ''' right count minus one (199) and two centreline elevations. ExtractDataNS fills it and
    ''' montaLayout reads it by row.
    ''' </summary>
    Public matrizPontoCota As Object(,)
    ''' <summary>
    ''' Set to the number of rows written into matrizPontoCota at the end of ExtractDataNS.
    ''' </summary>
    Private linhaFinal As Integer
    Public matrizPosixLinks As Object(,)                'matriz de coordenadas em posix inicial
    Public linhaMatrizPosixLinks As Integer
    Public matrizEsquerda As Object(,)
    Public matrizDireita As Object(,)
    Public linhaMatrizEsquerda As Integer
    Public linhaMatrizDireita As Integer
    Public colunaMatrizDireita As Integer
    Public colunaMatrizEsquerda As Integer
    Public controlaSecao As Integer
    Public matrizNSExcel(50, 50) As String
    Public matrizFinalTeste As Object(,)

    Public matrizDados As Object(,)
    Public linhaMatrizDados As Integer

    Public Const nStartStationIndex As Integer = 0
    Public Const nStartNorthingIndex As Integer = 1
    Public Const nStartEastingIndex As Integer = 2
    Public Const nEndStationIndex As Integer = 3
    Public Const nEndNorthingIndex As Integer = 4
    Public Const nEndEastingIndex As Integer = 5
    Public Const nLengthValueIndex As Integer = 6
    Public Const nDirectionIndex As Integer = 7
    Public Const nLastIndex As Integer = 7

    ''' <summary>
    ''' Slots of each ponto array: the left and right offset dictionaries, then the GetEndColumnInfo
    ''' results.
    ''' </summary>
    Public Const nLeftIndex As Integer = 0
    Public Const nRightIndex As Integer = 1
    Public Const nLeftEndIndex As Integer = 2
    Public Const nRightEndIndex As Integer = 3

    ''' <summary>
    ''' Slots of the per-point arrays. GetEndColumnInfo reuses the first three for its C/F, @ and
    ''' slope text.
    ''' </summary>
    Public Const nCodeIndex As Integer = 0
    Public Const nOffsetIndex As Integer = 1
    Public Const nElevIndex As Integer = 2
    Public Const nSlopeIndex As Integer = 3

    Public matriz2(50, 50) As String
    Public contaColuna As Integer

    ''' <summary>
    ''' Keyed by station (a Double). Each value is a four-slot ponto array laid out by nLeftIndex to
    ''' nRightEndIndex, and only the first entry for a station is kept. ExtractDataNS,
    ''' ExtractDataNSCanal and montaLayout each clear it when they start.
    ''' </summary>
    Public g_oSlopeStakeData As New Scripting.Dictionary

#Region "Data extraction functions"
    ''' <summary>
    ''' Formats a coordinate using the roadway database's section coordinate settings. The settings
    ''' are read afresh on every call, so a change in the drawing applies to the next call. The
    ''' other three helpers read alignment ambient settings instead.
    ''' </summary>
    Public Function FormatCoordSettings(ByVal dDis As Double) As String
        Dim oSettingsCoordinate As AeccSettingsCoordinate
        oSettingsCoordinate = DLLC3DDLLCommands.g_oAeccDb.AeccRoadDb.Settings.SectionSettings.AmbientSettings.CoordinateSettings
        With oSettingsCoordinate
            FormatCoordSettings = Formata.FormatDistance(dDis, .Unit.Value, .Precision.Value, .Rounding.Value, .Sign.Value, True)
        End With
    End Function

    ''' <summary>
    ''' Used for the offset text stored in the slope-stake dictionaries. Unit, precision, rounding
    ''' and sign come from the alignment ambient distance settings at call time.
    ''' </summary>
    Public Function FormatDistSettings(ByVal dDis As Double) As String
        Dim oSettingsDistance As AeccSettingsDistance
        oSettingsDistance = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DistanceSettings
        With oSettingsDistance
            FormatDistSettings = Formata.FormatDistance(dDis, .Unit.Value, .Precision.Value, .Rounding.Value, .Sign.Value, True)
        End With
    End Function

    ''' <summary>
    ''' Passes all ten direction settings, from unit to bearing quadrant, through to
    ''' Formata.FormatDirection in that order.
    ''' </summary>
    Public Function FormatDirSettings(ByVal dDirection As Double) As String
        Dim oSettingsDirection As AeccSettingsDirection
        oSettingsDirection = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DirectionSettings
        With oSettingsDirection
            FormatDirSettings = Formata.FormatDirection(dDirection, .Unit.Value, _
                                    .Precision.Value, .Rounding.Value, .Format.Value, _
                                    .Direction.Value, .Capitalization.Value, .Sign.Value, _
                                    .MeasurementType.Value, .BearingQuadrant.Value)
        End With
    End Function

    ''' <summary>
    ''' Elevation formatter. It reuses Formata.FormatDistance, but with the alignment ambient
    ''' elevation settings.
    ''' </summary>
    Public Function FormatElevSettings(ByVal dDis As Double) As String
        Dim oSettingsElev As AeccSettingsElevation
        oSettingsElev = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.ElevationSettings
        With oSettingsElev
            FormatElevSettings = Formata.FormatDistance(dDis, .Unit.Value, .Precision.Value, .Rounding.Value, .Sign.Value, True)
        End With
    End Function

    ''' <summary>
    ''' Makes the named layout current and then repeatedly deletes the active paper-space viewport.
    ''' On Error Resume Next swallows every error, so a missing layout or a failed delete ends
    ''' silently. The function returns Nothing.
    ''' </summary>
    Public Function excluiViewports(ByVal nome As String)
        On Error Resume Next
        Dim appAc As AcadApplication
        Dim cont As Integer
        Dim numeroViewports As Integer

        appAc = Application.AcadApplication

        appAc.ActiveDocument.ActiveLayout = appAc.ActiveDocument.Layouts.Item(nome)
        'metodo para contar o número de viewports e pegar as ultimas criadas.
        numeroViewports = appAc.ActiveDocument.PaperSpace.Count
        ' Make the active space the document's PaperSpace
        appAc.ActiveDocument.ActiveSpace = AcActiveSpace.acPaperSpace
        ' The active layer is unlocked first, because objects on a locked layer cannot be erased.
        appAc.ActiveDocument.ActiveLayer.Lock = False
        ' Each pass switches into model space through a viewport and back to paper space, so that
        ' ActivePViewport names a viewport to delete. With one or zero paper-space objects the
        ' loop does not run.
        For cont = 1 To numeroViewports - 1
            appAc.ActiveDocument.MSpace = True
            appAc.ActiveDocument.ActiveSpace = AcActiveSpace.acPaperSpace
            appAc.ActiveDocument.ActivePViewport.Delete()
        Next
    End Function

    ''' <summary>
    ''' Draws one sheet per sample line whose station lies from stationStart to stationEnd. Geometry
    ''' and point lists come from matrizPontoCota rather than from the corridor. So ExtractDataNS
    ''' must have filled that matrix first, with its rows in the same sample-line order as the loop
    ''' below.
    ''' </summary>
    Public Function montaLayout(ByVal oCorridor As AeccCorridor, _
                                ByVal oBaseline As AeccBaseline, _
                                ByVal oSampleLineGroups As AeccSampleLineGroup, _
                                ByVal stationStart As Double, _
                                ByVal stationEnd As Double, _
                                ByVal sCodeName As String, _
                                ByVal linhaMatrizDireita As Integer, _
                                ByVal colunaMatrizDireita As Integer, _
                                ByVal linhaMatrizEsquerda As Integer, _
                                ByVal colunaMatrizEsquerda As Integer, _
                                ByVal controlaSecao As Integer, _
                                ByVal nomeTemplate As String, _
                                ByVal txtTrecho As String, _
                                ByVal txtTituloProjeto As String, _
                                ByVal txtPrefixo As String, _
                                ByVal qtdeSampleLines As Double) As Boolean

        ' With qtdeSampleLines = 0 (no sample line has a section view) it is 0.
        Dim numeroSampleLines As Integer = If(qtdeSampleLines = 0, 0, CInt(1000 / qtdeSampleLines))
        Dim controlaBlocoPrincipal As Boolean
        Dim xTextoNS As Double
        Dim yTextoNS As Double
        Dim xTextoTrecho As Double
        Dim yTextoTrecho As Double
        Dim xTextoPVI As Double
        Dim yTextoPVI As Double
        Dim xTextoEscala As Double
        Dim yTextoEscala As Double
        Dim xTextoTituloProjeto As Double
        Dim yTextoTituloProjeto As Double
        Dim xPonteira As Double
        Dim larguraPapel As Double
        Dim alturaPapel As Double
        Dim yMargemSuperior As Double
        Dim yMargemSuperiorAux As Double
        Dim xMargemInferior As Double
        Dim xMargemSuperior As Double
        Dim rotacao As Double
        Dim fatorEscala As Double
        Dim escalaAux As Double
        Dim escala As String
        Dim alturaViewport As Double
        Dim pontoAux(1) As Double
        Dim ptPVI As Double()
        Dim ptMenor As Double()
        Dim ptMedio As Double()
        Dim ptCentro As Double()
        Dim coluna As Integer
        Dim esquerda As Integer
        Dim direita As Integer
        Dim linhaMatriz As Integer
        Dim i As Integer
        Dim linhaSectionView As Integer
        Dim qtdeLinhasSectionView As Integer
        Dim numeroPontos As Integer
        Dim numeroPontosDireita As Integer
        Dim firstObject As Object
        Dim secondObject As Object
        Dim pontoInicialZoom As Object
        Dim limiteInferior As Object
        Dim limiteSuperior As Object
        Dim xInicioBoundingBox As Object
        Dim yInicioBoundingBox As Object
        Dim margemInferiorEsquerda As Object
        Dim margemSuperiorDireita As Object
        Dim oLayout As AcadLayout
        Dim objPViewport As AcadPViewport
        Dim oSectionView As AeccSectionView
        Dim oAeccSampleLines As AeccSampleLines
        Dim espacamentoLinhasPVI As Object = 44

        xInicioBoundingBox = 30.5817
        yInicioBoundingBox = 20.8264

        oAeccSampleLines = oSampleLineGroups.SampleLines

        Dim objDoc As Object = Application.AcadApplication.ActiveDocument
        ' Fetches the land UI application object through its COM ProgID. Its ZoomWindow frames the
        ' section in the viewport further down.
        Dim oApp As Autodesk.AECC.Interop.UiLand.AeccApplication = DLLC3DDLLCommands.oApp.GetInterfaceObject("AeccXUiLand.AeccApplication.6.0")
        Dim oDoc As Autodesk.AECC.Interop.UiLand.AeccDocument = oApp.ActiveDocument

        ' Clears the shared slope-stake dictionary. ExtractDataNS fills it just before calling
        ' this method, so it is empty again once ExtractDataNS returns.
        g_oSlopeStakeData.RemoveAll()
        Dim lastStation As Double = -0.1122323323E+07
        ReDim ptPVI(2)
        larguraPapel = 297
        alturaPapel = 210
        ReDim ptMenor(2)
        ReDim ptMedio(2)
        ReDim ptCentro(2)
        coluna = 0
        esquerda = 0
        direita = 0
        linhaMatriz = 0
        qtdeLinhasSectionView = oSampleLineGroups.SampleLines.Count
        linhaSectionView = 0

        ' Two counters follow the loop. linhaSectionView is the position of the current sample
        ' line in the collection; it rises at the label below for every sample line, so
        ' SampleLines.Item(linhaSectionView) is the loop's own sample line. i is the
        ' matrizPontoCota row; it rises only for sample lines with a section view.
        For Each sampleline As AeccSampleLine In oSampleLineGroups.SampleLines
            ' The range is inclusive at both ends. Sample lines outside it still advance i below,
            ' so the rows stay aligned even when the range starts partway through the group.
            If sampleline.Station >= stationStart And sampleline.Station <= stationEnd Then

                qtdeLinhasSectionView = oAeccSampleLines.Item(linhaSectionView).SectionViews.Count
                sampleline.GetBoundingBox(limiteInferior, limiteSuperior)

                Dim pontoFinalZoom As Object
                Dim xTextoEstaca As Double
                Dim yTextoEstaca As Double
                Dim larguraViewport As Double
                Dim xTemp As Object = matrizPontoCota(i, 190)
                Dim yTemp As Object = matrizPontoCota(i, 191)
                ' A sample line in range without a section view jumps to proximaSampleline and
                ' skips the i increment. That matches ExtractDataNS, which writes no row for such
                ' a sample line.
                If qtdeLinhasSectionView = 0 Then
                    GoTo proximaSampleline
                End If
                oAeccSampleLines.Item(linhaSectionView).SectionViews.Item(0).GetBoundingBox(firstObject, secondObject)
                ' With column 194 = 60 and column 195 = 20 the value is 40, which selects the
                ' 1:200 band below.
                xPonteira = matrizPontoCota(i, 194) + (-1 * matrizPontoCota(i, 195))

                Dim secondaryView As Boolean
                Dim inverteOffset As Boolean
                Dim LeftSearch As Boolean
                Dim RightSearch As Boolean
                Dim secaoAtiva As Boolean
                Dim contaRow As Integer
                Dim alturaCol As Double
                Dim circleObj As AcadCircle
                Dim objLine As AcadLine
                Dim alturaRow As Double
                Dim maxBoundingBox As Object
                Dim cadText As AcadMText
                Dim ptMaior As Double()
                Dim contaReg As Integer
                ' This local hides the module-level contaColuna, so building the tables leaves the
                ' module field unchanged.
                Dim contaColuna As Integer
                Dim linhaCalculo As Integer
                Dim numeroLinhas As Long
                Dim numeroColunas As Long
                Dim numeroPonto As Integer
                Dim table2 As AcadTable
                Dim table As AcadTable
                Dim contaIteracao As Integer
                Dim primeiraColunaOffsets As Integer
                Dim fromTo As Object
                Dim circleCenter As Object
                Dim ptLineTo As Object
                Dim ptLineFrom As Object
                Dim textInsertPt As Object
                Dim curOff As Object
                Dim curElev As Object
                Dim nOffCalcCount As Integer
                Dim radiusCircle As Double
                Dim minBoundingBox As Object
                Dim elevMax As Double
                Dim elevMin As Double
                Dim novoOffset As Integer
                Dim layoutExiste As Boolean = False
                Dim nomeLayout As String
                nomeLayout = sampleline.Name
                Dim nomeMidia As String
                Dim dElevMax As Double
                Dim dElevMin As Double

                ' Looks for an existing layout named exactly after the sample line. Only when none
                ' exists is a new one created, and it gets txtPrefixo and an underscore in front:
                ' prefix NS and sample line A1 give NS_A1.
                For contaLayout As Integer = 0 To objDoc.Layouts.count - 1
                    If objDoc.Layouts(contaLayout).Name = nomeLayout Then
                        layoutExiste = True
                        Exit For
                    End If
                Next
                If Not layoutExiste Then
                    nomeLayout = txtPrefixo & "_" & nomeLayout
                    oLayout = objDoc.Layouts.Add(nomeLayout)
                Else
                    oLayout = objDoc.Layouts(nomeLayout)
                End If

                ' The plotter configuration is set by name before any plot settings are read.
                ' nomeMidia is assigned twice, and the configuration name is the value that
                ' remains.
                objDoc.Layouts(nomeLayout).ConfigName = "DWF6 ePlot.pc3"
                nomeMidia = objDoc.Layouts(nomeLayout).CanonicalMediaName
                nomeMidia = objDoc.Layouts(nomeLayout).ConfigName

                ' Any plot rotation other than 90 degrees is set to 90, with a regen after each
                ' change.
                If oLayout.PlotRotation = AcPlotRotation.ac0degrees Then
                    oLayout.PlotRotation = AcPlotRotation.ac90degrees
                    objDoc.Regen(AcRegenType.acAllViewports)
                End If
                If oLayout.PlotRotation = AcPlotRotation.ac180degrees Then
                    oLayout.PlotRotation = AcPlotRotation.ac90degrees
                    objDoc.Regen(AcRegenType.acAllViewports)
                End If
                If oLayout.PlotRotation = AcPlotRotation.ac270degrees Then
                    oLayout.PlotRotation = AcPlotRotation.ac90degrees
                    objDoc.Regen(AcRegenType.acAllViewports)
                End If

                ' Activation comes before excluiViewports, which works on the active document. On
                ' a reused layout that call removes the viewports already there, so only the one
                ' added below shows the section.
                oLayout.Document.Activate()
                excluiViewports(nomeLayout)

                ' GetPaperMargins returns the lower-left and upper-right margins as arrays. The
                ' placement below crosses them: the x value uses the upper-right margin's y, and
                ' the y value uses the lower-left margin's x.
                objDoc.Layouts(nomeLayout).GetPaperMargins(margemInferiorEsquerda, margemSuperiorDireita)
                yMargemSuperior = margemSuperiorDireita(1)
                yMargemSuperiorAux = margemSuperiorDireita(1)
                xMargemInferior = margemInferiorEsquerda(0)
                xMargemSuperior = margemSuperiorDireita(0)

                ' ptPVI is the template's insertion point, and every sheet element is placed
                ' relative to it. Example: an upper-right margin y of 4 and a lower-left margin x
                ' of 3 give ptPVI = (17/2 - 4, 9/2 - 3) = (4.5, 1.5).
                ptPVI(0) = (larguraPapel - 280) / 2 - yMargemSuperior
                ptPVI(1) = (alturaPapel - 201) / 2 - xMargemInferior
                ptPVI(2) = 0
                rotacao = 0
                fatorEscala = 1
                ' excluiViewports ends with paper space active, so the template block normally
                ' goes into paper space, at scale 1 with no rotation.
                If objDoc.ActiveSpace = AcActiveSpace.acModelSpace Then
                    objDoc.ModelSpace.InsertBlock(ptPVI, nomeTemplate, fatorEscala, fatorEscala, fatorEscala, rotacao)
                Else
                    objDoc.PaperSpace.InsertBlock(ptPVI, nomeTemplate, fatorEscala, fatorEscala, fatorEscala, rotacao)
                End If
                objDoc.Regen(AcRegenType.acAllViewports)

                ' These offsets from ptPVI fix where each text sits on the template. Moving the
                ' insertion point moves all of them together.
                xTextoEstaca = ptPVI(0) + 5
                yTextoEstaca = ptPVI(1) + 48

                xTextoNS = ptPVI(0) + 55.2937
                yTextoNS = ptPVI(1) + 11.8162

                xTextoPVI = ptPVI(0) + 55.2937
                yTextoPVI = ptPVI(1) + 8.5

                xTextoTrecho = ptPVI(0) + 141
                yTextoTrecho = ptPVI(1) + 10

                xTextoEscala = ptPVI(0) + 211
                yTextoEscala = ptPVI(1) + 10

                xTextoTituloProjeto = ptPVI(0) + 259
                yTextoTituloProjeto = ptPVI(1) + 9.5

                ' Only the first section view of a sample line is used, here and in ExtractDataNS.
                oSectionView = sampleline.SectionViews.Item(0)
                objDoc.ActiveSpace = AcActiveSpace.acPaperSpace

                larguraViewport = 270
                alturaViewport = 140.5
                ' AddPViewport takes the centre, so half the width and height are added to put the
                ' lower-left corner on (xTextoEstaca, yTextoEstaca). With ptPVI (4.5, 1.5) the
                ' corner is (9.5, 49.5) and the centre is (144.5, 119.75).
                ptCentro(0) = xTextoEstaca + (larguraViewport / 2)
                ptCentro(1) = yTextoEstaca + (alturaViewport / 2)
                ptCentro(2) = 0
                objPViewport = objDoc.PaperSpace.AddPViewport(ptCentro, larguraViewport, alturaViewport)
                Dim viewCenter(2) As Double
                viewCenter(0) = 1
                viewCenter(1) = 1
                viewCenter(2) = 1
                ' Turning the viewport on and entering model space makes it the active viewport.
                ' The CustomScale and ZoomWindow calls below act on that viewport.
                objPViewport.Display(True)
                objDoc.MSpace = True
                objPViewport.Document.Activate()

                ' xPonteira is column 194 minus column 195. escalaAux is 1000 divided by the ratio
                ' in the label, for example 1000/500 = 2 for "1:500". Above 180 it is 1:1000.
                If xPonteira <= 50 Then
                    escalaAux = 5
                    escala = "1:200"
                ElseIf xPonteira > 50 And xPonteira <= 120 Then
                    escalaAux = 2
                    escala = "1:500"
                ElseIf xPonteira > 120 And xPonteira <= 180 Then
                    escalaAux = 4 / 3
                    escala = "1:750"
                Else
                    escalaAux = 1
                    escala = "1:1000"
                End If

                '*****************************
                oLayout.Document.Activate()
                objDoc.MSpace = True
                ' The scale is set here and set again after the zoom, because ZoomWindow changes
                ' the viewport's scale.
                objDoc.ActivePViewport.CustomScale = escalaAux
                objDoc.MSpace = True
                objDoc.Regen(AcRegenType.acActiveViewport)
                objDoc.MSpace = True
                objDoc.ActiveSpace = AcActiveSpace.acPaperSpace

                '*****************************
                oSectionView = sampleline.SectionViews.Item(0)

                elevMax = oSectionView.ElevationMax
                elevMin = oSectionView.ElevationMin

                ' GetBoundingBox is only used here to obtain two point arrays; their first two
                ' elements are overwritten next.
                oSectionView.GetBoundingBox(pontoInicialZoom, pontoFinalZoom)

                ' The window is the section view's box pulled in to the section's own extents. For
                ' x, the view's LengthLeft is removed and the section's LengthLeft added back; for
                ' y, the gap between the section and view minimum elevations is added. Example:
                ' box min x 1000, view LengthLeft 30 and section LengthLeft 25 give 995.
                pontoInicialZoom(0) = matrizPontoCota(i, 190) - matrizPontoCota(i, 204) + matrizPontoCota(i, 195)
                pontoInicialZoom(1) = matrizPontoCota(i, 191) + (matrizPontoCota(i, 196) - matrizPontoCota(i, 202))

                ' The far corner mirrors this from the box maximum, using the right lengths and
                ' the maximum elevations in columns 201 and 197.
                pontoFinalZoom(0) = matrizPontoCota(i, 192) - matrizPontoCota(i, 203) + matrizPontoCota(i, 194)
                pontoFinalZoom(1) = matrizPontoCota(i, 193) - (matrizPontoCota(i, 201) - matrizPontoCota(i, 197))
                ' ZoomWindow acts on the active viewport, the one just created.
                oApp.ZoomWindow(pontoInicialZoom, pontoFinalZoom)
                objDoc.ActivePViewport.CustomScale = escalaAux
                ' Locking the display keeps later zooms or pans in that viewport from changing the
                ' framed view and its scale.
                objDoc.ActivePViewport.DisplayLocked = True
                '************************************************** elevações ******************************************
                ptMaior = New Double(2) {}
                ' Back to paper space, so the tables and texts go onto the sheet and not through
                ' the viewport.
                objDoc.ActiveSpace = AcActiveSpace.acPaperSpace
                objDoc.MSpace = False

                'NÚMERO DE COLUNAS
                numeroColunas = 4
                'NÚMERO DE LINHAS
                numeroLinhas = CLng(matrizPontoCota(i, 198))

                alturaRow = 1  ' //tamanho da coluna
                alturaCol = 36   ' //largura das colunas
                ptMaior(0) = ptPVI(0) + 42.5
                ptMaior(1) = ptPVI(1) + 44.5
                ptMaior(2) = 0

                ' AddTable takes rows before columns, so this table has 4 rows and one column per
                ' left point. The first row is deleted at once, leaving 3. The whole table is then
                ' scaled to a quarter about its insertion point, so the 36-wide columns become 9
                ' wide.
                table2 = objDoc.PaperSpace.AddTable(ptMaior, numeroColunas, numeroLinhas, alturaRow, alturaCol)
                table2.DeleteRows(0, 1)
                table2.ScaleEntity(ptMaior, 0.25)
                objDoc.Regen(AcRegenType.acAllViewports)

                contaReg = 1
                contaRow = 0
                contaColuna = 0
                contaIteracao = 0
                ' Two matrix columns per left point, where column 198 holds the left point count.
                numeroPontos = CInt(matrizPontoCota(i, 198) * 2)
                contaIteracao = numeroPontos - 1

                ' An extra increment at the end of the body makes contaIteracao step by two. For 3
                ' left points it takes 0, 2 and 4 and reads the pairs in columns (0,1), (2,3) and
                ' (4,5). With no left points the body never runs.
                For contaIteracao = 0 To numeroPontos - 1
                    contaColuna = 0
                    ' SetCellValue also takes the row first. So contaColuna picks the row (0
                    ' number, 1 offset, 2 elevation) and contaRow picks the column, one per point.
                    table2.SetCellValue(contaColuna, contaRow, contaReg)

                    table2.SetCellTextHeight(contaColuna, contaRow, 1.5)
                    table2.SetCellTextStyle(contaColuna, contaRow, "ARIAL")
                    table2.SetAlignment(contaColuna + 1, AcCellAlignment.acTopRight)
                    table2.SetCellGridVisibility(contaColuna, contaRow, -1, False)
                    table2.RowHeight = 2.25

                    contaColuna = contaColuna + 1
                    contaReg = contaReg + 1

                    ' Left offsets are negative, so they are shown negated: -3.25 prints as 3.250.
                    table2.SetCellValue(contaColuna, contaRow, Format(-1 * matrizPontoCota(i, contaIteracao), "#0.000"))

                    table2.SetCellTextHeight(contaColuna, contaRow, 1.5)
                    table2.SetCellTextStyle(contaColuna, contaRow, "ARIAL")
                    table2.SetAlignment(contaColuna, AcCellAlignment.acTopRight)
                    table2.SetCellGridVisibility(contaColuna, contaRow, -1, False)
                    table2.RowHeight = 2.25

                    contaColuna = contaColuna + 1

                    table2.SetCellValue(contaColuna, contaRow, Format(matrizPontoCota(i, contaIteracao + 1), "#0.000"))

                    table2.SetCellTextHeight(contaColuna, contaRow, 1.5)
                    table2.SetCellTextStyle(contaColuna, contaRow, "ARIAL")
                    table2.SetCellGridVisibility(contaColuna, contaRow, -1, False)
                    table2.RowHeight = 2.25
                    table2.SetAlignment(contaColuna, AcCellAlignment.acTopRight)

                    contaRow = contaRow + 1
                    contaIteracao = contaIteracao + 1
                Next
                ' After the loop contaRow equals the number of points. This replaces the sequence
                ' number in the last column with 33, and the marker loop below labels the same
                ' last point 33 as well.
                table2.SetCellValue(0, contaRow - 1, 33)
                objDoc.Regen(AcRegenType.acAllViewports)
                '***************************************************
                ptMaior(0) = ptPVI(0) + 40
                ptMaior(1) = ptPVI(1) + 18.5
                ptMaior(2) = 0

                ' The station text comes from the corridor's first baseline alignment, not from
                ' oBaseline, and it includes station equations.
                Dim txt9 As AcadMText = objDoc.PaperSpace.AddMText(ptMaior, 33, "")
                txt9.Height = 1.5
                txt9.StyleName = "ARIAL"
                txt9.TextString = oCorridor.Baselines.Item(0).Alignment.GetStationStringWithEquations(sampleline.Station)
                txt9.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                ptMaior(0) = xTextoNS
                ptMaior(1) = yTextoNS
                ptMaior(2) = 0

                ' Column 200 is the section elevation at offset 0. txt5 below shows column 205,
                ' the right point found at offset exactly 0, or else the profile elevation.
                Dim txt7 As AcadMText = objDoc.PaperSpace.AddMText(ptMaior, 17, Format(matrizPontoCota(i, 200), "#0.000"))
                txt7.Height = 1.5
                txt7.StyleName = "ARIAL"
                txt7.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleRight

                ptMaior(0) = xTextoPVI
                ptMaior(1) = yTextoPVI
                ptMaior(2) = 0

                Dim txt5 As AcadMText = objDoc.PaperSpace.AddMText(ptMaior, 17, Format(matrizPontoCota(i, 205), "#0.000"))
                txt5.Height = 1.5
                txt5.StyleName = "ARIAL"
                txt5.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleRight

                ptMaior(0) = xTextoTrecho
                ptMaior(1) = yTextoTrecho
                ptMaior(2) = 0

                ' The texts do not match the names of their positions. The Trecho position shows
                ' the project title, the Escala position shows the trecho text, and the
                ' TituloProjeto position shows the scale label at height 2.
                Dim txt6 As AcadMText = objDoc.PaperSpace.AddMText(ptMaior, 70, txtTituloProjeto)
                txt6.Height = 1.5
                txt6.StyleName = "ARIAL"
                txt6.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                ptMaior(0) = xTextoEscala
                ptMaior(1) = yTextoEscala
                ptMaior(2) = 0

                Dim txt4 As AcadMText = objDoc.PaperSpace.AddMText(ptMaior, 47.9643, txtTrecho)
                txt4.Height = 1.5
                txt4.StyleName = "ARIAL"
                txt4.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                ptMaior(0) = xTextoTituloProjeto
                ptMaior(1) = yTextoTituloProjeto
                ptMaior(2) = 0

                Dim txt As AcadMText = objDoc.PaperSpace.AddMText(ptMaior, 16, escala)
                txt.Height = 2
                txt.StyleName = "ARIAL"
                txt.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                ptMaior(0) = 44
                ptMaior(1) = 20.5
                ptMaior(2) = 0

                numeroColunas = 4
                'NÚMERO DE LINHAS
                numeroLinhas = CLng(matrizPontoCota(i, 199))

                alturaRow = 1  ' //tamanho da coluna
                alturaCol = 36   ' //largura das colunas
                ptMaior(0) = ptPVI(0) + 42.5
                ' The right-point table sits 11 units below the left one. It is built the same
                ' way: transposed, with one column per right point.
                ptMaior(1) = ptPVI(1) + 33.5
                ptMaior(2) = 0

                table = objDoc.PaperSpace.AddTable(ptMaior, numeroColunas, numeroLinhas, alturaRow, alturaCol)
                table.DeleteRows(0, 1)
                table.ScaleEntity(ptMaior, 0.25)

                contaReg = 1
                contaRow = 0
                contaColuna = 0
                contaIteracao = 0
                numeroPontosDireita = CInt(matrizPontoCota(i, 199) * 2)
                coluna = numeroPontos + 2

                ' Right pairs are read from column 2L+2, which skips the first right pair at 2L
                ' and 2L+1; column 199 holds the right count minus one to match. Example: 3 left
                ' and 4 right points fill columns 0 to 13, and this loop reads (8,9), (10,11) and
                ' (12,13).
                For contaIteracao = matrizPontoCota(i, 198) * 2 + 2 To numeroPontosDireita + numeroPontos + 2 - 1
                    contaColuna = 0

                    table.SetCellValue(contaColuna, contaRow, contaReg)
                    table.SetCellTextHeight(contaColuna, contaRow, 1.5)
                    table.SetCellTextStyle(contaColuna, contaRow, "ARIAL")
                    table.SetAlignment(contaColuna + 1, AcCellAlignment.acTopRight)
                    table.SetCellGridVisibility(contaColuna, contaRow, -1, False)
                    table.RowHeight = 2.25

                    contaColuna = contaColuna + 1
                    contaReg = contaReg + 1

                    table.SetCellValue(contaColuna, contaRow, Format(matrizPontoCota(i, contaIteracao), "#0.000"))
                    table.SetCellTextHeight(contaColuna, contaRow, 1.5)
                    table.SetCellTextStyle(contaColuna, contaRow, "ARIAL")
                    table.SetAlignment(contaColuna, AcCellAlignment.acTopRight)
                    table.SetCellGridVisibility(contaColuna, contaRow, -1, False)
                    table.RowHeight = 2.25

                    contaIteracao = contaIteracao + 1
                    contaColuna = contaColuna + 1

                    table.SetCellValue(contaColuna, contaRow, Format(matrizPontoCota(i, contaIteracao), "#0.000"))
                    table.SetCellTextHeight(contaColuna, contaRow, 1.5)
                    table.SetCellTextStyle(contaColuna, contaRow, "ARIAL")
                    table.SetCellGridVisibility(contaColuna, contaRow, -1, False)
                    table.RowHeight = 2.25
                    table.SetAlignment(contaColuna, AcCellAlignment.acTopRight)

                    contaRow = contaRow + 1
                Next
                ' As with the left table, the last right column's number becomes 33.
                table.SetCellValue(0, contaRow - 1, 33)

                ' The markers are drawn in model space at the section view's position, one per
                ' tabulated point. The four flags below form a cycle that gives successive points
                ' leader lengths 2, -5, 5 and -2, then repeats.
                linhaCalculo = i
                LeftSearch = False
                RightSearch = False
                secondaryView = False
                inverteOffset = False
                secaoAtiva = True
                novoOffset = 5
                radiusCircle = 0.5

                primeiraColunaOffsets = matrizPontoCota(i, 198) * 2
                numeroPonto = 1

                For contaIteracao = 0 To primeiraColunaOffsets - 1
                    ' The four states in order: all flags false gives 2; LeftSearch alone gives
                    ' -5; LeftSearch with inverteOffset gives 5; those two with RightSearch give
                    ' -2 and clear the flags. secondaryView stays False throughout.
                    If LeftSearch = False And RightSearch = False And secondaryView = False And inverteOffset = False Then
                        LeftSearch = True
                        novoOffset = 2
                    ElseIf LeftSearch = True And RightSearch = False And secondaryView = False And inverteOffset = False Then
                        inverteOffset = True
                        novoOffset = -5
                    ElseIf LeftSearch = True And RightSearch = False And secondaryView = False And inverteOffset = True Then
                        RightSearch = True
                        novoOffset = 5
                    ElseIf LeftSearch = True And RightSearch = True And secondaryView = False And inverteOffset = True Then
                        LeftSearch = False
                        RightSearch = False
                        inverteOffset = False
                        secondaryView = False
                        novoOffset = -2
                    End If
                    xTemp = Nothing
                    yTemp = Nothing

                    ' Reads an offset and then an elevation, moving contaIteracao past the pair,
                    ' so this loop also steps by two.
                    curOff = matrizPontoCota(linhaCalculo, contaIteracao)
                    contaIteracao = contaIteracao + 1
                    curElev = matrizPontoCota(linhaCalculo, contaIteracao)
                    ' Elevations are measured from the view's ElevationMin and added to the box's
                    ' bottom y.
                    dElevMin = oAeccSampleLines.Item(linhaSectionView).SectionViews.Item(0).ElevationMin
                    dElevMax = oAeccSampleLines.Item(linhaSectionView).SectionViews.Item(0).ElevationMax

                    ' Both calls only supply point arrays, whose values are replaced below.
                    sampleline.SectionViews.Item(0).GetBoundingBox(minBoundingBox, maxBoundingBox)
                    sampleline.SectionViews.Item(0).GetBoundingBox(ptLineFrom, ptLineTo)

                    minBoundingBox(0) = matrizPontoCota(i, 190)
                    minBoundingBox(1) = matrizPontoCota(i, 191)

                    maxBoundingBox(0) = matrizPontoCota(i, 192)
                    maxBoundingBox(1) = matrizPontoCota(i, 193)

                    ' The base x is the box's minimum x minus the view's LengthLeft. The left
                    ' offset, which is negative, is added to it.
                    xTemp = matrizPontoCota(i, 190) + (-1 * matrizPontoCota(i, 204))
                    yTemp = matrizPontoCota(i, 191)

                    ' A vertical leader from the point, of length novoOffset: a positive value
                    ' runs up, a negative one down. Example: a point at y 12 with novoOffset -5
                    ' ends at 7.
                    ptLineFrom(0) = xTemp + curOff
                    ptLineFrom(1) = yTemp + (curElev - dElevMin)
                    ptLineFrom(2) = 0

                    ptLineTo(0) = xTemp + curOff
                    ptLineTo(1) = yTemp + (curElev - dElevMin) + novoOffset
                    ptLineTo(2) = 0

                    objLine = objDoc.ModelSpace.AddLine(ptLineFrom, ptLineTo)

                    sampleline.SectionViews.Item(0).GetBoundingBox(circleCenter, textInsertPt)
                    circleCenter(0) = xTemp + curOff
                    circleCenter(1) = yTemp + (curElev - dElevMin) + novoOffset
                    circleCenter(2) = 0
                    ' The circle centre sits 0.5 beyond the leader end, equal to the radius, so
                    ' the circle touches the end. An end at 7 with a downward leader gives a
                    ' centre at 6.5.
                    If novoOffset > 0 Then
                        circleCenter(1) = ptLineTo(1) + 0.5
                    Else
                        circleCenter(1) = ptLineTo(1) - 0.5
                    End If

                    circleObj = objDoc.ModelSpace.AddCircle(circleCenter, radiusCircle)

                    textInsertPt(0) = xTemp + curOff
                    textInsertPt(1) = yTemp + (curElev - dElevMin) + novoOffset
                    textInsertPt(2) = 0
                    ' The label goes 0.25 left of and 0.25 above the circle centre. Both branches
                    ' of the test apply the same shift.
                    textInsertPt(0) = circleCenter(0) - 0.25
                    If novoOffset > 0 Then
                        textInsertPt(1) = circleCenter(1) + 0.25
                    Else
                        textInsertPt(1) = circleCenter(1) + 0.25
                    End If

                    ' After the inner increment, contaIteracao is the elevation column, so this
                    ' matches only the last pair. That pair is labelled 33 and numeroPonto does
                    ' not advance, so 3 left points get 1, 2 and 33.
                    If contaIteracao = primeiraColunaOffsets - 1 Then
                        cadText = objDoc.ModelSpace.AddMText(textInsertPt, 0.5, "33")
                    Else
                        cadText = objDoc.ModelSpace.AddMText(textInsertPt, 0.5, numeroPonto)
                        numeroPonto = numeroPonto + 1
                    End If

                    cadText.Height = 0.5
                    cadText.StyleName = "ARIAL"
                    cadText.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter
                Next
                ' End bound for the right markers. It is the same range as the right table: from
                ' column 2L+2 up to 2L+2+2R-1, with R taken from column 199.
                primeiraColunaOffsets = matrizPontoCota(i, 198) * 2 + 2 + matrizPontoCota(i, 199) * 2
                numeroPonto = 1

                'LINHAS PARA CALCULAR INICIO
                For contaIteracao = matrizPontoCota(i, 198) * 2 + 2 To primeiraColunaOffsets - 1
                    ptLineFrom = Nothing
                    ptLineTo = Nothing
                    curOff = Nothing
                    curElev = Nothing
                    nOffCalcCount = Nothing
                    minBoundingBox = Nothing
                    maxBoundingBox = Nothing
                    circleCenter = Nothing
                    textInsertPt = Nothing
                    fromTo = Nothing

                    ' The leader cycle is not reset between the two loops, so it carries on from
                    ' the last left point. After 3 left points (2, -5, 5) the first right point
                    ' gets -2.
                    If LeftSearch = False And RightSearch = False And secondaryView = False And inverteOffset = False Then
                        LeftSearch = True
                        novoOffset = 2
                    ElseIf LeftSearch = True And RightSearch = False And secondaryView = False And inverteOffset = False Then
                        inverteOffset = True
                        novoOffset = -5
                    ElseIf LeftSearch = True And RightSearch = False And secondaryView = False And inverteOffset = True Then
                        RightSearch = True
                        novoOffset = 5
                    ElseIf LeftSearch = True And RightSearch = True And secondaryView = False And inverteOffset = True Then
                        LeftSearch = False
                        RightSearch = False
                        inverteOffset = False
                        secondaryView = False
                        novoOffset = -2
                    End If
                    xTemp = Nothing
                    yTemp = Nothing

                    curOff = matrizPontoCota(linhaCalculo, contaIteracao)
                    contaIteracao = contaIteracao + 1
                    curElev = matrizPontoCota(linhaCalculo, contaIteracao)
                    dElevMin = oAeccSampleLines.Item(linhaSectionView).SectionViews.Item(0).ElevationMin
                    dElevMax = oAeccSampleLines.Item(linhaSectionView).SectionViews.Item(0).ElevationMax

                    sampleline.SectionViews.Item(0).GetBoundingBox(minBoundingBox, maxBoundingBox)

                    minBoundingBox(0) = matrizPontoCota(i, 190)
                    minBoundingBox(1) = matrizPontoCota(i, 191)

                    maxBoundingBox(0) = matrizPontoCota(i, 192)
                    maxBoundingBox(1) = matrizPontoCota(i, 193)

                    ' The base x is the box's maximum x minus the view's LengthRight. Right
                    ' offsets are positive and are added to it.
                    xTemp = matrizPontoCota(i, 192) - matrizPontoCota(i, 203)
                    yTemp = matrizPontoCota(i, 191)

                    sampleline.SectionViews.Item(0).GetBoundingBox(ptLineFrom, ptLineTo)

                    ptLineFrom(0) = xTemp + curOff
                    ptLineFrom(1) = yTemp + (curElev - dElevMin)
                    ptLineFrom(2) = 0

                    ptLineTo(0) = xTemp + curOff
                    ptLineTo(1) = yTemp + (curElev - dElevMin) + novoOffset
                    ptLineTo(2) = 0

                    objLine = objDoc.ModelSpace.AddLine(ptLineFrom, ptLineTo)

                    sampleline.SectionViews.Item(0).GetBoundingBox(circleCenter, textInsertPt)
                    circleCenter(0) = xTemp + curOff
                    circleCenter(1) = yTemp + (curElev - dElevMin) + novoOffset
                    circleCenter(2) = 0
                    If novoOffset > 0 Then
                        circleCenter(1) = ptLineTo(1) + 0.5
                    Else
                        circleCenter(1) = ptLineTo(1) - 0.5
                    End If

                    circleObj = objDoc.ModelSpace.AddCircle(circleCenter, radiusCircle)

                    textInsertPt(0) = xTemp + curOff
                    textInsertPt(1) = yTemp + (curElev - dElevMin) + novoOffset
                    textInsertPt(2) = 0
                    textInsertPt(0) = circleCenter(0) - 0.25
                    If novoOffset > 0 Then
                        textInsertPt(1) = circleCenter(1) + 0.25
                    Else
                        textInsertPt(1) = circleCenter(1) + 0.25
                    End If

                    ' The last right pair is labelled 33, as in the right table.
                    If contaIteracao = primeiraColunaOffsets - 1 Then
                        cadText = objDoc.ModelSpace.AddMText(textInsertPt, 0.5, "33")
                    Else
                        cadText = objDoc.ModelSpace.AddMText(textInsertPt, 0.5, numeroPonto)
                        numeroPonto = numeroPonto + 1
                    End If

                    cadText.Height = 0.5
                    cadText.StyleName = "ARIAL"
                    cadText.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter
                Next

                objDoc.Regen(AcRegenType.acAllViewports)
            End If

            ' matrizPontoCota has a row only for each sample line with a section view.
            If sampleline.SectionViews.Count <> 0 Then
                i = i + 1
            End If
' Every sample line reaches this label, including skipped ones, so linhaSectionView keeps pace
' with the loop position.
proximaSampleline:
            linhaSectionView = linhaSectionView + 1
        Next
        coluna = coluna + 1

        ' controlaBlocoPrincipal keeps its default of False, since nothing in the method assigns
        ' it. ExtractDataNS does not read the result.
        Return controlaBlocoPrincipal
    End Function

    ''' <summary>
    ''' Builds matrizPontoCota and g_oSlopeStakeData from every sample line with a section view,
    ''' whatever its station; montaLayout applies the station range afterwards. Only AutoCAD runtime
    ''' exceptions are caught: their message is shown in a message box and the result is False. Any
    ''' other exception passes to the caller. On success the result is True, whatever montaLayout
    ''' returned.
    ''' </summary>
    Public Function ExtractDataNS(ByVal oCorridor As AeccCorridor, _
                                  ByVal oBaseline As AeccBaseline, _
                                  ByVal oSampleLineGroups As AeccSampleLineGroup, _
                                  ByVal stationStart As Double, _
                                  ByVal stationEnd As Double, _
                                  ByVal sCodeName As String, _
                                  ByVal tituloProjeto As String, _
                                  ByVal trecho As String, _
                                  ByVal nomeTemplate As String, _
                                  ByVal txtPrefixo As String) As Boolean

        Dim subtractionDict As Scripting.Dictionary
        Dim columnCont As Integer
        Dim contaDireita As Integer
        Dim contaEsquerda As Integer
        Dim additionDict As Scripting.Dictionary
        Dim curStation As Double
        Dim designProf As Double
        Dim lastStation As Double

        Dim extracted As Boolean = False
        g_oSlopeStakeData.RemoveAll()
        lastStation = -0.1122323323E+07

        ' Allows nine rows per sample line and columns 0 to 206, though only one row per sample
        ' line with a section view is written. Point pairs start at column 0 and must stay below
        ' column 190, where the extents begin. So one row holds at most 95 left and right pairs
        ' together.
        ReDim matrizPontoCota(oSampleLineGroups.SampleLines.Count * 9, 206)

        Dim countLines As Integer
        Dim oCalcLinks As AeccCalculatedLinks
        Dim firstObject As Object
        Dim secondObject As Object
        Dim ponto() As Object
        Dim last2Elev As Double
        Dim last2Off As Double
        Dim last2ElevRight As Double
        Dim last2OffRight As Double
        Dim lastElev As Double
        Dim lastOff As Double
        Dim lastElevRight As Double
        Dim lastOffRight As Double
        Dim myRegLeft As Object
        Dim myRegRight As Object
        Dim oKeysLeft As Object
        Dim oKeysRight As Object
        Dim elevacaoEixo As Double
        Dim myKey As Object
        Dim lastKey As Object
        Dim linha2 As Integer
        Dim qntdLinhaSampline As Integer
        Dim listaOffsetsLeft As Object
        Dim listaOffsetsRight As Object
        Dim offset As Double
        Dim pntOffsetElev As Object
        Dim curCols() As Object

        Try
            countLines = 0

            For Each sampleLine As AeccSampleLine In oSampleLineGroups.SampleLines
                ' A fresh ponto array for each sample line, since each one is stored in
                ' g_oSlopeStakeData.
                ReDim ponto(3)
                curStation = sampleLine.Station
                If sampleLine.SectionViews.Count <> 0 Then
                    If curStation - lastStation < 0.001 Then
                    Else
                        lastStation = curStation
                    End If

                    ' Each point elevation below is this profile elevation plus the elevation
                    ' returned for the point.
                    designProf = oBaseline.Profile.ElevationAt(curStation)
                    ' Only links carrying the code sCodeName at this station contribute points.
                    oCalcLinks = oBaseline(curStation).GetLinksByCode(sCodeName)

                    subtractionDict = New Scripting.Dictionary
                    additionDict = New Scripting.Dictionary

                    ' On each side, the previous point starts at offset 0 and the profile
                    ' elevation, so the first point's slope is measured from the centreline.
                    lastElev = designProf
                    lastOff = 0.0#
                    lastElevRight = designProf
                    lastOffRight = 0.0#
                    elevacaoEixo = designProf
                    columnCont = 0

                    sampleLine.SectionViews.Item(0).GetBoundingBox(firstObject, secondObject)

                    For Each calcLink As AeccCalculatedLink In oCalcLinks
                        For Each calcPoint As AeccCalculatedPoint In calcLink.CalculatedPoints
                            ' A new array for each point, because the dictionaries keep a
                            ' reference to it.
                            ReDim curCols(3)
                            pntOffsetElev = calcPoint.GetStationOffsetElevationToBaseline()
                            offset = pntOffsetElev(1)

                            ' Negative offsets go left; zero and positive offsets go right. A
                            ' repeated exact offset keeps the first point seen.
                            If offset < 0 Then
                                If Not subtractionDict.Exists(offset) Then
                                    last2Off = lastOff
                                    last2Elev = lastElev
                                    lastOff = offset
                                    lastElev = pntOffsetElev(2) + designProf

                                    curCols(nOffsetIndex) = lastOff
                                    curCols(nElevIndex) = lastElev
                                    curCols(nCodeIndex) = calcPoint.CorridorCodes.Item(0)
                                    ' The slope is taken against the previously collected point on
                                    ' the same side, in link enumeration order, not in offset
                                    ' order.
                                    curCols(nSlopeIndex) = GetSlopeData(lastOff, last2Off, lastElev, last2Elev)
                                    last2Elev = lastElev

                                    subtractionDict.Add(lastOff, curCols)
                                End If
                            Else
                                If Not additionDict.Exists(offset) Then
                                    last2OffRight = lastOffRight
                                    last2ElevRight = lastElevRight
                                    lastOffRight = offset
                                    lastElevRight = pntOffsetElev(2) + designProf

                                    curCols(nOffsetIndex) = lastOffRight
                                    curCols(nElevIndex) = lastElevRight
                                    curCols(nCodeIndex) = calcPoint.CorridorCodes.Item(0)
                                    curCols(nSlopeIndex) = GetSlopeData(lastOffRight, last2OffRight, lastElevRight, last2ElevRight)
                                    additionDict.Add(lastOffRight, curCols)
                                End If
                            End If
                        Next
                    Next

                    ' Keys are sorted with General.QuickSort. The left list is then walked from
                    ' its last element to its first, and the right list from first to last.
                    listaOffsetsLeft = subtractionDict.Keys
                    General.QuickSort(listaOffsetsLeft, -2, -2)
                    listaOffsetsRight = additionDict.Keys
                    General.QuickSort(listaOffsetsRight, -2, -2)

                    oKeysLeft = New Scripting.Dictionary
                    oKeysRight = New Scripting.Dictionary

                    lastKey = 1.0#
                    Dim myColsLeft(3) As String
                    Dim myColsRight(3) As String
                    contaDireita = 0
                    contaEsquerda = 0

                    For linha2 = UBound(listaOffsetsLeft) To 0 Step -1
                        myKey = listaOffsetsLeft(linha2)
                        ' Keys within 0.01 of the previous key are skipped, and lastKey moves even on
                        ' skipped keys. So 2.000, 2.008, 2.016 keep only 2.000. The start values
                        ' 1.0 and -1.0 lie at least 1 away from every key on their side, so the
                        ' first key is always kept.
                        If Math.Abs(myKey - lastKey) > 0.01 Then
                            last2Off = lastOff
                            last2Elev = lastElev

                            myRegLeft = subtractionDict.Item(myKey)
                            ' The dictionary entry holds formatted text, while lastOff, lastElev
                            ' and the matrix receive the raw numbers.
                            myColsLeft(nOffsetIndex) = FormatDistSettings(myRegLeft(nOffsetIndex))
                            myColsLeft(nElevIndex) = FormatElevSettings(myRegLeft(nElevIndex))
                            myColsLeft(nCodeIndex) = myRegLeft(nCodeIndex)
                            myColsLeft(nSlopeIndex) = myRegLeft(nSlopeIndex)

                            oKeysLeft.Add(myKey, myColsLeft)

                            lastOff = myRegLeft(nOffsetIndex)
                            lastElev = myRegLeft(nElevIndex)

                            ' Each kept left point takes two consecutive columns, offset then
                            ' elevation. contaEsquerda counts them for column 198.
                            matrizPontoCota(countLines, columnCont) = lastOff
                            columnCont = columnCont + 1
                            matrizPontoCota(countLines, columnCont) = lastElev
                            columnCont = columnCont + 1
                            contaEsquerda = contaEsquerda + 1
                        End If
                        lastKey = myKey
                    Next

                    lastKey = -1.0#

                    For Each myKey In listaOffsetsRight
                        If Math.Abs(myKey - lastKey) > 0.01 Then
                            last2OffRight = lastOffRight
                            last2ElevRight = lastElevRight

                            myRegRight = additionDict.Item(myKey)
                            myColsRight(nOffsetIndex) = FormatDistSettings(myRegRight(nOffsetIndex))
                            myColsRight(nElevIndex) = FormatElevSettings(myRegRight(nElevIndex))
                            myColsRight(nCodeIndex) = myRegRight(nCodeIndex)
                            myColsRight(nSlopeIndex) = myRegRight(nSlopeIndex)

                            oKeysRight.Add(myKey, myColsRight)

                            lastOffRight = myRegRight(nOffsetIndex)
                            lastElevRight = myRegRight(nElevIndex)

                            ' Right pairs continue where the left pairs stopped, so with L left
                            ' points they begin at column 2L.
                            matrizPontoCota(countLines, columnCont) = lastOffRight
                            columnCont = columnCont + 1
                            matrizPontoCota(countLines, columnCont) = lastElevRight
                            ' If no right point has offset exactly 0, elevacaoEixo stays the
                            ' profile elevation.
                            If lastOffRight = 0 Then
                                elevacaoEixo = lastElevRight
                            End If
                            columnCont = columnCont + 1
                            ' contaDireita counts the kept right points; column 199 stores it
                            ' minus one.
                            contaDireita = contaDireita + 1
                        End If
                        lastKey = myKey
                    Next

                    qntdLinhaSampline = sampleLine.SectionViews.Count

                    ' Columns 190 to 193 hold the corners of the first section view's box. Columns
                    ' 194 to 197 hold the first section's lengths and elevation range, and 201 to
                    ' 204 the section view's.
                    matrizPontoCota(countLines, 190) = firstObject(0)
                    matrizPontoCota(countLines, 191) = firstObject(1)
                    matrizPontoCota(countLines, 192) = secondObject(0)
                    matrizPontoCota(countLines, 193) = secondObject(1)
                    matrizPontoCota(countLines, 194) = sampleLine.Sections.Item(0).LengthRight
                    matrizPontoCota(countLines, 195) = sampleLine.Sections.Item(0).LengthLeft
                    matrizPontoCota(countLines, 196) = sampleLine.Sections.Item(0).ElevationMin
                    matrizPontoCota(countLines, 197) = sampleLine.Sections.Item(0).ElevationMax
                    matrizPontoCota(countLines, 198) = contaEsquerda
                    matrizPontoCota(countLines, 199) = contaDireita - 1
                    matrizPontoCota(countLines, 200) = sampleLine.Sections.Item(0).ElevationAt(0)
                    matrizPontoCota(countLines, 205) = elevacaoEixo
                    matrizPontoCota(countLines, 201) = sampleLine.SectionViews.Item(0).ElevationMax
                    matrizPontoCota(countLines, 202) = sampleLine.SectionViews.Item(0).ElevationMin
                    matrizPontoCota(countLines, 203) = sampleLine.SectionViews.Item(0).LengthRight
                    matrizPontoCota(countLines, 204) = sampleLine.SectionViews.Item(0).LengthLeft
                    ' A row is written only for sample lines with a section view; montaLayout
                    ' moves to the next row only after such a sample line.
                    countLines = countLines + 1

                    ' After the thinning loops, lastOff and lastElev are the last kept point on
                    ' each side, and last2Off and last2Elev the point kept before it. With fewer
                    ' than two kept points they hold values left from the collection loop.
                    ponto(nLeftEndIndex) = GetEndColumnInfo(last2Off, last2Elev, lastOff, lastElev)
                    ponto(nRightEndIndex) = GetEndColumnInfo(last2OffRight, last2ElevRight, lastOffRight, lastElevRight)
                    ponto(nLeftIndex) = oKeysLeft
                    ponto(nRightIndex) = oKeysRight

                    ' Only the first sample line at a given station is stored.
                    If Not g_oSlopeStakeData.Exists(curStation) Then
                        g_oSlopeStakeData.Add(curStation, ponto)
                    End If
                End If
            Next

            linhaFinal = countLines

            ' montaLayout runs only after every row is written, because it reads matrizPontoCota
            ' by row. countLines arrives there as qtdeSampleLines.
            montaLayout(oCorridor, oBaseline, oSampleLineGroups, stationStart, stationEnd, sCodeName, linhaMatrizDireita, colunaMatrizDireita, linhaMatrizEsquerda, colunaMatrizEsquerda, controlaSecao, nomeTemplate, trecho, tituloProjeto, txtPrefixo, countLines)
            extracted = True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
        Return extracted
    End Function

    ''' <summary>
    ''' Gives the slope between two points as text: the rise divided by the absolute offset
    ''' difference. A grade within ±0.1 uses VB's Percent format, so 0.05 becomes 5.00%. Steeper
    ''' grades become 1: followed by the ratio, so a rise of -1 over 2 gives 1:-0.50. Equal offsets
    ''' give 0.00. Formatting follows the current culture.
    ''' </summary>
    Private Function GetSlopeData(ByVal curOff As Double, ByVal lastOff As Double, _
                                  ByVal curElev As Double, ByVal lastElev As Double) As String
        Dim val1 As Double
        Dim val2 As Double
        Dim slopeData As Double

        val1 = Math.Abs(curOff - lastOff)
        val2 = curElev - lastElev

        If val1 <> 0 Then
            slopeData = val2 / val1
            If Math.Abs(slopeData) <= 0.1 Then
                GetSlopeData = Format(slopeData, "percent")
            Else
                GetSlopeData = "1:" & Format(slopeData, "0.00")
            End If
        Else
            GetSlopeData = Format(0, "0.00")
        End If
    End Function

    Private Function GetEndColumnInfo(ByVal last2Off As Double, ByVal last2Elev As Double, _
                                     ByVal lastOff As Double, ByVal lastElev As Double)
        Dim val As Double
        Dim colData(2) As Object

        val = lastElev - last2Elev
        If val < 0 Then
            colData(nCodeIndex) = "F" & Format(Math.Abs(val), "0.00")
        Else
            colData(nCodeIndex) = "C" & Format(val, "0.00")
        End If

        colData(nOffsetIndex) = "@" & Format(Math.Abs(lastOff - last2Off), "0.00")
        colData(nElevIndex) = GetSlopeData(lastOff, last2Off, lastElev, last2Elev)
        GetEndColumnInfo = colData
    End Function

    ''' <summary>
    ''' Collects the same left and right point dictionaries into g_oSlopeStakeData, for sample lines
    ''' within the station range. It does not fill matrizPontoCota or draw anything, and it does not
    ''' require a section view. A failure from GetLinksByCode onwards only skips that sample line.
    ''' </summary>
    Public Function ExtractDataNSCanal(ByVal oCorridor As AeccCorridor, _
                                       ByVal oBaseline As AeccBaseline, _
                                       ByVal oSampleLineGroups As AeccSampleLineGroup, _
                                       ByVal stationStart As Double, _
                                       ByVal stationEnd As Double, _
                                       ByVal sCodeName As String) As String
        Dim last2Elev As Double
        Dim last2Off As Double
        Dim last2ElevRight As Double
        Dim last2OffRight As Double

        g_oSlopeStakeData.RemoveAll()
        Dim subtractionDict As Scripting.Dictionary
        Dim additionDict As Scripting.Dictionary
        Dim curStation As Double
        Dim designProf As Double
        Dim lastStation As Double = -0.1122323323E+07
        Dim oCalcLinks As AeccCalculatedLinks
        Dim sampleLine As AeccSampleLine
        Dim ponto() As Object
        Dim myRegLeft As Object
        Dim myRegRight As Object
        Dim oKeysLeft As Object
        Dim oKeysRight As Object
        Dim myKey As Object
        Dim lastKey As Object
        Dim linha2 As Integer
        Dim lastElev As Double
        Dim lastOff As Double
        Dim lastElevRight As Double
        Dim lastOffRight As Double
        Dim listaOffsetsLeft As Object
        Dim listaOffsetsRight As Object
        Dim offset As Double
        Dim pntOffsetElev As Object
        Dim curCols() As Object

        For Each sampleLine In oSampleLineGroups.SampleLines
            ReDim ponto(3)
            curStation = sampleLine.Station
            ' The station is replaced by Util.valorEstaca applied to its station string with
            ' equations. The range test, the spacing test, the profile lookup and the dictionary
            ' key all use that value.
            curStation = Util.valorEstaca(oSampleLineGroups.Parent.GetStationStringWithEquations(curStation), oBaseline.Alignment)

            ' A sample line is kept only inside the inclusive range and at least 0.001 past the
            ' last kept station. lastStation moves only on kept lines, so after 100.0 a line at
            ' 100.0005 or at 99 is skipped.
            If curStation < stationStart Or curStation > stationEnd Then
            ElseIf curStation - lastStation < 0.001 Then
            Else
                lastStation = curStation

                designProf = oBaseline.Profile.ElevationAt(curStation)

                ' The handler is installed here and stays in force for the following iterations
                ' too.
                On Error GoTo NextSampleLine
                oCalcLinks = oBaseline(curStation).GetLinksByCode(sCodeName)

                subtractionDict = New Scripting.Dictionary
                additionDict = New Scripting.Dictionary

                lastElev = designProf
                lastOff = 0.0#

                lastElevRight = designProf
                lastOffRight = 0.0#

                For Each calcLink As AeccCalculatedLink In oCalcLinks
                    For Each calcPoint As AeccCalculatedPoint In calcLink.CalculatedPoints
                        ReDim curCols(3)
                        pntOffsetElev = calcPoint.GetStationOffsetElevationToBaseline()
                        offset = pntOffsetElev(1)

                        If offset < 0 Then
                            If Not subtractionDict.Exists(offset) Then
                                last2Off = lastOff
                                last2Elev = lastElev
                                lastOff = offset
                                lastElev = pntOffsetElev(2) + designProf

                                curCols(nOffsetIndex) = lastOff
                                curCols(nElevIndex) = lastElev
                                curCols(nCodeIndex) = calcPoint.CorridorCodes.Item(0)
                                curCols(nSlopeIndex) = GetSlopeData(lastOff, last2Off, lastElev, last2Elev)
                                last2Elev = lastElev

                                subtractionDict.Add(lastOff, curCols)
                            End If
                        Else
                            If Not additionDict.Exists(offset) Then
                                last2OffRight = lastOffRight
                                last2ElevRight = lastElevRight
                                lastOffRight = offset
                                lastElevRight = pntOffsetElev(2) + designProf

                                curCols(nOffsetIndex) = lastOffRight
                                curCols(nElevIndex) = lastElevRight
                                curCols(nCodeIndex) = calcPoint.CorridorCodes.Item(0)
                                curCols(nSlopeIndex) = GetSlopeData(lastOffRight, last2OffRight, lastElevRight, last2ElevRight)
                                additionDict.Add(lastOffRight, curCols)
                            End If
                        End If
                    Next
                Next

                listaOffsetsLeft = subtractionDict.Keys
                General.QuickSort(listaOffsetsLeft, -2, -2)
                listaOffsetsRight = additionDict.Keys
                General.QuickSort(listaOffsetsRight, -2, -2)

                oKeysLeft = New Scripting.Dictionary
                oKeysRight = New Scripting.Dictionary

                lastKey = 1.0#
                Dim myColsLeft(3) As String
                Dim myColsRight(3) As String

                ' Same thinning as in ExtractDataNS, but no matrix columns are written.
                For linha2 = UBound(listaOffsetsLeft) To 0 Step -1
                    myKey = listaOffsetsLeft(linha2)
                    If Math.Abs(myKey - lastKey) > 0.01 Then
                        last2Off = lastOff
                        last2Elev = lastElev

                        myRegLeft = subtractionDict.Item(myKey)
                        myColsLeft(nOffsetIndex) = FormatDistSettings(myRegLeft(nOffsetIndex))
                        myColsLeft(nElevIndex) = FormatElevSettings(myRegLeft(nElevIndex))
                        myColsLeft(nCodeIndex) = myRegLeft(nCodeIndex)
                        myColsLeft(nSlopeIndex) = myRegLeft(nSlopeIndex)

                        oKeysLeft.Add(myKey, myColsLeft)

                        lastOff = myRegLeft(nOffsetIndex)
                        lastElev = myRegLeft(nElevIndex)
                    End If
                    lastKey = myKey
                Next

                lastKey = -1.0#

                For Each myKey In listaOffsetsRight
                    If Math.Abs(myKey - lastKey) > 0.01 Then
                        last2OffRight = lastOffRight
                        last2ElevRight = lastElevRight

                        myRegRight = additionDict.Item(myKey)
                        myColsRight(nOffsetIndex) = FormatDistSettings(myRegRight(nOffsetIndex))
                        myColsRight(nElevIndex) = FormatElevSettings(myRegRight(nElevIndex))
                        myColsRight(nCodeIndex) = myRegRight(nCodeIndex)
                        myColsRight(nSlopeIndex) = myRegRight(nSlopeIndex)

                        oKeysRight.Add(myKey, myColsRight)

                        lastOffRight = myRegRight(nOffsetIndex)
                        lastElevRight = myRegRight(nElevIndex)
                    End If
                    lastKey = myKey
                Next

                ponto(nLeftEndIndex) = GetEndColumnInfo(last2Off, last2Elev, lastOff, lastElev)
                ponto(nRightEndIndex) = GetEndColumnInfo(last2OffRight, last2ElevRight, lastOffRight, lastElevRight)

                ponto(nLeftIndex) = oKeysLeft
                ponto(nRightIndex) = oKeysRight

                If Not g_oSlopeStakeData.Exists(curStation) Then
                    g_oSlopeStakeData.Add(curStation, ponto)
                End If
            End If
NextSampleLine:
            ' Resume clears the pending error and leaves handler mode, so a failure on a later
            ' sample line is trapped again. On a normal pass Err.Number is 0 and the loop simply
            ' continues.
            If Err.Number <> 0 Then
                Resume Proximo
            End If
Proximo:
        Next
        ' The result is always an empty string; the data is handed over through g_oSlopeStakeData.
        ExtractDataNSCanal = ""
    End Function
#End Region
End Module
End Namespace
