' Turns a Civil 3D horizontal alignment into module-level tables for a report of its notable
' points and curve elements. The ExtractDataPI entry points record the alignment's start and end
' coordinates and then call one of two builders. ExtractDataPontosNotaveis walks the geometry
' stations and entities and sorts the tangent, arc and PI lists with the organiza routines. It
' then merges them by station into matrizTodasEstruturas and lays them out as paired Y/X rows with
' row spans in dadosfinais. The complementary builder collects arc and spiral parameters into
' matrizFinalPE; all results and counters live in shared public fields, so a builder must run
' after the endpoint fields are set, and linhaFinal and linhaAZM change meaning as the builders
' run.
Imports System
Imports Autodesk.AECC.Interop
Imports C3DDLL.C3DDLL.Util
Imports System.Runtime.InteropServices


Namespace C3DDLL
Public Module DataExtractorAlinhamentoHorizontal

    ''' <summary>
    ''' One row per curve stretch built from the geometry stations: columns 0–2 hold start station,
    ''' northing and easting, 3–5 the end, 6–8 the spiral-to-curve point, 9–11 the curve-to-spiral
    ''' point, and 29 the label of the last point written; linhaPontosNotaveis is the open row.
    ''' </summary>
    Public matrizPontosNotaveis(,) As Object
    ''' <summary>
    ''' PI and CPI points, put in station order by organizaPIsOK: station, northing, easting and the
    ''' label "PI" or "CPI" in column 3; linhaPIsOK is their count.
    ''' </summary>
    Public matrizPIsOK(,) As Object
    Public linhaPIsOK As Integer
    Public linhaPontosNotaveis As Integer
    ''' <summary>
    ''' Station, northing and easting of PI, CPI, SPI and end-of-alignment points, counted by
    ''' linhaPIs and sorted by organizaPIs.
    ''' </summary>
    Public matrizPIs(,) As Object
    Public linhaPIs As Integer
    ''' <summary>
    ''' One row per tangent entity: start station, end station, direction text, PI northing and PI
    ''' easting.
    ''' </summary>
    Public matrizAzimute(,) As Object
    ''' <summary>
    ''' One row per arc entity: start station, end station, centre northing and centre easting;
    ''' matrizEspiralCurvaEspiral holds the same four values for the arc of each spiral-curve-spiral
    ''' group.
    ''' </summary>
    Public matrizCurva(,) As Object
    Public matrizEspiralCurvaEspiral(,) As Object
    ''' <summary>
    ''' Counts tangent rows during extraction, but the table-writing step reuses it as the cursor
    ''' into the merged rows' direction column, so after a build it no longer holds the tangent
    ''' count.
    ''' </summary>
    Public linhaAZM As Integer
    Public linhaCurva As Integer
    Public linhaSCS As Integer
    ''' <summary>
    ''' Merged rows: columns 0–11 copy a matrizPontosNotaveis row, 12–16 a matrizAzimute row and
    ''' 17–20 a matching arc (start, end, centre northing, centre easting).
    ''' </summary>
    Public matrizTodasEstruturas(,) As Object
    ''' <summary>
    ''' Main report table: column 0 label or sequence number, 1 the Y/X axis label, 2 PI, 3
    ''' direction, 4 arc centre, 5 start point, 6 spiral-to-curve point, 7 curve-to-spiral point, 8
    ''' end point, and 9–12 the start, spiral and end stations as text.
    ''' </summary>
    Public dadosfinais(,) As Object
    ''' <summary>
    ''' Holds 2 for each dadosfinais cell that is meant to cover two consecutive rows, and 1 where a
    ''' cell covers only its own row.
    ''' </summary>
    Public dadosfinaisRowSpan(,) As Integer
    ''' <summary>
    ''' Holds the merged row count while ExtractDataPontosNotaveis runs and the dadosfinais row
    ''' count when it ends; the complementary builder replaces it with the matrizFinalPE row count.
    ''' </summary>
    Public linhaFinal As Integer
    ''' <summary>
    ''' Start and end of the current alignment, set only when PointLocationEx succeeds; otherwise
    ''' they keep the values of an earlier call.
    ''' </summary>
    Public inicioAlinhamentoEstaca, inicioAlinhamentoNorte, inicioAlinhamentoEste As Double
    Public fimAlinhamentoEstaca, fimAlinhamentoNorte, fimAlinhamentoEste As Double


    ''' <summary>
    ''' Formats a coordinate as text using the unit, precision, rounding and sign of the alignment's
    ''' ambient coordinate settings, read anew on every call so drawing changes show up in the next
    ''' result.
    ''' </summary>
    Public Function FormatCoordSettings(ByVal dDis As Double) As String
        Dim pCoordSettings As Autodesk.AECC.Interop.Land.AeccSettingsCoordinate
        pCoordSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.CoordinateSettings
        FormatCoordSettings = Formata.FormatDistance(dDis, pCoordSettings.Unit.Value, pCoordSettings.Precision.Value, pCoordSettings.Rounding.Value, pCoordSettings.Sign.Value, True)
    End Function

    ''' <summary>
    ''' Same as FormatCoordSettings but takes the ambient distance settings, so coordinates and
    ''' distances may carry different precision.
    ''' </summary>
    Public Function FormatDistSettings(ByVal dDis As Double) As String
        Dim pDistSettings As Autodesk.AECC.Interop.Land.AeccSettingsDistance
        pDistSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DistanceSettings
        FormatDistSettings = Formata.FormatDistance(dDis, pDistSettings.Unit.Value, pDistSettings.Precision.Value, pDistSettings.Rounding.Value, pDistSettings.Sign.Value, True)
    End Function

    ''' <summary>
    ''' Formats a direction with every option of the ambient direction settings, including format,
    ''' capitalization, measurement type and bearing quadrant.
    ''' </summary>
    Public Function FormatDirSettings(ByVal dDirection As Double) As String
        Dim pDirectionSettings As Autodesk.AECC.Interop.Land.AeccSettingsDirection
        pDirectionSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DirectionSettings
        FormatDirSettings = Formata.FormatDirection(dDirection, pDirectionSettings.Unit.Value, pDirectionSettings.Precision.Value, pDirectionSettings.Rounding.Value,
                                                    pDirectionSettings.Format.Value, pDirectionSettings.Direction.Value, pDirectionSettings.Capitalization.Value,
                                                    pDirectionSettings.Sign.Value, pDirectionSettings.MeasurementType.Value, pDirectionSettings.BearingQuadrant.Value)
    End Function

    ''' <summary>
    ''' Formats an angle as degrees, minutes and seconds with precision 6, normal rounding and
    ''' negative sign style. These values are set here rather than taken from the drawing's angle
    ''' settings, so every angle in the tables has the same form whatever the drawing uses; tangent
    ''' directions, arc deflections and deltas all pass through it.
    ''' </summary>
    Public Function FormatDirSettings2(ByVal dAngle As Double) As String
        Dim pAngleSettings As Autodesk.AECC.Interop.Land.AeccSettingsAngle
        Dim UnitTypeAngle As Autodesk.AECC.Interop.Land.AeccAngleUnitType
        Dim nAngPrecision As Integer
        Dim nAngRounding As Autodesk.AECC.Interop.Land.AeccRoundingType
        Dim nAngSign As Autodesk.AECC.Interop.Land.AeccSignType
        Dim nAngFormat As Autodesk.AECC.Interop.Land.AeccFormatType

        pAngleSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.AngleSettings
        nAngFormat = Autodesk.AECC.Interop.Land.AeccFormatType.aeccFormatDegreeMinuteSecond
        UnitTypeAngle = Autodesk.AECC.Interop.Land.AeccAngleUnitType.aeccAngleUnitDegree
        nAngPrecision = 6
        nAngRounding = Autodesk.AECC.Interop.Land.AeccRoundingType.aeccRoundingNormal
        nAngSign = Autodesk.AECC.Interop.Land.AeccSignType.aeccSignNegative

        FormatDirSettings2 = Formata.FormatAngle(dAngle, UnitTypeAngle, nAngPrecision, nAngRounding, nAngFormat, nAngSign)

    End Function

    Public g_staInc As Double
    Public Const nDirectionIndex2 = 4
    Public Const nLastIndex2 = 4
    Public g_oAlignDataArr() As Object
    Public g_oAlignDataArr2() As Object
    Public linha As Integer

    ''' <summary>
    ''' Stores the alignment's start and end in the shared endpoint fields, then builds the main
    ''' table through ExtractDataPontosNotaveis, which reads those fields, so they must be set
    ''' first. It returns True whether or not the endpoint lookups succeed; stationStart and
    ''' stationEnd are only handed on.
    ''' </summary>
    Public Function ExtractDataPIAlinhHorizontal(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean

        Dim pAlignStations As Autodesk.AECC.Interop.Land.AeccAlignmentStations
        Dim pStationSettings As Autodesk.AECC.Interop.Land.AeccSettingsStation
        Dim v_oAlignDataArr(4) As Object
        Dim v_colMajorTickStation As Double
        Dim v_colMinorTickStation As Double
        Dim v_colMajorTick2dStation As Double
        Dim v_colMinorTick2dStation As Double
        Dim v_colTemplateStation As Double
        Dim dblNorthing, dblEasting, dblDirection, dblStation As Double

        Dim nAlignDataArrSize As Integer
        Dim i As Integer

        pAlignStations = oAlignment.GetStations(Autodesk.AECC.Interop.Land.AeccStationType.aeccAll, 0, 0)
        pStationSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(pAlignStations.Count)

        nAlignDataArrSize = 0

        v_colMinorTick2dStation = 0.0
        v_colMajorTick2dStation = 0.0
        v_colMajorTickStation = 0.0

        dblStation = oAlignment.StartingStation
        ' PointLocationEx returns the point's easting, northing and direction through its
        ' arguments; the fields change only on aeccOK.
        If oAlignment.PointLocationEx(dblStation, 0, 0, dblEasting, dblNorthing, dblDirection) = Autodesk.AECC.Interop.Land.AeccAlignmentReturnValue.aeccOK Then
            inicioAlinhamentoEstaca = oAlignment.StartingStation
            inicioAlinhamentoNorte = dblNorthing
            inicioAlinhamentoEste = dblEasting
        End If

        dblStation = oAlignment.EndingStation
        If oAlignment.PointLocationEx(dblStation, 0, 0, dblEasting, dblNorthing, dblDirection) = Autodesk.AECC.Interop.Land.AeccAlignmentReturnValue.aeccOK Then
            fimAlinhamentoEstaca = oAlignment.EndingStation
            fimAlinhamentoNorte = dblNorthing
            fimAlinhamentoEste = dblEasting
        End If

        ExtractDataPIAlinhHorizontal = True

        ExtractDataPontosNotaveis(oAlignment, stationStart, stationEnd)


    End Function
    ''' <summary>
    ''' Same endpoint capture as ExtractDataPIAlinhHorizontal, followed by the arc and spiral
    ''' parameter builder instead of the main table.
    ''' </summary>
    Public Function ExtractDataPIAlinhHorizComplementar(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean

        Dim pAlignStations As Autodesk.AECC.Interop.Land.AeccAlignmentStations
        Dim pStationSettings As Autodesk.AECC.Interop.Land.AeccSettingsStation
        Dim v_oAlignDataArr(4) As Object
        Dim v_colMajorTickStation As Double
        Dim v_colMinorTickStation As Double
        Dim v_colMajorTick2dStation As Double
        Dim v_colMinorTick2dStation As Double
        Dim v_colTemplateStation As Double
        Dim dblNorthing, dblEasting, dblDirection, dblStation As Double

        Dim nAlignDataArrSize As Integer
        Dim i As Integer

        pAlignStations = oAlignment.GetStations(Autodesk.AECC.Interop.Land.AeccStationType.aeccAll, 0, 0)
        pStationSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(pAlignStations.Count)

        nAlignDataArrSize = 0

        v_colMinorTick2dStation = 0.0
        v_colMajorTick2dStation = 0.0
        v_colMajorTickStation = 0.0

        dblStation = oAlignment.StartingStation
        If oAlignment.PointLocationEx(dblStation, 0, 0, dblEasting, dblNorthing, dblDirection) = Autodesk.AECC.Interop.Land.AeccAlignmentReturnValue.aeccOK Then
            inicioAlinhamentoEstaca = oAlignment.StartingStation
            inicioAlinhamentoNorte = dblNorthing
            inicioAlinhamentoEste = dblEasting
        End If

        dblStation = oAlignment.EndingStation
        If oAlignment.PointLocationEx(dblStation, 0, 0, dblEasting, dblNorthing, dblDirection) = Autodesk.AECC.Interop.Land.AeccAlignmentReturnValue.aeccOK Then
            fimAlinhamentoEstaca = oAlignment.EndingStation
            fimAlinhamentoNorte = dblNorthing
            fimAlinhamentoEste = dblEasting
        End If

        ExtractDataPIAlinhHorizComplementar = True

        ExtractDataPontosNotaveisAlinhHorizontalComplementar(oAlignment, stationStart, stationEnd)

    End Function

    ''' <summary>
    ''' Maps the drawing's distance unit to "Feet" or "Meters" by comparing it with the coordinate
    ''' unit enum values; any other unit gives an empty string.
    ''' </summary>
    Private Function GetUnitStr() As String
        Dim sUnit As String = ""
        Dim UnitTypeDist = DLLC3DDLLCommands.g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit
        Select Case UnitTypeDist
            Case Autodesk.AECC.Interop.Land.AeccCoordinateUnitType.aeccCoordinateUnitFoot
                sUnit = "Feet"
            Case Autodesk.AECC.Interop.Land.AeccCoordinateUnitType.aeccCoordinateUnitMeter
                sUnit = "Meters"

        End Select

        GetUnitStr = sUnit
    End Function


    ''' <summary>
    ''' Curve parameters from the complementary builder, one row per arc with its spirals: 0–1 arc
    ''' start and end direction, 2–10 the entering spiral (start and end direction, length, delta,
    ''' total X, total Y, long and short tangent), 4 radius, 12–14 arc delta, external tangent and
    ''' length, 15–22 the leaving spiral, 23 the formatted deflection angle and 30 a tangent
    ''' direction.
    ''' </summary>
    Public matrizPontosExtras(,) As Object
    Public linhaPontosExtras As Integer
    ''' <summary>
    ''' Report table built from matrizPontosExtras with two rows per arc; matrizFinalPERowSpan marks
    ''' cells spanning both rows and linhaFinalPE is the next free row.
    ''' </summary>
    Public matrizFinalPE(,) As Object
    Public matrizFinalPERowSpan(,) As Integer
    Public linhaFinalPE As Integer
    Public matrizTeste(,) As Object
    Public linhaMTeste As Integer

    ''' <summary>
    ''' Builds dadosfinais in four stages: classify geometry stations into curve rows and PI lists,
    ''' read tangents and arcs from the entities, merge both by station into matrizTodasEstruturas,
    ''' then write INÍCIO, one Y/X pair per merged row and FIM. Callers must set the inicio and fim
    ''' endpoint fields first. Every shared table it uses is reset at the start, and it leaves the
    ''' table's row count in linhaFinal and linha.
    ''' </summary>
    Public Function ExtractDataPontosNotaveis(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean

        'Alinhamento Horizontal
        Dim pAlignStations As Autodesk.AECC.Interop.Land.AeccAlignmentStations
        Dim pStationSettings As Autodesk.AECC.Interop.Land.AeccSettingsStation
        Dim v_oAlignDataArr(4) As Object
        Dim v_colMajorTickStation As Double
        Dim v_colMinorTickStation As Double
        Dim v_colMajorTick2dStation As Double
        Dim v_colMinorTick2dStation As Double
        Dim v_colTemplateStation As Double
        Dim dblNorthing, dblEasting, dblDirection, dblStation As Double
        Dim nAlignDataArrSize As Integer
        Dim i As Integer
        Dim pAlignStation As Autodesk.AECC.Interop.Land.AeccAlignmentStation
        Dim enumAlignStation As System.Collections.IEnumerator
        Dim pointData(,) As Object
        Dim pointDataFinal(,) As Object


        ' ReDim with the station count gives every table below Count + 1 rows.
        pAlignStations = oAlignment.GetStations(Autodesk.AECC.Interop.Land.AeccStationType.aeccAll, 0, 0)
        pStationSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(pAlignStations.Count)

        nAlignDataArrSize = 0

        v_colMinorTick2dStation = 0.0
        v_colMajorTick2dStation = 0.0
        v_colMajorTickStation = 0.0

        ReDim pointData(1, 3)
        ReDim pointDataFinal(1, 3)

        ' Reset on each call so rows of an earlier alignment never mix in; the row counters start
        ' at 0 with them.
        ReDim matrizPontosNotaveis(pAlignStations.Count, 30)
        linhaPontosNotaveis = 0
        ReDim matrizPIs(pAlignStations.Count, 5)
        ReDim matrizPIsOK(pAlignStations.Count, 5)
        linhaPIsOK = 0
        linhaPIs = 0

        ' Stations are taken in the collection's order, and only those between the alignment's own
        ' start and end stations are kept; stationStart and stationEnd take no part in this
        ' filter. Each point type fills a fixed column group of the open row, and the types that
        ' end a stretch (curve-to-curve, curve-to-tangent, spiral-to-line) advance
        ' linhaPontosNotaveis.
        For Each pAlignStation In pAlignStations
            With pAlignStation
                If .Station >= oAlignment.StartingStation And .Station <= oAlignment.EndingStation Then
                    ' At a compound-curve point the open row is closed and the same station opens
                    ' the next row, so consecutive arcs share the point. Example: open row
                    ' starting at 100 with the point at 180 gets end 180 labelled PCC, and the
                    ' next row starts at 180.
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccCurveCompCurve Then
                        If matrizPontosNotaveis(linhaPontosNotaveis, 0) IsNot Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing Then
                            matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCC"

                            linhaPontosNotaveis = linhaPontosNotaveis + 1
                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Easting

                        ElseIf matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing Then
                            ' When the open row is still empty, its start is copied from the
                            ' previous row's end before this station closes it, so the stretch
                            ' still has both ends.
                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 3)
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 4)
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 5)
                            matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCC"

                            linhaPontosNotaveis = linhaPontosNotaveis + 1
                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Easting
                        End If
                    End If

                    ' Reverse-curve points follow the same two cases as compound points, with the
                    ' label PCR.
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccCurveRevCurve Then
                        If matrizPontosNotaveis(linhaPontosNotaveis, 0) IsNot Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing Then
                            matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCR"

                            linhaPontosNotaveis = linhaPontosNotaveis + 1

                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Easting
                        ElseIf matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing Then
                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 3)
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 4)
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 5)
                            matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCR"

                            linhaPontosNotaveis = linhaPontosNotaveis + 1
                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Easting
                        End If

                    End If

                    ' A curve-to-tangent point closes the open row and advances. If the first row
                    ' has nothing yet, the alignment starts inside this curve, so its start comes
                    ' from the inicio fields and the label becomes PC.
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccCurveTan Then
                        matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                        matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PT"

                        If linhaPontosNotaveis = 0 And matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 1) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 2) Is Nothing Then
                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = inicioAlinhamentoEstaca
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = inicioAlinhamentoNorte
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = inicioAlinhamentoEste
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PC"
                        End If

                        linhaPontosNotaveis = linhaPontosNotaveis + 1
                    End If

                    ' A tangent-to-curve point opens the row without advancing; the next
                    ' curve-to-tangent, compound or reverse point closes it.
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccTanCurve Then

                        matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                        matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Easting
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PC"
                    End If

                    ' A line-to-spiral point opens the row but stores easting in column 1 and
                    ' northing in column 2, the reverse of every other point; the dadosfinais step
                    ' swaps them back for rows that have spiral points.
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccLineSpiral Then
                        matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                        matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Easting
                        matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "TE"
                    End If

                    ' Spiral-to-line closes the stretch opened at the line-to-spiral point and
                    ' advances.
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccSpiralLine Then

                        matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                        matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "ET"
                        linhaPontosNotaveis = linhaPontosNotaveis + 1
                    End If

                    ' Curve-to-spiral (columns 9–11) and spiral-to-curve (6–8) fill the middle of
                    ' the open row without advancing; a row holding either is treated as a spiral
                    ' stretch from here on.
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccCurveSpiral Then
                        matrizPontosNotaveis(linhaPontosNotaveis, 9) = .Station
                        matrizPontosNotaveis(linhaPontosNotaveis, 10) = .Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 11) = .Easting
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "CE"
                    End If

                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccSpiralCurve Then
                        matrizPontosNotaveis(linhaPontosNotaveis, 6) = .Station
                        matrizPontosNotaveis(linhaPontosNotaveis, 7) = .Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 8) = .Easting
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "EC"
                    End If
                    ' Each end-of-alignment station overwrites the last, while the begin test
                    ' below keeps only the first begin station; these feed the FIM and INÍCIO
                    ' rows.
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccEndOfAlign Then
                        pointDataFinal(0, 0) = .Station
                        pointDataFinal(0, 1) = .Northing
                        pointDataFinal(0, 2) = .Easting
                    End If

                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccBegOfAlign And pointData(0, 0) Is Nothing Then
                        pointData(0, 0) = .Station
                        pointData(0, 1) = .Northing
                        pointData(0, 2) = .Easting
                    End If

                    ' The label in column 3 decides later whether a point may be matched to a
                    ' spiral stretch (PI) or a plain stretch (CPI).
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccPI Then
                        matrizPIsOK(linhaPIsOK, 0) = .Station
                        matrizPIsOK(linhaPIsOK, 1) = .Northing
                        matrizPIsOK(linhaPIsOK, 2) = .Easting
                        matrizPIsOK(linhaPIsOK, 3) = "PI"
                        linhaPIsOK = linhaPIsOK + 1
                    End If

                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccCPI Then
                        matrizPIsOK(linhaPIsOK, 0) = .Station
                        matrizPIsOK(linhaPIsOK, 1) = .Northing
                        matrizPIsOK(linhaPIsOK, 2) = .Easting
                        matrizPIsOK(linhaPIsOK, 3) = "CPI"
                        linhaPIsOK = linhaPIsOK + 1
                    End If

                    ' PI, CPI, SPI and end-of-alignment points are collected here for organizaPIs.
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccEndOfAlign Or
                        .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccCPI Or
                        .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccPI Or
                        .GeometryPointType = Autodesk.AECC.Interop.Land.AeccGeometryPointType.aeccSPI Then
                        matrizPIs(linhaPIs, 0) = .Station
                        matrizPIs(linhaPIs, 1) = .Northing
                        matrizPIs(linhaPIs, 2) = .Easting
                        linhaPIs = linhaPIs + 1
                    End If

                End If
            End With
        Next

        ' An alignment that starts inside a curve leaves the first row with an end but no start;
        ' it takes the alignment's start point, provided that start does not lie past the row's
        ' end.
        If matrizPontosNotaveis(0, 0) Is Nothing And matrizPontosNotaveis(0, 3) IsNot Nothing And inicioAlinhamentoEstaca <= matrizPontosNotaveis(0, 3) Then
            matrizPontosNotaveis(0, 0) = inicioAlinhamentoEstaca
            matrizPontosNotaveis(0, 1) = inicioAlinhamentoNorte
            matrizPontosNotaveis(0, 2) = inicioAlinhamentoEste
        End If
        ' Likewise an open row with a start but no end means the alignment ends inside it: the end
        ' point is filled and the row counted, so linhaPontosNotaveis becomes the number of
        ' complete rows.
        If matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 0) IsNot Nothing And fimAlinhamentoEstaca >= matrizPontosNotaveis(linhaPontosNotaveis, 0) Then
            matrizPontosNotaveis(linhaPontosNotaveis, 3) = fimAlinhamentoEstaca
            matrizPontosNotaveis(linhaPontosNotaveis, 4) = fimAlinhamentoNorte
            matrizPontosNotaveis(linhaPontosNotaveis, 5) = fimAlinhamentoEste
            linhaPontosNotaveis = linhaPontosNotaveis + 1
        End If

        ' Entities supply the tangent and arc ranges the stations lack. Only tangents, arcs and
        ' spiral-curve-spiral groups are recorded; from a group only its arc is kept, and that arc
        ' begins at the spiral-to-curve station.
        ReDim matrizAzimute(pAlignStations.Count, 10)
        ReDim matrizCurva(pAlignStations.Count, 10)
        ReDim matrizEspiralCurvaEspiral(pAlignStations.Count, 10)
        linhaAZM = 0
        linhaCurva = 0
        linhaSCS = 0


        For i = 0 To oAlignment.Entities.Count - 1
            Select Case oAlignment.Entities.Item(i).Type
                Case Autodesk.AECC.Interop.Land.AeccAlignmentEntityType.aeccTangent
                    Dim oTangent As Autodesk.AECC.Interop.Land.AeccAlignmentTangent
                    oTangent = oAlignment.Entities.Item(i)
                    matrizAzimute(linhaAZM, 0) = oTangent.StartingStation
                    matrizAzimute(linhaAZM, 1) = oTangent.EndingStation
                    ' The direction is stored as formatted text, already in degrees, minutes and
                    ' seconds.
                    matrizAzimute(linhaAZM, 2) = FormatDirSettings2(oTangent.Direction)
                    matrizAzimute(linhaAZM, 3) = oTangent.PINorthing
                    matrizAzimute(linhaAZM, 4) = oTangent.PIEasting

                    linhaAZM = linhaAZM + 1

                Case Autodesk.AECC.Interop.Land.AeccAlignmentEntityType.aeccArc
                    Dim oArc As Autodesk.AECC.Interop.Land.AeccAlignmentArc
                    oArc = oAlignment.Entities.Item(i)
                    matrizCurva(linhaCurva, 0) = oArc.StartingStation
                    matrizCurva(linhaCurva, 1) = oArc.EndingStation
                    matrizCurva(linhaCurva, 2) = oArc.CenterNorthing
                    matrizCurva(linhaCurva, 3) = oArc.CenterEasting
                    linhaCurva = linhaCurva + 1

                Case Autodesk.AECC.Interop.Land.AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup
                    Dim oSpiralCurveSpiral As Autodesk.AECC.Interop.Land.AeccAlignmentSCSGroup
                    oSpiralCurveSpiral = oAlignment.Entities.Item(i)
                    matrizEspiralCurvaEspiral(linhaSCS, 0) = oSpiralCurveSpiral.Arc.StartingStation
                    matrizEspiralCurvaEspiral(linhaSCS, 1) = oSpiralCurveSpiral.Arc.EndingStation
                    matrizEspiralCurvaEspiral(linhaSCS, 2) = oSpiralCurveSpiral.Arc.CenterNorthing
                    matrizEspiralCurvaEspiral(linhaSCS, 3) = oSpiralCurveSpiral.Arc.CenterEasting
                    linhaSCS = linhaSCS + 1

            End Select
        Next

        ' The sorts put each list in ascending start station, which the two-pointer merge below
        ' relies on; matrizPontosNotaveis is used in the order its rows were filled.
        organizaAzimute()
        organizaCurva()
        organizaEspiralCurvaEspiral()
        organizaPIs()
        organizaPIsOK(oAlignment)

        ReDim matrizTodasEstruturas(pAlignStations.Count, 30)
        ' indList walks tangent rows, indLP point rows and indTA merged rows.
        Dim tPonto, tAzimute As Boolean
        tPonto = False
        ' An alignment made only of curves has no tangent to merge.
        tAzimute = (linhaAZM = 0)
        Dim aValue, aValue2 As Double
        Dim indList, indLP, indTA As Integer
        indList = 0
        indLP = 0
        indTA = 0
        Dim valorTs As String

        ' Each pass of the merge writes exactly one merged row. While both lists have items, a
        ' tangent starting before the current point row is written first, and if it ends exactly
        ' where that row starts the two share one row. Example: tangents 0–100 and 150–300 with
        ' point row 100–150: pass 1 joins tangent 0–100 with the point row, pass 2 writes tangent
        ' 150–300 alone, so linhaFinal is 2.
        If matrizPontosNotaveis(0, 0) IsNot Nothing Then
            While tPonto = False Or tAzimute = False
                If Not (tPonto) And Not (tAzimute) Then
                    ' Stations are compared after Format to four decimals, so values differing
                    ' only past the fourth decimal count as equal; 250.00004 and 250.0 both become
                    ' 250.0000.
                    aValue = Format(CDbl(matrizAzimute(indList, 0)), "#0.0000")
                    aValue2 = Format(CDbl(matrizPontosNotaveis(indLP, 0)), "#0.0000")
                    If aValue < aValue2 Then
                        aValue = Format(CDbl(matrizAzimute(indList, 1)), "#0.0000")
                        aValue2 = Format(CDbl(matrizPontosNotaveis(indLP, 0)), "#0.0000")
                        If aValue = aValue2 Then
                            matrizTodasEstruturas(indTA, 0) = matrizPontosNotaveis(indLP, 0)
                            matrizTodasEstruturas(indTA, 1) = matrizPontosNotaveis(indLP, 1)
                            matrizTodasEstruturas(indTA, 2) = matrizPontosNotaveis(indLP, 2)
                            matrizTodasEstruturas(indTA, 3) = matrizPontosNotaveis(indLP, 3)
                            matrizTodasEstruturas(indTA, 4) = matrizPontosNotaveis(indLP, 4)
                            matrizTodasEstruturas(indTA, 5) = matrizPontosNotaveis(indLP, 5)
                            matrizTodasEstruturas(indTA, 6) = matrizPontosNotaveis(indLP, 6)
                            matrizTodasEstruturas(indTA, 7) = matrizPontosNotaveis(indLP, 7)
                            matrizTodasEstruturas(indTA, 8) = matrizPontosNotaveis(indLP, 8)
                            matrizTodasEstruturas(indTA, 9) = matrizPontosNotaveis(indLP, 9)
                            matrizTodasEstruturas(indTA, 10) = matrizPontosNotaveis(indLP, 10)
                            matrizTodasEstruturas(indTA, 11) = matrizPontosNotaveis(indLP, 11)
                            matrizTodasEstruturas(indTA, 12) = matrizAzimute(indList, 0)
                            matrizTodasEstruturas(indTA, 13) = matrizAzimute(indList, 1)
                            matrizTodasEstruturas(indTA, 14) = matrizAzimute(indList, 2)
                            matrizTodasEstruturas(indTA, 15) = matrizAzimute(indList, 3)
                            matrizTodasEstruturas(indTA, 16) = matrizAzimute(indList, 4)

                            indList = indList + 1
                            indLP = indLP + 1
                            indTA = indTA + 1

                        Else
                            matrizTodasEstruturas(indTA, 12) = matrizAzimute(indList, 0)
                            matrizTodasEstruturas(indTA, 13) = matrizAzimute(indList, 1)
                            matrizTodasEstruturas(indTA, 14) = matrizAzimute(indList, 2)
                            matrizTodasEstruturas(indTA, 15) = matrizAzimute(indList, 3)
                            matrizTodasEstruturas(indTA, 16) = matrizAzimute(indList, 4)

                            indList = indList + 1
                            indTA = indTA + 1

                        End If

                    Else
                        matrizTodasEstruturas(indTA, 0) = matrizPontosNotaveis(indLP, 0)
                        matrizTodasEstruturas(indTA, 1) = matrizPontosNotaveis(indLP, 1)
                        matrizTodasEstruturas(indTA, 2) = matrizPontosNotaveis(indLP, 2)
                        matrizTodasEstruturas(indTA, 3) = matrizPontosNotaveis(indLP, 3)
                        matrizTodasEstruturas(indTA, 4) = matrizPontosNotaveis(indLP, 4)
                        matrizTodasEstruturas(indTA, 5) = matrizPontosNotaveis(indLP, 5)
                        matrizTodasEstruturas(indTA, 6) = matrizPontosNotaveis(indLP, 6)
                        matrizTodasEstruturas(indTA, 7) = matrizPontosNotaveis(indLP, 7)
                        matrizTodasEstruturas(indTA, 8) = matrizPontosNotaveis(indLP, 8)
                        matrizTodasEstruturas(indTA, 9) = matrizPontosNotaveis(indLP, 9)
                        matrizTodasEstruturas(indTA, 10) = matrizPontosNotaveis(indLP, 10)
                        matrizTodasEstruturas(indTA, 11) = matrizPontosNotaveis(indLP, 11)

                        indLP = indLP + 1
                        indTA = indTA + 1
                    End If
                End If

                ' Once one list is used up, the remaining items of the other are written one per
                ' row.
                If Not (tAzimute) And tPonto Then
                    matrizTodasEstruturas(indTA, 12) = matrizAzimute(indList, 0)
                    matrizTodasEstruturas(indTA, 13) = matrizAzimute(indList, 1)
                    matrizTodasEstruturas(indTA, 14) = matrizAzimute(indList, 2)
                    matrizTodasEstruturas(indTA, 15) = matrizAzimute(indList, 3)
                    matrizTodasEstruturas(indTA, 16) = matrizAzimute(indList, 4)
                    indList = indList + 1
                    indTA = indTA + 1
                End If
                If tAzimute And Not (tPonto) Then
                    matrizTodasEstruturas(indTA, 0) = matrizPontosNotaveis(indLP, 0)
                    matrizTodasEstruturas(indTA, 1) = matrizPontosNotaveis(indLP, 1)
                    matrizTodasEstruturas(indTA, 2) = matrizPontosNotaveis(indLP, 2)
                    matrizTodasEstruturas(indTA, 3) = matrizPontosNotaveis(indLP, 3)
                    matrizTodasEstruturas(indTA, 4) = matrizPontosNotaveis(indLP, 4)
                    matrizTodasEstruturas(indTA, 5) = matrizPontosNotaveis(indLP, 5)
                    matrizTodasEstruturas(indTA, 6) = matrizPontosNotaveis(indLP, 6)
                    matrizTodasEstruturas(indTA, 7) = matrizPontosNotaveis(indLP, 7)
                    matrizTodasEstruturas(indTA, 8) = matrizPontosNotaveis(indLP, 8)
                    matrizTodasEstruturas(indTA, 9) = matrizPontosNotaveis(indLP, 9)
                    matrizTodasEstruturas(indTA, 10) = matrizPontosNotaveis(indLP, 10)
                    matrizTodasEstruturas(indTA, 11) = matrizPontosNotaveis(indLP, 11)

                    indLP = indLP + 1
                    indTA = indTA + 1
                End If
                ' Completion is detected by equality with the counts, so each flag is set in the
                ' pass that takes the last item.
                If indList = linhaAZM Then
                    tAzimute = True
                End If

                If indLP = linhaPontosNotaveis Then
                    tPonto = True
                End If

            End While
        Else
            ' Without point rows the table holds only tangents, one per row; with no tangents
            ' either, tAzimute is already True and the table stays empty.
            While Not (tAzimute)
                matrizTodasEstruturas(indTA, 12) = matrizAzimute(indList, 0)
                matrizTodasEstruturas(indTA, 13) = matrizAzimute(indList, 1)
                matrizTodasEstruturas(indTA, 14) = matrizAzimute(indList, 2)
                matrizTodasEstruturas(indTA, 15) = matrizAzimute(indList, 3)
                matrizTodasEstruturas(indTA, 16) = matrizAzimute(indList, 4)
                indList = indList + 1
                indTA = indTA + 1
                If indList = linhaAZM Then
                    tAzimute = True

                End If

            End While
        End If

        ' Here linhaFinal is the number of merged rows.
        linhaFinal = indTA


        ' Each arc is attached to every merged row whose reference station matches its start at
        ' four decimals: the row's start for plain rows, or its spiral-to-curve station for rows
        ' that have one. A row with no start compares against 0.
        If matrizCurva(0, 0) IsNot Nothing Then
            For indList = 0 To linhaCurva - 1
                For indLP = 0 To indTA - 1
                    aValue = 0
                    aValue2 = 0
                    If matrizTodasEstruturas(indLP, 6) Is Nothing Then
                        aValue = Format(CDbl(matrizCurva(indList, 0)), "#0.0000")
                        If matrizTodasEstruturas(indLP, 0) IsNot Nothing Then
                            aValue2 = Format(CDbl(matrizTodasEstruturas(indLP, 0)), "#0.0000")
                        End If

                        If aValue = aValue2 Then
                            matrizTodasEstruturas(indLP, 17) = matrizCurva(indList, 0)
                            matrizTodasEstruturas(indLP, 18) = matrizCurva(indList, 1)
                            matrizTodasEstruturas(indLP, 19) = matrizCurva(indList, 2)
                            matrizTodasEstruturas(indLP, 20) = matrizCurva(indList, 3)
                        End If
                    Else
                        aValue = Format(CDbl(matrizCurva(indList, 0)), "#0.0000")
                        If matrizTodasEstruturas(indLP, 6) IsNot Nothing Then
                            aValue2 = Format(CDbl(matrizTodasEstruturas(indLP, 6)), "#0.0000")
                        End If

                        If aValue = aValue2 Then
                            matrizTodasEstruturas(indLP, 17) = matrizCurva(indList, 0)
                            matrizTodasEstruturas(indLP, 18) = matrizCurva(indList, 1)
                            matrizTodasEstruturas(indLP, 19) = matrizCurva(indList, 2)
                            matrizTodasEstruturas(indLP, 20) = matrizCurva(indList, 3)
                        End If
                    End If
                Next
            Next
        End If

        ' Arcs of spiral-curve-spiral groups are attached by the same rules into the same columns
        ' 17–20.
        If matrizEspiralCurvaEspiral(0, 0) IsNot Nothing Then
            For indList = 0 To linhaSCS - 1
                For indLP = 0 To indTA - 1
                    aValue = 0
                    aValue2 = 0
                    If matrizTodasEstruturas(indLP, 6) Is Nothing Then
                        aValue = Format(CDbl(matrizEspiralCurvaEspiral(indList, 0)), "#0.0000")
                        If matrizTodasEstruturas(indLP, 0) IsNot Nothing Then
                            aValue2 = Format(CDbl(matrizTodasEstruturas(indLP, 0)), "#0.0000")
                        End If
                        If aValue = aValue2 Then
                            matrizTodasEstruturas(indLP, 17) = matrizEspiralCurvaEspiral(indList, 0)
                            matrizTodasEstruturas(indLP, 18) = matrizEspiralCurvaEspiral(indList, 1)
                            matrizTodasEstruturas(indLP, 19) = matrizEspiralCurvaEspiral(indList, 2)
                            matrizTodasEstruturas(indLP, 20) = matrizEspiralCurvaEspiral(indList, 3)
                        End If
                    Else
                        aValue = Format(CDbl(matrizEspiralCurvaEspiral(indList, 0)), "#0.0000")
                        If matrizTodasEstruturas(indLP, 6) IsNot Nothing Then
                            aValue2 = Format(CDbl(matrizTodasEstruturas(indLP, 6)), "#0.0000")
                        End If
                        If aValue = aValue2 Then
                            matrizTodasEstruturas(indLP, 17) = matrizEspiralCurvaEspiral(indList, 0)
                            matrizTodasEstruturas(indLP, 18) = matrizEspiralCurvaEspiral(indList, 1)
                            matrizTodasEstruturas(indLP, 19) = matrizEspiralCurvaEspiral(indList, 2)
                            matrizTodasEstruturas(indLP, 20) = matrizEspiralCurvaEspiral(indList, 3)
                        End If
                    End If
                Next
            Next
        End If

        ' This pass tests only the merged row at the index indLP holds after the loops above; the
        ' next pass applies the same rules to every merged row.
        Dim aux As String
        aux = val(matrizTodasEstruturas(indLP, 0))
        Dim indFinal As Integer
        indFinal = indTA - 1
        For indList = 0 To linhaPIsOK - 1
            If (matrizTodasEstruturas(indLP, 6) IsNot Nothing Or matrizTodasEstruturas(indLP, 9) IsNot Nothing) And
                matrizPIsOK(indList, 3) = "PI" And
                (val(matrizPIsOK(indList, 0)) >= val(matrizTodasEstruturas(indLP, 6)) And
                matrizPIsOK(indList, 0) <= matrizTodasEstruturas(indLP, 9)) And
                matrizTodasEstruturas(indLP, 15) Is Nothing And
                matrizTodasEstruturas(indLP, 16) Is Nothing Then

                matrizTodasEstruturas(indLP, 15) = matrizPIsOK(indList, 1)
                matrizTodasEstruturas(indLP, 16) = matrizPIsOK(indList, 2)
            ElseIf matrizTodasEstruturas(indLP, 6) Is Nothing And
                matrizTodasEstruturas(indLP, 9) Is Nothing And
                matrizPIsOK(indList, 3) = "CPI" And
                (val(matrizPIsOK(indList, 0)) >= val(matrizTodasEstruturas(indLP, 0)) And
                val(matrizPIsOK(indList, 0)) <= val(matrizTodasEstruturas(indLP, 3))) And
                matrizTodasEstruturas(indLP, 15) Is Nothing And
                matrizTodasEstruturas(indLP, 16) Is Nothing Then

                matrizTodasEstruturas(indLP, 15) = matrizPIsOK(indList, 1)
                matrizTodasEstruturas(indLP, 16) = matrizPIsOK(indList, 2)
            End If
        Next

        ' Gives a merged row PI coordinates when its columns 15–16 are still empty. Spiral rows
        ' take a PI-labelled point whose station lies between their spiral-to-curve and
        ' curve-to-spiral stations; other rows take a CPI-labelled point between their start and
        ' end. A filled row fails the emptiness test, so the first match in station order wins.
        For indTA = 0 To linhaFinal - 1
            For indList = 0 To linhaPIsOK - 1
                If (matrizTodasEstruturas(indTA, 6) IsNot Nothing Or matrizTodasEstruturas(indTA, 9) IsNot Nothing) And
                    matrizPIsOK(indList, 3) = "PI" And
                    (val(matrizPIsOK(indList, 0)) >= val(matrizTodasEstruturas(indTA, 6)) And
                    matrizPIsOK(indList, 0) <= matrizTodasEstruturas(indTA, 9)) And
                    matrizTodasEstruturas(indTA, 15) Is Nothing And
                    matrizTodasEstruturas(indTA, 16) Is Nothing Then

                    matrizTodasEstruturas(indTA, 15) = matrizPIsOK(indList, 1)
                    matrizTodasEstruturas(indTA, 16) = matrizPIsOK(indList, 2)
                ElseIf matrizTodasEstruturas(indTA, 6) Is Nothing And
                    matrizTodasEstruturas(indTA, 9) Is Nothing And
                    matrizPIsOK(indList, 3) = "CPI" And
                    (val(matrizPIsOK(indList, 0)) >= val(matrizTodasEstruturas(indTA, 0)) And
                    (val(matrizPIsOK(indList, 0)) <= val(matrizTodasEstruturas(indTA, 3)))) And
                    matrizTodasEstruturas(indTA, 15) Is Nothing And
                    matrizTodasEstruturas(indTA, 16) Is Nothing Then

                    matrizTodasEstruturas(indTA, 15) = matrizPIsOK(indList, 1)
                    matrizTodasEstruturas(indTA, 16) = matrizPIsOK(indList, 2)
                End If
            Next
        Next

        ' Rows 0–1 hold INÍCIO and body pairs start at row 2. A FIM pair either follows the body
        ' or replaces its last pair, so the table takes two rows per merged row and four more.
        ReDim dadosfinais(2 * linhaFinal + 4, 30)
        ReDim dadosfinaisRowSpan(2 * linhaFinal + 4, 30)

        Dim indice As Integer
        ' indice numbers the body pairs from 1; indCurva and indPontosNotaveis are cursors into
        ' the merged rows for the arc and point columns, set by the INÍCIO branch below.
        indice = 1
        Dim indCurva, indPontosNotaveis As Integer
        indCurva = 0
        indPontosNotaveis = 0

        linha = 0

        'Insere o Início do Alinhamento

        Dim coordY As Double = 1.0
        Dim coordYCurva As Double = 2.0
        ' coordY and coordYCurva are set here only when the first merged row starts at the
        ' alignment's start station; the end-of-table step resets both before using them.
        If matrizTodasEstruturas(0, 0) IsNot Nothing And matrizTodasEstruturas(0, 0) = inicioAlinhamentoEstaca Then
            coordY = FormatNumber(matrizTodasEstruturas(0, 0), 5) 'Coordenada y (eixo horizontal: este) do inicio do alinhamento
            coordYCurva = FormatNumber(matrizTodasEstruturas(0, 17), 5) 'Coordenada y (eixo horizontal: este) utilizado na verificacao da PC
            dadosfinais(0, 3) = ""

        End If

        If coordY <> coordYCurva Then
        End If

        'Começa a exibir o registro
        dadosfinais(linha, 0) = "INÍCIO" 'estaca da PC
        ' Each item takes two rows: the first holds Y (northing) values and the second X (easting)
        ' values, and cells meant to cover both get a span of 2.
        dadosfinaisRowSpan(linha, 0) = 2
        dadosfinais(linha, 1) = "Y" 'Eixo horizontal
        dadosfinais(linha + 1, 1) = "X" 'Eixo horizontal

        ' When the begin point differs from the first merged row's PI (northing or easting), INÍCIO
        ' shows the begin point alone plus the first row's direction. Otherwise INÍCIO shows the
        ' whole first merged row.
        If val(pointData(0, 1)) <> val(matrizTodasEstruturas(0, 15)) Or val(pointData(0, 2)) <> val(matrizTodasEstruturas(0, 16)) Then

            dadosfinais(linha, 2) = CDbl(pointData(0, 1))
            dadosfinais(linha + 1, 2) = CDbl(pointData(0, 2))

            dadosfinais(linha, 3) = ""

            If matrizTodasEstruturas(0, 14) Is Nothing Then
                dadosfinais(linha + 1, 3) = ""
            Else
                dadosfinais(linha + 1, 3) = matrizTodasEstruturas(0, 14).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            End If

            ' The direction cell sits on the second row with a span of 2, so it reaches into the
            ' next pair's first row and shows the tangent between the two points it joins.
            dadosfinaisRowSpan(linha + 1, 3) = 2

            dadosfinais(linha, 4) = ""
            dadosfinais(linha + 1, 4) = ""
            dadosfinais(linha, 5) = ""
            dadosfinais(linha + 1, 5) = ""
            dadosfinais(linha, 6) = ""
            dadosfinais(linha + 1, 6) = ""
            dadosfinais(linha, 7) = ""
            dadosfinais(linha + 1, 7) = ""
            dadosfinais(linha, 8) = ""
            dadosfinais(linha + 1, 8) = ""
            dadosfinais(linha, 9) = formataEstacaExibeAlinhHorizontal(oAlignment, val(pointData(0, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            dadosfinaisRowSpan(linha, 9) = 2
            dadosfinais(linha, 10) = ""
            dadosfinaisRowSpan(linha, 10) = 2
            dadosfinais(linha, 11) = ""
            dadosfinaisRowSpan(linha, 11) = 2
            dadosfinais(linha, 12) = ""
            dadosfinaisRowSpan(linha, 12) = 2

            ' linhaAZM becomes the cursor over the merged rows' direction column; row 0's
            ' direction is already shown under INÍCIO, so the body takes directions from row 1
            ' while arcs and points start at row 0.
            linhaAZM = 1


            indCurva = 0
            indPontosNotaveis = 0

        Else

            'estacas rotuladas na planilha (os dados que aparecerão na planilha sao passados para as variaveis abaixo)

            'dados existentes para o inicio do alinhamento

            dadosfinais(linha, 2) = CDbl(matrizTodasEstruturas(0, 15))
            dadosfinais(linha + 1, 2) = CDbl(matrizTodasEstruturas(0, 16))

            dadosfinais(linha, 3) = ""
            dadosfinais(linha + 1, 3) = ""

            dadosfinaisRowSpan(linha + 1, 3) = 2

            ' Here INÍCIO shows the whole first merged row: PI, arc centre, start point, spiral
            ' points, end point and their stations.
            dadosfinais(linha, 4) = CDbl(matrizTodasEstruturas(0, 19))
            dadosfinais(linha + 1, 4) = CDbl(matrizTodasEstruturas(0, 20))
            dadosfinais(linha, 5) = CDbl(matrizTodasEstruturas(0, 1))
            dadosfinais(linha + 1, 5) = CDbl(matrizTodasEstruturas(0, 2))
            If matrizTodasEstruturas(0, 6) IsNot Nothing Then
                ' A row with an EC was opened at a TE, which holds easting in column 1 and northing
                ' in column 2, so the two are read in the reverse order, as the body does.
                dadosfinais(linha, 5) = CDbl(matrizTodasEstruturas(0, 2))
                dadosfinais(linha + 1, 5) = CDbl(matrizTodasEstruturas(0, 1))
                dadosfinais(linha, 6) = CDbl(matrizTodasEstruturas(0, 7))
                dadosfinais(linha + 1, 6) = CDbl(matrizTodasEstruturas(0, 8))
                dadosfinais(linha, 7) = CDbl(matrizTodasEstruturas(0, 10))
                dadosfinais(linha + 1, 7) = CDbl(matrizTodasEstruturas(0, 11))
            Else
                dadosfinais(linha, 6) = ""
                dadosfinais(linha + 1, 6) = ""
                dadosfinais(linha, 7) = ""
                dadosfinais(linha + 1, 7) = ""
            End If


            dadosfinais(linha, 8) = CDbl(matrizTodasEstruturas(0, 4))
            dadosfinais(linha + 1, 8) = CDbl(matrizTodasEstruturas(0, 5))
            dadosfinais(linha, 9) = formataEstacaExibeAlinhHorizontal(oAlignment, val(matrizTodasEstruturas(0, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            dadosfinaisRowSpan(linha, 9) = 2
            ' Spiral station cells are filled only with stations present, and a row holding just
            ' the spiral-to-curve point gets both cells blank.
            If matrizTodasEstruturas(0, 6) Is Nothing Or matrizTodasEstruturas(0, 9) IsNot Nothing Then
                If matrizTodasEstruturas(0, 6) IsNot Nothing Then
                    dadosfinais(linha, 10) = formataEstacaExibeAlinhHorizontal(oAlignment, val(matrizTodasEstruturas(0, 6))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    dadosfinaisRowSpan(linha, 10) = 2
                Else
                    dadosfinais(linha, 10) = ""
                    dadosfinaisRowSpan(linha, 10) = 2
                End If
                If matrizTodasEstruturas(0, 9) IsNot Nothing Then
                    dadosfinais(linha, 11) = formataEstacaExibeAlinhHorizontal(oAlignment, val(matrizTodasEstruturas(0, 9))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    dadosfinaisRowSpan(linha, 11) = 2
                Else
                    dadosfinais(linha, 11) = ""
                    dadosfinaisRowSpan(linha, 11) = 2
                End If
            Else
                dadosfinais(linha, 10) = ""
                dadosfinaisRowSpan(linha, 10) = 2
                dadosfinais(linha, 11) = ""
                dadosfinaisRowSpan(linha, 11) = 2
            End If


            dadosfinais(linha, 12) = formataEstacaExibeAlinhHorizontal(oAlignment, val(matrizTodasEstruturas(0, 3))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            dadosfinaisRowSpan(linha, 12) = 2

            ' Row 0 is used whole, so arcs and points continue from row 1 while directions start
            ' at row 0, whose INÍCIO direction cell was left blank.
            indCurva = 1
            indPontosNotaveis = 1
            linhaAZM = 0
        End If



        linha = 2

        ' Each merged row becomes one pair. The PI column reads row indTA, while the direction,
        ' arc and point cursors each advance once per pair and keep the offset set above. Example
        ' for indTA 2: after the first INÍCIO branch the pair shows row 3's direction and row 2's
        ' points; after the second, row 2's direction and row 3's points.
        For indTA = 0 To linhaFinal - 1
            'Coluna Sequencial dos dados

            dadosfinais(linha, 0) = indice
            dadosfinaisRowSpan(linha, 0) = 2
            indice = indice + 1

            dadosfinais(linha, 1) = "Y"
            dadosfinais(linha + 1, 1) = "X"


            ' CDbl of an empty PI cell gives 0.
            dadosfinais(linha, 2) = CDbl(matrizTodasEstruturas(indTA, 15))
            dadosfinais(linha + 1, 2) = CDbl(matrizTodasEstruturas(indTA, 16))

            If matrizTodasEstruturas(linhaAZM, 14) IsNot Nothing Then
                aux = dadosfinais(linha, 3)
                dadosfinais(linha + 1, 3) = matrizTodasEstruturas(linhaAZM, 14).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                dadosfinaisRowSpan(linha + 1, 3) = 2
                linhaAZM = linhaAZM + 1
            Else
                dadosfinais(linha + 1, 3) = ""
                dadosfinaisRowSpan(linha + 1, 3) = 2
                linhaAZM = linhaAZM + 1
            End If

            ' The arc cursor advances even when the row has no arc, so it stays in step with the
            ' other cursors.
            If matrizTodasEstruturas(indCurva, 19) IsNot Nothing Then
                dadosfinais(linha, 4) = CDbl(matrizTodasEstruturas(indCurva, 19))
                dadosfinais(linha + 1, 4) = CDbl(matrizTodasEstruturas(indCurva, 20))
                indCurva = indCurva + 1
            Else
                dadosfinais(linha, 4) = ""
                dadosfinais(linha + 1, 4) = ""
                indCurva = indCurva + 1
            End If

            If matrizTodasEstruturas(indPontosNotaveis, 0) IsNot Nothing Then
                dadosfinais(linha, 5) = CDbl(matrizTodasEstruturas(indPontosNotaveis, 1))
                dadosfinais(linha + 1, 5) = CDbl(matrizTodasEstruturas(indPontosNotaveis, 2))


                dadosfinais(linha, 9) = formataEstacaExibeAlinhHorizontal(oAlignment, val(matrizTodasEstruturas(indPontosNotaveis, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                dadosfinaisRowSpan(linha, 9) = 2
                ' A row with a spiral point was opened at a line-to-spiral point, which stored
                ' easting first, so the start point is read in reverse; a missing spiral station
                ' shows as ".".
                If matrizTodasEstruturas(indPontosNotaveis, 6) IsNot Nothing Or matrizTodasEstruturas(indPontosNotaveis, 9) IsNot Nothing Then
                    dadosfinais(linha, 5) = CDbl(matrizTodasEstruturas(indPontosNotaveis, 2))
                    dadosfinais(linha + 1, 5) = CDbl(matrizTodasEstruturas(indPontosNotaveis, 1))

                    'Linha PI
                    dadosfinais(linha, 6) = CDbl(matrizTodasEstruturas(indPontosNotaveis, 7))
                    dadosfinais(linha + 1, 6) = CDbl(matrizTodasEstruturas(indPontosNotaveis, 8))

                    If matrizTodasEstruturas(indPontosNotaveis, 6) IsNot Nothing Then
                        dadosfinais(linha, 10) = formataEstacaExibeAlinhHorizontal(oAlignment, val(matrizTodasEstruturas(indPontosNotaveis, 6))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                        dadosfinaisRowSpan(linha, 10) = 2
                    Else
                        dadosfinais(linha, 10) = "."
                        dadosfinaisRowSpan(linha, 10) = 2
                    End If

                    dadosfinais(linha, 7) = CDbl(matrizTodasEstruturas(indPontosNotaveis, 10))
                    dadosfinais(linha + 1, 7) = CDbl(matrizTodasEstruturas(indPontosNotaveis, 11))

                    If matrizTodasEstruturas(indPontosNotaveis, 9) IsNot Nothing Then
                        dadosfinais(linha, 11) = formataEstacaExibeAlinhHorizontal(oAlignment, val(matrizTodasEstruturas(indPontosNotaveis, 9))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                        dadosfinaisRowSpan(linha, 11) = 2
                    Else
                        dadosfinais(linha, 11) = "."
                        dadosfinaisRowSpan(linha, 11) = 2
                    End If

                Else
                    dadosfinais(linha, 6) = ""
                    dadosfinais(linha + 1, 6) = ""
                    dadosfinais(linha, 10) = ""
                    dadosfinaisRowSpan(linha, 10) = 2

                    dadosfinais(linha, 7) = ""
                    dadosfinais(linha + 1, 7) = ""
                    dadosfinais(linha, 11) = ""
                    dadosfinaisRowSpan(linha, 11) = 2
                End If
                dadosfinais(linha, 8) = CDbl(matrizTodasEstruturas(indPontosNotaveis, 4))
                dadosfinais(linha + 1, 8) = CDbl(matrizTodasEstruturas(indPontosNotaveis, 5))

                dadosfinais(linha, 12) = formataEstacaExibeAlinhHorizontal(oAlignment, val(matrizTodasEstruturas(indPontosNotaveis, 3))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                dadosfinaisRowSpan(linha, 12) = 2

                indPontosNotaveis = indPontosNotaveis + 1

            Else
                ' A merged row without a start has its point cells blanked, and the arc centre
                ' written above for this pair is cleared too. When it has neither start nor end,
                ' its tangent end station from column 13 goes into the start-station cell.
                dadosfinais(linha, 4) = ""
                dadosfinais(linha + 1, 4) = ""
                dadosfinais(linha, 5) = ""
                dadosfinais(linha + 1, 5) = ""

                If matrizTodasEstruturas(indPontosNotaveis, 0) Is Nothing And matrizTodasEstruturas(indPontosNotaveis, 3) Is Nothing Then
                    dadosfinais(linha, 9) = formataEstacaExibeAlinhHorizontal(oAlignment, val(matrizTodasEstruturas(indPontosNotaveis, 13))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    dadosfinaisRowSpan(linha, 9) = 2

                End If

                dadosfinais(linha, 6) = ""
                dadosfinais(linha + 1, 6) = ""
                dadosfinais(linha, 10) = ""
                dadosfinaisRowSpan(linha, 10) = 2
                dadosfinais(linha, 7) = ""
                dadosfinais(linha + 1, 7) = ""
                dadosfinais(linha, 11) = ""
                dadosfinaisRowSpan(linha, 11) = 2

                dadosfinais(linha, 8) = ""
                dadosfinais(linha + 1, 8) = ""

                dadosfinais(linha, 12) = ""
                dadosfinaisRowSpan(linha, 12) = 2

                indPontosNotaveis = indPontosNotaveis + 1
            End If

            ' Two table rows per merged row; after the loop linha points just past the last body
            ' pair.
            linha = linha + 2

        Next indTA

#Region "Final"

        ' The end of the table depends on the last merged row's end station (column 3) and its
        ' arc's end station (column 18), each rounded to six decimals; both stay 0 when either is
        ' missing.
        coordY = 0.0
        coordYCurva = 0.0
        If matrizTodasEstruturas(linhaFinal - 1, 3) IsNot Nothing And matrizTodasEstruturas(linhaFinal - 1, 18) IsNot Nothing Then
            coordY = FormatNumber(CDbl(matrizTodasEstruturas(linhaFinal - 1, 3)), 6) 'Coordenada y (eixo horizontal: este) do inicio do alinhamento
            coordYCurva = FormatNumber(CDbl(matrizTodasEstruturas(linhaFinal - 1, 18)), 6) 'Coordenada y (eixo horizontal: este) utilizado na verificacao da PC
        End If

        ' Both present and different, e.g. row end 1500 against arc end 1420: the last body pair
        ' itself is relabelled FIM, its direction cell is cleared and its end-station cell shows
        ' the alignment's end station. When exactly one value is 0, neither this branch nor the
        ' next one runs and no FIM label is written.
        If Not coordY = coordYCurva And Not coordY = 0.0 And Not coordYCurva = 0.0 Then


            dadosfinais(linha - 2, 0) = "FIM"
            dadosfinaisRowSpan(linha - 2, 0) = 2

            dadosfinais(linha - 1, 3) = ""

            If dadosfinaisRowSpan(linha - 2, 12) = 2 Then
                dadosfinais(linha - 2, 12) = formataEstacaExibeAlinhHorizontal(oAlignment, val(fimAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                dadosfinaisRowSpan(linha - 2, 12) = 2
            End If


        End If

        'Insere o Fim do Alinhamento
        If (coordY = coordYCurva And Not coordY = 0.0 And Not coordYCurva = 0.0) Or (coordY = coordYCurva And coordY = 0.0 And coordYCurva = 0.0) Then
            ' Equal values, e.g. 1500 and 1500, append a separate FIM pair after the body; when
            ' both are 0, linha steps back two rows so FIM overwrites the last body pair.
            If coordY = coordYCurva And coordY = 0.0 And coordYCurva = 0.0 Then
                linha = linha - 2
            Else
                dadosfinais(linha, 3) = ""
            End If

            dadosfinais(linha, 0) = "FIM"
            dadosfinaisRowSpan(linha, 0) = 2

            dadosfinais(linha, 1) = "Y" 'Eixo horizontal
            dadosfinais(linha + 1, 1) = "X" 'Eixo horizontal

            ' FIM shows the end-of-alignment point kept in pointDataFinal and its station; its
            ' direction cell spans one row, so nothing reaches past the table.
            dadosfinais(linha, 2) = pointDataFinal(0, 1)
            dadosfinais(linha + 1, 2) = pointDataFinal(0, 2)

            dadosfinais(linha + 1, 3) = ""
            dadosfinaisRowSpan(linha + 1, 3) = 1

            dadosfinais(linha, 4) = ""
            dadosfinais(linha + 1, 4) = ""
            dadosfinais(linha + 1, 5) = ""
            dadosfinais(linha, 6) = ""
            dadosfinais(linha + 1, 6) = ""
            dadosfinais(linha, 7) = ""
            dadosfinais(linha + 1, 7) = ""
            dadosfinais(linha, 8) = ""
            dadosfinais(linha + 1, 8) = ""
            dadosfinais(linha, 9) = ""
            dadosfinaisRowSpan(linha, 9) = 2
            dadosfinais(linha, 10) = ""
            dadosfinaisRowSpan(linha, 10) = 2
            dadosfinais(linha, 11) = ""
            dadosfinaisRowSpan(linha, 11) = 2
            dadosfinais(linha, 12) = formataEstacaExibeAlinhHorizontal(oAlignment, val(pointDataFinal(0, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            dadosfinaisRowSpan(linha, 12) = 2

            linha = linha + 2

        End If
#End Region
        ' From here linhaFinal counts the dadosfinais rows in use, INÍCIO and FIM included.
        linhaFinal = linha


    End Function

    ''' <summary>
    ''' Builds matrizFinalPE, a two-row-per-curve table of arc and spiral parameters, from the
    ''' alignment's entities in collection order. Entities are packed into matrizPontosExtras rows
    ''' so that a spiral and the arc it leads into share a row, then each row holding an arc becomes
    ''' one entry. It resets matrizPontosNotaveis and ends by setting linhaFinal to the
    ''' matrizFinalPE row count.
    ''' </summary>
    Public Function ExtractDataPontosNotaveisAlinhHorizontalComplementar(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean

        'Alinhamento Horizontal
        Dim pAlignStations As Autodesk.AECC.Interop.Land.AeccAlignmentStations
        Dim pStationSettings As Autodesk.AECC.Interop.Land.AeccSettingsStation
        Dim v_oAlignDataArr(4) As Object
        Dim v_colMajorTickStation As Double
        Dim v_colMinorTickStation As Double
        Dim v_colMajorTick2dStation As Double
        Dim v_colMinorTick2dStation As Double
        Dim v_colTemplateStation As Double
        Dim dblNorthing, dblEasting, dblDirection, dblStation As Double
        Dim nAlignDataArrSize As Integer
        Dim i As Integer
        Dim pAlignStation As Autodesk.AECC.Interop.Land.AeccAlignmentStation
        Dim enumAlignStation As System.Collections.IEnumerator
        Dim pointData(,) As String
        Dim pointDataFinal(,) As String

        pAlignStations = oAlignment.GetStations(Autodesk.AECC.Interop.Land.AeccStationType.aeccAll, 0, 0)
        pStationSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(pAlignStations.Count)

        nAlignDataArrSize = 0

        v_colMinorTick2dStation = 0.0
        v_colMajorTick2dStation = 0.0
        v_colMajorTickStation = 0.0

        ReDim pointData(1, 3)
        ReDim pointDataFinal(1, 3)

        ReDim matrizPontosNotaveis(pAlignStations.Count, 30)
        linhaPontosNotaveis = 0
        If matrizPontosNotaveis(0, 0) = Nothing And matrizPontosNotaveis(0, 3) <> Nothing And inicioAlinhamentoEstaca <= matrizPontosNotaveis(0, 3) Then
            matrizPontosNotaveis(0, 0) = inicioAlinhamentoEstaca
            matrizPontosNotaveis(0, 1) = inicioAlinhamentoNorte
            matrizPontosNotaveis(0, 2) = inicioAlinhamentoEste
        End If
        If matrizPontosNotaveis(linhaPontosNotaveis, 3) = Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 0) <> Nothing And fimAlinhamentoEstaca >= matrizPontosNotaveis(linhaPontosNotaveis, 0) Then
            matrizPontosNotaveis(linhaPontosNotaveis, 3) = fimAlinhamentoEstaca
            matrizPontosNotaveis(linhaPontosNotaveis, 4) = fimAlinhamentoNorte
            matrizPontosNotaveis(linhaPontosNotaveis, 5) = fimAlinhamentoEste
            linhaPontosNotaveis = linhaPontosNotaveis + 1
        End If
        ReDim matrizPontosExtras(pAlignStations.Count, 30)
        ReDim matrizTeste(pAlignStations.Count, 15)
        ' linhaPontosExtras is the open row: arcs close it, while tangents and lone spirals write
        ' into it without advancing.
        linhaPontosExtras = 0

        For i = 0 To oAlignment.Entities.Count - 1
            Select Case oAlignment.Entities.Item(i).Type
                Case Autodesk.AECC.Interop.Land.AeccAlignmentEntityType.aeccTangent
                    Dim oTangent As Autodesk.AECC.Interop.Land.AeccAlignmentTangent
                    oTangent = oAlignment.Entities.Item(i)
                    ' A tangent's direction goes into column 30 of the open row and into column 16
                    ' of the previous row, the cell a spiral-curve-spiral group uses for its
                    ' leaving spiral's end direction.
                    matrizPontosExtras(linhaPontosExtras, 30) = oTangent.Direction
                    If linhaPontosExtras > 0 Then
                        matrizPontosExtras(linhaPontosExtras - 1, 16) = oTangent.Direction
                    End If

                Case Autodesk.AECC.Interop.Land.AeccAlignmentEntityType.aeccArc
                    Dim oArc As Autodesk.AECC.Interop.Land.AeccAlignmentArc
                    oArc = oAlignment.Entities.Item(i)
                    ' If the open row already holds a spiral whose end direction differs from this
                    ' arc's start direction at three decimals, the spiral does not lead into this
                    ' arc and the arc moves to a fresh row. Example: spiral ending at 1.571 and
                    ' arc starting at 1.571 share a row; an arc starting at 0.900 gets a new one.
                    If matrizPontosExtras(linhaPontosExtras, 3) <> Nothing Then
                        If Format(matrizPontosExtras(linhaPontosExtras, 3), "#0.000") <> Format(oArc.StartDirection, "#0.000") Then
                            linhaPontosExtras = linhaPontosExtras + 1
                        End If
                    End If

                    matrizPontosExtras(linhaPontosExtras, 0) = oArc.StartDirection
                    matrizPontosExtras(linhaPontosExtras, 1) = oArc.EndDirection
                    matrizPontosExtras(linhaPontosExtras, 4) = oArc.Radius
                    matrizPontosExtras(linhaPontosExtras, 12) = oArc.Delta
                    matrizPontosExtras(linhaPontosExtras, 13) = oArc.ExternalTangent
                    matrizPontosExtras(linhaPontosExtras, 14) = oArc.Length
                    matrizPontosExtras(linhaPontosExtras, 23) = FormatDirSettings2(oArc.DeflectedAngle)
                    linhaPontosExtras = linhaPontosExtras + 1

                ' A lone spiral fills the entering-spiral columns of the open row without
                ' advancing, so the next arc joins it when directions agree; a spiral placed after
                ' an arc lands in the next row, since the arc advanced.
                Case Autodesk.AECC.Interop.Land.AeccAlignmentEntityType.aeccSpiral
                    Dim oSpiral As Autodesk.AECC.Interop.Land.AeccAlignmentSpiral
                    oSpiral = oAlignment.Entities.Item(i)

                    matrizPontosExtras(linhaPontosExtras, 2) = oSpiral.StartDirection
                    matrizPontosExtras(linhaPontosExtras, 3) = oSpiral.EndDirection
                    matrizPontosExtras(linhaPontosExtras, 5) = oSpiral.Length
                    matrizPontosExtras(linhaPontosExtras, 6) = oSpiral.Delta
                    matrizPontosExtras(linhaPontosExtras, 7) = oSpiral.TotalX
                    matrizPontosExtras(linhaPontosExtras, 8) = oSpiral.TotalY
                    matrizPontosExtras(linhaPontosExtras, 9) = oSpiral.LongTangent
                    matrizPontosExtras(linhaPontosExtras, 10) = oSpiral.ShortTangent

                ' Both spirals of the group are stored; the test below compares the entering
                ' spiral just written with the group's arc, so arc and spirals share a row unless
                ' those directions differ at three decimals.
                Case Autodesk.AECC.Interop.Land.AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup
                    Dim oSpiralCurveSpiral As Autodesk.AECC.Interop.Land.AeccAlignmentSCSGroup
                    oSpiralCurveSpiral = oAlignment.Entities.Item(i)

                    matrizPontosExtras(linhaPontosExtras, 2) = oSpiralCurveSpiral.SpiralIn.StartDirection
                    matrizPontosExtras(linhaPontosExtras, 3) = oSpiralCurveSpiral.SpiralIn.EndDirection
                    matrizPontosExtras(linhaPontosExtras, 5) = oSpiralCurveSpiral.SpiralIn.Length
                    matrizPontosExtras(linhaPontosExtras, 6) = oSpiralCurveSpiral.SpiralIn.Delta
                    matrizPontosExtras(linhaPontosExtras, 7) = oSpiralCurveSpiral.SpiralIn.TotalX
                    matrizPontosExtras(linhaPontosExtras, 8) = oSpiralCurveSpiral.SpiralIn.TotalY
                    matrizPontosExtras(linhaPontosExtras, 9) = oSpiralCurveSpiral.SpiralIn.LongTangent
                    matrizPontosExtras(linhaPontosExtras, 10) = oSpiralCurveSpiral.SpiralIn.ShortTangent

                    matrizPontosExtras(linhaPontosExtras, 15) = oSpiralCurveSpiral.SpiralOut.StartDirection
                    matrizPontosExtras(linhaPontosExtras, 16) = oSpiralCurveSpiral.SpiralOut.EndDirection
                    matrizPontosExtras(linhaPontosExtras, 17) = oSpiralCurveSpiral.SpiralOut.Length
                    matrizPontosExtras(linhaPontosExtras, 18) = oSpiralCurveSpiral.SpiralOut.Delta
                    matrizPontosExtras(linhaPontosExtras, 19) = oSpiralCurveSpiral.SpiralOut.TotalX
                    matrizPontosExtras(linhaPontosExtras, 20) = oSpiralCurveSpiral.SpiralOut.TotalY
                    matrizPontosExtras(linhaPontosExtras, 21) = oSpiralCurveSpiral.SpiralOut.LongTangent
                    matrizPontosExtras(linhaPontosExtras, 22) = oSpiralCurveSpiral.SpiralOut.ShortTangent


                    If matrizPontosExtras(linhaPontosExtras, 3) <> Nothing Then
                        If Format(matrizPontosExtras(linhaPontosExtras, 3), "#0.000") <> Format(oSpiralCurveSpiral.Arc.StartDirection, "#0.000") Then
                            linhaPontosExtras = linhaPontosExtras + 1
                        End If
                    End If

                    matrizPontosExtras(linhaPontosExtras, 0) = oSpiralCurveSpiral.Arc.StartDirection
                    matrizPontosExtras(linhaPontosExtras, 1) = oSpiralCurveSpiral.Arc.EndDirection
                    matrizPontosExtras(linhaPontosExtras, 4) = oSpiralCurveSpiral.Arc.Radius
                    matrizPontosExtras(linhaPontosExtras, 12) = oSpiralCurveSpiral.Arc.Delta
                    matrizPontosExtras(linhaPontosExtras, 13) = oSpiralCurveSpiral.Arc.ExternalTangent
                    matrizPontosExtras(linhaPontosExtras, 14) = oSpiralCurveSpiral.Arc.Length
                    matrizPontosExtras(linhaPontosExtras, 23) = FormatDirSettings2(oSpiralCurveSpiral.Arc.DeflectedAngle)
                    linhaPontosExtras = linhaPontosExtras + 1

                ' A spiral-curve group stores its entering spiral and arc in one row and advances.
                Case Autodesk.AECC.Interop.Land.AeccAlignmentEntityType.aeccSpiralCurveGroup
                    Dim oSpiralCurve As Autodesk.AECC.Interop.Land.AeccAlignmentSCGroup
                    oSpiralCurve = oAlignment.Entities.Item(i)

                    matrizPontosExtras(linhaPontosExtras, 2) = oSpiralCurve.SpiralIn.StartDirection
                    matrizPontosExtras(linhaPontosExtras, 3) = oSpiralCurve.SpiralIn.EndDirection
                    matrizPontosExtras(linhaPontosExtras, 5) = oSpiralCurve.SpiralIn.Length
                    matrizPontosExtras(linhaPontosExtras, 6) = oSpiralCurve.SpiralIn.Delta
                    matrizPontosExtras(linhaPontosExtras, 7) = oSpiralCurve.SpiralIn.TotalX
                    matrizPontosExtras(linhaPontosExtras, 8) = oSpiralCurve.SpiralIn.TotalY
                    matrizPontosExtras(linhaPontosExtras, 9) = oSpiralCurve.SpiralIn.LongTangent
                    matrizPontosExtras(linhaPontosExtras, 10) = oSpiralCurve.SpiralIn.ShortTangent

                    matrizPontosExtras(linhaPontosExtras, 0) = oSpiralCurve.ArcOut.StartDirection
                    matrizPontosExtras(linhaPontosExtras, 1) = oSpiralCurve.ArcOut.EndDirection
                    matrizPontosExtras(linhaPontosExtras, 4) = oSpiralCurve.ArcOut.Radius
                    matrizPontosExtras(linhaPontosExtras, 12) = oSpiralCurve.ArcOut.Delta
                    matrizPontosExtras(linhaPontosExtras, 13) = oSpiralCurve.ArcOut.ExternalTangent
                    matrizPontosExtras(linhaPontosExtras, 14) = oSpiralCurve.ArcOut.Length
                    matrizPontosExtras(linhaPontosExtras, 23) = FormatDirSettings2(oSpiralCurve.ArcOut.DeflectedAngle)
                    linhaPontosExtras = linhaPontosExtras + 1

                ' A curve-spiral group stores its leaving spiral in the entering-spiral columns
                ' 2–10, beside its arc.
                Case Autodesk.AECC.Interop.Land.AeccAlignmentEntityType.aeccCurveSpiralGroup
                    Dim oCurveSpiral As Autodesk.AECC.Interop.Land.AeccAlignmentCSGroup
                    oCurveSpiral = oAlignment.Entities.Item(i)

                    matrizPontosExtras(linhaPontosExtras, 2) = oCurveSpiral.SpiralOut.StartDirection
                    matrizPontosExtras(linhaPontosExtras, 3) = oCurveSpiral.SpiralOut.EndDirection
                    matrizPontosExtras(linhaPontosExtras, 5) = oCurveSpiral.SpiralOut.Length
                    matrizPontosExtras(linhaPontosExtras, 6) = oCurveSpiral.SpiralOut.Delta
                    matrizPontosExtras(linhaPontosExtras, 7) = oCurveSpiral.SpiralOut.TotalX
                    matrizPontosExtras(linhaPontosExtras, 8) = oCurveSpiral.SpiralOut.TotalY
                    matrizPontosExtras(linhaPontosExtras, 9) = oCurveSpiral.SpiralOut.LongTangent
                    matrizPontosExtras(linhaPontosExtras, 10) = oCurveSpiral.SpiralOut.ShortTangent

                    matrizPontosExtras(linhaPontosExtras, 0) = oCurveSpiral.ArcIn.StartDirection
                    matrizPontosExtras(linhaPontosExtras, 1) = oCurveSpiral.ArcIn.EndDirection
                    matrizPontosExtras(linhaPontosExtras, 4) = oCurveSpiral.ArcIn.Radius
                    matrizPontosExtras(linhaPontosExtras, 12) = oCurveSpiral.ArcIn.Delta
                    matrizPontosExtras(linhaPontosExtras, 13) = oCurveSpiral.ArcIn.ExternalTangent
                    matrizPontosExtras(linhaPontosExtras, 14) = oCurveSpiral.ArcIn.Length
                    matrizPontosExtras(linhaPontosExtras, 23) = FormatDirSettings2(oCurveSpiral.ArcIn.DeflectedAngle)
                    linhaPontosExtras = linhaPontosExtras + 1
            End Select
        Next

        Dim valorTs As String
        ReDim matrizFinalPE(pAlignStations.Count, 15)
        ReDim matrizFinalPERowSpan(pAlignStations.Count, 15)
        linhaFinalPE = 0
        Dim PI, P, line, xb, yb, xa, ya, raio As Double
        Dim pi2 As Double = Math.PI

        Dim indNome As Integer
        indNome = 1
        ' Only rows with both arc directions become entries, so a row holding just a spiral is
        ' skipped. An entry's first row carries the entering spiral, its second the leaving
        ' spiral, and the number, deflection angle and arc columns 9–12 span both.
        For i = 0 To linhaPontosExtras - 1
            If matrizPontosExtras(i, 0) IsNot Nothing And matrizPontosExtras(i, 1) IsNot Nothing Then
                matrizFinalPE(linhaFinalPE, 0) = indNome
                matrizFinalPE(linhaFinalPE, 1) = matrizPontosExtras(i, 23).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizFinalPERowSpan(linhaFinalPE, 0) = 2
                matrizFinalPERowSpan(linhaFinalPE, 1) = 2
                indNome = indNome + 1

                ' Column 8 gets the square root of (total X minus long tangent)² minus total Y².
                ' Example: total X 100, long tangent 60, total Y 30 give 1600 − 900 = 700, about
                ' 26.458. Compared through Object with <> Nothing, an input of exactly 0 also
                ' counts as missing and leaves the cell blank.
                If matrizPontosExtras(i, 7) <> Nothing And
                    matrizPontosExtras(i, 8) <> Nothing And
                    matrizPontosExtras(i, 9) <> Nothing Then

                    xa = matrizPontosExtras(i, 7)
                    ya = matrizPontosExtras(i, 8)
                    xb = matrizPontosExtras(i, 9)
                    PI = Math.Pow(xa - xb, 2) - (Math.Pow(ya, 2))
                    P = Math.Pow(PI, 0.5)
                    valorTs = P
                Else
                    valorTs = ""
                End If

                ' Each parameter cell copies its value when present and is set to "" otherwise;
                ' the spiral delta is formatted as degrees, minutes and seconds.
                If matrizPontosExtras(i, 5) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 2) = matrizPontosExtras(i, 5)
                Else
                    matrizFinalPE(linhaFinalPE, 2) = ""
                End If

                If matrizPontosExtras(i, 6) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 3) = FormatDirSettings2(matrizPontosExtras(i, 6)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                Else
                    matrizFinalPE(linhaFinalPE, 3) = ""
                End If

                If matrizPontosExtras(i, 7) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 4) = matrizPontosExtras(i, 7)
                Else
                    matrizFinalPE(linhaFinalPE, 4) = ""
                End If

                If matrizPontosExtras(i, 8) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 5) = matrizPontosExtras(i, 8)
                Else
                    matrizFinalPE(linhaFinalPE, 5) = ""
                End If

                If matrizPontosExtras(i, 9) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 6) = matrizPontosExtras(i, 9)
                Else
                    matrizFinalPE(linhaFinalPE, 6) = ""
                End If

                If matrizPontosExtras(i, 10) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 7) = matrizPontosExtras(i, 10)
                Else
                    matrizFinalPE(linhaFinalPE, 7) = ""
                End If

                If valorTs <> "" Then
                    matrizFinalPE(linhaFinalPE, 8) = Convert.ToDouble(valorTs)
                Else
                    matrizFinalPE(linhaFinalPE, 8) = ""
                End If


                linhaFinalPE = linhaFinalPE + 1

                ' The same computation for the leaving spiral, from columns 19–21, written on the
                ' entry's second row.
                If matrizPontosExtras(i, 19) <> Nothing And
                    matrizPontosExtras(i, 20) <> Nothing And
                    matrizPontosExtras(i, 21) <> Nothing Then

                    xa = matrizPontosExtras(i, 19)
                    ya = matrizPontosExtras(i, 20)
                    xb = matrizPontosExtras(i, 21)
                    PI = Math.Pow(xa - xb, 2) - (Math.Pow(ya, 2))
                    P = Math.Pow(PI, 0.5)
                    valorTs = P
                Else
                    valorTs = ""
                End If


                If matrizPontosExtras(i, 17) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 2) = matrizPontosExtras(i, 17)
                Else
                    matrizFinalPE(linhaFinalPE, 2) = ""
                End If

                If matrizPontosExtras(i, 18) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 3) = FormatDirSettings2(matrizPontosExtras(i, 18)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                Else
                    matrizFinalPE(linhaFinalPE, 3) = ""
                End If

                If matrizPontosExtras(i, 19) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 4) = matrizPontosExtras(i, 19)
                Else
                    matrizFinalPE(linhaFinalPE, 4) = ""
                End If

                If matrizPontosExtras(i, 20) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 5) = matrizPontosExtras(i, 20)
                Else
                    matrizFinalPE(linhaFinalPE, 5) = ""
                End If

                If matrizPontosExtras(i, 21) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 6) = matrizPontosExtras(i, 21)
                Else
                    matrizFinalPE(linhaFinalPE, 6) = ""
                End If

                If matrizPontosExtras(i, 22) <> Nothing Then
                    matrizFinalPE(linhaFinalPE, 7) = matrizPontosExtras(i, 22)
                Else
                    matrizFinalPE(linhaFinalPE, 7) = ""
                End If
                If valorTs <> "" Then
                    matrizFinalPE(linhaFinalPE, 8) = Convert.ToDouble(valorTs)
                Else
                    matrizFinalPE(linhaFinalPE, 8) = ""
                End If

                ' Steps back to the entry's first row to write radius, delta, external tangent and
                ' arc length with a span of 2, then moves past both rows.
                linhaFinalPE = linhaFinalPE - 1

                matrizFinalPE(linhaFinalPE, 9) = matrizPontosExtras(i, 4)
                matrizFinalPE(linhaFinalPE, 10) = FormatDirSettings2(matrizPontosExtras(i, 12)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)

                matrizFinalPE(linhaFinalPE, 11) = matrizPontosExtras(i, 13)
                matrizFinalPE(linhaFinalPE, 12) = matrizPontosExtras(i, 14)

                matrizFinalPERowSpan(linhaFinalPE, 9) = 2
                matrizFinalPERowSpan(linhaFinalPE, 10) = 2
                matrizFinalPERowSpan(linhaFinalPE, 11) = 2
                matrizFinalPERowSpan(linhaFinalPE, 12) = 2

                linhaFinalPE = linhaFinalPE + 2

            End If
        Next
        ' linhaFinal now holds the matrizFinalPE row count, two rows per entry.
        linhaFinal = linhaFinalPE

    End Function

#Region "Organiza Dados"
    ''' <summary>
    ''' Bubble sort of the first linhaAZM tangent rows by start station, moving all five columns
    ''' together; each outer pass carries the largest remaining station to position intAZM. The
    ''' strict &gt; keeps rows with equal stations in their order, and the comparison is late-bound
    ''' on Object values.
    ''' </summary>
    Function organizaAzimute()
        Dim azimute1, azimute2, temp, piNorte, piEste As Object
        Dim intAZM, intAZM2 As Integer

        For intAZM = linhaAZM - 1 To 0 Step -1
            For intAZM2 = 0 To intAZM - 1
                If matrizAzimute(intAZM2, 0) > matrizAzimute(intAZM2 + 1, 0) Then
                    azimute1 = matrizAzimute(intAZM2, 0)
                    azimute2 = matrizAzimute(intAZM2, 1)
                    temp = matrizAzimute(intAZM2, 2)
                    piNorte = matrizAzimute(intAZM2, 3)
                    piEste = matrizAzimute(intAZM2, 4)

                    matrizAzimute(intAZM2, 0) = matrizAzimute(intAZM2 + 1, 0)
                    matrizAzimute(intAZM2, 1) = matrizAzimute(intAZM2 + 1, 1)
                    matrizAzimute(intAZM2, 2) = matrizAzimute(intAZM2 + 1, 2)
                    matrizAzimute(intAZM2, 3) = matrizAzimute(intAZM2 + 1, 3)
                    matrizAzimute(intAZM2, 4) = matrizAzimute(intAZM2 + 1, 4)
                    matrizAzimute(intAZM2 + 1, 0) = azimute1
                    matrizAzimute(intAZM2 + 1, 1) = azimute2
                    matrizAzimute(intAZM2 + 1, 2) = temp
                    matrizAzimute(intAZM2 + 1, 3) = piNorte
                    matrizAzimute(intAZM2 + 1, 4) = piEste
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Same bubble sort for the first linhaCurva arc rows, moving their four columns together.
    ''' </summary>
    Function organizaCurva()
        Dim azimute1, azimute2, cn, ce, temp As Object
        Dim intAZM, intAZM2 As Integer

        For intAZM = linhaCurva - 1 To 0 Step -1
            For intAZM2 = 0 To intAZM - 1
                If matrizCurva(intAZM2, 0) > matrizCurva(intAZM2 + 1, 0) Then
                    azimute1 = matrizCurva(intAZM2, 0)
                    azimute2 = matrizCurva(intAZM2, 1)
                    cn = matrizCurva(intAZM2, 2)
                    ce = matrizCurva(intAZM2, 3)

                    matrizCurva(intAZM2, 0) = matrizCurva(intAZM2 + 1, 0)
                    matrizCurva(intAZM2, 1) = matrizCurva(intAZM2 + 1, 1)
                    matrizCurva(intAZM2, 2) = matrizCurva(intAZM2 + 1, 2)
                    matrizCurva(intAZM2, 3) = matrizCurva(intAZM2 + 1, 3)
                    matrizCurva(intAZM2 + 1, 0) = azimute1
                    matrizCurva(intAZM2 + 1, 1) = azimute2
                    matrizCurva(intAZM2 + 1, 2) = cn
                    matrizCurva(intAZM2 + 1, 3) = ce
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Same bubble sort for the arc rows of spiral-curve-spiral groups, counted by linhaSCS.
    ''' </summary>
    Sub organizaEspiralCurvaEspiral()
        Dim azimute1, azimute2, cn, ce, temp As Object
        Dim intAZM, intAZM2 As Integer

        For intAZM = linhaSCS - 1 To 0 Step -1
            For intAZM2 = 0 To intAZM - 1
                If matrizEspiralCurvaEspiral(intAZM2, 0) > matrizEspiralCurvaEspiral(intAZM2 + 1, 0) Then
                    azimute1 = matrizEspiralCurvaEspiral(intAZM2, 0)
                    azimute2 = matrizEspiralCurvaEspiral(intAZM2, 1)
                    cn = matrizEspiralCurvaEspiral(intAZM2, 2)
                    ce = matrizEspiralCurvaEspiral(intAZM2, 3)

                    matrizEspiralCurvaEspiral(intAZM2, 0) = matrizEspiralCurvaEspiral(intAZM2 + 1, 0)
                    matrizEspiralCurvaEspiral(intAZM2, 1) = matrizEspiralCurvaEspiral(intAZM2 + 1, 1)
                    matrizEspiralCurvaEspiral(intAZM2, 2) = matrizEspiralCurvaEspiral(intAZM2 + 1, 2)
                    matrizEspiralCurvaEspiral(intAZM2, 3) = matrizEspiralCurvaEspiral(intAZM2 + 1, 3)
                    matrizEspiralCurvaEspiral(intAZM2 + 1, 0) = azimute1
                    matrizEspiralCurvaEspiral(intAZM2 + 1, 1) = azimute2
                    matrizEspiralCurvaEspiral(intAZM2 + 1, 2) = cn
                    matrizEspiralCurvaEspiral(intAZM2 + 1, 3) = ce
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Sorts the first linhaPIs rows by station, moving columns 0–2.
    ''' </summary>
    Function organizaPIs()
        Dim azimute1, azimute2, cn, ce, temp As Object
        Dim intAZM0, intAZM1 As Integer

        For intAZM0 = linhaPIs - 1 To 0 Step -1
            For intAZM1 = 0 To intAZM0 - 1
                If matrizPIs(intAZM1, 0) > matrizPIs(intAZM1 + 1, 0) Then
                    azimute1 = matrizPIs(intAZM1, 0)
                    azimute2 = matrizPIs(intAZM1, 1)
                    cn = matrizPIs(intAZM1, 2)

                    matrizPIs(intAZM1, 0) = matrizPIs(intAZM1 + 1, 0)
                    matrizPIs(intAZM1, 1) = matrizPIs(intAZM1 + 1, 1)
                    matrizPIs(intAZM1, 2) = matrizPIs(intAZM1 + 1, 2)


                    matrizPIs(intAZM1 + 1, 0) = azimute1
                    matrizPIs(intAZM1 + 1, 1) = azimute2
                    matrizPIs(intAZM1 + 1, 2) = cn

                End If
            Next
        Next
        For intAZM0 = 0 To linhaPIs - 1

        Next
    End Function

    ''' <summary>
    ''' Sorts the first linhaPIsOK rows by station together with their label column; the PI matching
    ''' in ExtractDataPontosNotaveis depends on this order to prefer the lowest matching station.
    ''' </summary>
    Function organizaPIsOK(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment)
        Dim azimute1, azimute2, cn, ce, temp As Object
        Dim intAZM0, intAZM1 As Integer

        For intAZM0 = linhaPIsOK - 1 To 0 Step -1
            For intAZM1 = 0 To intAZM0 - 1
                If matrizPIsOK(intAZM1, 0) > matrizPIsOK(intAZM1 + 1, 0) Then
                    azimute1 = matrizPIsOK(intAZM1, 0)
                    azimute2 = matrizPIsOK(intAZM1, 1)
                    cn = matrizPIsOK(intAZM1, 2)
                    ce = matrizPIsOK(intAZM1, 3)

                    matrizPIsOK(intAZM1, 0) = matrizPIsOK(intAZM1 + 1, 0)
                    matrizPIsOK(intAZM1, 1) = matrizPIsOK(intAZM1 + 1, 1)
                    matrizPIsOK(intAZM1, 2) = matrizPIsOK(intAZM1 + 1, 2)
                    matrizPIsOK(intAZM1, 3) = matrizPIsOK(intAZM1 + 1, 3)


                    matrizPIsOK(intAZM1 + 1, 0) = azimute1
                    matrizPIsOK(intAZM1 + 1, 1) = azimute2
                    matrizPIsOK(intAZM1 + 1, 2) = cn
                    matrizPIsOK(intAZM1 + 1, 3) = ce

                End If
            Next
        Next
        For intAZM0 = 0 To linhaPIsOK - 1
            'Formatando Estacas
            Dim est As String
            est = Util.formataEstacaExibeAlinhHorizontal(oAlignment, val(matrizPIsOK(intAZM0, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            est = ""
            est = matrizPIsOK(intAZM0, 1)
            est = ""
            est = matrizPIsOK(intAZM0, 2)
            est = ""
        Next
    End Function

#End Region
End Module
End Namespace
