' Gathers cross-section data along a corridor baseline, station by station, for a slope-stake
' table. ExtractData is the entry point. It resets the Shared result collections and calls
' pontosNotaveis, which uses listarAbreviacoes, to tabulate horizontal and vertical geometry
' points. It then walks the sample lines inside the station range and stores, per raw station in
' m_oSlopeStakeData, the surface points, the coded corridor points split into left and right by
' offset, and any matching geometry label. After the walk it labels vertical points that fall
' between sample lines, calls ExtractAzimutes to locate each station, copies azimuth and
' coordinates into the sections, and sorts the per-code offset lists with ordenaArrays. All state
' is Shared, so each run replaces the previous one, and callers read SlopeStakeData and the
' corridor lists only after ExtractData has returned.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices.Application

Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports System.Collections.Generic
Imports Autodesk.AECC.Interop.UiRoadway.ReportAndQuantitiesFormulas
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports System.Linq

Imports Autodesk.Civil
Imports Autodesk.Civil.Settings
Imports Autodesk.AutoCAD.Geometry
Imports Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports System
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.PlottingServices


''' <summary>
''' Every member is Shared, so the class keeps no per-instance state and two runs cannot hold
''' separate results.
''' </summary>
Friend Class NSTabela_ExtractData

    ''' <summary>
    ''' leftCorridorLinks and leftCorridorData are parallel lists: index k holds one corridor code
    ''' and the farthest left offset seen for it over every sample line of the run, so they must
    ''' always be changed together.
    ''' </summary>
    Public Shared leftCorridorLinks As New ArrayList
    Public Shared leftCorridorData As New ArrayList
    ''' <summary>
    ''' Right-side counterpart of the left lists, holding the largest offset per code; ExtractData
    ''' may insert an empty code with offset 0 at index 0 after sorting.
    ''' </summary>
    Public Shared rightCorridorLinks As New ArrayList
    Public Shared rightCorridorData As New ArrayList

    Public Shared corridorLinks As New ArrayList

    ''' <summary>
    ''' Formats a northing or easting with the section ambient coordinate settings, so the text
    ''' follows the drawing's unit, precision, rounding and sign rules.
    ''' </summary>
    Private Shared Function FormatCoordSettings(ByVal dDis As Double) As String
        Dim sCoord As String
        Dim oCoordSettings As AeccSettingsCoordinate = DLLC3DDLLApp.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings.CoordinateSettings
        sCoord = Formata.FormatDistance(dDis, oCoordSettings.Unit.Value, oCoordSettings.Precision.Value, _
                                             oCoordSettings.Rounding.Value, oCoordSettings.Sign.Value, True)
        Return sCoord
    End Function

    ''' <summary>
    ''' Returns the formatted distance with the caller's precision, while dDisRounded is always
    ''' rounded to 2 decimals with the ambient rounding mode, whatever precisao is, so the two
    ''' outputs can differ in digits.
    ''' </summary>
    Public Shared Function FormatDistSettings(ByVal dDis As Double, ByRef dDisRounded As Double, ByVal precisao As Integer) As String
        Dim sDistance As String
        Dim oDistSettings As IAeccSettingsDistance = DLLC3DDLLApp.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings.DistanceSettings
        dDisRounded = Formata.RoundDouble(dDis, 2, oDistSettings.Rounding.Value)
        sDistance = Formata.FormatDistance(dDis, oDistSettings.Unit.Value, precisao, _
                                                oDistSettings.Rounding.Value, oDistSettings.Sign.Value, True)
        Return sDistance
    End Function

    ''' <summary>
    ''' Formats an angle in radians with every section ambient direction setting (unit, format,
    ''' bearing quadrant and so on); callers pass an azimuth measured from north.
    ''' </summary>
    Private Shared Function FormatDirSettings(ByVal dDirection As Double) As String
        Dim sDirection As String
        Dim oDirSettings As AeccSettingsDirection = DLLC3DDLLApp.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings.DirectionSettings
        sDirection = Formata.FormatDirection(dDirection, oDirSettings.Unit.Value, oDirSettings.Precision.Value, _
                                                  oDirSettings.Rounding.Value, oDirSettings.Format.Value, _
                                                  oDirSettings.Direction.Value, oDirSettings.Capitalization.Value, _
                                                  oDirSettings.Sign.Value, oDirSettings.MeasurementType.Value, _
                                                  oDirSettings.BearingQuadrant.Value)
        Return sDirection
    End Function

    ''' <summary>
    ''' Unlike FormatDistSettings, both the rounded value and the text use the caller's precisao
    ''' here; precisao is ByRef but is only read.
    ''' </summary>
    Public Shared Function FormatElevSettings(ByVal dElev As Double, ByRef dElevRounded As Double, ByRef precisao As Integer) As String
        Dim sElevation As String
        Dim oElevSettings As AeccSettingsElevation = DLLC3DDLLApp.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings.ElevationSettings
        dElevRounded = Formata.RoundDouble(dElev, precisao, oElevSettings.Rounding.Value)
        sElevation = Formata.FormatDistance(dElev, oElevSettings.Unit.Value, precisao, _
                                                 oElevSettings.Rounding.Value, oElevSettings.Sign.Value, True)
        Return sElevation
    End Function

    ''' <summary>
    ''' Fills m_oSlopeStakeData and the four corridor lists for sample lines of oSampleLineGroups
    ''' whose raw station lies in [stationStart, stationEnd], using the corridor links coded
    ''' sCodeName at each station; steps is how many PerformStep calls the progress bar should
    ''' roughly receive, 0 meaning none. It returns True on every path that reaches its end.
    ''' </summary>
    Public Shared Function ExtractData(ByVal oBaseline As IAeccBaseline, _
                                       ByVal oSampleLineGroups As IAeccSampleLineGroup, _
                                       ByVal stationStart As Double, _
                                       ByVal stationEnd As Double, _
                                       ByVal sCodeName As String, _
                                       ByVal ctlProgress As ProgressBar, _
                                       ByVal steps As Integer) As Boolean

        ' calcStepsNeeded counts two units per coded link, while the loop below advances its
        ' counter once per calculated point, so the bar pace is an estimate.
        Dim mTotalLines As Integer = calcStepsNeeded(oBaseline, oSampleLineGroups, stationStart, stationEnd, sCodeName)
        Dim mStepsToControl As Integer
        If (steps = 0) Then
            mStepsToControl = -1
        Else
            ' Example: 130 units over 10 steps gives 13, and the counter below then steps the bar
            ' once every 14 points. With steps = 0 the value -1 is never reached by the counter,
            ' so the bar never moves.
            mStepsToControl = Math.Ceiling(mTotalLines / steps)
        End If

        Dim oDistanceSettings As IAeccSettingsDistance = _
            DLLC3DDLLApp.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings.DistanceSettings

        ' Results from an earlier call are dropped here, so a caller holding the SlopeStakeData
        ' dictionary sees it emptied and refilled.
        m_oSlopeStakeData.Clear()

        ' Sentinel set 100 below the range so that the first in-range station never equals it.
        Dim curStation As Double = stationStart - 100
        leftCorridorData.Clear()
        leftCorridorLinks.Clear()
        rightCorridorData.Clear()
        rightCorridorLinks.Clear()
        Dim stationsPlane As Autodesk.AECC.Interop.Land.AeccAlignmentStations = oBaseline.Alignment.GetStations(Autodesk.AECC.Interop.Land.AeccStationType.aeccAll)
        ' Must run before the sample-line loop, because the PNH and PNV lookups inside it read
        ' matrizPNH, matrizPNV, linhaPNH and linhaPNV, which this call rebuilds.
        pontosNotaveis(oBaseline, stationStart, stationEnd)

        Dim i As Integer = 0


        Dim r As Integer
        Dim p As Integer
        Dim secao As Autodesk.AECC.Interop.Land.AeccSection
        Dim elevacao As Double
        Dim cotaMinima As Double
        Dim isEndFromEG As Boolean

        Dim slopeStakeInfo As Slope_SectionData
        Dim lastPointData As Slope_PointData = Nothing
        Dim baselineData As Boolean
        Dim terminalPointGroupCount As Integer
        Dim listLink As Autodesk.AECC.Interop.Roadway.AeccCalculatedLinks
        Dim listLink_2 As Autodesk.AECC.Interop.Roadway.AeccCalculatedLinks
        Dim sampleLine As Autodesk.AECC.Interop.Land.AeccSampleLine
        Dim ealignmentStations As Autodesk.AECC.Interop.Land.AeccAlignmentStations
        Dim ealignmentStation As Autodesk.AECC.Interop.Land.AeccAlignmentStation
        Dim a As Integer = 0
        Dim enumerator As IEnumerator = oSampleLineGroups.SampleLines.GetEnumerator()
        ' Rebuilt below with one entry per accepted sample line; ExtractAzimutes and findEstaca
        ' later read it to supply coordinates.
        listaEstacasDados.Clear()

        While enumerator.MoveNext()

            sampleLine = enumerator.Current
            Dim station As Double = sampleLine.Station
            ' The station is turned into its equation-aware string and parsed back to a raw
            ' station, so the range test and the dictionary key use raw stationing while Estaca
            ' keeps the sample line's own station.
            Dim strStation As String = oSampleLineGroups.Parent.GetStationStringWithEquations(station)
            Dim rawStation As Double = ReportUtilities.GetRawStation(strStation, oSampleLineGroups.Parent.StationIndexIncrement, Nothing)
            ' Both ends of the range are inclusive.
            If (rawStation < stationStart Or rawStation > stationEnd) Then
                Continue While
            End If

            ' Only a station equal to the one just accepted is skipped; a repeat that is not
            ' consecutive passes and is then ignored when the dictionary already holds that key.
            If (rawStation = curStation) Then
                Continue While
            End If
            curStation = rawStation


            slopeStakeInfo = New Slope_SectionData


            ' On Error Resume Next stays in force for the rest of ExtractData, across every later
            ' sample line and the loops after it. A failing call skips only its own statement, so
            ' a sample line whose elevation or links cannot be read is left out here instead of
            ' keeping elevacao and listLink from the previous sample line.
            On Error Resume Next
            ' elevacao is the design profile elevation at the station; the corridor point heights
            ' below are added to it.
            elevacao = oBaseline.Profile.ElevationAt(station)

            listLink = oBaseline(station).GetLinksByCode(sCodeName)
            listLink_2 = oBaseline(station).GetLinks()
            If Err.Number <> 0 Then Continue While


            ' The centreline and pavement entries sit at offset 0 with the profile elevation.
            slopeStakeInfo.CenterLineInfo.Fill("CL", 0, elevacao, "")
            slopeStakeInfo.CotaPavimento.Fill("CPav", 0, elevacao, "")

            slopeStakeInfo.Estaca = station
            ealignmentStation = stationsPlane(i)

            ' An entry is added for every sample line that gets this far, even one that ends up
            ' with no points and is not stored in m_oSlopeStakeData.
            Dim novaEstaca As New DadosEstaca
            novaEstaca.estacaD = station
            listaEstacasDados.Add(novaEstaca)

            ' Stations are matched as text with three decimals, so 1250.0004 and 1250.0 both read
            ' "1250.000" and match. Setting r to linhaPNH makes the loop stop at the first match.
            For r = 0 To (linhaPNH - 1) Step 1
                If (Format(matrizPNH(r, 0), "0.000") = Format(slopeStakeInfo.Estaca, "0.000")) Then
                    slopeStakeInfo.PNHorizontal = (matrizPNH(r, 1)) 'verifica se é... PC, PCC, PI?
                    'encontramos um match para a estaca: se uma estaca for par, para que o algoritimo não encontre também
                    r = linhaPNH
                End If
            Next

            Dim foundAlign As Boolean = False

            ' Same three-decimal text match against the vertical table; foundAlign records whether
            ' a label was found.
            For r = 0 To (linhaPNV - 1) Step 1
                If (Format(matrizPNV(r, 0), "0.000") = Format(slopeStakeInfo.Estaca, "0.000")) Then
                    slopeStakeInfo.PNVertical = (matrizPNV(r, 1)) 'verifica se é... PC, PCC, PI?
                    'encontramos um match para a estaca: se uma estaca for par, para que o algoritimo não encontre também
                    r = linhaPNV
                    foundAlign = True
                End If
            Next

            If (foundAlign = False) Then 'se não encontrou alinhamento na maior linha, tente por baixo
                For r = 0 To (linhaPNV - 1) Step 1
                    If (Format(matrizPNV(r, 0), "0.000") = Format(slopeStakeInfo.Estaca, "0.000")) Then
                        slopeStakeInfo.PNVertical = (matrizPNV(r, 1)) 'verifica se é... PC, PCC, PI?
                        'encontramos um match para a estaca: se uma estaca for par, para que o algoritimo não encontre também
                        r = linhaPNV
                        foundAlign = True
                    End If
                Next
            End If

            'para cáda estaca temos um elemento section
            p = -1
            ' Only surface sections (grid or TIN) give ground lines; each gets the next integer
            ' key in EGDatas starting at 0, in the order the sample line lists its sections.
            For Each secao In sampleLine.Sections
                If (secao.DataType = AeccSectionDataType.aeccSectionDataGridSurface Or _
                    secao.DataType = AeccSectionDataType.aeccSectionDataTIN) Then


                    'section surface edge data
                    'Obter cota mais baixa // unico jeito - não usar sectiondata.de(edges)

                    isEndFromEG = False
                    cotaMinima = secao.ElevationMin

                    p = p + 1
                    slopeStakeInfo.EGDatas.Add(p, New List(Of Slope_PointData))
                    Dim EGList As List(Of Slope_PointData) = slopeStakeInfo.EGDatas(p)

                    Dim aeccLinks As Autodesk.AECC.Interop.Land.AeccSectionLinks = secao.Links
                    Dim lastPos As Object = aeccLinks.Count
                    Dim i2 As Integer = 0
                    Dim link As Autodesk.AECC.Interop.Land.AeccSectionLink
                    ' Each link contributes its start point and the last link also its end point,
                    ' so 3 links give 4 ground points in order, and a section with no links gives
                    ' an empty list.
                    For i2 = 0 To lastPos - 1 Step 1
                        link = aeccLinks.Item(i2)
                        Dim mdLinkPD As New Slope_PointData
                        mdLinkPD.Fill("", link.StartPointX, link.StartPointY, "")
                        EGList.Add(mdLinkPD)

                        If (i2 = (lastPos - 1)) Then
                            Dim mdLinkPD2 As New Slope_PointData
                            mdLinkPD2.Fill("", link.EndPointX, link.EndPointY, "")
                            EGList.Add(mdLinkPD2)
                        End If


                    Next
                End If
            Next


            ' Walks every calculated point of each link that carries the requested code; points
            ' shared by adjacent links arrive more than once and are merged by the offset key
            ' below.
            For Each calcLink As Autodesk.AECC.Interop.Roadway.AeccCalculatedLink In listLink
                Dim calcPoints As Autodesk.AECC.Interop.Roadway.AeccCalculatedPoints = calcLink.CalculatedPoints

                For Each calcPoint As Autodesk.AECC.Interop.Roadway.AeccCalculatedPoint In calcPoints

                    ' The code reads index 1 of the returned array as the offset and index 2 as a
                    ' height that it adds to the profile elevation.
                    Dim valores() As Double = calcPoint.GetStationOffsetElevationToBaseline

                    Dim currentOffset As Double = valores(1)
                    Dim currentElevation As Double = valores(2) + elevacao
                    Dim codeLink As String

                    ' Only the first corridor code of a point is kept; a point without codes gets
                    ' an empty code.
                    If calcPoint.CorridorCodes.Count = 0 Then
                        codeLink = ""
                    Else
                        codeLink = calcPoint.CorridorCodes(0)
                    End If

                    Dim currentPD As New Slope_PointData
                    currentPD.Fill(codeLink, currentOffset, currentElevation, "")

                    ' Negative offsets go to the left side; a point at offset 0 goes to the right
                    ' side and can become the centreline point.
                    If (currentOffset < 0) Then

                        ' Left keys are the absolute rounded offset, so the sorted left points run
                        ' outward from the centre. When two points round to the same key, the
                        ' first one stays.
                        If Not (slopeStakeInfo.LeftDatas.ContainsKey(Math.Abs(currentPD.mOffsetRounded))) Then

                            'Adiciona a nova informacao de offset e elevacao 
                            slopeStakeInfo.LeftDatas.Add(Math.Abs(currentPD.mOffsetRounded), currentPD)

                            'store all corridor links
                            If Not leftCorridorLinks.Contains(currentPD.mCodes) Then

                                'Adiciona o codigo da faixa
                                leftCorridorLinks.Add(currentPD.mCodes)
                                ' The first time a code appears, its offset starts its entry in
                                ' the parallel lists.
                                leftCorridorData.Add(currentPD.mOffsetValue)
                            Else
                                ' Codes are unique in the list, so LastIndexOf finds the only
                                ' entry. A more negative offset replaces the stored one, for
                                ' example -3.50 becomes -3.65, so the list keeps each code's
                                ' farthest left reach across all stations.
                                Dim foundIndex As Integer = leftCorridorLinks.LastIndexOf(currentPD.mCodes)

                                'check which is more distance from center
                                If (currentPD.mOffsetValue < leftCorridorData(foundIndex)) Then
                                    leftCorridorData(foundIndex) = currentPD.mOffsetValue
                                End If
                            End If

                        ElseIf (currentPD.mCodes <> "") Then
                            ' A later point at an already used offset only supplies a code when
                            ' the stored point has none; its elevation is discarded.
                            Dim updatePointData As Slope_PointData = slopeStakeInfo.LeftDatas(Math.Abs(currentPD.mOffsetRounded))

                            If (updatePointData.mCodes = "") Then
                                updatePointData.mCodes = currentPD.mCodes
                            End If
                        End If
                    Else

                        ' Right keys keep their sign, so the smallest key, 0 when a centreline
                        ' point exists, comes first.
                        If Not (slopeStakeInfo.RightDatas.ContainsKey(currentPD.mOffsetRounded)) Then
                            slopeStakeInfo.RightDatas.Add(currentPD.mOffsetRounded, currentPD)
                            If Not rightCorridorLinks.Contains(currentPD.mCodes) Then
                                rightCorridorLinks.Add(currentPD.mCodes)
                                rightCorridorData.Add(currentPD.mOffsetValue)
                            Else
                                ' Here a larger offset is farther out, so for example 3.50 is
                                ' replaced by 3.65.
                                Dim foundIndex As Integer = rightCorridorLinks.LastIndexOf(currentPD.mCodes)

                                'check which is more distance from center
                                If (currentPD.mOffsetValue > rightCorridorData(foundIndex)) Then
                                    rightCorridorData(foundIndex) = currentPD.mOffsetValue
                                End If
                            End If

                        ElseIf (currentPD.mCodes <> "") Then
                            Dim updatePointData As Slope_PointData = slopeStakeInfo.RightDatas(currentPD.mOffsetRounded)
                            If (updatePointData.mCodes = "") Then
                                updatePointData.mCodes = currentPD.mCodes
                            End If
                        End If

                    End If

                    ' The counter runs from 0 to mStepsToControl inclusive before each step, so a
                    ' bar step is taken every mStepsToControl + 1 points.
                    If (a = mStepsToControl) Then
                        ctlProgress.PerformStep()
                        a = 0
                    Else
                        a = a + 1
                    End If
                Next


                ' Set once per coded link from the first section at offset 0, so it is filled only
                ' when the station has at least one coded link.
                slopeStakeInfo.CotaTerreno.Fill("CT", 0, sampleLine.Sections.Item(0).ElevationAt(0), "")
            Next

            Dim terminalPointGroup As Slope_PointData = Nothing
            ' The lookup fails when no right point has key 0.0. Under On Error Resume Next,
            ' terminalPointGroup then stays Nothing, and the first left point gets no slope.
            terminalPointGroup = slopeStakeInfo.RightDatas(0.0)

            ' terminalPointGroup is passed ByRef, so after the left pass it holds the last left
            ' point in key order, the farthest one. It is cleared for the right pass, whose first
            ' point (the centreline point, or the nearest right point when none is on it) then
            ' gets no slope instead of one taken from that far left point.
            formatPointDatasT(slopeStakeInfo.LeftDatas, slopeStakeInfo.LeftEndInfo, terminalPointGroup)
            terminalPointGroup = Nothing
            formatPointDatasT(slopeStakeInfo.RightDatas, slopeStakeInfo.RightEndInfo, terminalPointGroup)

            ' The key is the raw station. A station with no left or right points is not stored,
            ' although its DadosEstaca entry stays in listaEstacasDados.
            If Not m_oSlopeStakeData.ContainsKey(rawStation) Then
                If (slopeStakeInfo.LeftDatas.Count > 0 Or slopeStakeInfo.RightDatas.Count > 0) Then
                    m_oSlopeStakeData.Add(rawStation, slopeStakeInfo)
                End If
            End If
            ' i counts only sample lines that reached this point, not every sample line
            ' enumerated.
            i = i + 1

        End While

        ' For each vertical point, consecutive stored sections are paired and the label goes to
        ' the earlier section whose interval [estaca1, estaca2) contains the point. The test
        ' assumes sections are enumerated in ascending station order, and a point at or beyond the
        ' last section's station is not placed here.
        Dim m, l As Integer
        For m = 0 To (linhaPNV - 1) Step 1
            For l = 0 To (m_oSlopeStakeData.Count - 2) Step 1
                'pnv 
                Dim item As KeyValuePair(Of Double, Slope_SectionData) = m_oSlopeStakeData.ElementAt(l)
                Dim estaca1 As Double = item.Value.Estaca

                item = m_oSlopeStakeData.ElementAt(l + 1)
                Dim estaca2 As Double = item.Value.Estaca

                ' Example: sections at 100 and 120 with a PCV at 113 put the PCV label on the
                ' section at 100; a PCV at exactly 120 goes to the pair that starts at 120, if one
                ' exists.
                If (matrizPNV(m, 0) >= estaca1 And matrizPNV(m, 0) < estaca2) Then
                    item = m_oSlopeStakeData.ElementAt(l)
                    item.Value.PNVertical = matrizPNV(m, 1).ToString()
                End If

            Next
        Next

        ' Fills northing, easting and azimuth in listaEstacasDados for every station gathered
        ' above; it must run before the copy loop that follows.
        ExtractAzimutes(oBaseline.Alignment, stationStart, stationEnd)

        ' buscarEstaca is a Shared field that findEstaca reads, so it must be set immediately
        ' before each Find call.
        For azi = 0 To (m_oSlopeStakeData.Count - 1) Step 1
            Dim item As KeyValuePair(Of Double, Slope_SectionData) = m_oSlopeStakeData.ElementAt(azi)
            buscarEstaca = item.Value.Estaca
            Dim dadosEstaca2 As New DadosEstaca
            ' Find returns Nothing when no entry matches to four decimals. Under On Error Resume
            ' Next the three assignments after it then fail, and that section keeps its defaults.
            dadosEstaca2 = listaEstacasDados.Find(AddressOf findEstaca)

            item = m_oSlopeStakeData.ElementAt(azi)
            item.Value.azimute = dadosEstaca2.azimuteS

            item = m_oSlopeStakeData.ElementAt(azi)
            item.Value.norte = dadosEstaca2.norte

            item = m_oSlopeStakeData.ElementAt(azi)
            item.Value.este = dadosEstaca2.este
        Next

        ' Sorts each pair of parallel lists by offset: left from the farthest out to the centre,
        ' since its values are negative, and right from the centre outward.
        ordenaArrays()
        ' The table takes index 0 of the right lists for the centreline point, shown in the axis
        ' columns, and leaves it out; a code with no point on the centreline gets an empty entry
        ' there, so that its first right point keeps its columns.
        If rightCorridorData.Count = 0 OrElse rightCorridorData(0) <> 0 Then
            rightCorridorLinks.Insert(0, "") : rightCorridorData.Insert(0, 0.0)
        End If

        Return True
    End Function

    ''' <summary>
    ''' A container of text fields for a station, its coordinates and its direction.
    ''' </summary>
    Public Class DirectionData
        Public station As String
        Public northing As String
        Public easting As String
        Public tangentialDirection As String
    End Class

    ''' <summary>
    ''' Abbreviation texts read from the drawing settings by listarAbreviacoes; they are Nothing
    ''' until that call has run.
    ''' </summary>
    Public Class Abrvs
        Public Shared pcc As String
        Public Shared pcr As String
        Public Shared pt As String
        Public Shared pc As String
        Public Shared te As String
        Public Shared et As String
        Public Shared ce As String
        Public Shared ec As String

        Public Shared pcv As String
        Public Shared ptv As String
    End Class

    ''' <summary>
    ''' Selects which angle Calc3PointAngle computes; DIRECTION has no branch of its own there and
    ''' is handled separately by GetDirectAngleInfo.
    ''' </summary>
    Public Enum StakeAngleType As Integer
        TURNED_PLUS = 0
        TURNED_MINUS = 1
        DEFLECT_PLUS = 2
        DEFLECT_MINUS = 3
        DIRECTION = 4
    End Enum


    ''' <summary>
    ''' For each DadosEstaca in listaEstacasDados, it finds the point at offset 0 on the alignment
    ''' and stores the formatted and raw northing, easting and azimuth. A station that fails, by
    ''' exception or by a non-OK status, keeps its unset fields, and the run continues.
    ''' </summary>
    Public Shared Function ExtractAzimutes(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean
        Dim oStationSettings As AeccSettingsStation = DLLC3DDLLApp.AeccXDatabase.Settings.AlignmentSettings.AmbientSettings.StationSettings
        ' The tolerance follows the alignment station precision: precision 2 gives 10^-2 = 0.01.
        Dim oDistanceTolerance As Double = Math.Pow(10, (0 - oStationSettings.Precision.Value))

        For Each estacaDados As DadosEstaca In listaEstacasDados

            Dim station As Double = estacaDados.estacaD
            Try

                Dim locatedDirAngle As Double
                Dim eastingLocated As Double
                Dim northingLocated As Double
                If (oAlignment.PointLocationEx(station, 0, oDistanceTolerance, eastingLocated, northingLocated, locatedDirAngle) = AeccAlignmentReturnValue.aeccOK) Then

                    estacaDados.estacaS = ReportUtilities.GetStationStringWithDerived(oAlignment, station)
                    estacaDados.norteS = FormatCoordSettings(northingLocated)
                    estacaDados.esteS = FormatCoordSettings(eastingLocated)
                    ' The code treats the returned angle as counter-clockwise from east and
                    ' converts it to an azimuth clockwise from north. For example, an angle of 0
                    ' (due east) gives π/2 and π/2 (due north) gives 0; the result is not wrapped
                    ' into 0..2π here.
                    estacaDados.azimuteS = FormatDirSettings(Math.PI / 2 - locatedDirAngle)
                    estacaDados.azimute = Math.PI / 2 - locatedDirAngle
                    estacaDados.norte = northingLocated
                    estacaDados.este = eastingLocated

                End If
            Catch ex As Exception
            End Try
        Next


        ' Returning Nothing from a Boolean function yields False, whatever the outcome.
        Return Nothing
    End Function


    ''' <summary>
    ''' Estimates work for the progress bar: two units for each coded link at each in-range sample
    ''' line, with a sample line whose links cannot be read counted as zero. It filters on the
    ''' sample line's own station, whereas ExtractData filters on the raw station.
    ''' </summary>
    Private Shared Function calcStepsNeeded(ByVal oBaseline As IAeccBaseline, ByVal oSampleLineGroups As IAeccSampleLineGroup, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal sCodeName As String) As Integer
        Dim iStepsNeeded As Integer
        Dim sampleLine As IAeccSampleLine

        Dim dStaSection As Double
        ' The sentinel lies 100 below the start, so the first in-range station always passes the
        ' spacing test.
        Dim dLastStaSection As Double = stationStart - 100

        For Each sampleLine In oSampleLineGroups.SampleLines
            dStaSection = sampleLine.Station
            If dStaSection < stationStart Or dStaSection > stationEnd Then
                Continue For
            End If
            'Get rid of two sections with same station. This may occur at SEE locations
            If dStaSection - dLastStaSection < 0.0001 Then
                ' The difference is signed, so a station lower than the last counted one is
                ' skipped too; only stations that rise by at least 0.0001 are counted.
                Continue For
            End If
            dLastStaSection = dStaSection

            Dim arrLinks As AeccCalculatedLinks
            Try
                arrLinks = oBaseline(sampleLine.Station).GetLinksByCode(sCodeName)
            Catch ex As Exception
                Continue For
            End Try
            For Each link2 As AeccCalculatedLink In arrLinks
                ' The link's points are not enumerated, so this is a count of links times two.
                iStepsNeeded = iStepsNeeded + 2
            Next
        Next

        Return iStepsNeeded
    End Function


    ''' <summary>
    ''' Assigns to each point a slope from the point before it, walking outward in key order.
    ''' lastPointData is ByRef: it supplies the starting neighbour and returns holding the last
    ''' point visited.
    ''' </summary>
    Private Shared Sub formatPointDatasT(ByRef datas As SortedDictionary(Of Double, Slope_PointData), ByRef endInfo As Slope_EndInfo, ByRef lastPointData As Slope_PointData)
        Try
            Dim last2PointData As Slope_PointData = Nothing

            For Each mpd As Slope_PointData In datas.Values
                If lastPointData IsNot Nothing Then
                    ' The first point gets a slope only when the caller passes a starting
                    ' neighbour; otherwise its mSlope stays as Fill left it.
                    mpd.mSlope = GetSlopeData(mpd.mOffsetValue, _
                       lastPointData.mOffsetValue, _
                       mpd.mElevationValue, _
                                              lastPointData.mElevationValue)
                End If

                last2PointData = mpd
                lastPointData = mpd

            Next

            ' With an empty dictionary last2PointData is still Nothing, the access throws, and the
            ' catch returns an end info with empty texts.
            endInfo = GetEndColumnInfo(last2PointData.mOffsetValue, _
                                      last2PointData.mElevationValue, _
                                      lastPointData.mOffsetValue, _
                                      lastPointData.mElevationValue)
        Catch ex As Exception
            endInfo = New Slope_EndInfo()
            endInfo.DeltaOffset = ""
            endInfo.EndType = ""
            endInfo.EndSlope = ""
        End Try
    End Sub

    ''' <summary>
    ''' Stores on each point the slope toward the next point outward, so the last point's slope is
    ''' cleared, and the end info describes the final segment.
    ''' </summary>
    Private Shared Sub formatPointDatas(ByRef datas As SortedDictionary(Of Double, Slope_PointData), ByRef endInfo As Slope_EndInfo)
        Try
            Dim last2PointData As Slope_PointData = Nothing
            Dim lastPointData As Slope_PointData = Nothing
            Dim curPointData As Slope_PointData

            For Each mpd As Slope_PointData In datas.Values
                curPointData = mpd

                If lastPointData IsNot Nothing Then
                    lastPointData.mSlope = GetSlopeData(curPointData.mOffsetValue, _
                       lastPointData.mOffsetValue, _
                       curPointData.mElevationValue, _
                                                        lastPointData.mElevationValue)
                End If

                last2PointData = lastPointData
                lastPointData = curPointData

            Next

            ' With an empty dictionary this line throws, and with one point last2PointData is
            ' Nothing; either way the catch returns empty end texts.
            lastPointData.mSlope = ""

            endInfo = GetEndColumnInfo(last2PointData.mOffsetValue, _
                                      last2PointData.mElevationValue, _
                                      lastPointData.mOffsetValue, _
                                      lastPointData.mElevationValue)
        Catch ex As Exception
            endInfo = New Slope_EndInfo()
            endInfo.DeltaOffset = ""
            endInfo.EndType = ""
            endInfo.EndSlope = ""
        End Try
    End Sub

    ''' <summary>
    ''' Returns the slope as percent text without its last character; the sign follows the elevation
    ''' change, while the offset change is taken as an absolute value.
    ''' </summary>
    Private Shared Function GetSlopeData(ByVal curOff As Double, _
                                         ByVal lastOff As Double, _
                                         ByVal curElev As Double, _
                                         ByVal lastElev As Double) As String

        ' Example: from offset 5 at elevation 100 to offset 8 at 98.5, deltaElev = -1.5 and
        ' deltaOffset = 3, so dSlope = -0.5, which the "p" format turns into -50.00 followed by
        ' the culture's percent sign.
        Dim deltaOffset As Double = Math.Abs(curOff - lastOff)
        Dim deltaElev As Double = curElev - lastElev
        Dim slopeData As String

        If deltaOffset <> 0 Then
            Dim dSlope As Double = (deltaElev) / (deltaOffset)
            Dim inteiro As Double = Math.Floor((Math.Abs(dSlope) * 10000.0) + 0.5) / 10000.0
            If inteiro < 0.5 Then
                ' The "p" format uses the current culture; the Substring drops only the final
                ' character, which is the percent sign where the culture places it last.
                slopeData = dSlope.ToString("p").Substring(0, (dSlope.ToString("p").Length - 1))
            Else
                slopeData = dSlope.ToString("p").Substring(0, (dSlope.ToString("p").Length - 1))
            End If
        Else
            ' A zero offset change, such as two points at the same offset, gives "0.00" and avoids
            ' dividing by zero.
            slopeData = "0.00"
        End If

        Return slopeData
    End Function

    ''' <summary>
    ''' Builds the end-column texts from the last two points. With (5, 100) then (8, 98.5), EndType
    ''' is the F text plus "1.50", DeltaOffset is the At text plus "3.00", and EndSlope is the
    ''' -50.00 slope text.
    ''' </summary>
    Private Shared Function GetEndColumnInfo(ByVal last2Off As Double, _
                                            ByVal last2Elev As Double, _
                                            ByVal lastOff As Double, _
                                            ByVal lastElev As Double) As Slope_EndInfo
        Dim endInfo As New Slope_EndInfo()
        Dim deltaElev As Double = lastElev - last2Elev
        Dim deltaOffset As Double = lastOff - last2Off

        ' A falling end gets the F resource prefix and a rising or level end gets the C prefix;
        ' the number is always shown without a sign.
        If deltaElev < 0 Then
            endInfo.EndType = My.Resources.LocalizedStrings.NSTabela_Html_F & Math.Abs(deltaElev).ToString("0.00")
        Else
            endInfo.EndType = My.Resources.LocalizedStrings.NSTabela_Html_C & deltaElev.ToString("0.00")
        End If

        endInfo.DeltaOffset = My.Resources.LocalizedStrings.NSTabela_Html_At & Math.Abs(deltaOffset).ToString("0.00")
        endInfo.EndSlope = GetSlopeData(lastOff, last2Off, lastElev, last2Elev)


        Return endInfo
    End Function

    ''' <summary>
    ''' Number of filled rows in matrizPNH and matrizPNV; lookups read only rows below these counts.
    ''' </summary>
    Private Shared linhaPNH As Integer
    Private Shared linhaPNV As Integer = 0

    ''' <summary>
    ''' Each row holds a station in column 0 and its abbreviation in column 1; pontosNotaveis
    ''' reallocates both on every run.
    ''' </summary>
    Private Shared matrizPNH As Object(,)
    Private Shared matrizPNV As Object(,)

    ''' <summary>
    ''' Results of the last ExtractData run, keyed by raw station.
    ''' </summary>
    Private Shared m_oSlopeStakeData As New Dictionary(Of Double, Slope_SectionData)
    ''' <summary>
    ''' One entry per accepted sample line of the last run; ExtractAzimutes adds coordinates to
    ''' these entries in place.
    ''' </summary>
    Public Shared listaEstacasDados As New List(Of DadosEstaca)
    ''' <summary>
    ''' Station that findEstaca compares against, set just before each Find.
    ''' </summary>
    Public Shared buscarEstaca As Double = 0

    ''' <summary>
    ''' Returns the Shared dictionary itself, so the caller sees later runs refill it and any change
    ''' the caller makes alters the stored results.
    ''' </summary>
    Public Shared ReadOnly Property SlopeStakeData() As Dictionary(Of Double, Slope_SectionData)
        Get
            SlopeStakeData = m_oSlopeStakeData
        End Get
    End Property

    ''' <summary>
    ''' Reads the alignment and profile geometry-point abbreviations from the active Civil document
    ''' into the Abrvs fields; pontosNotaveis calls it before writing labels.
    ''' </summary>
    Public Shared Sub listarAbreviacoes()
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim c3DDoc As CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument

        ' access the abbreviation settings for geometry algorithms
        Dim alignmentAbbreviationsSettings As Autodesk.Civil.Settings.SettingsAbbreviationAlignment = c3DDoc.Settings.DrawingSettings.AbbreviationsSettings.AlignmentGeoPointText

        ' Setup a table of the different preconfigured algorithms we have
        Dim alignAbbrTypeEnumType As Type = GetType(Autodesk.Civil.Settings.AbbreviationAlignmentType)
        Dim values As Array = [Enum].GetValues(alignAbbrTypeEnumType)
        Abrvs.pc = alignmentAbbreviationsSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.geoPCPoint)
        Abrvs.pt = alignmentAbbreviationsSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.geoPTPoint)
        Abrvs.pcc = alignmentAbbreviationsSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.geoPCCPoint)
        Abrvs.pcr = alignmentAbbreviationsSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.geoPCRPoint)
        Abrvs.te = alignmentAbbreviationsSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.geoTSPoint)
        Abrvs.et = alignmentAbbreviationsSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.geoSTPoint)
        Abrvs.ce = alignmentAbbreviationsSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.geoCSPoint)
        Abrvs.ec = alignmentAbbreviationsSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.geoSCPoint)

        Dim profileAbbreviationsSettings As SettingsAbbreviationProfile = c3DDoc.Settings.DrawingSettings.AbbreviationsSettings.Profile

        ' Setup a table of the different preconfigured algorithms we have
        Dim profileAbbrTypeEnumType As Type = GetType(Autodesk.Civil.Settings.AbbreviationProfileType)
        Dim values2 As Array = [Enum].GetValues(profileAbbrTypeEnumType)
        Abrvs.pcv = profileAbbreviationsSettings.GetProfileAbbreviation(AbbreviationProfileType.geoPVCPoint)
        Abrvs.ptv = profileAbbreviationsSettings.GetProfileAbbreviation(AbbreviationProfileType.geoPVTPoint)
    End Sub

    ''' <summary>
    ''' Adds one DadosEstaca per alignment entity to listaEstacasDados, with that entity's starting
    ''' station and a start direction taken from its first arc or spiral, or from the tangent
    ''' itself.
    ''' </summary>
    Private Shared Sub listarAzimute(ByVal oBaseline As IAeccBaseline)
        Dim indice As Integer
        Dim novaEstaca As DadosEstaca
        Dim arco As AeccAlignmentArc
        Dim grupoCS As AeccAlignmentCSGroup
        Dim grupoCSS As AeccAlignmentCSSGroup
        Dim espiral As AeccAlignmentSpiral
        Dim grupoSC As AeccAlignmentSCGroup
        Dim grupoSCSCS As AeccAlignmentSCSCSGroup
        Dim grupoSCS As AeccAlignmentSCSGroup
        Dim grupoSSC As AeccAlignmentSSCGroup
        Dim grupoSS As AeccAlignmentSSGroup
        Dim grupoSCSSCS As AeccAlignmentSCSSCSGroup
        Dim grupoST As AeccAlignmentSTGroup
        Dim grupoSTS As AeccAlignmentSTSGroup
        Dim tangente As AeccAlignmentTangent

        For indice = 0 To oBaseline.Alignment.Entities.Count - 1 Step 1
            novaEstaca = New DadosEstaca
            Select Case oBaseline.Alignment.Entities.Item(indice).Type
                Case AeccAlignmentEntityType.aeccArc
                    arco = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentArc)
                    novaEstaca.estacaD = arco.StartingStation
                    novaEstaca.estacaInicial = arco.StartingStation
                    novaEstaca.estacaFinal = arco.EndEasting
                    novaEstaca.azimute = arco.StartDirection
                Case AeccAlignmentEntityType.aeccCurveSpiralGroup
                    grupoCS = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentCSGroup)
                    novaEstaca.estacaD = grupoCS.StartingStation
                    novaEstaca.estacaInicial = grupoCS.StartingStation
                    novaEstaca.estacaFinal = grupoCS.EndEasting
                    novaEstaca.azimute = grupoCS.ArcIn.StartDirection
                Case AeccAlignmentEntityType.aeccCurveSpiralSpiralGroup
                    grupoCSS = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentCSSGroup)
                    novaEstaca.estacaD = grupoCSS.StartingStation
                    novaEstaca.estacaInicial = grupoCSS.StartingStation
                    novaEstaca.estacaFinal = grupoCSS.EndEasting
                    novaEstaca.azimute = grupoCSS.Arc.StartDirection
                Case AeccAlignmentEntityType.aeccSpiral
                    espiral = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentSpiral)
                    novaEstaca.estacaD = espiral.StartingStation
                    novaEstaca.estacaInicial = espiral.StartingStation
                    novaEstaca.estacaFinal = espiral.EndEasting
                    novaEstaca.azimute = espiral.Direction
                Case AeccAlignmentEntityType.aeccSpiralCurveGroup
                    grupoSC = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentSCGroup)
                    novaEstaca.estacaD = grupoSC.StartingStation
                    novaEstaca.estacaInicial = grupoSC.StartingStation
                    novaEstaca.estacaFinal = grupoSC.EndEasting
                    novaEstaca.azimute = grupoSC.ArcOut.StartDirection
                Case AeccAlignmentEntityType.aeccSpiralCurveSpiralCurveSpiralGroup
                    grupoSCSCS = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentSCSCSGroup)
                    novaEstaca.estacaD = grupoSCSCS.StartingStation
                    novaEstaca.estacaInicial = grupoSCSCS.StartingStation
                    novaEstaca.estacaFinal = grupoSCSCS.EndEasting
                    novaEstaca.azimute = grupoSCSCS.Arc1.StartDirection
                Case AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup
                    grupoSCS = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentSCSGroup)
                    novaEstaca.estacaD = grupoSCS.StartingStation
                    novaEstaca.estacaInicial = grupoSCS.StartingStation
                    novaEstaca.estacaFinal = grupoSCS.EndEasting
                    novaEstaca.azimute = grupoSCS.Arc.StartDirection
                Case AeccAlignmentEntityType.aeccSpiralSpiralCurveGroup
                    grupoSSC = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentSSCGroup)
                    novaEstaca.estacaD = grupoSSC.StartingStation
                    novaEstaca.estacaInicial = grupoSSC.StartingStation
                    novaEstaca.estacaFinal = grupoSSC.EndEasting
                    novaEstaca.azimute = grupoSSC.Arc.StartDirection
                Case AeccAlignmentEntityType.aeccSpiralSpiralGroup
                    grupoSS = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentSSGroup)
                    novaEstaca.estacaD = grupoSS.StartingStation
                    novaEstaca.estacaInicial = grupoSS.StartingStation
                    novaEstaca.estacaFinal = grupoSS.EndEasting
                    novaEstaca.azimute = grupoSS.Spiral1.Direction
                Case AeccAlignmentEntityType.aeccSpiralCurveSpiralSpiralCurveSpiralGroup
                    grupoSCSSCS = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentSCSSCSGroup)
                    novaEstaca.estacaD = grupoSCSSCS.StartingStation
                    novaEstaca.estacaInicial = grupoSCSSCS.StartingStation
                    novaEstaca.estacaFinal = grupoSCSSCS.EndEasting
                    novaEstaca.azimute = grupoSCSSCS.Arc1.StartDirection
                Case AeccAlignmentEntityType.aeccSpiralTangentGroup
                    grupoST = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentSTGroup)
                    novaEstaca.estacaD = grupoST.StartingStation
                    novaEstaca.estacaInicial = grupoST.StartingStation
                    novaEstaca.estacaFinal = grupoST.EndEasting
                    novaEstaca.azimute = grupoST.SpiralIn.Direction
                Case AeccAlignmentEntityType.aeccSpiralTangentSpiralGroup
                    grupoSTS = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentSTSGroup)
                    novaEstaca.estacaD = grupoSTS.StartingStation
                    novaEstaca.estacaInicial = grupoSTS.StartingStation
                    novaEstaca.estacaFinal = grupoSTS.EndEasting
                    novaEstaca.azimute = grupoSTS.SpiralIn.Direction
                Case AeccAlignmentEntityType.aeccTangent
                    tangente = CType(oBaseline.Alignment.Entities.Item(indice), AeccAlignmentTangent)
                    novaEstaca.estacaD = tangente.StartingStation
                    novaEstaca.estacaInicial = tangente.StartingStation
                    novaEstaca.estacaFinal = tangente.EndEasting
                    novaEstaca.azimute = tangente.Direction
            End Select
            ' novaEstaca is created new on every pass, so this test always passes and an entity of
            ' an unlisted type still adds an entry with default fields.
            If novaEstaca IsNot Nothing Then
                listaEstacasDados.Add(novaEstaca)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Matches when both stations read the same after FormatNumber with four decimals in the
    ''' current culture, so 120.00004 and 120.0 match.
    ''' </summary>
    Private Shared Function findEstaca(ByVal estaca As DadosEstaca) As Boolean
        If FormatNumber(buscarEstaca, 4) = FormatNumber(estaca.estacaD, 4) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' For DIRECTION it formats the direction from the occupied point to the target with the
    ''' direction settings; for the other types it formats a three-point angle with the angle
    ''' settings.
    ''' </summary>
    Private Shared Function GetDirectAngleInfo(ByVal dPtNorthing As Double, _
                                               ByVal dPtEasting As Double, _
                                               ByVal eAngleType As StakeAngleType, _
                                               ByVal OccupiedPt As AeccPoint, _
                                               ByVal BacksightPt As AeccPoint) As String
        Dim sAngle As String
        If eAngleType = StakeAngleType.DIRECTION Then
            Dim dDirection As Double = ReportUtilities.CalcDirRad(OccupiedPt.Northing, OccupiedPt.Easting, dPtNorthing, dPtEasting)
            ' 2 * Atan(1) equals π/2, so this applies the same north-based conversion that
            ' ExtractAzimutes uses.
            sAngle = FormatDirSettings(2 * Math.Atan(1) - dDirection)
        Else
            Dim dAngle As Double = Calc3PointAngle(OccupiedPt.Northing, OccupiedPt.Easting, _
                                                   dPtNorthing, dPtEasting, _
                                                   BacksightPt.Northing, BacksightPt.Easting, eAngleType)
            sAngle = FormatAngleSettings(dAngle)
        End If
        Return sAngle
    End Function

    ''' <summary>
    ''' Computes the angle at the occupied point between the backsight and the stake point from the
    ''' two directions given by ReportUtilities.CalcDirRad.
    ''' </summary>
    Public Shared Function Calc3PointAngle(ByVal oNorth As Double, ByVal oEast As Double, _
                                           ByVal sNorth As Double, ByVal sEast As Double, _
                                           ByVal bNorth As Double, ByVal bEast As Double, _
                                           ByVal anType As StakeAngleType) As Double
        Dim dAngle As Double
        ' When the backsight coincides with the occupied point, no back direction exists, and the
        ' angle is 0 for every type.
        If oNorth = bNorth And oEast = bEast Then
            dAngle = 0
        Else
            Dim dBackDir As Double
            Dim dStakeDir As Double = ReportUtilities.CalcDirRad(oNorth, oEast, sNorth, sEast)
            dBackDir = ReportUtilities.CalcDirRad(oNorth, oEast, bNorth, bEast)
            ' Serves as the result for DIRECTION, which none of the branches below changes.
            dAngle = dStakeDir - dBackDir
            If anType = StakeAngleType.TURNED_PLUS Then
                dAngle = dStakeDir - dBackDir
            ElseIf anType = StakeAngleType.TURNED_MINUS Then
                dAngle = dBackDir - dStakeDir
            ElseIf anType = StakeAngleType.DEFLECT_PLUS Then
                ' Example: a stake direction of 1.0 and a back direction of 0.4 give 0.6 turned
                ' plus, and 0.6 - π ≈ -2.54 as the deflection before adjustment.
                dAngle = dStakeDir - dBackDir - Math.PI
            ElseIf anType = StakeAngleType.DEFLECT_MINUS Then
                dAngle = dBackDir - dStakeDir - Math.PI
            End If
            ' Every branch passes its raw difference through Formata.AdjustAngle2PI before
            ' returning.
            dAngle = Formata.AdjustAngle2PI(dAngle)
        End If
        Return dAngle
    End Function

    ''' <summary>
    ''' Uses the alignment ambient angle settings, while the distance and direction helpers above
    ''' use the section ambient settings.
    ''' </summary>
    Private Shared Function FormatAngleSettings(ByVal dAngle As Double) As String
        Dim sAngle As String
        Dim oAngleSettings As AeccSettingsAngle = DLLC3DDLLApp.AeccXDatabase.Settings.AlignmentSettings.AmbientSettings.AngleSettings
        sAngle = Formata.FormatAngle(dAngle, oAngleSettings.Unit.Value, oAngleSettings.Precision.Value, _
                                          oAngleSettings.Rounding.Value, oAngleSettings.Format.Value, oAngleSettings.Sign.Value)
        Return sAngle
    End Function

    ''' <summary>
    ''' Rebuilds the horizontal table from the geometry points of the profile's alignment and the
    ''' vertical table from the profile's curve PVIs; both are limited to the alignment's station
    ''' range, not to stationStart and stationEnd.
    ''' </summary>
    Private Shared Sub pontosNotaveis(ByVal oBaseline As IAeccBaseline, ByVal stationStart As Double, ByVal stationEnd As Double)


        Dim ealignmentStations As Autodesk.AECC.Interop.Land.AeccAlignmentStations
        Dim ealignmentStation As Autodesk.AECC.Interop.Land.AeccAlignmentStation


        ealignmentStations = oBaseline.Profile.Alignment.GetStations(Autodesk.AECC.Interop.Land.AeccStationType.aeccAll)
        Dim oStationSettings As AeccSettingsStation = DLLC3DDLLApp.AeccXDatabase.Settings.AlignmentSettings.AmbientSettings.StationSettings

        linhaPNH = 0
        ' VB array bounds are upper indexes, so these hold Count*2+1 and Count*4+1 rows; both
        ' sizes come from the horizontal station count.
        matrizPNH = New Object(ealignmentStations.Count * 2, 2) {}

        matrizPNV = New Object(ealignmentStations.Count * 4, 3) {}


        linhaPNV = 0
        Dim arc As Double = 0

        ' The Abrvs texts must be loaded before the loop below copies them into the table.
        listarAbreviacoes()

        Dim enumerator As IEnumerator = ealignmentStations.GetEnumerator()

        While enumerator.MoveNext()
            ealignmentStation = enumerator.Current

            Dim estacaGeometrica As Autodesk.AECC.Interop.Land.AeccAlignmentStation = ealignmentStation
            ' Only stations inside the alignment's own start and end are kept; geometry point
            ' types not tested below are ignored.
            If (estacaGeometrica.Station >= oBaseline.Alignment.StartingStation And estacaGeometrica.Station <= (oBaseline.Alignment.EndingStation)) Then

                ' The point types are mutually exclusive, so each station adds at most one row.
                If (estacaGeometrica.GeometryPointType = AeccGeometryPointType.aeccCurveCompCurve) Then 'PCC
                    matrizPNH(linhaPNH, 0) = estacaGeometrica.Station
                    matrizPNH(linhaPNH, 1) = Abrvs.pcc
                    linhaPNH = linhaPNH + 1
                End If
                If (estacaGeometrica.GeometryPointType = AeccGeometryPointType.aeccCurveRevCurve) Then 'PCR
                    matrizPNH(linhaPNH, 0) = estacaGeometrica.Station
                    matrizPNH(linhaPNH, 1) = Abrvs.pcr
                    linhaPNH = linhaPNH + 1
                End If

                If (estacaGeometrica.GeometryPointType = AeccGeometryPointType.aeccCurveTan) Then 'PT
                    matrizPNH(linhaPNH, 0) = estacaGeometrica.Station
                    matrizPNH(linhaPNH, 1) = Abrvs.pt
                    linhaPNH = linhaPNH + 1
                End If

                If (estacaGeometrica.GeometryPointType = AeccGeometryPointType.aeccTanCurve) Then 'PC
                    matrizPNH(linhaPNH, 0) = estacaGeometrica.Station
                    matrizPNH(linhaPNH, 1) = Abrvs.pc
                    linhaPNH = linhaPNH + 1
                End If

                If (estacaGeometrica.GeometryPointType = AeccGeometryPointType.aeccLineSpiral) Then 'TE
                    matrizPNH(linhaPNH, 0) = estacaGeometrica.Station
                    matrizPNH(linhaPNH, 1) = Abrvs.te
                    linhaPNH = linhaPNH + 1
                End If

                If (estacaGeometrica.GeometryPointType = AeccGeometryPointType.aeccSpiralLine) Then 'ET
                    matrizPNH(linhaPNH, 0) = estacaGeometrica.Station
                    matrizPNH(linhaPNH, 1) = Abrvs.et
                    linhaPNH = linhaPNH + 1
                End If

                If (estacaGeometrica.GeometryPointType = AeccGeometryPointType.aeccCurveSpiral) Then 'CE
                    matrizPNH(linhaPNH, 0) = estacaGeometrica.Station
                    matrizPNH(linhaPNH, 1) = Abrvs.ce
                    linhaPNH = linhaPNH + 1
                End If

                If (estacaGeometrica.GeometryPointType = AeccGeometryPointType.aeccSpiralCurve) Then 'EC
                    matrizPNH(linhaPNH, 0) = estacaGeometrica.Station
                    matrizPNH(linhaPNH, 1) = Abrvs.ec
                    linhaPNH = linhaPNH + 1
                End If
            End If



            estacaGeometrica = Nothing

        End While


        Dim E_FirstPVI As Double = 0
        Dim E_LastPVI As Double = 14

        Dim contadorPNV As Integer = 0
        ' Each curve PVI inside the range adds two rows, PCV at its begin station and PTV at its
        ' end station; other PVIs are skipped.
        For Each pvi As AeccProfilePVI In oBaseline.Profile.PVIs
            ' On Error Resume Next stays in force for the rest of the procedure, so a failing PVI
            ' read skips only its own statement.
            On Error Resume Next

            If Not TypeOf pvi Is AeccProfilePVICurve Then Continue For
            Dim curva As AeccProfilePVICurve = pvi
            If (curva.BeginStation >= oBaseline.Alignment.StartingStation And curva.BeginStation <= oBaseline.Alignment.EndingStation) Then
                matrizPNV(contadorPNV, 0) = curva.BeginStation
                matrizPNV(contadorPNV, 1) = Abrvs.pcv
                contadorPNV = contadorPNV + 1

                matrizPNV(contadorPNV, 0) = curva.EndStation
                matrizPNV(contadorPNV, 1) = Abrvs.ptv
                contadorPNV = contadorPNV + 1
            End If
        Next

        ' linhaPNV is set only after the loop, so lookups see the completed row count.
        linhaPNV = contadorPNV

    End Sub

    ''' <summary>
    ''' Bubble sort that orders each offset list ascending and moves the matching code with every
    ''' swap, keeping index k of the two lists paired.
    ''' </summary>
    Private Shared Sub ordenaArrays()
        Dim contador As Integer
        Dim valorTransitorio As Double
        Dim StringTransitoriaLink As String

        For i = 0 To leftCorridorData.Count - 1 Step 1
            For j = 0 To (leftCorridorData.Count - 2) - i Step 1
                ' Values are compared by converting them to text and back with CDbl; both
                ' conversions use the current culture.
                If (CDbl(leftCorridorData(j).ToString) > CDbl(leftCorridorData(j + 1).ToString)) Then

                    valorTransitorio = leftCorridorData(j).ToString()
                    StringTransitoriaLink = leftCorridorLinks(j).ToString()
                    leftCorridorData(j) = CDbl(leftCorridorData(j + 1).ToString())
                    leftCorridorLinks(j) = leftCorridorLinks(j + 1).ToString()
                    leftCorridorData(j + 1) = valorTransitorio
                    leftCorridorLinks(j + 1) = StringTransitoriaLink

                End If

            Next
        Next

        ' The right lists are sorted the same way, before ExtractData checks their index 0 for the
        ' centreline entry.
        For i = 0 To rightCorridorData.Count - 1 Step 1
            For j = 0 To (rightCorridorData.Count - 2) - i Step 1
                If (CDbl(rightCorridorData(j).ToString) > CDbl(rightCorridorData(j + 1))) Then

                    valorTransitorio = rightCorridorData(j).ToString()
                    StringTransitoriaLink = rightCorridorLinks(j).ToString()
                    rightCorridorData(j) = CDbl(rightCorridorData(j + 1).ToString())
                    rightCorridorLinks(j) = rightCorridorLinks(j + 1).ToString()
                    rightCorridorData(j + 1) = valorTransitorio
                    rightCorridorLinks(j + 1) = StringTransitoriaLink

                End If

            Next
        Next
    End Sub

     End Class
