#Region "Imports"

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.LayerManager
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput

Imports autocad = Autodesk.AutoCAD.ApplicationServices.Application


Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.UiLand.UiCmdAttributes
Imports Autodesk.AECC.Interop.DocumentManagement
Imports Autodesk.AECC.Interop.LandUiSynergy
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AECC.Interop.RoadwayUiSynergy.UiCmdAttributes
Imports Autodesk.AECC.Interop.UiRoadway
Imports Autodesk.AECC.Interop.UiRoadway.UiCmdAttributes

Imports Autodesk.Aec.Land.Interop
Imports Autodesk.Aec.Roadway.Interop

Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices.Application
#End Region

Namespace C3DDLL

''' <summary>
''' The results live in module-level arrays, so each call replaces the previous report. matrizDados
''' must be filled before montaDadosFinais reads it.
''' </summary>
Public Module DataExtractorAlinhamentoVertical

    ' ** Profiles **
    '    Profile Matrix Data Table 
    Public matrizDados As Object(,)
    Public linhaDados As Integer

    Public qtde As Integer
    Public matrizDadosFinais As Object(,)
    ''' <summary>
    ''' Same shape as matrizDadosFinais. A nonzero value is the number of rows that cell covers in
    ''' the table.
    ''' </summary>
    Public matrizDadosFinaisRowSpan As Object(,)
    Public linhaDadosFinais As Integer


    Public Const nStationIndex As Integer = 0
    Public Const nElevationIndex As Integer = 1
    Public Const nGradeOutIndex As Integer = 2
    Public Const nCurveInfo As Integer = 3
    Public Const nLastIndex As Integer = 3

    Public Const nCurvTypeIndex As Integer = 0

    Public Const nPVCStationIndex As Integer = 1
    Public Const nPVCElevationIndex As Integer = 2
    Public Const nPVTStationIndex As Integer = 3
    Public Const nPVTElevationIndex As Integer = 4
    Public Const nHighStationIndex As Integer = 5
    Public Const nHighElevation As Integer = 6
    Public Const nLowStationIndex As Integer = 7
    Public Const nLowElevation As Integer = 8
    Public Const nGradeInIndex As Integer = 9
    Public Const nGradeChange As Integer = 10
    Public Const nCurveLenIndex As Integer = 11
    Public Const nKIndex As Integer = 12
    Public Const nHeadlightDisIndex As Integer = 13
    Public Const nPassingDisIndex As Integer = 13
    Public Const nStoppingDisIndex As Integer = 14
    Public Const nLastCurInfoIndex As Integer = 14


  
    Public g_oProfileDataArr() As Object

    ''' <summary>
    ''' Only FinishedGround profiles are read. For other types nothing is gathered, yet the final
    ''' table is still built. Always returns True.
    ''' </summary>
    Public Function ExtractDataAlinhamentoVertical(ByVal oProfile As AeccProfile, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean

        Dim aux As String
        Dim index As Integer
        Dim tempCurveDataArr(3) As Object

        index = 0


        ' Both arrays are sized for every PVI, but only PVIs inside the range are written.
        ' linhaDados counts the rows actually filled.
        ReDim g_oProfileDataArr(oProfile.PVIs.Count - 1)
        ReDim matrizDados(oProfile.PVIs.Count - 1, 20)
        linhaDados = 0

        If oProfile.Type = AeccProfileType.aeccExistingGround Then
            MsgBox("Solicitar Desenvolvimento do relatório para ExistingGround")
        ElseIf oProfile.Type = AeccProfileType.aeccFinishedGround Then   'caso for proj "FinishedGround"

            Dim oProfPVI As AeccProfilePVI

            For Each oProfPVI In oProfile.PVIs
                ' This stays in force for the rest of the function, so any failing property read
                ' leaves its cell empty and the loop goes on.
                On Error Resume Next
                tempCurveDataArr = Nothing

                aux = Util.pegaInteiro(oProfPVI.Station)

                'Condição e loop para colocar somente os dados(PVI/Curvas) da exibição do comando
                If Util.pegaInteiro(oProfPVI.Station) >= stationStart And Util.pegaInteiro(oProfPVI.Station) <= stationEnd Or Format(oProfPVI.Station, "0.") >= stationStart And Format(oProfPVI.Station, "0.") <= stationEnd Then

                    With oProfPVI
                        ' Coloco as informações de todos os PVIs na Matriz de Informarções 
                        matrizDados(linhaDados, 0) = oProfPVI.Station
                        matrizDados(linhaDados, 1) = oProfPVI.Elevation
                        matrizDados(linhaDados, 12) = oProfPVI.GradeIn
                        matrizDados(linhaDados, 13) = oProfPVI.GradeOut
                    End With


                    ' primeiro
                    Dim oPVI As AeccProfilePVICurve
                    oPVI = Nothing
                    ' If this PVI has no curve, the assignment fails and On Error Resume Next
                    ' skips it. oPVI then stays Nothing and columns 2 to 9 stay empty.
                    ' montaDadosFinais relies on this, using column 2 to tell curve rows
                    ' from plain PVIs.
                    oPVI = oProfPVI
                    If oPVI IsNot Nothing Then
                        Dim oCur(14) As Object
                        oCur = Nothing
                        With oPVI

                            matrizDados(linhaDados, 2) = oPVI.BeginStation
                            matrizDados(linhaDados, 3) = oPVI.BeginElevation
                            matrizDados(linhaDados, 4) = oPVI.EndStation
                            matrizDados(linhaDados, 5) = oPVI.EndElevation
                            matrizDados(linhaDados, 6) = oPVI.GradeIn
                            matrizDados(linhaDados, 7) = oPVI.GradeOut
                            matrizDados(linhaDados, 8) = oPVI.GradeChange
                            matrizDados(linhaDados, 9) = oPVI.CurveLength


                        End With
                    End If


                    g_oProfileDataArr(index) = tempCurveDataArr
                    index = index + 1
                    linhaDados = linhaDados + 1
                End If

            Next

        End If


        ' ** Aqui coloco as informações minhas na Matriz que vai para a Tabela

        montaDadosFinais(oProfile, stationStart, stationEnd)

        Return True
    End Function

    Public Function montaDadosFinais(ByVal oProfile As AeccProfile, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean
        Dim auxtexto As String
        Dim cM As Double
        Dim fator1 As Double
        Dim fator2 As Double
        Dim hf As Single
        Dim hr As Single
        Dim cSf As Double
        Dim cSr As Double

        Dim bExclude As Boolean

        ' This local hides the module-level qtde. There is one row for the first PVI, one for the
        ' last, and up to three (PCV, PIV, PTV) for each interior PVI. With 5 PVIs it is 11,
        ' giving rows 0 to 11.
        Dim qtde As Integer = ((oProfile.PVIs.Count - 2) * 3) + 2


        ReDim matrizDadosFinais(qtde, 10)
        ReDim matrizDadosFinaisRowSpan(qtde, 10)
        linhaDadosFinais = 0

        Dim i As Integer
        Dim index As Integer
        Dim control As Integer


        index = 0        ' Index it's to put the information in the UpperMatrix
        i = 1         ' I is to counte the PI numbers

        control = 3


        ' INICIO DE MINHAS CONFIGURACOES

        'vou definir os 2 primeiros para informacoes de Pti Inicial e tambem para sobrar espaco para ficar mais fácil de preencher no decorrer do processo
        matrizDadosFinais(linhaDadosFinais, 0) = ""
        matrizDadosFinais(linhaDadosFinais, 1) = "Inicial"
        matrizDadosFinais(linhaDadosFinais, 2) = Util.formataEstacaExibeAlinhVertical(oProfile, Val(matrizDados(index, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
        matrizDadosFinais(linhaDadosFinais, 3) = CDbl(matrizDados(index, 1))
        matrizDadosFinais(linhaDadosFinais, 5) = ""
        matrizDadosFinais(linhaDadosFinais, 6) = ""
        matrizDadosFinais(linhaDadosFinais, 7) = ""
        matrizDadosFinais(linhaDadosFinais, 8) = ""
        matrizDadosFinais(linhaDadosFinais, 9) = ""


        linhaDadosFinais = linhaDadosFinais + 1

        ' Only interior rows are handled here; the first and last are written outside the loop. On
        ' exit, index equals linhaDados - 1, the last filled row. With fewer than three rows the
        ' loop body is skipped and index stays 1, so the Final row reads row linhaDados - 1 itself.
        For index = 1 To linhaDados - 2
            If matrizDados(index, 2) <> Nothing Then

                ' Coloco a Numeracao na Matriz Iniciando em 1
                matrizDadosFinais(linhaDadosFinais, 0) = i
                ' A curve fills three rows (PCV, PIV, PTV), so these cells merge across all three.
                matrizDadosFinaisRowSpan(linhaDadosFinais, 0) = 3
                ' Seto os Valores do Fator 1 e do Fator 2
                fator1 = matrizDados(index, 0) - matrizDados(index, 2)
                fator2 = matrizDados(index, 4) - matrizDados(index, 0)

                ' Ambos devem estar dividido por 100 pois sao metros e para converter em estacao basta dividir por 100
                cSf = ((matrizDados(index, 1) - matrizDados(index, 3)) / (fator1 / 100))
                cSr = ((matrizDados(index, 5) - matrizDados(index, 1)) / (fator2 / 100))

                auxtexto = Mid(Str(cSf), 1, Len(cSf))
                cSf = Val(auxtexto)
                auxtexto = Mid(Str(cSr), 1, Len(cSr))
                cSr = Val(auxtexto)

                ' Se eu divido por 100 eu faco por 8...
                cM = ((matrizDados(index, 9) * ((cSr - cSf))) / (8 * 100))


                ' With equal halves the general formulas below reduce to (cSr - cSf) / (2 * L).
                ' hf and hr are Single, so they keep less precision.
                If fator1 = fator2 Then
                    hf = (cSr - cSf) / (2 * (fator1 + fator2))
                    hr = hf
                Else

                    hf = (fator2 * (cSr - cSf)) / (2 * fator1 * (fator1 + fator2))
                    hr = (fator1 * (cSr - cSf)) / (2 * fator2 * (fator1 + fator2))
                End If

                ' Como fica a Ultima linha? No PI ou no PCV? Aqui faco esse controle
                If control = 2 Then
                    matrizDadosFinais(linhaDadosFinais, 4) = cSf
                    matrizDadosFinaisRowSpan(linhaDadosFinais, 4) = 2
                    control = 3
                Else
                    matrizDadosFinais(linhaDadosFinais - 1, 4) = cSf
                    matrizDadosFinaisRowSpan(linhaDadosFinais - 1, 4) = 3
                End If


                matrizDadosFinais(linhaDadosFinais, 5) = fator1
                matrizDadosFinaisRowSpan(linhaDadosFinais, 5) = 3

                matrizDadosFinais(linhaDadosFinais, 6) = fator2
                matrizDadosFinaisRowSpan(linhaDadosFinais, 6) = 3

                matrizDadosFinais(linhaDadosFinais, 7) = cM
                matrizDadosFinaisRowSpan(linhaDadosFinais, 7) = 3

                matrizDadosFinais(linhaDadosFinais, 8) = CDbl(hf)
                matrizDadosFinaisRowSpan(linhaDadosFinais, 8) = 3

                matrizDadosFinais(linhaDadosFinais, 9) = CDbl(hr)
                matrizDadosFinaisRowSpan(linhaDadosFinais, 9) = 3

                ' Agora para o PCV
                matrizDadosFinais(linhaDadosFinais, 1) = "PCV"
                matrizDadosFinais(linhaDadosFinais, 2) = Util.formataEstacaExibeAlinhVertical(oProfile, Val(matrizDados(index, 2))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizDadosFinais(linhaDadosFinais, 3) = CDbl(matrizDados(index, 3))
                linhaDadosFinais = linhaDadosFinais + 1

                ' Agora para o PIV
                matrizDadosFinais(linhaDadosFinais, 1) = "PIV"
                matrizDadosFinais(linhaDadosFinais, 2) = Util.formataEstacaExibeAlinhVertical(oProfile, Val(matrizDados(index, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizDadosFinais(linhaDadosFinais, 3) = CDbl(matrizDados(index, 1))

                linhaDadosFinais = linhaDadosFinais + 1

                ' Agora para o PTV
                matrizDadosFinais(linhaDadosFinais, 1) = "PTV"
                matrizDadosFinais(linhaDadosFinais, 2) = Util.formataEstacaExibeAlinhVertical(oProfile, Val(matrizDados(index, 4))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizDadosFinais(linhaDadosFinais, 3) = CDbl(matrizDados(index, 5))
                linhaDadosFinais = linhaDadosFinais + 1

                i = i + 1

            Else

                matrizDadosFinais(linhaDadosFinais, 0) = i.ToString().Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                ' nKIndex is 12, so this reads column 12, which holds the PVI's GradeIn.
                ' Multiplying by 100 gives percent.
                cSf = CDbl(matrizDados(index, nKIndex)) * 100
                control = 2

                ' Only the "Inicial" row exists so far, so the grade is placed there, spanning 2
                ' rows.
                If linhaDadosFinais = 1 Then

                    'So tem uma linha de curva na PI1 e na PI no sei quantas
                    'passa na PI2
                    matrizDadosFinais(linhaDadosFinais - 1, 4) = cSf
                    matrizDadosFinaisRowSpan(linhaDadosFinais - 1, 4) = 2
                ElseIf matrizDados(index - 1, 2) <> Nothing Then
                    'Neste caso a variavel - 2 é pois para pode alterar o valor
                    'de 1 para 2 pois se não esta na ultima linha...
                    matrizDadosFinais(linhaDadosFinais - 1, 4) = cSf
                    matrizDadosFinaisRowSpan(linhaDadosFinais - 1, 4) = 2

                Else
                    matrizDadosFinais(linhaDadosFinais, 4) = cSf
                End If


                matrizDadosFinais(linhaDadosFinais, 5) = ""
                matrizDadosFinais(linhaDadosFinais, 6) = ""
                matrizDadosFinais(linhaDadosFinais, 7) = ""
                matrizDadosFinais(linhaDadosFinais, 8) = ""
                matrizDadosFinais(linhaDadosFinais, 9) = ""


                matrizDadosFinais(linhaDadosFinais, 1) = "PIV"
                matrizDadosFinais(linhaDadosFinais, 2) = Util.formataEstacaExibeAlinhVertical(oProfile, Val(matrizDados(index, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizDadosFinais(linhaDadosFinais, 3) = CDbl(matrizDados(index, 1))
                linhaDadosFinais = linhaDadosFinais + 1
                i = i + 1
            End If

        Next
        'Estou testando com 2 linhas
        If linhaDados = 3 Then
            If matrizDados(index, nKIndex) = matrizDados(index - 1, 13) Then

                cSr = matrizDados(index, nKIndex) * 100

            Else
                cSr = matrizDados(index, nKIndex) * 100
            End If
        Else
            cSr = matrizDados(linhaDados - 1, nKIndex) * 100
        End If

        matrizDadosFinais(linhaDadosFinais, 0) = ""
        matrizDadosFinais(linhaDadosFinais, 1) = " Final "
        matrizDadosFinais(linhaDadosFinais, 2) = Util.formataEstacaExibeAlinhVertical(oProfile, Val(matrizDados(linhaDados - 1, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
        matrizDadosFinais(linhaDadosFinais, 3) = CDbl(matrizDados(linhaDados - 1, 1))

        ' After a curve, the closing grade sits on the PTV row and spans into the Final row.
        If matrizDados(index - 1, 2) <> Nothing Then
            matrizDadosFinais(linhaDadosFinais - 1, 4) = cSr
            matrizDadosFinaisRowSpan(linhaDadosFinais - 1, 4) = 2
        Else
            matrizDadosFinais(linhaDadosFinais, 4) = cSr
            ' With only two PVIs in range, the grade moves to the "Inicial" row and spans both
            ' rows.
            If linhaDados = 2 Then
                matrizDadosFinais(linhaDadosFinais, 4) = ""
                matrizDadosFinais(linhaDadosFinais - 1, 4) = CDbl(matrizDados(index, nKIndex) * 100)
                matrizDadosFinaisRowSpan(linhaDadosFinais - 1, 4) = 2
            End If

        End If


        matrizDadosFinais(linhaDadosFinais, 5) = ""
        matrizDadosFinais(linhaDadosFinais, 6) = ""
        matrizDadosFinais(linhaDadosFinais, 7) = ""
        matrizDadosFinais(linhaDadosFinais, 8) = ""
        matrizDadosFinais(linhaDadosFinais, 9) = ""

        linhaDadosFinais = linhaDadosFinais + 1
        Return bExclude
    End Function


End Module
End Namespace
