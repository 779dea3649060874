' Presents the drawing's Civil 3D alignments as checkable rows, siteless ones first and then each
' site's, with start station, end station and station increment, and writes an incremental
' stationing report for the checked rows to an XLS file that is then opened in the default
' browser. Load checks the hard lock, sets the default report path beside the drawing and the
' default increment, builds the columns and calls FillGrid. Selecting a row loads its stations
' into the two edit boxes and sets g_oAlignment, g_StartStation and g_EndStation, which the
' LostFocus handlers use as bounds, and TextChanged copies edited text back into the row.
' ExecuteButton_Click then reads the stations from the row text, not from the fields, and appends
' each checked alignment to the report. The shared DLLC3DDLLCommands application, document and
' database references are read here and set to Nothing when the form closes.
Option Strict Off
Option Explicit On 

Imports Autodesk.AutoCAD.DatabaseServices

Imports Autodesk.AutoCAD.ApplicationServices
Imports System.IO
Imports Autodesk.AECC.Interop.Land
Imports C3DDLL.C3DDLL


Public Class frmHorizontalporEstaca

#Region "            Variable Declarations"
    ''' <summary>
    ''' Alignment of the currently selected row, set in ListView_SelectedIndexChanged; while it is
    ''' Nothing the LostFocus handlers only clear their edit box.
    ''' </summary>
    Private g_oAlignment As AeccAlignment
    ''' <summary>
    ''' Set during Load to the Civil application's Path.
    ''' </summary>
    Private g_sFileName As String
    ''' <summary>
    ''' Report target, defaulted in Load to RelHorizontalporEstaca.xls in the drawing's directory
    ''' and replaceable through FileSelectionButton_Click.
    ''' </summary>
    Private g_reportFileName As String
    ''' <summary>
    ''' Parsed start and end stations of the selected row; each serves as the other's bound during
    ''' LostFocus validation.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double

    'New Variable for HorizontalPorEstacaForm
    Private Const nIncludeIndex As Integer = 0
    ''' <summary>
    ''' Sub-item positions in each row: SubItems(0) is the row's own empty text, so the Name added
    ''' first lands at 1 and the increment lands at 5, which has no constant and is written as a
    ''' literal.
    ''' </summary>
    Private Const nNameIndex As Integer = 1
    Private Const nDescriptionIndex As Integer = 2
    Private Const nStationStartIndex As Integer = 3
    Private Const nStationEndIndex As Integer = 4
    Private Const nLastIndex As Integer = 4
    Private g_alignArr() As Object
    ''' <summary>
    ''' Column header texts filled by GetCaptions.
    ''' </summary>
    Private sCaptionArr() As String

#End Region

#Region "        Private Class Member Functions"

    ''' <summary>
    ''' Runs on every close, including the Me.Close in CancelButton_Click, so the shared references
    ''' end up Nothing however the form is dismissed.
    ''' </summary>
    Private Sub frmHorizontalporEstaca_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    Private Sub frmHorizontalporEstaca_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            Dim HardLockStr As String
            ' A non-empty string from ChecaHardLock is the message to show, and the form is
            ' cancelled before any Civil object is read.
            HardLockStr = ChecaHardLock()
            If HardLockStr <> "" Then
                MsgBox(HardLockStr)
                Call CancelButton_Click(sender, e)
                Exit Sub
            End If

            Dim infoArr(4) As Object
            Dim CaptionArr() As String

            ' The command that opened the form must already have set g_oCivilApp, g_oAeccDoc and
            ' g_oAeccDb; Load and FillGrid use them directly.
            g_sFileName = DLLC3DDLLCommands.g_oCivilApp.Path


            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

            Dim db As Database = doc.Database
            Dim DwgName As String = doc.Name

            g_reportFileName = getDiretorio(DwgName) & "RelHorizontalporEstaca.xls"

            'Initialize the station increment
            DataExtractorHorizontalPorEstaca.g_staInc = GetDefaultInc()
            ReportFileNameEdit.Text = g_reportFileName
            ' The bar stays hidden until ExecuteButton_Click shows it; the 0 to 100 range matches
            ' the 10 plus 90 split used there.
            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            'Initialize the list view 
            GetCaptions()
            ' Columns are added in the same order as the sub-items FillGrid adds, so the index
            ' constants address both the headers and the row cells.
            ListView.Columns.Add(sCaptionArr(nIncludeIndex), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(5), 80, HorizontalAlignment.Left)

            Call FillGrid()

            ' The edit boxes stay disabled until a row is selected, because their handlers need
            ' g_oAlignment and the selected row.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False

        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one row per alignment and fills g_alignArr in step with the row indexes. Siteless
    ''' rows format their stations with formataEstacaExibeHorizontalPorEstaca, while site rows use
    ''' GetStationStringWithEquations; both texts are later parsed back by valorEstaca.
    ''' </summary>
    Private Sub FillGrid()
        'Add Values to the control array (alignment)


        If ((DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0) And (DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0)) Then Exit Sub

        Dim nIndex As Long = 0
        Dim nNewSize As Long
        Dim oAlignment As AeccAlignment
        Dim site As AeccSite
        Dim sValue As String
        Dim ListVwItem As ListViewItem
        Dim ListVwItem2 As ListViewItem

        nNewSize = DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count

        ' g_alignArr is filled in the same order as the list rows (siteless alignments first, then
        ' each site's alignments), so a row's Index is also its slot here. ExecuteButton_Click
        ' and ListView_SelectedIndexChanged both rely on that. ReDim gives an upper bound, so
        ' there is always one spare slot: 2 siteless plus 3 site alignments end with bound 5, six
        ' slots, five used.
        ReDim Preserve g_alignArr(nNewSize)

        For Each oAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless

            sValue = oAlignment.StationIndexIncrement

            ListVwItem = New ListViewItem()
            ListVwItem.SubItems.Add(oAlignment.Name)
            ListVwItem.SubItems.Add(oAlignment.Description)
            ListVwItem.SubItems.Add(formataEstacaExibeHorizontalPorEstaca(oAlignment, oAlignment.StartingStation))
            ListVwItem.SubItems.Add(formataEstacaExibeHorizontalPorEstaca(oAlignment, oAlignment.EndingStation))
            ListVwItem.SubItems.Add(oAlignment.StationIndexIncrement)
            ' Every row starts checked. Setting CheckBox1 raises CheckBox1_CheckedChanged only
            ' when its value actually changes, so the check-all pass runs at most once per fill.
            ListVwItem.Checked = True
            CheckBox1.Checked = True
            g_alignArr(nIndex) = oAlignment
            nIndex += 1
            ListView.Items.Add(ListVwItem)
        Next

        For Each site In DLLC3DDLLCommands.g_oAeccDb.Sites

            ' The bound grows by each site's count before that site's alignments are stored, so
            ' nIndex stays within it.
            nNewSize += site.Alignments.Count

            ReDim Preserve g_alignArr(nNewSize)

            For Each oAlignment In site.Alignments

                ListVwItem2 = New ListViewItem()

                sValue = oAlignment.StationIndexIncrement

                ListVwItem2.SubItems.Add(oAlignment.Name)
                ListVwItem2.SubItems.Add(oAlignment.Description)
                ListVwItem2.SubItems.Add(oAlignment.GetStationStringWithEquations(oAlignment.StartingStation))
                ListVwItem2.SubItems.Add(oAlignment.GetStationStringWithEquations(oAlignment.EndingStation))
                ListVwItem2.SubItems.Add(oAlignment.StationIndexIncrement)
                ListVwItem2.Checked = True
                CheckBox1.Checked = True

                g_alignArr(nIndex) = oAlignment

                nIndex += 1

                ListView.Items.Add(ListVwItem2)

            Next

        Next

        If nNewSize = 0 Then Exit Sub

    End Sub

    Private Sub GetCaptions()
        ' A bound of 6 gives seven slots; indexes 0 to 5 are filled in the column order used in
        ' Load.
        ReDim sCaptionArr(6)
        sCaptionArr(0) = "Incluir"
        sCaptionArr(1) = "Nome"
        sCaptionArr(2) = "Descrição"
        sCaptionArr(3) = "Estaca Inicial"
        sCaptionArr(4) = "Estaca Final"
        sCaptionArr(5) = "Valor da Estaca"
    End Sub

    ''' <summary>
    ''' Returns 50 when GetUnitStr reports Feet and 25 for any other unit. The value becomes the
    ''' shared increment, which ExecuteButton_Click requires to be at least 0.01.
    ''' </summary>
    Private Function GetDefaultInc() As Double
        'This function returns a default station increment value according to the file distance unit
        Dim dftinc As Double

        If GetUnitStr() = "Feet" Then
            dftinc = 50
        Else
            dftinc = 25
        End If

        GetDefaultInc = dftinc

        Exit Function
    End Function

    ''' <summary>
    ''' Formats the station to display text and parses it back with valorEstaca, so the bound
    ''' compared in the LostFocus handlers is the value the text form yields rather than the raw
    ''' double.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double
        GetRoundedStationVal = valorEstaca(formataEstacaExibeHorizontalPorEstaca(oAlignment, rawVal), oAlignment)
    End Function

    Private Sub HelpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try

            Dim tempString As String
            Dim hParent As Long

            hParent = 0
            tempString = getReportsHelpFile()

            ' Opens the help topic for the incremental stationing report by context id and keeps
            ' the returned window handle in the shared ReportsHH_hWnd.
            ReportsHH_hWnd = ReportsHtmlHelp(hParent, tempString, HH_HELP_CONTEXT, IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)

        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            ' Beeps on characters other than digits, '.', '+', '-' and backspace, and sets
            ' e.Handled so a typed character is dropped.
            If Not (e.KeyChar = ChrW(Keys.Back)) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And Not (e.KeyChar = "."c) And Not (e.KeyChar = "+") And Not (e.KeyChar = "-") Then
                Beep()
                ' Control characters other than backspace, such as Enter, still beep, but they are
                ' not dropped because IsControl leaves Handled False.
                e.Handled = Not Char.IsControl(e.KeyChar)
            End If
        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the typed end station when focus leaves the box and rewrites it in display format.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim CurItem As ListViewItem
            ' CurItem stays Nothing when no row is selected, which sends the method to the
            ' clearing branch.
            If ListView.SelectedItems.Count > 0 Then CurItem = ListView.SelectedItems(0)

            If g_oAlignment Is Nothing Or CurItem Is Nothing Then
                EndStaEdit.Text = ""
                Exit Sub
            End If

            Dim EndStation As Double

            Try
                ' A parse failure raised as an AutoCAD exception keeps the previous g_EndStation;
                ' other exception types are not caught here.
                EndStation = valorEstaca(EndStaEdit.Text, g_oAlignment)
            Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                EndStation = g_EndStation
            End Try

            ' The end must lie between the current g_StartStation and the alignment end from
            ' GetRoundedStationVal. For example, with start 100 and end bound 500, entering 50 or
            ' 600 resets the value to the alignment's EndingStation.
            If EndStation > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment) Or EndStation < g_StartStation Then
                MsgBox("The EndStation Value is out of range")
                EndStation = g_oAlignment.EndingStation
            End If

            g_EndStation = (EndStation)
            ' Rewriting the text raises EndStaEdit_TextChanged, which copies the formatted value
            ' into the row's end-station cell.
            EndStaEdit.Text = formataEstacaExibeHorizontalPorEstaca(g_oAlignment, EndStation)


        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the box into the selected row. ExecuteButton_Click reads stations from these cells,
    ''' so this is how edits reach the report.
    ''' </summary>
    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Try
            Dim CurItem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then CurItem = ListView.SelectedItems(0)

            If Not CurItem Is Nothing Then
                CurItem.SubItems(nStationEndIndex).Text = EndStaEdit.Text
            End If
        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        Try
            ' Applies the same filter as EndStaEdit_KeyPress to the start box.
            If Not (e.KeyChar = ChrW(Keys.Back)) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And Not (e.KeyChar = "."c) And Not (e.KeyChar = "+") And Not (e.KeyChar = "-") Then
                Beep()
                e.Handled = Not Char.IsControl(e.KeyChar)
            End If

        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of EndStaEdit_LostFocus for the start box.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Dim CurItem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then CurItem = ListView.SelectedItems(0)
            If g_oAlignment Is Nothing Or CurItem Is Nothing Then
                StartStaEdit.Text = ""
                Exit Sub
            End If

            Dim StartStation As Double

            Try
                StartStation = valorEstaca(StartStaEdit.Text, g_oAlignment)
            Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                StartStation = g_StartStation
            End Try

            ' The start must lie between the alignment start from GetRoundedStationVal and the
            ' current g_EndStation; a value out of range resets to the raw StartingStation.
            If StartStation > g_EndStation Or StartStation < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment) Then
                MsgBox("The StartStation Value is out of range")
                StartStation = g_oAlignment.StartingStation
            End If

            g_StartStation = (StartStation)
            ' Rewriting the text raises StartStaEdit_TextChanged, which stores the formatted value
            ' in the row's start-station cell.
            StartStaEdit.Text = formataEstacaExibeHorizontalPorEstaca(g_oAlignment, (StartStation))

        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim CurItem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then CurItem = ListView.SelectedItems(0)

            If Not CurItem Is Nothing Then
                CurItem.SubItems(nStationStartIndex).Text = StartStaEdit.Text
            End If

        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)

        End Try
    End Sub


    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus

    End Sub

    ''' <summary>
    ''' Also called from Load and ExecuteButton_Click when the hard-lock check fails. Close raises
    ''' FormClosed, which clears the same references again.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
            Me.Close()
            Me.Dispose()

        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the report header, then appends each checked row's alignment between the stations in
    ''' its cells, advancing the progress bar, and opens the file when all rows are done.
    ''' </summary>
    Private Sub ExecuteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            Dim HardLockStr As String
            HardLockStr = ChecaHardLock()
            If HardLockStr <> "" Then
                MsgBox(HardLockStr)
                Call CancelButton_Click(sender, e)
                Exit Sub
            End If

            Dim Count As Integer
            Dim FirstItem As ListViewItem
            Dim curItem As ListViewItem
            Dim res As String
            Dim StartStation As Double
            Dim EndStation As Double
            Dim LastID As Long
            Dim status As String
            Dim oAlignment As AeccAlignment
            Dim progress As Single
            Dim i As Integer

            ' With no rows there is nothing to report, and no file is touched.
            If ListView.Items.Count = 0 Then Exit Sub

            'Initialize the progress bar
            Dim condition As Boolean
            ' The shared increment set in Load is rejected below 0.01 before any file is written.
            If DataExtractorHorizontalPorEstaca.g_staInc < 0.01 Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If

            For i = 0 To ListView.Items.Count - 1
                condition = ListView.Items.Item(i).Checked()
                If (condition) Then
                    Count = Count + 1
                End If
            Next

            ' The first 10 points go to the header and the remaining 90 are split evenly among
            ' checked rows, with the value clamped at 100. With 3 checked rows, each adds 30,
            ' giving 10, 40, 70 and 100.
            progress = 90 / Count

            progressBarLabel.Enabled = False
            progressBarLabel.Enabled = True
            progressBarLabel.Visible = True

            ProgressBar.Visible = True

            ' A non-empty return is an error message, and the run stops before any alignment is
            ' appended.
            res = WriteReportHeader(g_reportFileName, "HORIZONTALPORESTACA", "")
            If res <> "" Then
                MsgBox(res)
                Exit Sub
            End If
            ProgressBar.Value = 10

            ' LastID is handed to each append call and replaced by the number that call returns,
            ' so each call receives the previous call's result.
            LastID = 4
            For i = 0 To ListView.Items.Count - 1
                curItem = ListView.Items.Item(i)
                If curItem.Checked Then
                    oAlignment = g_alignArr(curItem.Index)
                    If Not oAlignment Is Nothing Then

                        ' Stations come from the row's cell text, which holds either the FillGrid
                        ' value or the last edit mirrored by the TextChanged handlers.
                        StartStation = valorEstaca(curItem.SubItems(nStationStartIndex).Text, oAlignment)
                        EndStation = valorEstaca(curItem.SubItems(nStationEndIndex).Text, oAlignment)

                        status = AppendReportHorizontalPorEstaca(oAlignment, StartStation, EndStation, g_reportFileName, LastID)

                        ' A numeric status becomes the next LastID; any other status is shown as
                        ' an error message and ends the run.
                        If IsNumeric(status) Then
                            LastID = Convert.ToInt32(status)
                        Else
                            MsgBox(status)
                            Exit Sub
                        End If

                        'Call progressbar.
                        If ProgressBar.Value + progress > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = ProgressBar.Value + progress
                        End If
                    End If
                End If
                Err().Number = 1
            Next i
            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False
            ' Opens the finished report with the system's default handler.
            OpenFileByDefaultBrowser(g_reportFileName)

        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected row into the edit boxes and the form's state. Setting the texts raises
    ''' the TextChanged handlers, which write the same text back to the row. When the selection
    ''' becomes empty, SelectedItems(0) fails on each following line and On Error Resume Next skips
    ''' it, so the stored alignment and stations keep their previous values.
    ''' </summary>
    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        On Error Resume Next
        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationEndIndex).Text

        g_StartStation = valorEstaca(StartStaEdit.Text, g_alignArr(ListView.SelectedItems(0).Index))
        g_EndStation = valorEstaca(EndStaEdit.Text, g_alignArr(ListView.SelectedItems(0).Index))

        ' g_oAlignment is assigned last; the LostFocus handlers validate against it and against
        ' the two stations set above.
        g_oAlignment = g_alignArr(ListView.SelectedItems(0).Index)
    End Sub

    ''' <summary>
    ''' Lets the user pick the report path; the chosen name replaces g_reportFileName, which
    ''' ExecuteButton_Click writes to.
    ''' </summary>
    Private Sub FileSelectionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Dim fileDialog As System.Windows.Forms.SaveFileDialog
        Dim Status As Long

        Try
            fileDialog = New System.Windows.Forms.SaveFileDialog

            With fileDialog
                ' DefaultExt adds .xls when the typed name has no extension.
                .DefaultExt = "xls"
                .Title = "Select a XLS File"
                .Filter = "XLS Files|*.XLS"
                .FilterIndex = 1
                .ValidateNames = True
                .FileName = g_reportFileName
                Status = .ShowDialog()

                If Status Then
                    g_reportFileName = fileDialog.FileName
                    ReportFileNameEdit.Text = g_reportFileName
                Else
                    Exit Sub
                End If
            End With
        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Check-all box: checking or unchecking it sets every row to the same state, overriding
    ''' individual choices.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Dim i As Integer

        Try
            If CheckBox1.Checked = True Then

                For i = 0 To ListView.Items.Count - 1
                    ListView.Items(i).Checked = True
                Next

            Else

                For i = 0 To ListView.Items.Count - 1
                    ListView.Items(i).Checked = False
                Next

            End If
        Catch ExceptionErr As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ExceptionErr.Message)
        End Try

    End Sub

#End Region

End Class
