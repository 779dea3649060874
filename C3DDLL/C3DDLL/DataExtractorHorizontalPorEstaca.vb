Imports Autodesk.Civil
Imports Autodesk.AutoCAD.Interop
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land

Namespace C3DDLL
''' <summary>
''' State passes between steps through module fields. ExtractDataPI calls ExtractDataPontosNotaveis,
''' which calls organizaTodosPontos, which calls montaDadosFinais. The result is left in
''' matrizDadosFinais with linhaDadosFinais rows.
''' </summary>
Public Module DataExtractorHorizontalPorEstaca

#Region "CONTROLE ASBUILT CONCESSÁ˛RIAS"


    Private g_oAlignDataArr2() As Object
    ''' <summary>
    ''' Columns: 0 station text with label, 1 northing, 2 easting.
    ''' </summary>
    Public matrizDadosFinais(,) As Object
    Public linhaDadosFinais As Integer

    Public inicioAlinhamentoEstaca As Double
    Public inicioAlinhamentoNorte As String
    Public inicioAlinhamentoEste As String
    Public inicioAlinhamentoInsere As String


    Public fimAlinhamentoEstaca As Double
    Public fimAlinhamentoNorte As String
    Public fimAlinhamentoEste As String
    Public fimAlinhamentoInsere As String

    Public controlePC As Integer
    Public controlePT As Integer
    Public controleTE As Integer
    Public controleET As Integer
    Public controleCE As Integer
    Public controleEC As Integer

    ''' <summary>
    ''' Columns: 0 station, 1 northing, 2 easting, 3 label ("" for interval stations).
    ''' linhaTodosPontos is the next free row.
    ''' </summary>
    Public matrizTodosPontos(,) As Object
    Public linhaTodosPontos As Integer

    Public matrizPontosPI() As Object
    Public linhaPontosPI As Integer

    Public g_staInc As Double

    Public Const nLengthValueIndex As Integer = 3
    Public Const nDirectionIndex2 As Integer = 4
    Public Const nLastIndex2 As Integer = 4
    Public Const nStationIndex As Integer = 0
    Public Const nNorthingIndex As Integer = 1
    Public Const nEastingIndex As Integer = 2

    Public Const nDirectionIndex As Integer = 3
    Public Const nLastIndex As Integer = 3


    ''' <summary>
    ''' Formats with the drawing's ambient alignment coordinate settings, so the output follows the
    ''' current unit, precision and rounding.
    ''' </summary>
    Public Function FormatCoordSettings(ByVal dDis As Double) As String
        Dim sFormattedResult As String
        Dim oCoordSettings As AeccSettingsCoordinate
        oCoordSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.CoordinateSettings
        sFormattedResult = Formata.FormatDistance(dDis, oCoordSettings.Unit.Value, oCoordSettings.Precision.Value, _
            oCoordSettings.Rounding.Value, oCoordSettings.Sign.Value, True)
        FormatCoordSettings = sFormattedResult
    End Function


    ' Returns a formatted string based on the supplied distance
    ' and current Distance settings
    Public Function FormatDistSettings(ByVal dDis As Double) As String
        Dim sFormattedResult As String
        Dim oDistanceSettings As AeccSettingsDistance
        oDistanceSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DistanceSettings
        sFormattedResult = Formata.FormatDistance(dDis, oDistanceSettings.Unit.Value, oDistanceSettings.Precision.Value, _
            oDistanceSettings.Rounding.Value, oDistanceSettings.Sign.Value, True)
        FormatDistSettings = sFormattedResult
    End Function


    ' Returns a formatted string based on the supplied direction
    ' and current Direction settings
    Public Function FormatDirSettings(ByVal dDirection As Double) As String
        Dim sFormattedResult As String
        Dim oDirSettings As AeccSettingsDirection
        oDirSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DirectionSettings
        sFormattedResult = Formata.FormatDirection(dDirection, oDirSettings.Unit.Value, oDirSettings.Precision.Value, _
            oDirSettings.Rounding.Value, oDirSettings.Format.Value, oDirSettings.Direction.Value, _
            oDirSettings.Capitalization.Value, oDirSettings.Sign.Value, oDirSettings.MeasurementType.Value, _
            oDirSettings.BearingQuadrant.Value)
        FormatDirSettings = sFormattedResult
    End Function


    ' Extrai informaçáes de narrativa
    Public Sub ExtractDataPI(ByVal oAlignment As AeccAlignment, _
    ByVal stationStart As Double, ByVal stationEnd As Double)

        ' Dimension array to hold our information
        Dim oAlignDataRow(4) As Object

        ' Get alignment stations
        Dim oAlignStations As AeccAlignmentStations
        oAlignStations = oAlignment.GetStations( _
            AeccStationType.aeccAll, 0.0, 0.0)

        ' Get the current station settings to determine if using 
        ' north azimuths or south azimuths
        Dim oStationSettings As AeccSettingsStation
        oStationSettings = _
            DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ' Dimension our array once since we know the number of rows
        ' that are needed (assuming we won't need any teardown
        ' curves). We need a deep copy since the StationArr is a copy
        ' that AutoCAD only allows READONLY access to.
        ReDim g_oAlignDataArr2(oAlignStations.Count)

        ' Index counter to increment our array
        Dim i As Integer
        Dim Station3 As Double
        Dim North3 As Double
        Dim East3 As Double
        Dim dev As Double


        i = 0

        Dim oAlignmentStation As AeccAlignmentStation
        Dim reResult3 As AeccAlignmentReturnValue

        'Inicio do arquivo para inserir o norte e Este

        Dim dwgStart2 As Double
        dwgStart2 = oAlignment.StartingStation       ' Start station

        Station3 = 0.0
        North3 = 0.0
        East3 = 0.0

        ' Determine the location of point in World Coordinate System (WCS)
        reResult3 = oAlignment.PointLocationEx(dwgStart2, 0.0, 0.0, East3, North3, dev)
        ' The start fields are set only on success. Nothing clears them beforehand.
        If reResult3 = AeccAlignmentReturnValue.aeccOK Then

            inicioAlinhamentoEstaca = oAlignment.StartingStation
            inicioAlinhamentoNorte = North3
            inicioAlinhamentoEste = East3

        End If

        'Fim do arquivo para inserir o norte e Este

        'Inicio do arquivo para inserir o norte e Este

        Dim dwgEnd As Double
        dwgEnd = oAlignment.EndingStation             ' Final station

        Station3 = 0.0
        North3 = 0.0
        East3 = 0.0

        ' Determine the location of point in World Coordinate System (WCS)
        reResult3 = oAlignment.PointLocationEx(dwgEnd, 0.0, 0.0, East3, North3, dev)
        ' The end fields are set only on success. Nothing clears them beforehand.
        If reResult3 = AeccAlignmentReturnValue.aeccOK Then

            fimAlinhamentoEstaca = oAlignment.EndingStation
            fimAlinhamentoNorte = North3
            fimAlinhamentoEste = East3
        End If

        'Fim do arquivo para inserir o norte e Este

        'Inicio do arquivo para inserir o norte e Este

        ReDim matrizTodosPontos(Int((oAlignment.EndingStation) - oAlignment.StartingStation), 5)  'Collect all points
        linhaTodosPontos = 0




        Dim g_staStart As Double
        Dim g_staEnd As Double


        ' This rounds (start + increment) down to a multiple of the increment. For example, start
        ' 1003.5 with increment 20 gives Int(1023.5 / 20) = 51, so the first station is 1020, and
        ' with increment 10 gives Int(1013.5 / 10) = 101, so 1010. An exact start of 1000 gives
        ' 1020 or 1010, so the alignment start itself is never a loop station here; it is added
        ' separately as the start row.
        g_staStart = oAlignment.StationIndexIncrement * Int((oAlignment.StartingStation + oAlignment.StationIndexIncrement) / oAlignment.StationIndexIncrement)

        g_staEnd = oAlignment.EndingStation             ' Final station

        Dim g_Station3 As Double
        Dim g_North3 As Double
        Dim g_East3 As Double
        Dim g_dev As Double
        Dim g_reResult As AeccAlignmentReturnValue


        Dim dcma As Double
        For dcma = g_staStart To g_staEnd Step oAlignment.StationIndexIncrement   ' Station increment

            ' The loop walks the whole alignment, but only stations inside the requested stretch
            ' are kept. Both ends are inclusive.
            If dcma >= stationStart And dcma <= stationEnd Then

                g_Station3 = 0.0
                g_North3 = 0.0
                g_East3 = 0.0

                g_reResult = oAlignment.PointLocationEx(dcma, 0.0, 0.0, g_East3, g_North3, g_dev)
                ' A station whose location cannot be computed is skipped with no row.
                If g_reResult = AeccAlignmentReturnValue.aeccOK Then
                    matrizTodosPontos(linhaTodosPontos, 0) = dcma
                    matrizTodosPontos(linhaTodosPontos, 1) = g_North3
                    matrizTodosPontos(linhaTodosPontos, 2) = g_East3
                    ' An empty label marks a plain interval station, as opposed to a geometry
                    ' point.
                    matrizTodosPontos(linhaTodosPontos, 3) = ""
                    linhaTodosPontos = linhaTodosPontos + 1
                End If

            End If

        Next


        ' Fim algumas Estacas

        'Inicio do arquivo para inserir o norte e Este

        ExtractDataPontosNotaveis(oAlignment, stationStart, stationEnd)

        'Fim do arquivo para inserir o norte e Este


    End Sub


    ''' <summary>
    ''' Returns "" for any unit other than foot or meter.
    ''' </summary>
    Private Function GetUnitStr() As String
        Dim s As String = ""
        Dim unit As Object

        unit = DLLC3DDLLCommands.g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit
        Select Case unit
            Case AeccCoordinateUnitType.aeccCoordinateUnitFoot
                s = "Feet"
            Case AeccCoordinateUnitType.aeccCoordinateUnitMeter
                s = "Meters"
        End Select

        GetUnitStr = s
    End Function


#End Region

#Region "Ferramentas Infraestrutura"

    'INICIO PONTOS NOTAVEIS

#Region "ARRAY --> ASBUILT"




    Public Sub ExtractDataPontosNotaveis(ByVal oAlignment As AeccAlignment, _
    ByVal stationStart As Double, ByVal stationEnd As Double)

        ' Dimension array to hold our information
        Dim oAlignDataRow(4) As Object

        ' Get alignment stations
        Dim oAlignStations As AeccAlignmentStations
        oAlignStations = oAlignment.GetStations( _
            AeccStationType.aeccAll, 0.0, 0.0)

        ' Get the current station settings to determine if using 
        ' north azimuths or south azimuths
        Dim oStationSettings As AeccSettingsStation
        oStationSettings = _
            DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ' Dimension our array once since we know the number of rows
        ' that are needed (assuming we won't need any teardown
        ' curves). We need a deep copy since the StationArr is a copy
        ' that AutoCAD only allows READONLY access to.
        ReDim g_oAlignDataArr2(oAlignStations.Count)

        ' Index counter to increment our array
        Dim i As Integer
        Dim Station3 As Double
        Dim North3 As Double
        Dim East3 As Double
        Dim dev As Double


        i = 0

        ' We loop through each station, adding the information
        ' To the array
        Dim oAlignmentStation As AeccAlignmentStation
        Dim reResult3 As AeccAlignmentReturnValue

        Station3 = 0.0
        North3 = 0.0
        East3 = 0.0


        ' These counters are reset for each run. montaDadosFinais compares them pairwise (PC with
        ' PT, TE with ET, CE with EC) to tell whether the stretch opens or closes inside a curve.
        controlePC = 0
        controlePT = 0
        controleTE = 0
        controleET = 0
        controleCE = 0
        controleEC = 0
        inicioAlinhamentoInsere = ""


        ' Geometry points are taken only between stationStart and stationEnd, as the interval
        ' stations are, so the counters below tell a stretch that opens or closes inside a curve.
        ' They are appended after the interval stations, so the rows stay unsorted until
        ' organizaTodosPontos runs.
        For Each oAlignmentStation In oAlignStations

            Dim oAliStation2 As AeccAlignmentStation = oAlignmentStation
            If oAliStation2.Station < stationStart Or oAliStation2.Station > stationEnd Then Continue For


            If oAliStation2.GeometryPointType = AeccGeometryPointType.aeccCurveCompCurve Then

                matrizTodosPontos(linhaTodosPontos, 0) = oAliStation2.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAliStation2.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAliStation2.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PCC"
                linhaTodosPontos = linhaTodosPontos + 1

            End If

            If oAliStation2.GeometryPointType = AeccGeometryPointType.aeccCurveRevCurve Then

                matrizTodosPontos(linhaTodosPontos, 0) = oAliStation2.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAliStation2.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAliStation2.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PCR"
                linhaTodosPontos = linhaTodosPontos + 1

            End If

            If oAliStation2.GeometryPointType = AeccGeometryPointType.aeccCurveTan Then

                matrizTodosPontos(linhaTodosPontos, 0) = oAliStation2.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAliStation2.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAliStation2.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PT"
                linhaTodosPontos = linhaTodosPontos + 1
                controlePT = controlePT + 1


                Dim anyText As String
                anyText = Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, oAliStation2.Station)
                anyText = ""
                anyText = oAlignment.GetStationStringWithEquations(oAliStation2.Station)
                anyText = ""


                ' A PT seen before any PC means the stretch opens inside a curve. The missing PC
                ' goes on the alignment start row if that start lies before row 0, or onto row 0
                ' itself. controlePC is then raised so the counts balance. Row 0 is still the
                ' first interval station here, because sorting happens later.
                If controlePT > controlePC Then
                    If controlePT = 1 Then
                        ' Both stations are rounded to 3 decimals before comparing, so 100.0004
                        ' and 100.0001 count as equal, and floating noise does not move the PC
                        ' label.
                        If CDbl(Format(inicioAlinhamentoEstaca, "0.000")) < CDbl(Format(Convert.ToDouble(matrizTodosPontos(0, 0)), "0.000")) Then
                            inicioAlinhamentoInsere = "PC"
                        Else
                            matrizTodosPontos(0, 3) = "PC"
                        End If
                        controlePC = controlePC + 1
                    End If
                End If

            End If

            If oAliStation2.GeometryPointType = AeccGeometryPointType.aeccTanCurve Then

                matrizTodosPontos(linhaTodosPontos, 0) = oAliStation2.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAliStation2.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAliStation2.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PC"
                linhaTodosPontos = linhaTodosPontos + 1
                controlePC = controlePC + 1

                Dim anyText As String
                anyText = Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, oAliStation2.Station)
                anyText = ""
                anyText = oAlignment.GetStationStringWithEquations(oAliStation2.Station)
                anyText = ""

            End If


            If oAliStation2.GeometryPointType = AeccGeometryPointType.aeccLineSpiral Then

                matrizTodosPontos(linhaTodosPontos, 0) = oAliStation2.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAliStation2.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAliStation2.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "TE"
                linhaTodosPontos = linhaTodosPontos + 1
                controleTE = controleTE + 1
            End If


            If oAliStation2.GeometryPointType = AeccGeometryPointType.aeccSpiralLine Then

                matrizTodosPontos(linhaTodosPontos, 0) = oAliStation2.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAliStation2.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAliStation2.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "ET"
                linhaTodosPontos = linhaTodosPontos + 1
                controleET = controleET + 1
            End If

            If oAliStation2.GeometryPointType = AeccGeometryPointType.aeccCurveSpiral Then

                matrizTodosPontos(linhaTodosPontos, 0) = oAliStation2.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAliStation2.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAliStation2.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "CE"
                linhaTodosPontos = linhaTodosPontos + 1
                controleCE = controleCE + 1
            End If

            If oAliStation2.GeometryPointType = AeccGeometryPointType.aeccSpiralCurve Then

                matrizTodosPontos(linhaTodosPontos, 0) = oAliStation2.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAliStation2.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAliStation2.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "EC"
                linhaTodosPontos = linhaTodosPontos + 1
                controleEC = controleEC + 1
            End If


            If oAliStation2.GeometryPointType = AeccGeometryPointType.aeccCPI Then

                matrizTodosPontos(linhaTodosPontos, 0) = oAliStation2.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAliStation2.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAliStation2.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PI"
                linhaTodosPontos = linhaTodosPontos + 1

            End If

            oAliStation2 = Nothing


        Next

        organizaTodosPontos(oAlignment, stationStart, stationEnd)


    End Sub

    ''' <summary>
    ''' Bubble sort, ascending by station, over rows 0 to linhaTodosPontos - 1. Whole rows are
    ''' swapped, so coordinates and labels stay with their station. With zero or one row the While
    ''' loop never runs.
    ''' </summary>
    Public Sub organizaTodosPontos(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double)
        'VERIFICAR SE O PI FICA SE ANTES OU DEPOIS DO PC



        Dim c, i As Integer
        Dim auxStation As Object
        Dim auxNorth As String
        Dim auxEast As String
        Dim auxInsere As String

        Dim Station1 As Double
        Dim Station2 As Double

        c = linhaTodosPontos - 1


        While c > 0
            For i = 0 To c - 1
                ' The comparison is numeric, not text, so 980 sorts before 1000.
                Station1 = Convert.ToDouble(matrizTodosPontos(i, 0)).ToString()
                Station2 = Convert.ToDouble(matrizTodosPontos(i + 1, 0)).ToString()

                If Station1 > Station2 Then
                    '***** Copiar valores para realizar a troca *****
                    auxStation = matrizTodosPontos(i, 0)
                    auxNorth = matrizTodosPontos(i, 1)
                    auxEast = matrizTodosPontos(i, 2)
                    auxInsere = matrizTodosPontos(i, 3)


                    matrizTodosPontos(i, 0) = matrizTodosPontos(i + 1, 0)
                    matrizTodosPontos(i, 1) = matrizTodosPontos(i + 1, 1)
                    matrizTodosPontos(i, 2) = matrizTodosPontos(i + 1, 2)
                    matrizTodosPontos(i, 3) = matrizTodosPontos(i + 1, 3)

                    matrizTodosPontos(i + 1, 0) = auxStation
                    matrizTodosPontos(i + 1, 1) = auxNorth
                    matrizTodosPontos(i + 1, 2) = auxEast
                    matrizTodosPontos(i + 1, 3) = auxInsere
                End If
            Next i
            c = c - 1
        End While

        montaDadosFinais(oAlignment, stationStart, stationEnd)


    End Sub

    Public Sub montaDadosFinais(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double)

        Dim a As Integer
        a = 0
        ' The table gets 300 spare rows beyond the collected points to leave room for the start
        ' and end rows.
        ReDim matrizDadosFinais(linhaTodosPontos + 300, 5)  'Collect all points
        linhaDadosFinais = 0

        Dim controlePI As Integer

        Dim d, f, e As Integer
        e = 0
        Dim tipoCurva As String
        tipoCurva = ""
        d = 0

        'define qual transição do inicio da curva, se PC ou TE
        If controlePC < controlePT Then
            tipoCurva = "PC"
        End If

        If controleTE < controleET Then
            tipoCurva = "TE"
        End If

        If controleCE < controleEC Then
            tipoCurva = "CE"
        End If

        Dim controlaEstaca2 As Boolean
        controlaEstaca2 = True
        ' Starting inside a PC or TE curve suppresses PI rows until the first PT or ET is reached.
        If tipoCurva = "PC" Or tipoCurva = "TE" Or _
            inicioAlinhamentoInsere = "PC" Or inicioAlinhamentoInsere = "TE" Then
            controlaEstaca2 = False
        End If

        ' The alignment start row is written only when it lies before the first sorted point,
        ' compared at 3 decimals so a start that coincides with a point is not duplicated. Its
        ' label is inicioAlinhamentoInsere, which is "PC" only when a PT came first.
        If CDbl(Format(inicioAlinhamentoEstaca, "0.000")) < CDbl(Format(CDbl(matrizTodosPontos(0, 0)), "0.000")) Then
            ' Every row's station text goes through the same rplDe to rplPara replacement, so all
            ' rows read alike.
            matrizDadosFinais(0, 0) = Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, Val(inicioAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) + " " + inicioAlinhamentoInsere
            matrizDadosFinais(0, 1) = Convert.ToDouble(inicioAlinhamentoNorte)
            matrizDadosFinais(0, 2) = Convert.ToDouble(inicioAlinhamentoEste)
            linhaDadosFinais = linhaDadosFinais + 1
        End If
        e = 0

        ' The loop below runs once per collected point in both cases. With 10 points and no start
        ' row, row 10 is empty, so the count drops to 9 and f runs 0 to 9. With a start row, row 9
        ' is filled, nothing drops, and f runs 1 to 10.
        If matrizTodosPontos(linhaTodosPontos - linhaDadosFinais, 0) = Nothing Then
            linhaTodosPontos = linhaTodosPontos - 1
        End If

        a = linhaDadosFinais
        ' e reads from the sorted points and a writes to the final table. They drift apart only
        ' when a PI is dropped. The curve flag is updated before the PI test, so a PI after a PC
        ' or TE and before its PT or ET is left out.
        For f = linhaDadosFinais To linhaTodosPontos
            If (matrizTodosPontos(e, 3) = "PC" Or matrizTodosPontos(e, 3) = "TE") Then
                controlaEstaca2 = False
            ElseIf (matrizTodosPontos(e, 3) = "PT" Or matrizTodosPontos(e, 3) = "ET") Then
                controlaEstaca2 = True
            End If

            If (matrizTodosPontos(e, 3) = "PI" And controlaEstaca2) Then
                matrizDadosFinais(a, 0) = Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, Val(matrizTodosPontos(e, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) + " " & matrizTodosPontos(e, 3).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizDadosFinais(a, 1) = CDbl(matrizTodosPontos(e, 1))
                matrizDadosFinais(a, 2) = CDbl(matrizTodosPontos(e, 2))
                linhaDadosFinais = linhaDadosFinais + 1
                e = e + 1
                a = a + 1
            ElseIf (matrizTodosPontos(e, 3) <> "PI") Then
                matrizDadosFinais(a, 0) = Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, Val(matrizTodosPontos(e, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) + " " & matrizTodosPontos(e, 3).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizDadosFinais(a, 1) = CDbl(matrizTodosPontos(e, 1))
                matrizDadosFinais(a, 2) = CDbl(matrizTodosPontos(e, 2))
                linhaDadosFinais = linhaDadosFinais + 1
                e = e + 1
                a = a + 1
            ElseIf (matrizTodosPontos(e, 3) = "PI" And Not (controlaEstaca2)) Then
                e = e + 1
            End If
        Next

        Dim tipoCurva2 As String
        tipoCurva2 = ""


        ' More opening points than closing ones means the stretch ends inside a curve. The end row
        ' is labelled with the point that would close it, and EC overrides ET, which overrides PT.
        If controlePC > controlePT Then
            tipoCurva2 = "PT"
        End If

        If controleTE > controleET Then
            tipoCurva2 = "ET"
        End If

        If controleCE > controleEC Then
            tipoCurva2 = "EC"
        End If

        If tipoCurva2 = "PT" Or tipoCurva2 = "ET" Then
            controlaEstaca2 = True
        End If

        ' The end row is appended after the last written row, labelled with the closing point
        ' found above, unless the last sorted point (row e - 1) is the end itself, compared at 3
        ' decimals as the start row is.
        If e = 0 OrElse CDbl(Format(fimAlinhamentoEstaca, "0.000")) > CDbl(Format(CDbl(matrizTodosPontos(e - 1, 0)), "0.000")) Then
            matrizDadosFinais(a, 0) = Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, Val(fimAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) + " " + tipoCurva2
            matrizDadosFinais(a, 1) = Convert.ToDouble(fimAlinhamentoNorte)
            matrizDadosFinais(a, 2) = Convert.ToDouble(fimAlinhamentoEste)
            linhaDadosFinais = linhaDadosFinais + 1
        End If
    End Sub

#End Region

#End Region


End Module
End Namespace
