' Builds a station-by-station table of a Civil 3D profile's elevations and keeps it in public
' module arrays for other code to read. ExtractData records the profile's start and end and
' samples the profile at each station index increment. It then starts a chain of calls:
' ExtractDataPontosNotaveis appends the alignment's geometry points with their labels,
' organizaTodosPontos sorts all rows by station, and montaDadosFinais writes labelled, formatted
' rows into matrizDadosFinais. The steps pass data only through module state (matrizTodosPontos,
' linhaTodosPontos, the start and end strings and the six control counters), so they must run in
' that order within one ExtractData call. The three format helpers turn numbers into text using
' the drawing's profile ambient settings.
Imports C3DDLL.C3DDLL
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports Autodesk
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.UiRoadway
Imports Autodesk.AECC.Interop.Land

Imports C3DDLL.C3DDLL.DLLC3DDLLCommands
Imports C3DDLL.C3DDLL.C3DUtil

Imports System.Math


Imports Microsoft.VisualBasic.FileIO.FileSystem


Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal


Namespace C3DDLL
Public Module DataExtractorVerticalPorEstaca

    ''' <summary>
    ''' Output table: column 0 holds the formatted station followed by its point label, and column 1
    ''' holds the elevation as a Double. After montaDadosFinais, linhaDadosFinais is its row count.
    ''' </summary>
    Public matrizDadosFinais As Object(,)
    Public linhaDadosFinais As Integer

    Public inicioAlinhamentoEstaca As String
    Public inicioAlinhamentoElevacao As String

    ''' <summary>
    ''' Set to "PC" when the first PT arrives with no PC before it and the profile start lies below
    ''' the first stored row. montaDadosFinais then starts with PI rows suppressed.
    ''' </summary>
    Public inicioAlinhamentoInsere As String

    Public fimAlinhamentoEstaca As String
    Public fimAlinhamentoElevacao As String

    ''' <summary>
    ''' Counts of each geometry point type within the profile range. montaDadosFinais compares them
    ''' in pairs: more closing than opening points means the profile starts inside a curve or
    ''' spiral, and more opening than closing means it ends inside one.
    ''' </summary>
    Public controlePC As Integer
    Public controlePT As Integer
    Public controleTE As Integer
    Public controleET As Integer
    Public controleCE As Integer
    Public controleEC As Integer


    ''' <summary>
    ''' Working table: column 0 is the station, column 1 the elevation and column 2 the point label
    ''' ("" for plain samples). linhaTodosPontos is the next free row, so it is also the count of
    ''' filled rows.
    ''' </summary>
    Public matrizTodosPontos As Object(,)
    Public linhaTodosPontos As Integer

    ''' <summary>
    ''' Used here only to estimate the size of profileDataArr. The actual sampling step is the
    ''' alignment's StationIndexIncrement.
    ''' </summary>
    Public g_staInc As Double
    Public g_oProfileDataArr As Object()
    Private g_oAlignDataArr2 As Object()

    ''' <summary>
    ''' Slot positions within each valoresAlinha row.
    ''' </summary>
    Public Const nStationIndex As Integer = 0
    Public Const nElevationIndex As Integer = 1
    Public Const nGradeIndex As Integer = 2
    Public Const nLocIndex As Integer = 3
    Public Const nLastIndex As Integer = 3

    ''' <summary>
    ''' Formats an elevation with the unit, precision, rounding and sign taken from the profile
    ''' ambient elevation settings.
    ''' </summary>
    Function FormatElevSettings(dDis As Double) As String
        Dim sRslt As String
        Dim Settings As AeccSettingsElevation
        Settings = g_oAeccDb.Settings.ProfileSettings.AmbientSettings.ElevationSettings
        sRslt = Formata.FormatDistance(dDis, Settings.Unit.Value, Settings.Precision.Value, Settings.Rounding.Value, Settings.Sign.Value, True)
        FormatElevSettings = sRslt
    End Function


    ''' <summary>
    ''' Same path as FormatElevSettings, but it uses the profile ambient distance settings.
    ''' </summary>
    Function FormatDistSettings(dDis As Double) As String
        Dim sRslt As String
        Dim Settings As AeccSettingsDistance
        Settings = g_oAeccDb.Settings.ProfileSettings.AmbientSettings.DistanceSettings
        sRslt = Formata.FormatDistance(dDis, Settings.Unit.Value, Settings.Precision.Value, Settings.Rounding.Value, Settings.Sign.Value, True)
        FormatDistSettings = sRslt
    End Function

    ''' <summary>
    ''' Formats a grade with the grade/slope settings; these pass a format code instead of a unit.
    ''' </summary>
    Function FormatGradSettings(dGrad As Double) As String
        Dim sRslt As String
        Dim Settings As AeccSettingsGradeSlope
        Settings = g_oAeccDb.Settings.ProfileSettings.AmbientSettings.GradeSlopeSettings
        sRslt = Formata.FormatGrade(dGrad, Settings.Format.Value, Settings.Precision.Value, Settings.Rounding.Value, Settings.Sign.Value)
        FormatGradSettings = sRslt
    End Function


    ''' <summary>
    ''' ExtractData samples the profile, adds the key geometry points, sorts them and builds
    ''' matrizDadosFinais. stationStart and stationEnd only filter the profile-start row; every
    ''' other row covers the whole profile.
    ''' </summary>
    Public Function ExtractData(oProfile As Land.AeccProfile, stationStart As Double, stationEnd As Double) As Boolean

        Dim i As Long
        Dim ett As String
        Dim ett2 As Double
        Dim LocalAux As Object = New Object(3) {}
        Dim valoresAlinha(3) As Object

        Dim station As Double
        Dim stationIndex As Integer

        Dim bpassou As Boolean

        ' From here on, a failing call is skipped and execution continues, so the method still
        ' reaches the key-point step and returns True when a Civil 3D call fails.
        On Error Resume Next

        Dim ll As Integer
        ll = 0

        Dim profileDataArr As Object()
        Dim lCount As Long
        Dim lCt As Long = 0

        ' Capacity estimate: one slot per g_staInc step plus three per PVI, and 1000 spare entries
        ' are added below.
        lCount = Int((oProfile.EndingStation - oProfile.StartingStation) / (g_staInc))
        lCount = lCount + oProfile.PVIs.Count * 3 + 1

        ReDim profileDataArr(lCount + 1000)

        valoresAlinha(nGradeIndex) = 0.0

        ' Rows run from 0 to Int(alignment length), with 11 columns. Example: an alignment from 0
        ' to 1000.5 gives 1001 rows; the loop below sets rows 0 to 999 to empty strings and leaves
        ' row 1000 as Nothing. Either empty value compares equal to Nothing in the row check in
        ' montaDadosFinais.
        ReDim matrizTodosPontos(Int(oProfile.Alignment.EndingStation - oProfile.Alignment.StartingStation), 10)

        Dim i2 As Integer
        Dim j2 As Integer

        i2 = 0
        j2 = 0

        i2 = 0
        Do While i2 <= Int(oProfile.Alignment.EndingStation - oProfile.Alignment.StartingStation) - 1
            j2 = 0
            Do While j2 <= 10
                matrizTodosPontos(i2, j2) = ""
                j2 = j2 + 1
            Loop
            i2 = i2 + 1
        Loop
        ' Resetting the row counter and the start marker makes each call rebuild the table from
        ' scratch.
        linhaTodosPontos = 0
        inicioAlinhamentoInsere = ""


        Dim x1 As Double, y1 As Double, z1 As Double
        Dim lCt2 As Long

        'pega quais são os pontos que estão no perfil

        '*******************************************************************
        ett2 = Format(oProfile.StartingStation, "#0.00")
        ' ett2 is the start station rounded to two decimals through Format's text. PointLocationEx
        ' confirms that the station lies on the alignment; if it does not, the start strings keep
        ' whatever an earlier call left in them.
        If oProfile.Alignment.PointLocationEx(ett2, 0, 0, x1, y1, z1) = AeccAlignmentReturnValue.aeccOK Then
            ' The unrounded station is stored, while the elevation is read at the rounded one.
            inicioAlinhamentoEstaca = oProfile.StartingStation
            inicioAlinhamentoElevacao = oProfile.ElevationAt(ett2)
        End If
        ett2 = Format(oProfile.EndingStation, "#0.00")

        ett = ett2

        ' The end station is tested and read without rounding.
        If oProfile.Alignment.PointLocationEx(oProfile.EndingStation, 0, 0, x1, y1, z1) = AeccAlignmentReturnValue.aeccOK Then
            'End station
            'Vertical Alignment
            fimAlinhamentoEstaca = oProfile.EndingStation
            fimAlinhamentoElevacao = oProfile.ElevationAt(oProfile.EndingStation)
        End If

        'for next (station incr.)
        lCt2 = lCt - 1  'REVERSE LOOKUP STATION

        On Error Resume Next

        ' Sampling starts at the first indexed station past the start. For example, a ratio of
        ' 6.85 with increment 20 gives index 6, so the first sample is 7 × 20 = 140.
        Dim dAux As Double = Double.Parse(Util.pegaInteiro(oProfile.StartingStation) / oProfile.Alignment.StationIndexIncrement)

        stationIndex = Int(dAux)

        dAux = Double.Parse((stationIndex + 1) * oProfile.Alignment.StationIndexIncrement)

        ' Samples fall on whole multiples of StationIndexIncrement, up to EndingStation inclusive
        ' when it lands on one. The exact start and end are added as separate rows by
        ' montaDadosFinais.
        For station = dAux To oProfile.EndingStation Step oProfile.Alignment.StationIndexIncrement
            bpassou = False
            For i = 0 To lCt2
                If profileDataArr(i)(nStationIndex) = station Then
                    bpassou = True
                    i = lCt2
                End If
            Next

            If bpassou = False Then

                ' Samples fill rows in ascending station order with an empty label, so row 0 holds
                ' the lowest sample when ExtractDataPontosNotaveis inspects it.
                matrizTodosPontos(linhaTodosPontos, 0) = station
                matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(station)
                linhaTodosPontos = linhaTodosPontos + 1

                valoresAlinha(nStationIndex) = station
                valoresAlinha(nElevationIndex) = oProfile.ElevationAt(station)
                valoresAlinha(nGradeIndex) = 0.0
                valoresAlinha(nLocIndex) = Nothing

                profileDataArr(lCt) = valoresAlinha
                lCt = lCt + 1


            End If
        Next

        '*******************************************************************

        '**************************************************************
        'grava os pontos que estão no perfil

        Call ExtractDataPontosNotaveis(oProfile, stationStart, stationEnd)
        '**************************************************************


        ExtractData = True

    End Function

    ''' <summary>
    ''' Returns "Feet" or "Meters" for the drawing's ambient distance unit, and an empty string for
    ''' any other unit.
    ''' </summary>
    Private Function GetUnitStr() As String
        Dim unitsString As String
        Dim unit As Object

        unitsString = ""
        unit = g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit

        If unit = AeccCoordinateUnitType.aeccCoordinateUnitFoot Then

            unitsString = "Feet"

        ElseIf unit = AeccCoordinateUnitType.aeccCoordinateUnitMeter Then

            unitsString = "Meters"

        End If

        GetUnitStr = unitsString
    End Function


    '************************************************************************
    '************************************************************************
    'monta lista dos pontos de tabela
    '************************************************************************
    '************************************************************************
    Public Function ExtractDataPontosNotaveis(oProfile As Land.AeccProfile, stationStart As Double, stationEnd As Double) As Boolean

        Dim k As Integer

        Dim staAux, elevAux, localAux As Double

        Dim station As AeccAlignmentStation
        Dim stations As AeccAlignmentStations

        ' All station types are requested, and the range test below keeps only those within the
        ' profile's station range, both ends included.
        stations = oProfile.Alignment.GetStations(AeccStationType.aeccAll, 0, 0)

        Dim sttSettings As AeccSettingsStation
        sttSettings = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(stations.Count)


        k = 0
        localAux = 0
        staAux = 0
        elevAux = 0

        ' Counters restart at zero on each call, because montaDadosFinais compares them for this
        ' profile only.
        controlePC = 0
        controlePT = 0
        controleTE = 0
        controleET = 0
        controleCE = 0
        controleEC = 0

        For Each station In stations

            With station
                If .Station >= oProfile.StartingStation And .Station <= oProfile.EndingStation Then

                    ' Each matching type appends one row at linhaTodosPontos with the station, the
                    ' elevation and a label. A station has a single geometry type, so at most one
                    ' block fires per station.
                    If .GeometryPointType = AeccGeometryPointType.aeccCurveCompCurve Then
                        'CCC
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "PCC"
                        linhaTodosPontos = linhaTodosPontos + 1
                    End If

                    If .GeometryPointType = AeccGeometryPointType.aeccCurveRevCurve Then
                        'RCC
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "PCR"
                        linhaTodosPontos = linhaTodosPontos + 1
                    End If

                    If .GeometryPointType = AeccGeometryPointType.aeccCurveTan Then
                        'TAN CURVE = PT
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "PT"
                        linhaTodosPontos = linhaTodosPontos + 1

                        controlePT = controlePT + 1

                        'O IF ABAIXO SÓ É PARA QUANDO FOI PEGO O INICIO DO ALINHAMENTO
                        'COM MENOS DE 0,01M PARA BAIXO
                        'CASO CONTRARIO PENSA QAUE JÁ HA UM PT

                        If controlePT > controlePC Then
                            ' First PT with no PC before it, meaning the curve began before the
                            ' profile. If the stored start, rounded to three decimals, is below
                            ' row 0's station (still unsorted here), the start row carries the
                            ' marker through inicioAlinhamentoInsere; otherwise row 0 is
                            ' relabelled PC. Incrementing controlePC balances the counters.
                            If controlePT = 1 Then
                                If Round(Convert.ToDouble(inicioAlinhamentoEstaca), 3) < Round(Convert.ToDouble(matrizTodosPontos(0, 0)), 3) Then
                                    inicioAlinhamentoInsere = "PC"
                                Else
                                    matrizTodosPontos(0, 2) = "PC"
                                End If
                                controlePC = controlePC + 1
                            End If
                        End If
                    End If


                    If .GeometryPointType = AeccGeometryPointType.aeccTanCurve Then
                        'TAN CURVE = PC
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "PC"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controlePC = controlePC + 1
                    End If

                    If .GeometryPointType = AeccGeometryPointType.aeccLineSpiral Then

                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "TE"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controleTE = controleTE + 1

                    End If

                    If .GeometryPointType = AeccGeometryPointType.aeccSpiralLine Then

                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "ET"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controleET = controleET + 1

                    End If

                    If .GeometryPointType = AeccGeometryPointType.aeccCurveSpiral Then

                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "CE"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controleCE = controleCE + 1

                    End If

                    If .GeometryPointType = AeccGeometryPointType.aeccSpiralCurve Then

                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "EC"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controleEC = controleEC + 1

                    End If

                    ' CPI points are labelled PI. montaDadosFinais decides later whether each one
                    ' is written.
                    If .GeometryPointType = AeccGeometryPointType.aeccCPI Then
                        'CPI
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "PI"
                        linhaTodosPontos = linhaTodosPontos + 1
                    End If

                End If

            End With
        Next station

        ' Sorting and table building run from here, so this method needs the samples to be in
        ' matrizTodosPontos already.
        organizaTodosPontos(oProfile, stationStart, stationEnd)



    End Function


    ''' <summary>
    ''' This is a bubble sort by station, ascending. Columns 0, 1, 2, 7, 8 and 9 move together, and
    ''' columns 3 to 6 and 10 stay in place. The strict &gt; keeps equal stations in their current
    ''' order, so a sampled station stays ahead of a key point at the same station. Swapped cells
    ''' other than the station come back as strings through the String temporaries.
    ''' </summary>
    Public Sub organizaTodosPontos(oProfile As Land.AeccProfile, stationStart As Double, stationEnd As Double)


        Dim ponto1 As Object
        Dim ponto2 As String
        Dim ponto3 As String
        Dim ponto4 As String
        Dim ponto5 As String
        Dim ponto6 As String

        ' After each outer pass, the largest remaining station sits at row ll, so the inner scan
        ' ends one row earlier each time. Only rows 0 to linhaTodosPontos - 1 take part. Example:
        ' stations 140 then 132.5 swap, leaving 132.5 first.
        For ll As Integer = linhaTodosPontos - 1 To 1 Step -1

            For j As Integer = 0 To ll - 1
                If Convert.ToDouble(matrizTodosPontos(j, 0)) > Convert.ToDouble(matrizTodosPontos(j + 1, 0)) Then

                    ponto1 = matrizTodosPontos(j, 0)
                    ponto2 = matrizTodosPontos(j, 1)
                    ponto3 = matrizTodosPontos(j, 2)
                    ponto4 = matrizTodosPontos(j, 7)
                    ponto5 = matrizTodosPontos(j, 8)
                    ponto6 = matrizTodosPontos(j, 9)

                    matrizTodosPontos(j, 0) = matrizTodosPontos(j + 1, 0)
                    matrizTodosPontos(j, 1) = matrizTodosPontos(j + 1, 1)
                    matrizTodosPontos(j, 2) = matrizTodosPontos(j + 1, 2)
                    matrizTodosPontos(j, 7) = matrizTodosPontos(j + 1, 7)
                    matrizTodosPontos(j, 8) = matrizTodosPontos(j + 1, 8)
                    matrizTodosPontos(j, 9) = matrizTodosPontos(j + 1, 9)

                    matrizTodosPontos(j + 1, 0) = ponto1
                    matrizTodosPontos(j + 1, 1) = ponto2
                    matrizTodosPontos(j + 1, 2) = ponto3
                    matrizTodosPontos(j + 1, 7) = ponto4
                    matrizTodosPontos(j + 1, 8) = ponto5
                    matrizTodosPontos(j + 1, 9) = ponto6

                End If
            Next j
        Next ll


        ' The final table is built only after sorting, because montaDadosFinais reads rows in
        ' order.
        montaDadosFinais(oProfile, stationStart, stationEnd)

    End Sub

    ''' <summary>
    ''' Converts the sorted rows into matrizDadosFinais. It adds a start row before them and an end
    ''' row after them when those stations lie outside the stored rows. It drops PI rows that fall
    ''' between an opening PC or TE and the closing PT or ET.
    ''' </summary>
    Public Sub montaDadosFinais(oProfile As Land.AeccProfile, stationStart As Double, stationEnd As Double)


        Dim flagPT As String
        Dim aux As Integer

        Const soma As Integer = 300

        aux = 0
        ' The 300 spare rows above the filled count leave room for the start and end rows. Only
        ' columns 0 and 1 are written.
        ReDim matrizDadosFinais(linhaTodosPontos + soma, 5)
        linhaDadosFinais = 0

        Dim k2 As Integer
        Dim aux2 As Integer

        Dim flagPTgravou As Boolean

        aux2 = 0

        ' verifica quando vai ter ponto cota alternadoamente
        If controlePC < controlePT Then
            flagPT = "PC"
        End If

        If controleTE < controleET Then
            flagPT = "TE"
        End If

        If controleCE < controleEC Then
            flagPT = "CE"
        End If

        ' flagPTgravou decides whether PI rows are written. It starts False when the start lies
        ' inside a PC or TE element, including the case marked through inicioAlinhamentoInsere.
        flagPTgravou = True

        If flagPT = "PC" Or flagPT = "TE" Or inicioAlinhamentoInsere = "PC" Or inicioAlinhamentoInsere = "TE" Then flagPTgravou = False

        'se for PC ou TE não deve subir a cota
        'se for PT ou ET deve subir a cota
        'até o próximo PC ou TE



        'verifica se é estaca 0
        If Convert.ToDouble(inicioAlinhamentoEstaca) < CDbl(matrizTodosPontos(0, 0)) Then

            ' The start row is written only when the start lies below the first sorted station and
            ' within stationStart to stationEnd. The string is compared numerically with the
            ' Double bounds.
            If inicioAlinhamentoEstaca >= stationStart And inicioAlinhamentoEstaca <= stationEnd Then

                matrizDadosFinais(0, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Convert.ToDouble(inicioAlinhamentoEstaca)).Replace(rplDe, rplPara) & " " & flagPT

                matrizDadosFinais(0, 1) = Convert.ToDouble(inicioAlinhamentoElevacao)

                linhaDadosFinais = linhaDadosFinais + 1

            End If
        End If


        ' With N filled rows and no start row, row N is empty, so the count drops to N-1 and k2
        ' runs from 0 to N-1, N times. With a start row, row N-1 is filled, the count stays N and
        ' k2 runs from 1 to N, again N times. Either way each sorted row is visited once.
        If matrizTodosPontos(linhaTodosPontos - linhaDadosFinais, 0) = Nothing Then
            linhaTodosPontos = linhaTodosPontos - 1
        End If

        aux2 = 0

        'nao pode se extendido para abaixo do alinhamento
        'antes de se comparar com o final do alinhamento

        aux = linhaDadosFinais
        k2 = linhaDadosFinais

        ' k2 only counts iterations. aux2 reads matrizTodosPontos and aux writes
        ' matrizDadosFinais; aux runs one row ahead after a start row and falls one behind for
        ' each skipped PI.
        For k2 = linhaDadosFinais To linhaTodosPontos

            ' PC or TE turns PI output off until the next PT or ET turns it back on. The PC, TE,
            ' PT and ET rows themselves are always written.
            If matrizTodosPontos(aux2, 2) = "PC" Or matrizTodosPontos(aux2, 2) = "TE" Then
                flagPTgravou = False
            ElseIf matrizTodosPontos(aux2, 2) = "PT" Or matrizTodosPontos(aux2, 2) = "ET" Then
                flagPTgravou = True
            End If

            If matrizTodosPontos(aux2, 2) = "PI" And flagPTgravou = True Then

                ' The label is the formatted station, a space and the point label, with rplDe
                ' replaced by rplPara in both parts. Sample rows end with just the space.
                matrizDadosFinais(aux, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(aux2, 0))).Replace(rplDe, rplPara) & " " & matrizTodosPontos(aux2, 2).Replace(rplDe, rplPara)
                matrizDadosFinais(aux, 1) = CDbl(matrizTodosPontos(aux2, 1))

                linhaDadosFinais = linhaDadosFinais + 1

                aux2 = aux2 + 1


                aux = aux + 1


            ElseIf matrizTodosPontos(aux2, 2) <> "PI" Then

                matrizDadosFinais(aux, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(aux2, 0))).Replace(rplDe, rplPara) & " " & matrizTodosPontos(aux2, 2).ToString.Replace(rplDe, rplPara)
                matrizDadosFinais(aux, 1) = CDbl(matrizTodosPontos(aux2, 1))

                linhaDadosFinais = linhaDadosFinais + 1

                aux2 = aux2 + 1
                aux = aux + 1

            ElseIf matrizTodosPontos(aux2, 2) = "PI" And flagPTgravou = False Then
                aux2 = aux2 + 1

            End If

        Next
        ' Recomputed for the end row: more opening than closing points means the profile ends
        ' inside a curve or spiral, and flagPT names the missing closing type. The override order
        ' is the same as at the start.
        flagPT = ""

        If controlePC > controlePT Then
            flagPT = "PT"
        End If

        If controleTE > controleET Then
            flagPT = "ET"
        End If

        If controleCE > controleEC Then
            flagPT = "EC"
        End If

        'verifica se é estaca final
        If fimAlinhamentoEstaca > matrizTodosPontos(aux2 - 1, 0) Then
            ' The end row is appended only when the end station lies past the last row read (aux2
            ' - 1). Its label comes from the alignment's station string with equations, not from
            ' the helper used for the other rows.
            matrizDadosFinais(aux, 0) = oProfile.Alignment.GetStationStringWithEquations(Convert.ToDouble(fimAlinhamentoEstaca)).Replace(rplDe, rplPara) & " " & flagPT

            'pode não ser o ET ou PT a se gravar em estações intermeriárias
            ' e pode não ser o PC ou TE
            'o campo do PI pode estar em branco
            'o campo do PI pode se gravado com o PC ou TE

            matrizDadosFinais(aux, 1) = CDbl(fimAlinhamentoElevacao)

            aux = aux + 1
        End If

        ' aux already counts every written row, including any start and end rows, so it becomes
        ' the final row count.
        linhaDadosFinais = aux

    End Sub

    ''' <summary>
    ''' Follows the same steps as montaDadosFinais, with two differences: it parses the start and
    ''' end stations with Val, and the end-row test reads matrizTodosPontos at row aux, the next
    ''' output row, instead of aux2 - 1.
    ''' </summary>
    Public Sub montaDadosFinaisAntigo(oProfile As Land.AeccProfile, stationStart As Double, stationEnd As Double)

        Dim flagPT As String
        Dim aux As Integer

        Const soma As Integer = 300

        aux = 0
        ReDim matrizDadosFinais(linhaTodosPontos + soma, 5)
        linhaDadosFinais = 0

        Dim k2 As Integer
        Dim aux2 As Integer

        Dim flagPTgravou As Boolean

        aux2 = 0

        ' verifica quando vai ter ponto cota alternadoamente
        If controlePC < controlePT Then
            flagPT = "PC"
        End If

        If controleTE < controleET Then
            flagPT = "TE"
        End If

        If controleCE < controleEC Then
            flagPT = "CE"
        End If

        flagPTgravou = True

        If flagPT = "PC" Or flagPT = "TE" Or inicioAlinhamentoInsere = "PC" Or inicioAlinhamentoInsere = "TE" Then flagPTgravou = False

        'se for PC ou TE não deve subir a cota
        'se for PT ou ET deve subir a cota
        'até o próximo PC ou TE

        'verifica se é estaca 0
        If Convert.ToDouble(inicioAlinhamentoEstaca) < CDbl(matrizTodosPontos(0, 0)) Then

            If inicioAlinhamentoEstaca >= stationStart And inicioAlinhamentoEstaca <= stationEnd Then

                matrizDadosFinais(0, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(inicioAlinhamentoEstaca)).Replace(rplDe, rplPara) & " " & flagPT

                matrizDadosFinais(0, 1) = Convert.ToDouble(inicioAlinhamentoElevacao)

                linhaDadosFinais = linhaDadosFinais + 1

            End If
        End If

        If matrizTodosPontos(linhaTodosPontos - linhaDadosFinais, 0) = Nothing Then
            linhaTodosPontos = linhaTodosPontos - 1
        End If

        aux2 = 0

        'nao pode se extendido para abaixo do alinhamento
        'antes de se comparar com o final do alinhamento

        aux = linhaDadosFinais
        k2 = linhaDadosFinais

        For k2 = linhaDadosFinais To linhaTodosPontos

            If matrizTodosPontos(aux2, 2) = "PC" Or matrizTodosPontos(aux2, 2) = "TE" Then
                flagPTgravou = False
            ElseIf matrizTodosPontos(aux2, 2) = "PT" Or matrizTodosPontos(aux2, 2) = "ET" Then
                flagPTgravou = True
            End If


            If matrizTodosPontos(aux2, 2) = "PI" And flagPTgravou = True Then

                matrizDadosFinais(aux, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(aux2, 0))).Replace(rplDe, rplPara) & " " & matrizTodosPontos(aux2, 2).Replace(rplDe, rplPara)
                matrizDadosFinais(aux, 1) = CDbl(matrizTodosPontos(aux2, 1))

                linhaDadosFinais = linhaDadosFinais + 1

                aux2 = aux2 + 1


                aux = aux + 1


            ElseIf matrizTodosPontos(aux2, 2) <> "PI" Then

                matrizDadosFinais(aux, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(aux2, 0))).Replace(rplDe, rplPara) & " " & matrizTodosPontos(aux2, 2).ToString.Replace(rplDe, rplPara)
                matrizDadosFinais(aux, 1) = CDbl(matrizTodosPontos(aux2, 1))

                linhaDadosFinais = linhaDadosFinais + 1

                aux2 = aux2 + 1
                aux = aux + 1

            ElseIf matrizTodosPontos(aux2, 2) = "PI" And flagPTgravou = False Then
                aux2 = aux2 + 1

            End If

        Next
        flagPT = ""

        If controlePC > controlePT Then
            flagPT = "PT"
        End If

        If controleTE > controleET Then
            flagPT = "ET"
        End If

        If controleCE > controleEC Then
            flagPT = "EC"
        End If

        'verifica se é estaca final
        If fimAlinhamentoEstaca > matrizTodosPontos(aux, 0) Then
            matrizDadosFinais(aux, 0) = oProfile.Alignment.GetStationStringWithEquations(Val(fimAlinhamentoEstaca)).Replace(rplDe, rplPara) & " " & flagPT
            matrizDadosFinais(aux, 1) = CDbl(fimAlinhamentoElevacao)

            aux = aux + 1
        End If

        linhaDadosFinais = aux
    End Sub

End Module
End Namespace
