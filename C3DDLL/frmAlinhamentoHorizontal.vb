' Lists every horizontal alignment in the current Civil 3D drawing, lets the user narrow each
' one's station range, and writes the checked ones to a spreadsheet report. FillGrid loads the
' rows and a parallel array of alignment objects, matched to rows by position. Selecting a row
' loads its stations into two edit boxes, whose changes are checked on leaving and copied back
' into the row. ExecuteButton_Click then reads the stations back from the rows, not from the
' boxes, and hands them to ReportWriter. The shared application, document and database globals in
' DLLC3DDLLCommands must be set before the form loads, and closing the form clears them.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AECC.Interop.Land
Imports System.Runtime.InteropServices
Imports C3DDLL.C3DDLL

Public Class frmAlinhamentoHorizontal
    ''' <summary>
    ''' Alignment of the selected row; the station edit handlers check input against it and do
    ''' nothing while it is Nothing.
    ''' </summary>
    Dim g_oAlignment As AeccAlignment
    Dim g_sFileName As String
    Dim g_reportFileName As String
    ''' <summary>
    ''' Start and end of the selected row as numbers, so each bound can be checked against the other
    ''' when either box loses focus.
    ''' </summary>
    Dim g_StartStation As Double
    Dim g_EndStation As Double

    ''' <summary>
    ''' Positions of the column captions in sCaptionArr; the station increment caption sits one past
    ''' nStationEndIndex.
    ''' </summary>
    Const nIncludeIndex As Integer = 0
    Const nNameIndex As Integer = 1
    Const nDescriptionIndex As Integer = 2
    Const nStationStartIndex As Integer = 3
    Const nStationEndIndex As Integer = 4
    Const nLastIndex As Integer = 4
    ''' <summary>
    ''' Alignment objects stored in the same order as the ListView rows, so a row's Index selects
    ''' its alignment.
    ''' </summary>
    Dim g_alignArr() As Object
    Dim sCaptionArr() As String
    Private Sub frmAlinhamentoHorizontal_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' These shared globals are cleared on every close, so the caller must set them again
            ' before the form is shown next time.
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try
    End Sub

    Private Sub frmAlinhamentoHorizontal_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim oDoc, sDocName As String
            Dim oDb As Database
            Dim oCurDoc As Document
            Dim o(4) As Object

            ' Reads the Path of the shared Civil application, so that global must already be set
            ' or this line fails.
            g_sFileName = DLLC3DDLLCommands.g_oCivilApp.Path
            oCurDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oDb = oCurDoc.Database
            sDocName = oCurDoc.Name
            ' The default report goes in the drawing's own folder under a fixed name, and the user
            ' may change it with FileSelectionButton.
            g_reportFileName = Util.getDiretorio(sDocName) & "RelAlinhamentoHorizontal.xls"
            ' The default increment is handed to the extractor class; ExecuteButton_Click refuses
            ' to run if that value is below 0.01.
            DataExtractorAlinhamentoHorizontal.g_staInc = GetDefaultInc()


            ReportFileNameEdit.Text = g_reportFileName
            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False
            GetCaptions()

            ListView.Columns.Add(sCaptionArr(nIncludeIndex), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)
            ' Six columns in all; the last one shows each alignment's station increment.
            ListView.Columns.Add(sCaptionArr(nStationEndIndex + 1), 80, HorizontalAlignment.Left)


            FillGrid()
            ' The station boxes stay disabled until a row is selected, because they edit that
            ' row's values.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False

        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row per alignment, siteless ones first and then each site's, with g_alignArr filled
    ''' in the same order so row index and array index agree.
    ''' </summary>
    Private Sub FillGrid()
        Dim sStr As String
        Dim oListItem As ListViewItem
        Dim oSite As AeccSite
        Dim oAlignment As AeccAlignment
        Dim lCnt As Long = 0

        ' With no sites and no siteless alignments there is nothing to list, so the grid stays
        ' empty.
        If (DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0) Then
            Exit Sub
        End If

        Dim i As Long
        Dim lTotalAlign As Long = DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count

        i = 0
        ' ReDim with the count as upper bound leaves one spare slot at the end; rows use indices 0
        ' to count-1.
        ReDim Preserve g_alignArr(lTotalAlign)

        For Each oAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
            sStr = oAlignment.StationIndexIncrement
            ' The new item has no text of its own, so it is SubItems(0); the adds below become
            ' SubItems 1 to 5, which makes start station 3 and end station 4.
            oListItem = New ListViewItem()
            oListItem.SubItems.Add(oAlignment.Name)

            oListItem.SubItems.Add(oAlignment.Description)
            oListItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
            oListItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
            oListItem.SubItems.Add(oAlignment.StationIndexIncrement)

            oListItem.Checked = True
            ' Setting the master checkbox raises CheckBox1_CheckedChanged, which checks every row
            ' already in the list.
            CheckBox1.Checked = True
            g_alignArr(i) = oAlignment
            i = i + 1

            ListView.Items.Add(oListItem)

        Next

        For Each oSite In DLLC3DDLLCommands.g_oAeccDb.Sites
            lTotalAlign = lTotalAlign + oSite.Alignments.Count
            ' The array grows by each site's alignment count before that site's rows are added, so
            ' i never passes its upper bound.
            ReDim Preserve g_alignArr(lTotalAlign)
            For Each oAlignment In oSite.Alignments
                oListItem = New ListViewItem()
                sStr = oAlignment.StationIndexIncrement
                oListItem.SubItems.Add(oAlignment.Name)
                oListItem.SubItems.Add(oAlignment.Description)

                oListItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
                oListItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
                oListItem.SubItems.Add(oAlignment.StationIndexIncrement)


                oListItem.Checked = True
                CheckBox1.Checked = True

                g_alignArr(i) = oAlignment
                i = i + 1

                ListView.Items.Add(oListItem)
            Next
        Next
        If (lTotalAlign = 0) Then
            Exit Sub
        End If


    End Sub

    Private Sub GetCaptions()
        ' Indices 0 to 6 are allocated; the six captions use 0 to 5.
        ReDim sCaptionArr(nLastIndex + 2)
        sCaptionArr(nIncludeIndex) = "Incluir"
        sCaptionArr(nNameIndex) = "Nome"
        sCaptionArr(nDescriptionIndex) = "Descrição"
        sCaptionArr(nStationStartIndex) = "Estaca Inicial"
        sCaptionArr(nStationEndIndex) = "Estaca Final"
        sCaptionArr(nStationEndIndex + 1) = "Valor da Estaca"

    End Sub

    Private Function GetDefaultInc() As Double
        Dim dStationIncrement As Double
        Dim sUnits As String

        sUnits = General.GetUnitStr()
        ' A unit string of "Feet" gives an increment of 50, and any other unit gives 25.
        If sUnits = "Feet" Then
            dStationIncrement = 50.0#

        Else
            dStationIncrement = 25.0#
        End If

        Return dStationIncrement
    End Function
    ''' <summary>
    ''' Formats the value the way the boxes show it and parses it back, so bounds are compared at
    ''' the precision the user sees.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double
        Dim roundedVal As Double

        roundedVal = Util.valorEstaca(Util.formataEstacaExibeAlinhHorizontal(oAlignment, rawVal), oAlignment)
        Return roundedVal
    End Function

    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Dim hHelpWnd As Long
        Dim sTopic As String

        Try

            hHelpWnd = 0
            sTopic = General.getReportsHelpFile()

            ' Opens the compiled help at the incremental stationing report topic, with no parent
            ' window handle.
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(hHelpWnd, sTopic, General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)

        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        ' Only allows the input can be a number or '.',because for station data
        Try
            ' Backspace is always accepted, so the user can delete characters.
            If e.KeyChar <> ControlChars.Back Then
                ' Any other key beeps, and a typed character is dropped, so it never reaches the
                ' box.
                If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                    Beep()
                    e.Handled = Not Char.IsControl(e.KeyChar)
                End If
            End If

        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try
    End Sub


    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        'this is a check at run time to validate the input data
        Try
            Dim oListItem As ListViewItem

            ' Without a selected row, or before any alignment was picked, the box is cleared and
            ' nothing is stored.
            If ListView.SelectedItems.Count > 0 Then oListItem = ListView.SelectedItems(0)
            If (g_oAlignment Is Nothing Or oListItem Is Nothing) Then

                EndStaEdit.Text = ""
                Exit Sub
            End If


            Dim dTempVal As Double
            Try
                ' If parsing raises an AutoCAD exception, the last accepted end station is kept
                ' instead.
                dTempVal = Util.valorEstaca(EndStaEdit.Text, g_oAlignment)
            Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                dTempVal = g_EndStation
                Exit Try
            End Try

            ' The end must lie between the current start and the alignment's rounded end; outside
            ' that range it resets to the alignment's real ending station.
            If dTempVal > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment) Or dTempVal < g_StartStation Then
                MsgBox("The EndStation Value is out of range")
                dTempVal = g_oAlignment.EndingStation
            End If

            g_EndStation = dTempVal

            ' Rewriting the text raises EndStaEdit_TextChanged, which copies the formatted value
            ' into the selected row.
            EndStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, dTempVal)

        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Dim oListItem As ListViewItem

        If ListView.SelectedItems.Count > 0 Then oListItem = ListView.SelectedItems(0)
        If Not (oListItem Is Nothing) Then
            ' Column 4 holds the end station, which ExecuteButton_Click reads when it writes the
            ' report.
            oListItem.SubItems.Item(4).Text = EndStaEdit.Text
        End If

    End Sub

    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        ' Only allows the input can be a number or '.',because for station data

        If e.KeyChar <> ControlChars.Back Then
            ' Any other key beeps, and a typed character is dropped, so it never reaches the
            ' box.
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                Beep()
                e.Handled = Not Char.IsControl(e.KeyChar)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirrors EndStaEdit_LostFocus: parse, check the range, store in g_StartStation and reformat
    ''' the box.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        'this is a check at run time to validate the input data
        Try
            Dim oListItem As ListViewItem

            If ListView.SelectedItems.Count > 0 Then oListItem = ListView.SelectedItems(0)
            If (g_oAlignment Is Nothing Or oListItem Is Nothing) Then

                StartStaEdit.Text = ""
                Exit Sub
            End If


            Dim dTempVal As Double
            Try
                dTempVal = Util.valorEstaca(StartStaEdit.Text, g_oAlignment)
            Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                dTempVal = g_StartStation
                Exit Try
            End Try

            ' The start may not exceed the current end or fall before the alignment's rounded
            ' start; outside that range it resets to the alignment's real starting station.
            If dTempVal > g_EndStation Or dTempVal < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment) Then
                MsgBox("The StartStation Value is out of range")
                dTempVal = g_oAlignment.StartingStation
            End If

            g_StartStation = dTempVal
            StartStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, dTempVal)

        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try

    End Sub

    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim oListItem As ListViewItem


            If ListView.SelectedItems.Count > 0 Then oListItem = ListView.SelectedItems(0)
            If Not (oListItem Is Nothing) Then
                ' Column 3 holds the start station read at report time.
                oListItem.SubItems.Item(3).Text = StartStaEdit.Text
            End If
        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus

    End Sub


    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            ' Same cleanup as FormClosed, done before Close so it runs even if closing is
            ' interrupted.
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
            Me.Close()
            Me.Dispose()
        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            Dim i, lItemCnt As Integer
            Dim oListItem As ListViewItem
            Dim sResult As String
            Dim dStartStation, dEndStation As Double
            Dim iCurRecord As Long
            Dim sLockRes As String
            lItemCnt = 0

            'checar o lock 
            sLockRes = Util.ChecaHardLock()
            If sLockRes <> "" Then
                MsgBox(sLockRes)
                CancelButton_Click(sender, e)
                Exit Sub
            End If

            If ListView.Items.Count = 0 Then
                Exit Sub
            End If


            If DataExtractorAlinhamentoHorizontal.g_staInc < 0.01 Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If

            ' Counts the checked rows so the progress steps can be sized.
            For i = 0 To ListView.Items.Count - 1
                If ListView.Items(i).Checked = True Then lItemCnt = lItemCnt + 1
            Next

            ' The last 90 percent of the bar is shared among the checked alignments; with 3
            ' checked, each adds 30, giving 10, 40, 70 and 100.
            Dim fCrement As Single = 90.0 / CDbl(lItemCnt)

            progressBarLabel.Enabled = False
            progressBarLabel.Enabled = True
            progressBarLabel.Visible = True
            ProgressBar.Visible = True

            'call function
            sResult = ReportWriter.WriteReportHeader(g_reportFileName, "ALINHAMENTOHORIZONTAL", "")
            If sResult <> "" Then
                MsgBox(sResult)
                Exit Sub
            End If
            ProgressBar.Value = 10

            iCurRecord = 4 'os tres primeiros sao labels e cabecalhos
            For i = 0 To ListView.Items.Count - 1

                oListItem = ListView.Items(i)

                If oListItem.Checked = True Then

                    ' The row's position finds its alignment in g_alignArr, which relies on the
                    ' rows keeping FillGrid's order.
                    Dim oAlignSta As AeccAlignment = g_alignArr(oListItem.Index)

                    If Not (oAlignSta Is Nothing) Then
                        ' The stations come from the row cells, so unselected rows use the full
                        ' range FillGrid gave them and edited rows use the user's values.
                        dStartStation = Util.valorEstaca(oListItem.SubItems(3).Text, oAlignSta)
                        dEndStation = Util.valorEstaca(oListItem.SubItems(4).Text, oAlignSta)

                        ' ReportWriter returns the next free row as a numeric string, or an error
                        ' message, which stops the run.
                        sResult = ReportWriter.AppendReportAlinhamentoHorizontal(oAlignSta, dStartStation, dEndStation, g_reportFileName, iCurRecord)

                        If IsNumeric(sResult) Then
                            iCurRecord = Convert.ToInt32(sResult)
                        Else
                            MsgBox(sResult)
                            Exit Sub
                        End If

                        ' Caps the bar at 100, since rounding the per-item step can push the total
                        ' past the maximum.
                        If ProgressBar.Value + fCrement > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = ProgressBar.Value + fCrement
                        End If
                    End If
                End If

                Err.Number = 1
            Next
            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            ' The finished file is opened with the default associated program.
            General.OpenFileByDefaultBrowser(g_reportFileName)
        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try

    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        ' When the selection is cleared, SelectedItems(0) fails; Resume Next skips each failing
        ' statement, so the previous values stay in place.
        On Error Resume Next
        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True
        ' Setting the box text raises the TextChanged handlers, which write the same text back
        ' into the row.
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(3).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(4).Text


        ' The alignment is picked by row index before parsing, because valorEstaca needs it to
        ' read the station text.
        g_oAlignment = g_alignArr(ListView.SelectedItems(0).Index)
        g_StartStation = Util.valorEstaca(StartStaEdit.Text, g_oAlignment)
        g_EndStation = Util.valorEstaca(EndStaEdit.Text, g_oAlignment)

    End Sub


    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Dim fileSelection As SaveFileDialog
        Dim result As System.Windows.Forms.DialogResult
        Const szDefaultExt As String = "xls"
        Const szTitle As String = "Select a XLS File"
        Const szFilter As String = "XLS Files|*.XLS"
        Const iFilterIndex As Integer = 1
        Const bCheckExists As Boolean = True

        Try
            fileSelection = New SaveFileDialog
            With fileSelection
                .DefaultExt = szDefaultExt
                .Title = szTitle
                .Filter = szFilter
                .FilterIndex = iFilterIndex
                .ValidateNames = bCheckExists
                .FileName = g_reportFileName
                result = .ShowDialog()
                ' The chosen name replaces the report path and is shown in the text box;
                ' ExecuteButton_Click writes to this path.
                If result <> System.Windows.Forms.DialogResult.None Then
                    g_reportFileName = fileSelection.FileName
                    ReportFileNameEdit.Text = g_reportFileName

                Else
                    Exit Sub
                End If
            End With

        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Dim icnt As Integer
        Try
            ' Checking or clearing the master box applies the same state to every row, which
            ' decides which alignments ExecuteButton_Click writes.
            If CheckBox1.Checked Then
                For icnt = 0 To ListView.Items.Count - 1
                    ListView.Items(icnt).Checked = True
                Next icnt
            Else
                For icnt = 0 To ListView.Items.Count - 1
                    ListView.Items(icnt).Checked = False
                Next icnt
            End If
        Catch objUserBreak As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(objUserBreak.Message)
        End Try
    End Sub
End Class
