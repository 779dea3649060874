Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AECC.Interop.Land
Imports System.Web.UI

Partial Friend Class ReportForm_NotasServico
    Private dadosFinais As String(,)
    ''' <summary>
    ''' This is the current culture's decimal separator. The station helpers scan ToString and
    ''' Format output, which use the same culture, so a comma culture splits on ','.
    ''' </summary>
    Public Shared Ponto As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    Public Shared Sub Run()

        Dim oReportForm As New ReportForm_NotasServico()
        ' CanOpen fills m_Corridors, so it must run before the dialog is shown, because Load
        ' builds the corridor combo from it.
        If oReportForm.CanOpen() Then
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oReportForm)
        End If
    End Sub
    '_______________________________________________________________________________
    '  Macro executes only if at least one corridor with alignments,
    '  sample line groups, sample lines and link codes exists
    '  returns False if the macro isn't executed
    '_______________________________________________________________________________
    'verica se existe corredores antes de carregar
    Private Const EXTRACT_STEPS = 30
    Private m_Corridors As New SortedDictionary(Of String, CCorridor)
    Private ctlCorridorListView As CtrlCorridorListView
    Private ctlStartStation As CtrlStationTextBox
    Private ctlEndStation As CtrlStationTextBox
    Private ctlProgressBar As CtrlProgressBar
    Private ctlSaveReport As CtrlSaveReportFile
    Private ctlWidthEditBox As CtrlDistanceTextBox
    Private ctlThicknessEditBox As CtrlDistanceTextBox

    Private Function CanOpen() As Boolean
        Dim bNoCorridor As Boolean = False
        Dim bNoAlignment, bNoLineGrp, bNoLine, bNoLink As Integer
        bNoAlignment = 0 : bNoLineGrp = 0 : bNoLine = 0 : bNoLink = 0
        Try
            If (DLLC3DDLLApp.AeccXRoadwayDocument.Corridors.Count < 1) Then
                bNoCorridor = True
                GoTo ExitLabel
            End If
            ' Go through all the corridors in the Layout,
            ' create CCorridor object with sorted baselines and add it to the sorted list of corridors.
            m_Corridors.Clear()
            Dim iCorridors As AeccCorridors
            iCorridors = DLLC3DDLLApp.AeccXRoadwayDocument.Corridors
            For Each oCorridor As IAeccCorridor In iCorridors
                ' Corridors are keyed by name; a later corridor whose name is already present is
                ' skipped along with its counts.
                If (Not m_Corridors.ContainsKey(oCorridor.Name)) Then
                    If (Not ReportUtilities.IsCorridorInLayout(oCorridor)) Then
                        Continue For
                    End If
                    Dim oBuildCorridor As New CCorridor
                    Dim iBaseLineCount, iSampleLineGroupCount, iSampleLineCount, iLinkCodesGroupCount As Integer
                    iBaseLineCount = 0 : iSampleLineGroupCount = 0 : iSampleLineCount = 0 : iLinkCodesGroupCount = 0
                    ' Counts are added even when the corridor is rejected, so the checks below see
                    ' totals over all layout corridors, not the figures of one usable corridor.
                    If (buildCorridorInfo(oCorridor, oBuildCorridor, iBaseLineCount, iSampleLineGroupCount, iSampleLineCount, iLinkCodesGroupCount)) Then
                        m_Corridors.Add(oCorridor.Name, oBuildCorridor)
                    End If
                    bNoAlignment += iBaseLineCount
                    bNoLineGrp += iSampleLineGroupCount
                    ' bNoLink receives the sample line total and bNoLine the link code total; the
                    ' messages below are chosen in that pairing.
                    bNoLink += iSampleLineCount
                    bNoLine += iLinkCodesGroupCount
                End If
            Next
        Catch ex As Exception
            ' Any failure while reading corridors is reported as if the drawing had no corridors.
            bNoCorridor = True
        End Try
ExitLabel:
        Dim bExit As Boolean = False
        'msgs.
        If (bNoCorridor) Then
            Dim sMsg As String = String.Format(My.Resources.LocalizedStrings.Msg_No_Corridors_In_Drawing, DLLC3DDLLApp.AeccXDocument.Name)
            ReportUtilities.ACADMsgBox(sMsg, Nothing, MsgBoxStyle.OkOnly)
        ElseIf (bNoAlignment < 1) Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoAlignment, Nothing, MsgBoxStyle.OkOnly)
        ElseIf (bNoLineGrp < 1) Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoLineGrp, Nothing, MsgBoxStyle.OkOnly)
        ElseIf (bNoLine < 1) Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoLine, Nothing, MsgBoxStyle.OkOnly)
        ElseIf bNoLink < 1 Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoSampleLine, Nothing, MsgBoxStyle.OkOnly)
        Else
            bExit = True
        End If

        Return bExit
    End Function


    Private Sub ReportForm_NotasServico_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' add corridors names to combo box
        For Each sCorridorName As String In m_Corridors.Keys
            Combo_Corridor.Items.Add(sCorridorName)
        Next
        '
        If m_Corridors.Count > 0 Then
            ' Setting the index fires the cascade corridor, alignment, sample line group, link
            ' code before InitReportSettings runs, so those handlers must not use the ctl helpers.
            Combo_Corridor.SelectedIndex = 0
        End If
        '
        ' set pick corridor button image
        Dim oClickImageBmp As Bitmap = My.Resources.PickEntityBmp
        oClickImageBmp.MakeTransparent(Color.White)
        Button_SelectCorridor.Image = oClickImageBmp
        Button_SelectCorridor.ImageAlign = ContentAlignment.MiddleCenter
        '
        ' set add button image
        oClickImageBmp = My.Resources.AddButton
        oClickImageBmp.MakeTransparent(Color.White)
        Button_AddLink.Image = oClickImageBmp
        Button_AddLink.ImageAlign = ContentAlignment.MiddleCenter
        '
        ' delete button image
        oClickImageBmp = My.Resources.Delete
        oClickImageBmp.MakeTransparent(Color.White)
        Button_Delete.Image = oClickImageBmp
        Button_Delete.ImageAlign = ContentAlignment.MiddleCenter
        '
        InitReportSettings()
        '
    End Sub

    Private Sub InitReportSettings()
        ctlProgressBar = New CtrlProgressBar()
        ctlProgressBar.Initialize(ProgressBar_Creating, GroupBox_Progress)
        ctlStartStation = New CtrlStationTextBox()
        ctlStartStation.Initialize(TextBox_StartStation)
        ctlEndStation = New CtrlStationTextBox()
        ctlEndStation.Initialize(TextBox_EndStation)
        ctlCorridorListView = New CtrlCorridorListView()
        ctlCorridorListView.Initialize(ListView_Corridors, ctlStartStation, ctlEndStation)
        ctlSaveReport = New CtrlSaveReportFile(TextBox_SaveReport, Button_Save)
        ctlWidthEditBox = New CtrlDistanceTextBox()
        ctlThicknessEditBox = New CtrlDistanceTextBox()
    End Sub

    ' populates CCorridor object with all information needed to generate report from this corridor
    Private Function buildCorridorInfo(ByRef oCorridor As IAeccCorridor, ByRef oCorridorInfo As CCorridor, ByRef baseLineCount As Integer, ByRef samplelineGroupCount As Integer, ByRef samplelineCount As Integer, ByRef linkCodesGroupCount As Integer) As Boolean
        oCorridorInfo.mObject = oCorridor
        oCorridorInfo.mBaselines.Clear()
        baseLineCount = oCorridor.Baselines.Count
        ' loop all baselines
        Dim iAeccBaseline As IAeccBaseline
        For Each iAeccBaseline In oCorridor.Baselines
            ' if baseline is not included in report
            If (Not oCorridorInfo.mBaselines.ContainsKey(iAeccBaseline.Alignment.Name)) Then
                Dim oBuildBaseline As New CBaseline
                Dim iSampleLineGroupCount As Integer = 0
                Dim iSampleLineCount As Integer = 0
                Dim iLinkCodeGroupCount As Integer = 0
                If (buildBaselineInfo(iAeccBaseline, oBuildBaseline, iSampleLineGroupCount, iSampleLineCount, iLinkCodeGroupCount)) Then
                    oCorridorInfo.mBaselines.Add(iAeccBaseline.Alignment.Name, oBuildBaseline)
                End If
                samplelineGroupCount += iSampleLineGroupCount
                samplelineCount += iSampleLineCount
                linkCodesGroupCount += iLinkCodeGroupCount
            End If
        Next iAeccBaseline
        Return (oCorridorInfo.mBaselines.Count > 0)
    End Function

    ' populates CBaseline object with all information needed to generate report from this baseline
    Private Function buildBaselineInfo(ByRef oBaseline As IAeccBaseline, ByRef oBaselineInfo As CBaseline, ByRef samplelineGroupCount As Integer, ByRef samplelineCount As Integer, ByRef linkCodesGroupCount As Integer) As Boolean
        oBaselineInfo.mObject = oBaseline
        oBaselineInfo.mSampleLineGroups.Clear()
        oBaselineInfo.mLinkCodesGroups.Clear()
        '
        samplelineGroupCount = oBaseline.Alignment.SampleLineGroups.Count
        samplelineCount = 0
        linkCodesGroupCount = 0
        '
        Dim iCount, iLoop As Integer
        ' Without baseline regions nothing is collected, so the baseline is rejected even when its
        ' alignment has sample line groups. The group count is still reported to the caller.
        If (samplelineGroupCount > 0) And (oBaseline.BaselineRegions.Count > 0) Then
            ' loop to find all sample line groups
            For Each oSampleLineGroup As AeccSampleLineGroup In oBaseline.Alignment.SampleLineGroups
                iCount = oSampleLineGroup.SampleLines.Count
                samplelineCount += iCount
                If (iCount > 0) Then
                    ' Groups with no sample lines are left out, and of two groups with the same
                    ' name only the first is kept.
                    If (Not oBaselineInfo.mSampleLineGroups.ContainsKey(oSampleLineGroup.Name)) Then
                        Dim oBuildSampleLineGroup As New CSampleLineGroup
                        oBuildSampleLineGroup.mObject = oSampleLineGroup
                        oBaselineInfo.mSampleLineGroups.Add(oSampleLineGroup.Name, oBuildSampleLineGroup)
                    End If
                End If
            Next oSampleLineGroup
            ' loop to find all link codes
            Dim iSubAssembly As AeccSubassembly
            Dim iAeccLink As AeccRoadwayLink
            Dim iAeccLinks As AeccRoadwayLinks
            ' Link codes come from every subassembly in the document, not only those on this
            ' baseline; FilterLinkCode narrows them later. The count adds every code occurrence,
            ' duplicates included.
            For Each iSubAssembly In DLLC3DDLLApp.AeccXRoadwayDocument.Subassemblies
                iAeccLinks = iSubAssembly.Links()
                For Each iAeccLink In iAeccLinks
                    iCount = iAeccLink.RoadwayCodes().Count
                    linkCodesGroupCount += iCount
                    For iLoop = 0 To (iCount - 1)
                        Dim sCodeName As String = iAeccLink.RoadwayCodes().Item(iLoop)
                        If (Not oBaselineInfo.mLinkCodesGroups.ContainsKey(sCodeName)) Then
                            Dim oBuildLinkCodes As New CLinkCodes
                            oBuildLinkCodes.mCodeName = sCodeName
                            oBaselineInfo.mLinkCodesGroups.Add(sCodeName, oBuildLinkCodes)
                        End If
                    Next iLoop
                Next
            Next
        End If
        ' A baseline is kept only if it has at least one usable sample line group and at least one
        ' link code.
        Return ((oBaselineInfo.mSampleLineGroups.Count > 0) And (oBaselineInfo.mLinkCodesGroups.Count > 0))
    End Function

    Private Sub Button_Delete_Click() Handles Button_Delete.Click
        If ListView_Corridors.SelectedItems.Count < 1 Then
            Exit Sub
        End If
        '
        Dim oSelectedItem As System.Windows.Forms.ListViewItem
        For Each oSelectedItem In ctlCorridorListView.WinListView.SelectedItems
            '
            'use before delete, because ctlCorridorListView.WinListView.SelectedItems is a list of all seleted items
            Dim oCorridor As CCorridor = m_Corridors.Item(oSelectedItem.Text)
            Dim oBaseline As CBaseline = oCorridor.mBaselines.Item(ctlCorridorListView.AlignmentName(oSelectedItem))
            Dim oLinkCode As CLinkCodes = oBaseline.mLinkCodesGroups.Item(ctlCorridorListView.ListCode(oSelectedItem))
            ' Clearing the flag lets the same link code be added again for this corridor and
            ' alignment.
            oLinkCode.mAdded = False
            oSelectedItem.Remove()
        Next
    End Sub

    Private Sub Button_AddLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_AddLink.Click

        If (Combo_LineGroup.Items.Count = 0) Or (Combo_Link.Items.Count = 0) Then
            Exit Sub
        End If

        Dim oSampleLineGroupInfo As CSampleLineGroup
        Dim oSampleLineGroup As AeccSampleLineGroup

        oSampleLineGroupInfo = FindSampleLineGroupInfo(Combo_Corridor.SelectedItem.ToString(), _
                                                       Combo_Align.SelectedItem.ToString(), _
                                                       Combo_LineGroup.SelectedItem.ToString())

        oSampleLineGroup = oSampleLineGroupInfo.mObject

        Dim oCodeInfo As CLinkCodes = FindLinkCodesInfo(Combo_Corridor.SelectedItem.ToString(), _
                                                        Combo_Align.SelectedItem.ToString(), _
                                                        Combo_Link.SelectedItem.ToString())
        Dim sCode As String = oCodeInfo.mCodeName()

        ' mAdded is stored per link code on a baseline, not per sample line group, so a code can
        ' be listed once per corridor and alignment whatever group is chosen.
        If oCodeInfo.mAdded = False Then
            ctlCorridorListView.AddListItem(oSampleLineGroup, Combo_Corridor.SelectedItem.ToString(), _
                                        Combo_Align.SelectedItem.ToString(), _
                                        Combo_Link.SelectedItem.ToString())
            oCodeInfo.mAdded = True
        Else
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_Added, Nothing, MsgBoxStyle.OkOnly)
        End If

    End Sub
    ''' <summary>
    ''' A missing corridor, alignment or group key makes this return Nothing instead of throwing.
    ''' </summary>
    Private Function FindSampleLineGroupInfo(ByVal sCorridor As String, ByVal sAlignment As String, ByVal sSampleLineGroupName As String) As CSampleLineGroup

        ' this should never happen
        On Error GoTo Label_NullReturn

        Dim oCorridorInfo As CCorridor = m_Corridors.Item(sCorridor)
        Dim oBaseLineInfo As CBaseline = oCorridorInfo.mBaselines.Item(sAlignment)
        Return oBaseLineInfo.mSampleLineGroups.Item(sSampleLineGroupName)

Label_NullReturn:
        Return Nothing
    End Function

    ''' <summary>
    ''' Same rule: a missing corridor, alignment or code name returns Nothing.
    ''' </summary>
    Private Function FindLinkCodesInfo(ByVal sCorridor As String, ByVal sAlignment As String, ByVal sCodeName As String) As CLinkCodes

        ' this should never happen
        On Error GoTo Label_NullReturn

        Dim oCorridorInfo As CCorridor = m_Corridors.Item(sCorridor)
        Dim oBaseLineInfo As CBaseline = oCorridorInfo.mBaselines.Item(sAlignment)
        Return oBaseLineInfo.mLinkCodesGroups.Item(sCodeName)

Label_NullReturn:
        Return Nothing
    End Function
    Private Sub Combo_LineGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo_LineGroup.SelectedIndexChanged

        If (Combo_LineGroup.Items.Count = 0) Then
            Exit Sub
        End If

        Dim iIndex As Integer = Combo_LineGroup.SelectedIndex
        If (iIndex < 0) Then
            Exit Sub
        End If

        Dim oSampleLineGroupInfo As CSampleLineGroup = FindSampleLineGroupInfo(Combo_Corridor.SelectedItem.ToString(), _
                                                                               Combo_Align.SelectedItem.ToString(), _
                                                                               Combo_LineGroup.SelectedItem.ToString())

        Dim oSampleLineGroup As AeccSampleLineGroup = oSampleLineGroupInfo.mObject


        ' check for number of samplelines
        If (oSampleLineGroup.SampleLines.Count = 0) Then
            Button_AddLink.Enabled = False
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoSampleLine, Nothing, MsgBoxStyle.OkOnly)
        Else
            Button_AddLink.Enabled = True
        End If


    End Sub

    Private Sub Combo_Align_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo_Align.SelectedIndexChanged

        If (Combo_Align.Items.Count = 0) Then
            Exit Sub
        End If

        Dim iIndex As Integer = Combo_Align.SelectedIndex
        If (iIndex < 0) Then
            Exit Sub
        End If

        Dim oCorridorInfo As CCorridor = m_Corridors.Item(Combo_Corridor.SelectedItem.ToString())
        Dim oBaseLineInfo As CBaseline = oCorridorInfo.mBaselines.Item(Combo_Align.SelectedItem.ToString())

        ' fill line group combo box
        Combo_LineGroup.Items.Clear()

        For Each sLineGroup As String In oBaseLineInfo.mSampleLineGroups.Keys
            Combo_LineGroup.Items.Add(sLineGroup)
        Next

        If (Combo_LineGroup.Items.Count > 0) Then
            Combo_LineGroup.SelectedIndex = 0
        Else
            Button_AddLink.Enabled = False
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoLineGrp, Nothing, MsgBoxStyle.OkOnly)
        End If

        ' filter out all "link codes" that baseline does not include inside sample lines groups

        If (Not oBaseLineInfo.mIsLinkCodesFiltered) Then
            Dim oSampleLineGroup As CSampleLineGroup = oBaseLineInfo.mSampleLineGroups.Item(Combo_LineGroup.SelectedItem.ToString())
            FilterLinkCode(oBaseLineInfo, oSampleLineGroup)
        End If
        '
        ' fill link combo box
        Combo_Link.Items.Clear()

        For Each sLinkCode As String In oBaseLineInfo.mLinkCodesGroups.Keys
            Combo_Link.Items.Add(sLinkCode)
        Next

        If (Combo_Link.Items.Count > 0) Then
            Combo_Link.SelectedIndex = 0
        Else
            Button_AddLink.Enabled = False
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoLine, Nothing, MsgBoxStyle.OkOnly)
        End If
    End Sub

    Private Sub Combo_Corridor_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo_Corridor.SelectedIndexChanged

        If (Combo_Corridor.Items.Count = 0) Then
            Exit Sub
        End If

        Dim iIndex As Integer = Combo_Corridor.SelectedIndex
        If (iIndex < 0) Then
            Exit Sub
        End If

        Dim oCorridorInfo As CCorridor = m_Corridors.Item(Combo_Corridor.SelectedItem.ToString())

        ' fill alignment combo box
        Combo_Align.Items.Clear()

        For Each sAlignment As String In oCorridorInfo.mBaselines.Keys
            Combo_Align.Items.Add(sAlignment)
        Next

        If (Combo_Align.Items.Count > 0) Then
            ' Selecting an item here fires Combo_Align_SelectedIndexChanged, which refills the
            ' group and link combos.
            Combo_Align.SelectedIndex = 0
        Else
            Button_AddLink.Enabled = False
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoAlignment, Nothing, MsgBoxStyle.OkOnly)
        End If

    End Sub
    Private Sub Button_Done_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Done.Click
        Me.Close()
    End Sub
    Private Sub Button_Help_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Help.Click
        openHelp()
    End Sub
    Private Sub ReportForm_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        openHelp()
    End Sub
    Private Sub Button_SelectCorridor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_SelectCorridor.Click
        Dim oCorridor As AeccCorridor = PickCorridor()
        If Not oCorridor Is Nothing Then
            ' On a DropDownList combo, setting Text selects the listed item of that name, which
            ' fires the corridor cascade.
            Combo_Corridor.Text = oCorridor.Name
        End If
    End Sub

    Private Function PickCorridor() As AeccCorridor

        Dim oCorridor As AeccCorridor = Nothing
        ' Errors from here on are skipped silently; the caller only tests the result for Nothing.
        On Error Resume Next

        Dim oPromptEntityResult As PromptEntityResult
        Dim oPromptEntityOptions As New PromptEntityOptions(My.Resources.LocalizedStrings.NotasServico_Msg_SelectCorridor)
        oPromptEntityOptions.SetRejectMessage(vbCrLf & My.Resources.LocalizedStrings.NotasServico_Msg_SelectReject & vbCrLf)
        ' SetRejectMessage has to be called before AddAllowedClass, or AutoCAD throws. False
        ' limits the pick to Corridor itself, not derived classes.
        oPromptEntityOptions.AddAllowedClass(GetType(Corridor), False)

        oPromptEntityResult = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.GetEntity(oPromptEntityOptions)
        If (oPromptEntityResult.Status <> PromptStatus.OK) Then
            Return Nothing
        End If
        Dim iCorridor As AeccCorridor
        For Each iCorridor In DLLC3DDLLApp.AeccXRoadwayDocument.Corridors
            ' The picked entity is matched to the COM corridor by comparing its COM ObjectID with
            ' the managed id's OldIdPtr as Int64, which holds a 64-bit session's pointer. No match
            ' leaves oCorridor as Nothing.
            If (iCorridor.ObjectID = oPromptEntityResult.ObjectId.OldIdPtr.ToInt64()) Then
                oCorridor = iCorridor
                Exit For
            End If
        Next iCorridor

        Return oCorridor

    End Function
    Private Sub Button_CreateReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_CreateReport.Click
        NSTabela()
    End Sub

    Private Sub WriteHtmlReport(ByVal fileName As String)
        Dim oHtmlWriter As New ReportWriter(fileName)

        oHtmlWriter.HtmlBegin()
        oHtmlWriter.RenderHeader(My.Resources.LocalizedStrings.NotasServico_Html_Title)
        oHtmlWriter.BodyBegin()
        oHtmlWriter.RenderH(My.Resources.LocalizedStrings.NotasServico_Html_Title, 1, "center")
        'append report for every row to html file
        Dim dStartStation, dEndStation As Double
        Dim oBaselineInfo As CBaseline
        Dim oCorridorInfo As CCorridor
        Dim oCodeInfo As CLinkCodes
        Dim oSampleLineGroup As CSampleLineGroup
        For Each oItem As ListViewItem In ctlCorridorListView.WinListView().Items
            dStartStation = ctlCorridorListView.StartRawStation(oItem)
            dEndStation = ctlCorridorListView.EndRawStation(oItem)
            oCorridorInfo = m_Corridors.Item(ctlCorridorListView.CorridorName(oItem))
            oBaselineInfo = oCorridorInfo.mBaselines.Item(ctlCorridorListView.AlignmentName(oItem))
            oSampleLineGroup = oBaselineInfo.mSampleLineGroups.Item(ctlCorridorListView.SampleLineGroupName(oItem))
            oCodeInfo = oBaselineInfo.mLinkCodesGroups.Item(ctlCorridorListView.ListCode(oItem))
            ctlProgressBar.PerformStep()
            ' Each row uses its own stored corridor, alignment, group, code and station range, not
            ' the combos' current selections.
            AppendReport(oCorridorInfo.mObject, oBaselineInfo.mObject, oSampleLineGroup.mObject, dStartStation, dEndStation, oHtmlWriter, oCodeInfo.mCodeName)
            ctlProgressBar.PerformStep()
        Next

        oHtmlWriter.BodyEnd()
        oHtmlWriter.HtmlEnd()
    End Sub

    Private Sub AppendReport(ByVal oCorridor As IAeccCorridor, ByVal oBaseline As IAeccBaseline, ByVal oSampleLineGroup As IAeccSampleLineGroup, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal oHtmlWriter As ReportWriter, ByVal sCodeName As String)
        oHtmlWriter.RenderHr()

        Dim oAlignment As IAeccAlignment = oBaseline.Alignment

        'Extract baseline data from drawing for given parameters.
        NSTabela_ExtractData.ExtractData(oBaseline, oSampleLineGroup, stationStart, stationEnd, sCodeName, ctlProgressBar.ProgressBar, EXTRACT_STEPS)
        ' This step is one of the 33 per row counted in NSTabela. ExtractData was given
        ' EXTRACT_STEPS of the same bar just above.
        ctlProgressBar.PerformStep()
        'Create the single table to write out the data.
        AppendSingleTable(oAlignment, oHtmlWriter, oCorridor, oBaseline)

        oHtmlWriter.RenderBr()
    End Sub

    ' Append single table for given parameters to HTML file.
    Private Sub AppendSingleTable(ByVal baseAlignment As Autodesk.AECC.Interop.Land.IAeccAlignment, ByVal oHtmlWriter As ReportWriter, ByVal oCorridor As IAeccCorridor, ByVal oBaseline As IAeccBaseline)

        'Renders the output.
        Dim iColumn, iRow, qtColunas, totalLinhas As Integer

        'Creates entity objects to store data.
        Dim entityLeft As Slope_PointData = Nothing
        Dim entityRight As Slope_PointData = Nothing

        Dim out = New String(6) {}
        ' The header shows corridor, alignment, and the start and end stations of the whole
        ' alignment, not the row's station range, joined by single spaces.
        out(0) = oCorridor.Name
        out(1) = " "
        out(2) = oBaseline.Alignment.Name
        out(3) = " "
        out(4) = formataEstacaExibe(oBaseline.Alignment, oBaseline.Alignment.StartingStation)
        out(5) = " "
        out(6) = formataEstacaExibe(oBaseline.Alignment, oBaseline.Alignment.EndingStation)
        Dim sHeader As String

        sHeader = String.Concat(out)

        oHtmlWriter.RenderLine(sHeader, True)
        oHtmlWriter.TableBegin("1", "100%")
        
        ' From here a failing statement is skipped and the table is still written. A missing key
        ' leaves that cell Nothing. So does an empty offset or elevation string, because the
        ' Substring calls below drop the last character of each.
        On Error Resume Next

        Dim oBaseLineInfo As CBaseline

        Dim oCorridorInfo As CCorridor
        oCorridorInfo = m_Corridors.Item(Combo_Corridor.SelectedItem.ToString())
        oBaseLineInfo = oCorridorInfo.mBaselines.Item(Combo_Align.SelectedItem.ToString())

        '3 columns (offset, elevation, slope) per link, plus station, horizontal and vertical notable points,
        'azimuth, northing, easting, design elevation, terrain elevation and cut/fill
        qtColunas = (NSTabela_ExtractData.leftCorridorLinks.Count + NSTabela_ExtractData.rightCorridorLinks.Count - 1) * 3 + 6 + 3

        ' Example with 3 left links and 4 right links: qtColunas = (3+4-1)*3+9 = 27. Left cells
        ' are 0 to 8, axis cells 9 to 17, right cells 18 to 26.
        totalLinhas = NSTabela_ExtractData.SlopeStakeData.Count

        ' VB upper bounds are inclusive, so the array has one spare row and column. Only rows 0 to
        ' totalLinhas-1 and columns 0 to qtColunas-1 are rendered.
        ReDim dadosFinais(totalLinhas, qtColunas)

        Dim ocCol As Integer
        Dim nestedRow As Integer

        iRow = 0
        nestedRow = 0
        iColumn = 0
        ocCol = 0

        'SlopeStakeData rows
        For Each entity As Slope_SectionData In NSTabela_ExtractData.SlopeStakeData.Values
            nestedRow = nestedRow + 1
            ' Corte/Aterro = cota greide - cota terreno
            'corte/aterro obtido: 
            '  negativo - corte
            '  positivo - aterro
            ocCol = 0
            Dim nestedColumn As Integer = 0

            '--- Postar PN Horizontal na coluna 3 fim esquerda

            ' Line values (left side)
            For Each linha As Slope_PointData In entity.LeftDatas.Values
                ' ocCol restarts for every point and advances 3 per link, so a value lands at the
                ' column of its code's index in leftCorridorLinks, whatever the point order. After
                ' the loop, ocCol is leftCorridorLinks.Count * 3, the first axis column.
                ocCol = 0
                For iColumn = 0 To NSTabela_ExtractData.leftCorridorLinks.Count - 1
                    'if the link is found...
                    If NSTabela_ExtractData.leftCorridorLinks(iColumn).ToString() = linha.mCodes Then

                        'Adds offset value with exception.
                        dadosFinais(iRow, ocCol) = linha.mOffsetString.Substring(0, linha.mOffsetString.Length - 1)

                        'Adds elevation value with exception.
                        dadosFinais(iRow, ocCol + 1) = linha.mElevationString.Substring(0, linha.mElevationString.Length - 1)

                        'Adds slope value with exception.
                        If linha.mSlope = "" Then
                            ' An empty slope string is written as 0.00.
                            dadosFinais(iRow, ocCol + 2) = "0.00"
                        Else
                            dadosFinais(iRow, ocCol + 2) = linha.mSlope
                        End If

                    End If
                    ocCol = ocCol + 3
                Next

                nestedColumn = nestedColumn + 1
            Next
            'fecha linha esquerda e posta station, pn horizontal, pn vertical, azimute, norte, leste

            dadosFinais(iRow, ocCol) = formataEstacaExibe(oBaseline.Alignment, entity.Estaca)
            ' The 9 axis columns keep a fixed order: station, horizontal and vertical notable
            ' points, azimuth, northing, easting, design elevation, terrain elevation, cut/fill.
            ' The headings in montaTabelaFinal follow the same order.
            ocCol = ocCol + 1
            dadosFinais(iRow, ocCol) = entity.PNHorizontal()
            ocCol = ocCol + 1
            dadosFinais(iRow, ocCol) = entity.PNVertical
            ocCol = ocCol + 1
            dadosFinais(iRow, ocCol) = entity.azimute
            ocCol = ocCol + 1
            dadosFinais(iRow, ocCol) = entity.norte
            ocCol = ocCol + 1
            dadosFinais(iRow, ocCol) = entity.este
            ocCol = ocCol + 1
            dadosFinais(iRow, ocCol) = entity.CenterLineInfo.mElevationString.Substring(0, entity.CenterLineInfo.mElevationString.Length - 1)
            ocCol = ocCol + 1
            dadosFinais(iRow, ocCol) = entity.CotaTerreno.mElevationString.Substring(0, entity.CotaTerreno.mElevationString.Length - 1)
            ocCol = ocCol + 1
            ' Cut/fill is centerline elevation minus terrain elevation. For example, 102.35 -
            ' 100.00 gives "2.350" (fill) and 98.1 - 100.0 gives "-1.900" (cut).
            dadosFinais(iRow, ocCol) = Format(entity.CenterLineInfo.mElevationValue - entity.CotaTerreno.mElevationValue, "0.000")
            ocCol = ocCol + 1
            nestedColumn = 0

            'Line values (right side)
            For Each linha As Slope_PointData In entity.RightDatas.Values
                ' The right block starts after the left block and the 9 axis columns, at column 18
                ' with 3 left links. Index 0 of rightCorridorLinks is skipped here and in the
                ' headings, matching the -1 in qtColunas.
                ocCol = NSTabela_ExtractData.leftCorridorLinks.Count * 3 + 9
                For iColumn = 1 To NSTabela_ExtractData.rightCorridorLinks.Count - 1
                    'If the link is found...
                    If NSTabela_ExtractData.rightCorridorLinks(iColumn).ToString() = linha.mCodes Then

                        'Adds offset value with exception.
                        dadosFinais(iRow, ocCol) = linha.mOffsetString.Substring(0, linha.mOffsetString.Length - 1)

                        'Adds elevation value with exception.
                        dadosFinais(iRow, ocCol + 1) = linha.mElevationString.Substring(0, linha.mElevationString.Length - 1)

                        'Adds slope value with exception.
                        If linha.mSlope = "" Then
                            dadosFinais(iRow, ocCol + 2) = "0.00"
                        Else
                            dadosFinais(iRow, ocCol + 2) = linha.mSlope
                        End If

                    End If
                    ocCol = ocCol + 3
                Next

                nestedColumn = nestedColumn + 1
            Next

            iRow = iRow + 1
        Next

        ' iRow advances once per SlopeStakeData entry, so this equals the count taken before the
        ' loop.
        totalLinhas = iRow

        'Calls function (extending 'entity' function)
        montaTabelaFinal(totalLinhas, oHtmlWriter)

        oHtmlWriter.TableEnd() 'end table block
    End Sub

    Private Sub montaTabelaFinal(ByVal totalLinhas As Integer, ByVal oHtmlWriter As ReportWriter)
        'Implements function to extend table's layout and shapes of texts

        Dim iRow, iColumn, qtColunas As Integer

        Dim oCorridorInfo As CCorridor
        oCorridorInfo = m_Corridors.Item(Combo_Corridor.SelectedItem.ToString())
        Dim oBaseLineInfo As CBaseline
        oBaseLineInfo = oCorridorInfo.mBaselines.Item(Combo_Align.SelectedItem.ToString())

        iRow = 0
        iColumn = 0

        ' This must match the formula in AppendSingleTable, since dadosFinais was sized with it.
        qtColunas = (NSTabela_ExtractData.leftCorridorLinks.Count + NSTabela_ExtractData.rightCorridorLinks.Count - 1) * 3 + 9
        oHtmlWriter.TrBegin()
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Width, "35%")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, CStr(NSTabela_ExtractData.leftCorridorLinks.Count * 3))
        oHtmlWriter.RenderTd("Lado Esquerdo", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Width, "30%")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "9")
        oHtmlWriter.RenderTd("Eixo", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Width, "35%")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, CStr((NSTabela_ExtractData.rightCorridorLinks.Count - 1) * 3))
        oHtmlWriter.RenderTd("Lado Direito", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.TrEnd()
        'colunas
        oHtmlWriter.TrBegin()
        For iColumn = 0 To NSTabela_ExtractData.leftCorridorLinks.Count - 1
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "3")
            oHtmlWriter.RenderTd(NSTabela_ExtractData.leftCorridorLinks(iColumn).ToString(), False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        Next
        ' The axis headings span two rows, so the third heading row holds only the offset,
        ' elevation and slope labels of each link.
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, "2")
        oHtmlWriter.RenderTd("Estaca", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, "2")
        oHtmlWriter.RenderTd("Pontos Notáveis da Geometria Horizontal", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, "2")
        oHtmlWriter.RenderTd("Pontos Notáveis da Geometria Vertical", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, "2")
        oHtmlWriter.RenderTd("Azimute", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, "2")
        oHtmlWriter.RenderTd("Norte", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, "2")
        oHtmlWriter.RenderTd("Este", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, "2")
        oHtmlWriter.RenderTd("Cota Projeto", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, "2")
        oHtmlWriter.RenderTd("Cota Terreno", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, "2")
        oHtmlWriter.RenderTd("Cota Vermelha", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        For iColumn = 1 To NSTabela_ExtractData.rightCorridorLinks.Count - 1
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "3")
            oHtmlWriter.RenderTd(NSTabela_ExtractData.rightCorridorLinks(iColumn).ToString(), False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        Next
        oHtmlWriter.TrEnd()

        oHtmlWriter.TrBegin()
        For iColumn = 0 To NSTabela_ExtractData.leftCorridorLinks.Count - 1
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
            oHtmlWriter.RenderTd("Afast. (m)", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
            oHtmlWriter.RenderTd("Cota (m)", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
            oHtmlWriter.RenderTd("Incl. (%)", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        Next
        For iColumn = 1 To NSTabela_ExtractData.rightCorridorLinks.Count - 1
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
            oHtmlWriter.RenderTd("Afast. (m)", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
            oHtmlWriter.RenderTd("Cota (m)", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, "1")
            oHtmlWriter.RenderTd("Incl. (%)", False, "center", Nothing, Nothing, Nothing, Nothing, Nothing)
        Next
        oHtmlWriter.TrEnd()

        'fim dos headings
        For iRow = 0 To totalLinhas - 1
            oHtmlWriter.TrBegin()
            For iColumn = 0 To qtColunas - 1
                oHtmlWriter.RenderTd(dadosFinais(iRow, iColumn), False, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
            Next

            oHtmlWriter.TrEnd()
        Next
    End Sub
    Private Sub FilterLinkCode(ByRef oBaseLineInfo As CBaseline, ByRef oSampleLineGroupInfo As CSampleLineGroup)
        Dim oBaseline As IAeccBaseline = oBaseLineInfo.mObject
        Dim oSampleLineGroup As AeccSampleLineGroup = oSampleLineGroupInfo.mObject

        '
        ' go through all link codes and check if link code exists in sample line group
        Dim oNewLinkCodesGroups As New SortedDictionary(Of String, CLinkCodes)(oBaseLineInfo.mLinkCodesGroups)
        Dim sCodeName As String
        For Each sCodeName In oBaseLineInfo.mLinkCodesGroups.Keys
            ' True means the code has not been found yet. It stays True, and the code is dropped,
            ' unless some sample line station yields at least one calculated link with this code.
            Dim bLinkMissing As Boolean = True
            '
            ' loop all sample lines and check if it has this link name
            For Each oSampleLine As AeccSampleLine In oSampleLineGroup.SampleLines
                ' A station where the lookup throws counts as not having the link, so only
                ' stations that resolve can keep a code.
                Try
                    Dim oLinks As AeccCalculatedLinks = oBaseline.Item(oSampleLine.Station).GetLinksByCode(sCodeName)
                    If (oLinks.Count > 0) Then
                        bLinkMissing = False
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
            '
            If (bLinkMissing) Then
                oNewLinkCodesGroups.Remove(sCodeName)
            End If
        Next
        ' The flag makes the filter run once per baseline. Later picks of another sample line
        ' group reuse this narrowed set.
        oBaseLineInfo.mIsLinkCodesFiltered = True : oBaseLineInfo.mLinkCodesGroups = oNewLinkCodesGroups

    End Sub
    Private Sub NSTabela()
        ' With no rows there is nothing to report, and the progress bar is never started.
        If ListView_Corridors.Items.Count = 0 Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoComponent, Nothing, MsgBoxStyle.OkOnly)
            Exit Sub
        Else
            ' Each list row costs 33 progress steps: two PerformStep calls in WriteHtmlReport, one
            ' in AppendReport, and EXTRACT_STEPS (30) handed to ExtractData. With 4 rows the bar
            ' runs to 132. Changing any of those calls or the constant means changing 33 here too.
            ctlProgressBar.ProgressBegin(ListView_Corridors.Items.Count * 33)
        End If

        Try
            ' The HTML is written to a temporary file first and then converted to the chosen file
            ' type at SavePath.
            Dim sRandomTempPath As String = ReportConverter.GetRandomTempHtmlPath()
            WriteHtmlReport(sRandomTempPath)
            ReportConverter.GenerateReportFileFromHTML(sRandomTempPath, ctlSaveReport.SavePath, ctlSaveReport.ReportFileType)
        Catch ex As Exception
            ctlProgressBar.ProgressEnd()
            ReportUtilities.ACADMsgBox(ex.Message, Nothing, MsgBoxStyle.OkOnly)
            Exit Sub
        End Try

        ctlProgressBar.ProgressEnd()

        ReportUtilities.OpenFileByDefaultBrowser(ctlSaveReport.SavePath)

    End Sub
    Private Sub openHelp()
        DLLC3DDLLApp.InvokeHelp("IDH_AECC_REPORTS_CREATE_SLOPE_GRADE_REPORT")
    End Sub

    Private Sub Button_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Delete.Click

    End Sub
 
    'funcao de para formatar o formato de exibicao da estaca
    Public Function formataEstacaExibe(ByVal oAlignment As AeccAlignment, ByVal formataValor As Double) As String
        ' Formats a raw station as whole increments plus remainder, using the alignment's
        ' StationIndexIncrement. With increment 20: 1234.5 / 20 = 61.725, the integer part is 61,
        ' the remainder is 1234.5 - 1220 = 14.5, and the result is 61+14.500.
        Dim letras As String
        Dim i, contNumerico, contDecimal As Integer
        Dim indexIncrement As Double
        Dim achouPonto As Boolean
        Dim valor As String
        Dim valorP2, valorP3 As Double
        'pega o station index increment do civil
        indexIncrement = oAlignment.StationIndexIncrement
        valor = formataValor.ToString()
        'pega o tamanho total da estaca
        Dim tamanho As Integer = Len(valor)
        'zera o contador dos numeros inteiros antes do ponto
        'e o contador dos numeros depois do ponto
        contNumerico = 0
        contDecimal = 0
        'loop su realizar a verificacao do tamanho da estaca  
        For i = 0 To tamanho - 1
            letras = (Mid(valor, i + 1, 1)) 'letras eh para pegar cada um dos digitos que compoe a estaca
            If letras = Ponto Then 'se eh o separador de decimais, todo numero depois dele eh decimal.
                achouPonto = True
            End If
            If Not achouPonto Then

                contNumerico = contNumerico + 1 'aumenta o contador de numericos antes do ponto
            End If
            If achouPonto Then

                contDecimal = contDecimal + 1 'incrementa o contador de decimais a partir do ponto
            End If
        Next
        '##Inicio da parte da formatacao do estaca
        'formarar a estaca, pegar a parte1 da estaca, como a parte antes do primeiro '+' e tirar o decimais depois do '.'
        'de modo que o computador entenda o valor antes da realizacao do calculo
        'o primeiro calculo eh o da parte1, que eh realizado com base no valor do station index increment, setado no civil 3d
        'esse valor eh usado para pegar o valor antes do primeiro '+' ja que depois dele ja eh o decimal da estaca
        'ou seja parte2
        Dim parte1I, parte2D, valorConvertido As String
        'verifica se o valor passado eh maior ou igual ao station index increment
        If (formataValor >= indexIncrement) Then '
            ' Values below one increment give 0 here, and the remainder is then the whole value.
            valorP2 = formataValor / indexIncrement 'realiza o calculo para pegar o inteiro
            parte1I = (pegaInteiro(valorP2.ToString)).ToString()
        Else
            parte1I = "0"
        End If

        'fim do calculo 1
        'inicio do calculo 2
        ' os calculos desse ponto para frente sao realizados para pegar a parte2 e ver se ela esta formatada
        valorP3 = (formataValor - (Double.Parse(parte1I) * indexIncrement))

        ' A nonzero remainder is formatted with three decimals; a zero remainder ends as 0.000 on
        ' either of the other branches.
        If (formataValor - (Double.Parse(parte1I) * indexIncrement)) <> 0 Then

            parte2D = Format(Convert.ToDouble(formataValor - (Val(parte1I) * indexIncrement)), "#0.000") 'forca a conversao para double para colocar a o ponto

        ElseIf valorP3 < 1 Then
            parte2D = Format(valorP3, "#0.000")
        Else
            parte2D = "0.000"
        End If
        ' Pads the remainder's integer digits to one less than the digits of the increment. With
        ' increment 100, 1205.3 splits into 12 and 5.3 and is written 12+05.300.
        parte2D = verificaFormatacao(parte2D, indexIncrement)
        'final do calculo 2

        '##final do formato da estaca
        'concatena a estaca formatada
        valorConvertido = parte1I + "+" + parte2D
        formataEstacaExibe = valorConvertido
    End Function
    'pegaInteiro, funcao para pegar os valores antes o ponto, ate o '+'
    Public Function pegaInteiro(ByVal parte1 As String) As Long
        ' Keeps the characters before the first decimal separator and parses them: "61.725" gives
        ' 61, and a whole quotient such as "62" is parsed entire.
        Dim tamanho As Integer
        Dim varPTfinal As String
        Dim i As Integer
        'zera as variaveis
        varPTfinal = ""
        'pega o tamanho da estasca
        tamanho = Len(parte1)
        'controla a ocorrencia do "."
        Dim ocorrencia As Boolean = False
        'começa a pegar o lado inteiro, que esta antes do '+' , numeros interios , sem '.' ou '+'
        'ir ignorando todos os decimais que esta separados por  ' . '
        'quando encontrar o ' + '  ele automaticamente ja colocou todos os valores antes dele certos
        For i = 0 To tamanho - 1 ' o i controla o valor de tamanho  a variavel onde retornada a variavel final

            'no if abaixo ele pega todos os caracteres antes do ponto
            If (Mid(parte1, i + 1, 1) <> Ponto) And ocorrencia = False Then

                varPTfinal = varPTfinal + Mid(parte1, i + 1, 1)  ' aqui eh montado o numero, com a concatecao

            End If

            If Mid(parte1, i + 1, 1) = Ponto Then

                ocorrencia = True
                ' Setting i past the end stops the loop at the first separator.
                i = tamanho ' i = tamanho para forcar interromper o loop for, para economizar tempo
                'que sera deixado de ser usado para verificar valores que nao sera usados
            End If
        Next
        'pega o varPTfinal e deixa numerico para poder realizar a conversao de double para string
        'pois o valor esta sendo passado como double para formataEstacaExibe e ai eh realizado esse calculo
        'antes do primeiro '+' todos os numeros sao inteiros,
        'desde que '+' nao esteja na primeira posicao
        If varPTfinal <> " " Then
            pegaInteiro = Integer.Parse(varPTfinal) 'retorna o valor final para a funcao
        Else
            pegaInteiro = 0
        End If

    End Function
    'a funcao verifica se o valor depois do '+' ou da parte2 esta realizando calculos 
    ' com numeros menores do que 1, se for realizado calculo com valores menores do
    ' que um, ele perde seu zero esquerdo, fato altamente imporatante, para fazer a correta 
    ' visualizacao da estaca
    'essa funcao serve para formatar o valor depois '+' ,parte2
    'pois muitas vezes o calculo realizado nao retorna o numero no formato correto, retorna
    'algo que precisa ser formatado novamente
    'verificaFormatacao -  recebe dois parametros o parte2 e o station index increment
    Public Function verificaFormatacao(ByVal parte2 As String, ByVal indexIncrement As String) As String
        Dim resto As Integer
        Dim varPTfinal As String = ""
        Dim i, j, contPTantes As Integer
        ' The increment arrives as a String converted from Double, so its length counts its
        ' digits: "100" gives 3. A fractional increment also counts the separator and its
        ' decimals.
        Dim tamIncrement As Integer = Len(indexIncrement)
        Dim tamp2 As Integer = Len(parte2)
        Dim ocorrenciaP2 As Boolean = False
        For i = 0 To tamp2 - 1 ' aqui eh contado o valor da parte2 , para realizar a formatacao do valor
            'depois do '+' , que foi separado

            If (Mid(parte2, i + 1, 1) <> Ponto) And ocorrenciaP2 = False Then

                contPTantes = contPTantes + 1
            End If

            If Mid(parte2, i + 1, 1) = Ponto Then
                ocorrenciaP2 = True
                i = tamp2 ' i = tamanho para forcar o fim do loop for, para economizar tempo
            End If
        Next

        'retorna a quantidade de digitos da parte2(valor depois do '+' da parte 2)
        If contPTantes = tamIncrement - 1 Then
            ' When the width matches the target the value is kept as is, e.g. "14.500" with
            ' increment 20.
            varPTfinal = parte2

        End If
        'posta zeros onde eh necessario
        If contPTantes < tamIncrement - 1 Then
            ' A shorter value gets zeros prepended: "5.300" with increment 100 becomes "05.300".
            resto = tamIncrement - 1 - contPTantes
            For j = 0 To resto - 1
                parte2 = "0" + parte2
            Next
            varPTfinal = parte2
        End If

        'se o numero de digitos for maior do que o index increment
        'nao eh aplicada nenhuma formacao, pois o calculo foi maior
        ' do que 9 por ex, e nao necessita de zero antes, pois o
        'index increaments eh 10 e ja se espera que o valor maior
        ' que 9 seja impresso e todos os variav. interiores sao desconsiderados
        If contPTantes > tamIncrement - 1 Then

            ' A longer value is kept unchanged.
            varPTfinal = parte2

        End If
        'verica se esta no formato certo, senao coloca onde tem que colocar
        'se o valor dos decimais do outro calculo for menos que o index incremente
        verificaFormatacao = varPTfinal
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oEditor As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim oDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        Dim mySettings As Autodesk.Civil.Settings.SettingsAbbreviationAlignment = oDoc.Settings.DrawingSettings.AbbreviationsSettings.AlignmentGeoPointText
        Dim iEnumType As System.Type = GetType(Autodesk.Civil.Settings.AbbreviationAlignmentType)
        Dim oValues As System.Array = [Enum].GetValues(iEnumType)

        For Each oItem As Autodesk.Civil.Settings.AbbreviationAlignmentType In oValues
            Dim sAbbr As String = mySettings.GetAlignmentAbbreviation(oItem)
            oEditor.WriteMessage("{0}{1}: {2}", vbCrLf, [Enum].GetName(iEnumType, oItem), sAbbr)
        Next


        Dim oProfAbbSettings As Autodesk.Civil.Settings.SettingsAbbreviationProfile = oDoc.Settings.DrawingSettings.AbbreviationsSettings.Profile
        Dim profType As System.Type = GetType(Autodesk.Civil.Settings.AbbreviationProfileType)
        Dim profValues As System.Array = [Enum].GetValues(profType)
        For Each profItem As Autodesk.Civil.Settings.AbbreviationProfileType In profValues
            Dim sAbbr As String = oProfAbbSettings.GetProfileAbbreviation(profItem)
            oEditor.WriteMessage("{0}{1}: {2}", vbCrLf, [Enum].GetName(profType, profItem), sAbbr)
        Next

        Dim sStartDirectionAbbr As String
        sStartDirectionAbbr = mySettings.GetAlignmentAbbreviation(Autodesk.Civil.Settings.AbbreviationAlignmentType.StartDirection)


    End Sub

End Class
