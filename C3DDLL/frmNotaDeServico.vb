Imports C3DDLL.C3DDLL
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway

''' <summary>
''' Lets the user choose a corridor, its baseline, a sample line group of the baseline's alignment,
''' a link code and a station range. Tabela is set for Nota de Serviço-Tabela, which writes the
''' table report; without it, Nota de Serviço draws layouts with the project title, trecho, template
''' block and layout prefix given.
''' </summary>
Public Class frmNotaDeServico

    Public Tabela As Boolean
    Private g_oCorridor As AeccCorridor
    Private g_oBaseline As AeccBaseline
    ''' <summary>
    ''' Start and end station of the edits, used as each other's bound when either loses focus.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double
    Private g_reportFileName As String

    ''' <summary>
    ''' Clears the shared Civil 3D references so the form holds none after it closes.
    ''' </summary>
    Private Sub frmNotaDeServico_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        DLLC3DDLLCommands.g_oCivilApp = Nothing
        DLLC3DDLLCommands.g_oAeccDoc = Nothing
        DLLC3DDLLCommands.g_oAeccDb = Nothing
        DLLC3DDLLCommands.g_oCivilRoadwayApp = Nothing
        DLLC3DDLLCommands.g_oRoadwayDocument = Nothing
    End Sub

    Private Sub frmNotaDeServico_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            Dim HardLockStr As String = ChecaHardLock()
            If HardLockStr <> "" Then
                MsgBox(HardLockStr)
                Call CancelButton_Click(sender, e)
                Exit Sub
            End If

            If Tabela Then
                Text = "Nota de Serviço-Tabela"
                Label15.Text = Text
                LayoutFrame.Visible = False
            End If

            ' The default report goes in the drawing's directory under a fixed file name.
            g_reportFileName = getDiretorio(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Name) & "RelNotaDeServico.xls"
            ReportFileNameEdit.Text = g_reportFileName
            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            For Each oCorridor As AeccCorridor In DLLC3DDLLCommands.g_oRoadwayDocument.Corridors
                CorridorCombo.Items.Add(oCorridor.Name)
            Next
            ' Each selection fills the lists after it.
            If CorridorCombo.Items.Count > 0 Then CorridorCombo.SelectedIndex = 0

        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    Private Sub CorridorCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CorridorCombo.SelectedIndexChanged
        g_oCorridor = DLLC3DDLLCommands.g_oRoadwayDocument.Corridors.Item(CorridorCombo.SelectedIndex)
        BaselineCombo.Items.Clear()
        For Each oBaseline As AeccBaseline In g_oCorridor.Baselines
            BaselineCombo.Items.Add(oBaseline.Alignment.Name)
        Next
        BaselineCombo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Lists the sample line groups of the baseline's alignment and the codes of the links applied
    ''' in its regions, and sets the station range to the regions' extent.
    ''' </summary>
    Private Sub BaselineCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BaselineCombo.SelectedIndexChanged
        g_oBaseline = g_oCorridor.Baselines.Item(BaselineCombo.SelectedIndex)
        SampleLineGroupCombo.Items.Clear()
        For Each oGroup As AeccSampleLineGroup In g_oBaseline.Alignment.SampleLineGroups
            SampleLineGroupCombo.Items.Add(oGroup.Name)
        Next
        If SampleLineGroupCombo.Items.Count > 0 Then SampleLineGroupCombo.SelectedIndex = 0

        CodeCombo.Items.Clear()
        For Each oRegion As AeccBaselineRegion In g_oBaseline.BaselineRegions
            For Each oLink As AeccCalculatedLink In g_oBaseline(oRegion.StartStation).GetLinks()
                For Each sCode As String In oLink.CorridorCodes
                    If Not CodeCombo.Items.Contains(sCode) Then CodeCombo.Items.Add(sCode)
                Next
            Next
        Next
        If CodeCombo.Items.Count > 0 Then CodeCombo.SelectedIndex = 0

        StartStaEdit.Text = g_oBaseline.Alignment.GetStationStringWithEquations(g_oBaseline.BaselineRegions.Item(0).StartStation)
        EndStaEdit.Text = g_oBaseline.Alignment.GetStationStringWithEquations(g_oBaseline.BaselineRegions.Item(g_oBaseline.BaselineRegions.Count - 1).EndStation)
        g_StartStation = valorEstaca(StartStaEdit.Text, g_oBaseline.Alignment)
        g_EndStation = valorEstaca(EndStaEdit.Text, g_oBaseline.Alignment)
    End Sub

    Private Sub HelpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            ReportsHH_hWnd = ReportsHtmlHelp(0, getReportsHelpFile(), HH_HELP_CONTEXT, IDH_AECC_REPORTS_CREATE_SECTION_DESIGN_REPORT)
        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        If g_oBaseline Is Nothing Then Exit Sub
        Dim StartStation As Double = valorEstaca(StartStaEdit.Text, g_oBaseline.Alignment)

        ' The start station must lie between the baseline's start and the current end. An
        ' out-of-range value falls back to the baseline's start.
        If StartStation > g_EndStation Or StartStation < g_oBaseline.BaselineRegions.Item(0).StartStation Then
            MsgBox("The StartStation Value is out of range")
            StartStation = g_oBaseline.BaselineRegions.Item(0).StartStation
        End If

        StartStaEdit.Text = g_oBaseline.Alignment.GetStationStringWithEquations(StartStation)
        g_StartStation = StartStation
    End Sub

    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        If g_oBaseline Is Nothing Then Exit Sub
        Dim EndStation As Double = valorEstaca(EndStaEdit.Text, g_oBaseline.Alignment)
        Dim BaselineEnd As Double = g_oBaseline.BaselineRegions.Item(g_oBaseline.BaselineRegions.Count - 1).EndStation

        ' The end station must lie between the current start and the baseline's end. An
        ' out-of-range value falls back to the baseline's end.
        If EndStation > BaselineEnd Or EndStation < g_StartStation Then
            MsgBox("The EndStation Value is out of range")
            EndStation = BaselineEnd
        End If

        EndStaEdit.Text = g_oBaseline.Alignment.GetStationStringWithEquations(EndStation)
        g_EndStation = EndStation
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            Dim HardLockStr As String
            ' The key is checked again before writing, not only when the form loads.
            HardLockStr = ChecaHardLock()
            If HardLockStr <> "" Then
                MsgBox(HardLockStr)
                Call CancelButton_Click(sender, e)
                Exit Sub
            End If

            If SampleLineGroupCombo.SelectedIndex < 0 Then Exit Sub

            ' Nota de Serviço draws a layout per sample line in range instead of the table report.
            If Not Tabela Then
                ExtractDataNS(g_oCorridor, g_oBaseline, g_oBaseline.Alignment.SampleLineGroups.Item(SampleLineGroupCombo.SelectedIndex),
                              valorEstaca(StartStaEdit.Text, g_oBaseline.Alignment), valorEstaca(EndStaEdit.Text, g_oBaseline.Alignment),
                              CodeCombo.Text, TituloProjetoEdit.Text, TrechoEdit.Text, TemplateEdit.Text, PrefixoEdit.Text)
                Exit Sub
            End If

            progressBarLabel.Visible = True
            ProgressBar.Visible = True

            Dim res As String = WriteReportHeader(g_reportFileName, "NOTADESERVICOCANAL", g_oCorridor.Name)
            If res <> "" Then
                MsgBox(res)
                Exit Sub
            End If
            ProgressBar.Value = 10

            ' Stations are read from the edits' text, as the other reports read their rows.
            AppendReportNotaDeServicoCanal(g_oCorridor, g_oBaseline, g_oBaseline.Alignment.SampleLineGroups.Item(SampleLineGroupCombo.SelectedIndex),
                                           valorEstaca(StartStaEdit.Text, g_oBaseline.Alignment), valorEstaca(EndStaEdit.Text, g_oBaseline.Alignment),
                                           g_reportFileName, CodeCombo.Text, 4)

            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False
            OpenFileByDefaultBrowser(g_reportFileName)

        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    Private Sub FileSelectionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Dim fileDialog As New System.Windows.Forms.SaveFileDialog
        With fileDialog
            .DefaultExt = "xls"
            .Title = "Select a XLS File"
            .Filter = "XLS Files|*.XLS"
            .FilterIndex = 1
            .ValidateNames = True
            ' The dialog starts from the current report path.
            .FileName = g_reportFileName
            If .ShowDialog() = DialogResult.OK Then
                g_reportFileName = .FileName
                ReportFileNameEdit.Text = g_reportFileName
            End If
        End With
    End Sub

End Class
