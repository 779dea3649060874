' Lists every horizontal alignment in the active drawing in a checkable list view and writes a
' spreadsheet report for the checked rows. Siteless alignments come first, then those of each
' site. The load handler fills the list and a parallel array, g_alignArr, whose slot i holds the
' alignment shown in row i. Selecting a row copies its stations into two edit boxes. Their
' lost-focus handlers validate the values, and their TextChanged handlers write the text back into
' the row. Execute parses each checked row's station text and appends its data through
' ReportWriter; g_oCivilApp, g_oAeccDoc and g_oAeccDb must already be set when the form loads.
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiRoadway
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports System.Runtime.InteropServices
Imports C3DDLL.C3DDLL
Imports C3DDLL.C3DDLL.DLLC3DDLLCommands

Public Class frmAlinhamentoHorizontalComplementar
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Alignment of the currently selected row, set in ListView_SelectedIndexChanged; while it is
    ''' Nothing the lost-focus validators only clear their box.
    ''' </summary>
    Private g_oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment
    Private g_sFileName As String
    Private g_reportFileName As String
    ''' <summary>
    ''' Raw stations of the selected row; each one is the bound the other box's validator checks
    ''' against, so start can never pass end.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double
    Const nIncludeIndex As Integer = 0
    Const nNameIndex As Integer = 1
    Const nDescriptionIndex As Integer = 2
    Const nStationStartIndex As Integer = 3
    Const nStationEndIndex As Integer = 4
    Const nLastIndex As Integer = 4
    ''' <summary>
    ''' Slot i holds the alignment of ListView item i because FillGrid adds rows and array entries
    ''' in the same order; Execute and selection both index it by row index.
    ''' </summary>
    Private g_alignArr() As Object
    Dim sCaptionArr() As String

    ''' <summary>
    ''' Drops the shared Civil references and the selected alignment on close, the same clearing
    ''' Cancel does before closing.
    ''' </summary>
    Private Sub frmAlinhamentoHorizontalComplementar_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            g_oCivilApp = Nothing
            g_oAeccDoc = Nothing
            g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub frmAlinhamentoHorizontalComplementar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim msg As String
            ' A non-empty message from Util.ChecaHardLock stops loading: it is shown and the form
            ' is closed through the Cancel handler before any drawing access.
            msg = Util.ChecaHardLock()

            If msg <> "" Then
                MsgBox(msg)
                CancelButton_Click(sender, e)
                Exit Sub
            End If
            Dim UnitVal() As Object
            ReDim UnitVal(4)
            g_sFileName = g_oCivilApp.Path
            Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim oDb As Database = oDoc.Database
            Dim sName As String = oDoc.Name
            ' Default report path is the active drawing's folder, from Util.getDiretorio on the
            ' document name, plus a fixed file name; FileSelectionButton can replace it.
            g_reportFileName = Util.getDiretorio(sName) & "RelAlinhamentoHorizontalComplementar.xls"

            ' get the default station increment value
            DataExtractorAlinhamentoHorizontal.g_staInc = GetDefaultInc()

            ' initialize the label text.
            ReportFileNameEdit.Text = g_reportFileName

            'progressBar
            ProgressBar.Minimum = 0
            ' The progress bar stays hidden until Execute runs.
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            ' initialize column captions
            GetCaptions()

            'adicionar nome das colunas
            ListView.Columns.Add(sCaptionArr(0), 40, HorizontalAlignment.Left)
            ' The first column carries only the row check box: each ListViewItem is created with
            ' empty text, so FillGrid's five SubItems fall under columns 1 to 5, which is why
            ' stations live in SubItems(3) and SubItems(4).
            ListView.Columns.Add(sCaptionArr(1), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(2), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(3), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(4), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(5), 80, HorizontalAlignment.Left)
            FillGrid()

            'disable station edit boxes
            StartStaEdit.Enabled = False
            ' Station boxes stay disabled until a row is selected, since there is no alignment to
            ' validate against before that.
            EndStaEdit.Enabled = False
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Each row starts checked. Example: 2 siteless alignments and one site with 3 give rows 0-1
    ''' for the siteless ones and rows 2-4 for the site ones. The array is resized to upper bound 2,
    ''' then 5, so slot 5 stays Nothing.
    ''' </summary>
    Private Sub FillGrid()
        ' Check for number of Sites

        If g_oAeccDb.Sites.Count = 0 And g_oAeccDoc.AlignmentsSiteless.Count = 0 Then
            Exit Sub
        End If

        Dim alignCount As Long
        Dim nCount As Long = 0

        alignCount = g_oAeccDoc.AlignmentsSiteless.Count
        ' An upper bound of alignCount gives alignCount+1 slots; Preserve keeps any entries
        ' already stored.
        ReDim Preserve g_alignArr(alignCount)

        For Each oAlignment As AeccAlignment In g_oAeccDoc.AlignmentsSiteless
            Dim sStart, sEnd As String
            sStart = oAlignment.StationIndexIncrement

            Dim lvi As New ListViewItem
            lvi.SubItems.Add(oAlignment.Name)
            lvi.SubItems.Add(oAlignment.Description)
            ' Stations are stored as formatted station text; Execute later parses this text back,
            ' so the row text, not the alignment, defines the reported range.
            lvi.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
            lvi.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
            lvi.SubItems.Add(oAlignment.StationIndexIncrement)
            lvi.Checked = True
            ' Setting CheckBox1 raises CheckedChanged only when its state actually changes, which
            ' re-checks the rows added so far; they are already checked.
            CheckBox1.Checked = True

            g_alignArr(nCount) = oAlignment

            nCount = nCount + 1
            ListView.Items.Add(lvi)
        Next
        For Each oSite As AeccSite In g_oAeccDb.Sites
            alignCount = alignCount + oSite.Alignments.Count
            ' The array grows by this site's count before its alignments are stored, keeping
            ' earlier entries at their row indexes.
            ReDim Preserve g_alignArr(alignCount)

            For Each oAlignment As AeccAlignment In oSite.Alignments
                Dim lvi As New ListViewItem
                Dim sStart As String
                sStart = oAlignment.StationIndexIncrement
                lvi.SubItems.Add(oAlignment.Name)
                lvi.SubItems.Add(oAlignment.Description)
                lvi.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
                lvi.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
                lvi.SubItems.Add(oAlignment.StationIndexIncrement)
                lvi.Checked = True
                CheckBox1.Checked = True
                g_alignArr(nCount) = oAlignment
                nCount = nCount + 1

                ListView.Items.Add(lvi)
            Next
        Next

        If alignCount = 0 Then Exit Sub
    End Sub

    ''' <summary>
    ''' Six captions fill indexes 0 to 5, one per list view column, in the order the columns are
    ''' added on load.
    ''' </summary>
    Private Sub GetCaptions()
        ReDim sCaptionArr(6)
        sCaptionArr(0) = "Incluir"
        sCaptionArr(1) = "Nome"
        sCaptionArr(2) = "Descrição"
        sCaptionArr(3) = "Estaca Inicial"
        sCaptionArr(4) = "Estaca Final"
        sCaptionArr(5) = "Valor da Estaca"
    End Sub

    ''' <summary>
    ''' Returns 50 when General.GetUnitStr reports "Feet" and 25 for any other unit string; Execute
    ''' refuses to run if the stored increment is below 0.01.
    ''' </summary>
    Private Function GetDefaultInc() As Double
        Dim defaultVal As Double
        Dim currUnits As String = General.GetUnitStr()
        If currUnits = "Feet" Then
            defaultVal = 50

        Else 'only two cases
            defaultVal = 25
        End If
        GetDefaultInc = defaultVal
        Exit Function
    End Function

    ''' <summary>
    ''' Formats the raw station for display and parses it back, so bounds are compared on the same
    ''' text-to-number path the typed value takes.
    ''' </summary>
    Private Function GetRoundedStationVal _
    (ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) _
    As Double

        Dim staVal As String = Util.formataEstacaExibeAlinhHorizontal(oAlignment, rawVal)
        Dim newVal As Double = General.GetRawStation(staVal)
        GetRoundedStationVal = newVal
    End Function

    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            Dim hParent&

            hParent = 0
            Dim cHelpfile As String
            cHelpfile = General.getReportsHelpFile()
            ' Opens context help with no parent window (handle 0) and keeps the returned window
            ' handle in General.ReportsHH_hWnd.
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(hParent&, cHelpfile, General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            ' test for numeric or allowable edit key
            If (e.KeyChar = Chr(Keys.Back) = False) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And CStr(e.KeyChar) <> "+" And CStr(e.KeyChar) <> "-" Then
                Beep()
                e.Handled = Not Char.IsControl(e.KeyChar)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim lv As ListViewItem
            If ListView.SelectedItems.Count > 0 Then lv = ListView.SelectedItems(0)
            ' Without a selected alignment and row there is nothing to validate against, so the
            ' box is cleared.
            If g_oAlignment Is Nothing Or lv Is Nothing Then

                EndStaEdit.Text = ""
                Exit Sub
            End If

            Dim stationVal As Double
            Try
                ' Only AutoCAD runtime exceptions are caught here; on one, the previous end
                ' station is kept.
                stationVal = General.GetRawStation(EndStaEdit.Text)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                stationVal = g_EndStation
            End Try

            ' The end station must lie between the current start and the rounded alignment end.
            ' Example: with an alignment ending at 1000 and start 200, a typed 1100 or 150 is
            ' rejected and reset to 1000.
            If (stationVal > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment)) Or (stationVal < g_StartStation) Then
                MsgBox("The EndStation Value is out of range")
                stationVal = g_oAlignment.EndingStation
            End If
            g_EndStation = stationVal

            ' Reformatting the box raises EndStaEdit_TextChanged, which copies the validated text
            ' into the row's end-station column.
            EndStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, stationVal)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the selected row's end-station column in step with the box on every change, so Execute
    ''' reads whatever the box last held, even before lost-focus validation runs.
    ''' </summary>
    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Dim lv As ListViewItem
        If ListView.SelectedItems.Count > 0 Then lv = ListView.SelectedItems(0)
        If lv IsNot Nothing Then
            lv.SubItems(4).Text = EndStaEdit.Text

        End If
    End Sub


    ''' <summary>
    ''' Same key filter as the end-station box.
    ''' </summary>
    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        ' test for numeric or allowable edit key
        If (e.KeyChar = Chr(Keys.Back) = False) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And CStr(e.KeyChar) <> "+" And CStr(e.KeyChar) <> "-" Then
            Beep()
            e.Handled = Not Char.IsControl(e.KeyChar)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the end-station validator: the start station must be at least the rounded
    ''' alignment start and at most g_EndStation, otherwise it resets to the alignment's starting
    ''' station.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Dim lv As ListViewItem
            If ListView.SelectedItems.Count > 0 Then lv = ListView.SelectedItems(0)
            If g_oAlignment Is Nothing Or lv Is Nothing Then
                StartStaEdit.Text = ""
                Exit Sub
            End If

            Dim stationVal As Double
            Try
                stationVal = General.GetRawStation(StartStaEdit.Text)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                stationVal = g_StartStation
            End Try

            If (stationVal > g_EndStation) Or (stationVal < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment)) Then
                MsgBox("The StartStation Value is out of range")
                stationVal = g_oAlignment.StartingStation

            End If
            g_StartStation = stationVal

            StartStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, stationVal)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the start-station box into column 3 of the selected row on every change.
    ''' </summary>
    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim lv As ListViewItem
            If ListView.SelectedItems.Count > 0 Then lv = ListView.SelectedItems(0)
            If lv IsNot Nothing Then
                lv.SubItems(3).Text = StartStaEdit.Text
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus

    End Sub

    ''' <summary>
    ''' Also called from the license checks in Load and Execute to abandon the form; the shared
    ''' references are cleared before closing.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            g_oCivilApp = Nothing
            g_oAeccDoc = Nothing
            g_oAeccDb = Nothing
            g_oAlignment = Nothing
            Me.Close()
            Me.Dispose()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            Dim msg As String
            ' The license check is repeated before every report run.
            msg = Util.ChecaHardLock()
            If msg <> "" Then
                MsgBox(msg)
                CancelButton_Click(sender, e)
                Exit Sub
            End If

            Dim lvItem As ListViewItem
            Dim endStationVal, startStationVal As Double
            Dim lRetVal As Long
            Dim errMsg As String

            '** Check fields and make sure everything is valid **

            If ListView.Items.Count = 0 Then
                Exit Sub
            End If
            If DataExtractorAlinhamentoHorizontal.g_staInc < 0.01 Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If
            Dim nRecords, i As Integer
            'define the total Checked View Items
            For i = 0 To ListView.Items.Count - 1
                If ListView.Items(i).Checked Then
                    nRecords = nRecords + 1
                End If
            Next
            'defines the increment for the progress bar
            Dim incProgressBar As Single

            ' The header step sets the bar to 10 and the remaining 90 is shared by the checked
            ' rows. Example: 3 rows give 30 each, so the bar reads 10, 40, 70, 100.
            incProgressBar = 90 / nRecords

            ' enable the progress bar/lable and make visible
            progressBarLabel.Enabled = False
            progressBarLabel.Enabled = True
            progressBarLabel.Visible = True

            ProgressBar.Visible = True
            ' write headings
            errMsg = ReportWriter.WriteReportHeader(g_reportFileName, _
            "ALINHAMENTOHORIZONTALCOMPLEMENTAR", "")
            ' The header writer returns an empty string on success; any other text is an error
            ' message and ends the run.
            If errMsg <> "" Then
                MsgBox(errMsg)
                Exit Sub
            End If


            ProgressBar.Value = 10
            ' This value is passed to each append call, and the next call receives the number that
            ' call returned; it starts at 4.
            lRetVal = 4

            ' get the station data and write the report

            ' cycle through the list view control getting needed info from it
            For i = 0 To ListView.Items.Count - 1
                lvItem = ListView.Items(i)
                If lvItem.Checked Then
                    Dim oAlignment As AeccAlignment
                    ' Relies on the row index matching the array slot filled in FillGrid.
                    oAlignment = g_alignArr(lvItem.Index)
                    If oAlignment IsNot Nothing Then
                        ' get the station value
                        startStationVal = Util.valorEstaca(lvItem.SubItems(3).Text, oAlignment)
                        endStationVal = Util.valorEstaca(lvItem.SubItems(4).Text, oAlignment)

                        errMsg = ReportWriter.AppendReportAlinhamentoHorizontalComplementar( _
                                oAlignment, startStationVal, endStationVal, g_reportFileName, lRetVal)
                        ' A numeric return is the value for the next call; any other text is
                        ' treated as an error message and stops the run.
                        If IsNumeric(errMsg) Then
                            lRetVal = Convert.ToInt32(errMsg)
                        Else
                            MsgBox(errMsg)
                            Exit Sub
                        End If
                        ' ProgressBar rejects a Value above Maximum, so an accumulated increment
                        ' that would pass 100 is clamped.
                        If ProgressBar.Value + incProgressBar > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = ProgressBar.Value + incProgressBar
                        End If
                    End If 'alignment is not nothing

                End If 'Listview item is checked'
                Err.Number = 1
            Next
            ' The bar and label are hidden before the finished report is opened with
            ' General.OpenFileByDefaultBrowser.
            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            'do a shell execute on the report file
            General.OpenFileByDefaultBrowser(g_reportFileName)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        ' This event also fires when the selection is cleared; SelectedItems(0) then fails, and
        ' Resume Next skips those lines, so the boxes, bounds and g_oAlignment keep their previous
        ' values.
        On Error Resume Next
        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(3).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(4).Text
        ' Parsed raw stations become the bounds the lost-focus validators use for this row.
        g_StartStation = General.GetRawStation(StartStaEdit.Text)
        g_EndStation = General.GetRawStation(EndStaEdit.Text)
        g_oAlignment = g_alignArr(ListView.SelectedItems(0).Index)
    End Sub

    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Try
            Dim saveDlg As New SaveFileDialog
            With saveDlg
                .DefaultExt = "xls"
                .Title = "Select a XLS File"
                .Filter = "XLS Files|*.XLS"
                .FilterIndex = 1
                .ValidateNames = True
                .FileName = g_reportFileName

                ' The path chosen in the dialog replaces the report path and the displayed file
                ' name.
                If .ShowDialog <> 0 Then
                    g_reportFileName = saveDlg.FileName
                    ReportFileNameEdit.Text = g_reportFileName
                Else
                    Exit Sub
                End If

            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The master check box sets every row's check state to its own, in both directions.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            Dim i As Integer

            If CheckBox1.Checked Then
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items(i).Checked = True
                Next
            Else
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items(i).Checked = False
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
