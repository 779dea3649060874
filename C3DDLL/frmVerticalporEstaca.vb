' Lists every finished-ground profile from the drawing's siteless and site alignments in a
' checkable list, then writes a spreadsheet report for the checked ones over a chosen station
' range. Load checks the hard lock, sets the default report path and station increment, builds the
' columns and calls FillGrid, which keeps g_profileArr index-aligned with the list rows. Selecting
' a row loads its profile and bounds into the two station edits. Leaving an edit validates the
' typed station, and TextChanged writes the text back into the row. ExecuteButton_Click reads each
' checked row's station text, converts it with valorEstacaV and appends the rows through
' ReportWriter. Closing or cancelling clears the shared Civil 3D references held in
' DLLC3DDLLCommands.
Imports C3DDLL.C3DDLL
Imports AECC = Autodesk.AECC.Interop.Land
Imports AutoCAD = Autodesk.AutoCAD

Public Class frmVerticalporEstaca
    ' Global variable ' 

    Dim g_oProfile As AECC.AeccProfile
    ''' <summary>
    ''' Numeric start and end of the selected row's range, parsed from its station text. Each
    ''' LostFocus handler checks its own bound against the other, so the start may not pass the end.
    ''' </summary>
    Dim g_StartStation As Double
    Dim g_EndStation As Double
    Dim g_sFileName As String
    ''' <summary>
    ''' Path that ExecuteButton_Click writes and then opens; set in Load and replaceable from
    ''' FileSelectionButton_Click.
    ''' </summary>
    Dim g_reportFileName As String  'Default report file name

    ''' <summary>
    ''' Column positions in the list view, also used as SubItems indexes. Column 0 is the item's own
    ''' text and checkbox, so the subitems added after it land at 1 to 5. nLastIndex and
    ''' nAlignNameIndex share the value 5.
    ''' </summary>
    Const nIncludeIndex As Integer = 0
    Const nNameIndex As Integer = 1
    Const nDescriptionIndex As Integer = 2
    Const nStationStartIndex As Integer = 3
    Const nStationEndIndex As Integer = 4
    Const nLastIndex As Integer = 5
    Const nAlignNameIndex As Integer = 5

    ''' <summary>
    ''' Profiles stored at the same index as their list row, so lvwItem.Index or the selected item's
    ''' Index finds the profile behind a row.
    ''' </summary>
    Dim g_profileArr() As Object
    Dim sCaptionArr() As String

    ''' <summary>
    ''' Runs on every close, including the Close call from CancelButton_Click. The shared document
    ''' references are cleared, so they must be set again before FillGrid can read them.
    ''' </summary>
    Private Sub frmVerticalporEstaca_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Close the dialog
        Try
            ' dispose global variables to zero
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oProfile = Nothing
        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub frmVerticalporEstaca_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim errCode As String
        Dim profileArr As Object
        Dim acadDb As Autodesk.AutoCAD.DatabaseServices.Database
        Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document

        Try
            ' The license check comes first; a non-empty message is shown and CancelButton_Click
            ' closes the form before anything reads the drawing.
            errCode = Util.ChecaHardLock()
            If errCode <> "" Then
                MsgBox(errCode)
                CancelButton_Click(sender, e)
                Exit Sub
            End If

            ' Initialize entity information array and station array ' 
            ReDim profileArr(5)

            ' Get the active document and database ' 
            acadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            acadDb = acadDoc.Database
            ' The default report is named RelVerticalporEstaca.xls and placed in the folder path
            ' Util.getDiretorio returns for the document name.
            Dim docName As String = acadDoc.Name

            ' Define report file name and file handle ' 
            g_reportFileName = Util.getDiretorio(docName) & "RelVerticalporEstaca.xls"

            ' Get default station increment 
            DataExtractorVerticalPorEstaca.g_staInc = GetDefaultInc()

            ' Set report file name edit ' 
            ReportFileNameEdit.Text = g_reportFileName

            ' Initialize the progress based on the number of Alignments before reporting 
            ProgressBar.Minimum = 0
            ' The progress bar stays hidden until a report runs; ExecuteButton_Click fills it from
            ' 10 to 100.
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            ' Get table caption ' 
            GetCaptions()

            ' Initialize table caption ' 
            ListView.Columns.Add(sCaptionArr(nIncludeIndex), 40, HorizontalAlignment.Left)
            ' Columns are added in index order so each caption sits over the subitem at the same
            ' position; GetCaptions must have run first.
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nAlignNameIndex), 80, HorizontalAlignment.Left)

            FillGrid()

            ' Disable station value edit box 
            StartStaEdit.Enabled = False
            ' The station edits stay disabled until a row is selected;
            ' ListView_SelectedIndexChanged enables them and loads g_oProfile.
            EndStaEdit.Enabled = False

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Walks the siteless alignments first, then every site's alignments, adding a checked row only
    ''' for finished-ground profiles. g_profileArr grows by each alignment's total profile count, so
    ''' it can hold more slots than there are rows. Example: an alignment with 3 profiles, one of
    ''' them finished ground, resizes the array to slots 0 to 3, fills slot 0 and leaves cont at 1.
    ''' </summary>
    Private Sub FillGrid()

        If DLLC3DDLLCommands.g_oAeccDb.Sites Is Nothing And DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0 Then
            Exit Sub
        End If

        Dim count As Long = 0
        Dim cont As Long = 0
        Dim oProfile As AECC.AeccProfile
        Dim oSite As AECC.AeccSite
        Dim oAlignment As AECC.AeccAlignment

        For Each oAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
            Dim sProfileName As String
            Dim sProfileDesc As String
            Dim dpStartSta As Double
            Dim dpEndSta As Double
            Dim sAlignName As String
            Dim sIncrement As String

            count = count + oAlignment.Profiles.Count
            ReDim Preserve g_profileArr(count)

            For Each oProfile In oAlignment.Profiles
                If oProfile.Type = AECC.AeccProfileType.aeccFinishedGround Then
                    ' Get the annotation increment for this alignment ' 
                    sIncrement = oAlignment.StationIndexIncrement

                    ' A new ListViewItem already holds one subitem, its empty text under the
                    ' include column, so the five added below fill columns 1 to 5.
                    Dim lvwSite As New System.Windows.Forms.ListViewItem

                    lvwSite.SubItems.Add(oProfile.Name)
                    lvwSite.SubItems.Add(oProfile.Description)

                    ' The station columns hold formatted text with station equations applied.
                    ' Every later read parses this text back through valorEstacaV, so the row
                    ' text, not the profile, defines the reported range.
                    lvwSite.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.StartingStation))
                    lvwSite.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.EndingStation))

                    lvwSite.SubItems.Add(oProfile.Alignment.Name)

                    lvwSite.Checked = True
                    ListView.Items.Add(lvwSite)
                    ' Setting CheckBox1 fires CheckBox1_CheckedChanged, which checks every row;
                    ' the rows are already checked here, so the master box simply stays ticked.
                    CheckBox1.Checked = True

                    ' cont equals the index this row received in ListView.Items, because rows are
                    ' added in the same order and the list starts empty.
                    g_profileArr(cont) = oProfile

                    cont = cont + 1

                End If

            Next

        Next

        ' Site alignments are appended after the siteless ones, continuing both count and cont, so
        ' the index pairing holds across both loops.
        For Each oSite In DLLC3DDLLCommands.g_oAeccDb.Sites
            For Each oAlignment In oSite.Alignments
                count = count + oAlignment.Profiles.Count
                ReDim Preserve g_profileArr(count)
                For Each oProfile In oAlignment.Profiles
                    If oProfile.Type = AECC.AeccProfileType.aeccFinishedGround Then
                        Dim lvwSite As New System.Windows.Forms.ListViewItem
                        Dim sAlignName As String
                        ' Get the annotation increment for this alignment ' 
                        Dim sIncrement As String
                        sIncrement = oAlignment.StationIndexIncrement

                        ' Insert the profile in the table ' 
                        lvwSite.SubItems.Add(oProfile.Name)
                        lvwSite.SubItems.Add(oProfile.Description)

                        lvwSite.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.StartingStation))
                        lvwSite.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.EndingStation))

                        lvwSite.SubItems.Add(oProfile.Alignment.Name)

                        lvwSite.Checked = True
                        ListView.Items.Add(lvwSite)
                        CheckBox1.Checked = True

                        g_profileArr(cont) = oProfile
                        cont = cont + 1

                    End If
                Next
            Next
        Next
        If count = 0 Then
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Column captions at the index constants; the array has seven slots, of which 0 to 5 are
    ''' filled.
    ''' </summary>
    Private Sub GetCaptions()
        ReDim sCaptionArr(6)
        sCaptionArr(nIncludeIndex) = "Incluir"
        sCaptionArr(nNameIndex) = "Nome"
        sCaptionArr(nDescriptionIndex) = "Descrição"
        sCaptionArr(nStationStartIndex) = "Estaca Inicial"
        sCaptionArr(nStationEndIndex) = "Estaca Final"
        sCaptionArr(nAlignNameIndex) = "Alinhamento"

    End Sub
    ''' <summary>
    ''' Default report spacing: 50 when General.GetUnitStr reports "Feet", otherwise 25. It is
    ''' stored in DataExtractorVerticalPorEstaca.g_staInc, which ExecuteButton_Click rejects below
    ''' 0.01.
    ''' </summary>
    Private Function GetDefaultInc() As Double

        Dim dfltValue As Double

        If General.GetUnitStr() = "Feet" Then
            dfltValue = 50
        Else
            dfltValue = 25
        End If

        GetDefaultInc = dfltValue

    End Function
    ''' <summary>
    ''' Turns a raw station into display text with Util.formataEstacaExibeVerticalPorEstaca, then
    ''' parses it back with valorEstacaV using g_oProfile's increment. The bound therefore goes
    ''' through the same text-to-number conversion as the typed input. The oAlignment argument only
    ''' feeds the formatting step.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AECC.AeccAlignment) As Double
        ' Get equation corrected station value in main unit ' 
        GetRoundedStationVal = valorEstacaV(Util.formataEstacaExibeVerticalPorEstaca(oAlignment, rawVal), g_oProfile)
    End Function
    Private Sub HelpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HelpButton.Click

        ' This routine opens AutoCAD Civil 3D Help with the application context help file ' 
        Try
            Dim hwnd As Long
            hwnd = 0

            Dim sFileName As String
            sFileName = General.getReportsHelpFile()
            ' Opens the reports help file at the incremental stationing context id with window
            ' handle 0 and keeps the returned handle in General.ReportsHH_hWnd.
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(hwnd, sFileName, General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Any key other than digits, ".", "+", "-" and Backspace makes a beep; a typed character is dropped.
    ''' </summary>
    Private Sub EndStaEdit_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            ' Do not allow anything other than 0 - 9 and +(only once) in the Profile EndStaEdit

            If (e.KeyChar <> ChrW(Keys.Back)) Then
                ' Each key is judged on its own, so the number of "+" signs is left to
                ' valorEstacaV, which splits at the first one.
                If (e.KeyChar < ("0") Or e.KeyChar > ("9")) Then
                    If (e.KeyChar <> ".") Then
                        If e.KeyChar <> "+" Then
                            If e.KeyChar <> "-" Then
                                Beep()
                                ' Control characters still beep but are not swallowed, so keys
                                ' such as Ctrl+C still reach the box.
                                e.Handled = Not Char.IsControl(e.KeyChar)
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Validates the typed end station when the box loses focus. A value above the profile's end
    ''' bound or below g_StartStation resets to the raw EndingStation. Example: increment 20, start
    ''' 100, end bound 500; "30+00" gives 600, so a message is shown and the value resets to 500.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim lvwItemSel As System.Windows.Forms.ListViewItem

            If ListView.SelectedItems.Count > 0 Then lvwItemSel = ListView.SelectedItems.Item(0)

            ' With no selection or no profile, the box is cleared and g_EndStation keeps its old
            ' value.
            If g_oProfile Is Nothing Or lvwItemSel Is Nothing Then
                EndStaEdit.Text = ""
                Exit Sub
            End If

            Dim inputStation As Double
            Try
                inputStation = valorEstacaV(EndStaEdit.Text, g_oProfile)
            Catch ex As AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                ' Falls back to the previous valid end when parsing raises an AutoCAD exception.
                inputStation = g_EndStation
            End Try

            If inputStation > GetRoundedStationVal(g_oProfile.EndingStation, g_oProfile.Alignment) Or inputStation < g_StartStation Then
                MsgBox("The EndStation Value is out of range")
                inputStation = g_oProfile.EndingStation
            End If

            g_EndStation = inputStation

            ' Rewriting the text puts it in the alignment's station format and, through
            ' EndStaEdit_TextChanged, stores it in the row's end column.
            EndStaEdit.Text = g_oProfile.Alignment.GetStationStringWithEquations(inputStation)

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles EndStaEdit.TextChanged
        Try
            Dim selectedPoint As System.Windows.Forms.ListViewItem
            If ListView.SelectedItems.Count > 0 Then selectedPoint = ListView.SelectedItems.Item(0)
            If selectedPoint Is Nothing Then
                Exit Sub
            End If

            ' Writes the edited end station back into the end column. ExecuteButton_Click reads
            ' the range from that column, not from the edit box.
            selectedPoint.SubItems.Item(4).Text = EndStaEdit.Text

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same character filter as EndStaEdit_KeyPress, applied to the start edit.
    ''' </summary>
    Private Sub StartStaEdit_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress

        Try
            ' Do not allow anything other than 0 - 9 and +(only once) in the Profile StartStaEdit

            If (e.KeyChar <> ChrW(Keys.Back)) Then
                If (e.KeyChar < ("0") Or e.KeyChar > ("9")) Then
                    If (e.KeyChar <> ".") Then
                        If e.KeyChar <> "+" Then
                            If e.KeyChar <> "-" Then
                                Beep()
                                e.Handled = Not Char.IsControl(e.KeyChar)
                            End If
                        End If
                    End If

                End If
            End If

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Mirrors EndStaEdit_LostFocus for the lower bound: a value below the profile's start or above
    ''' g_EndStation resets to the raw StartingStation. Example: increment 20, start 100, end 400;
    ''' "3+00" gives 60, so the value resets to 100.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles StartStaEdit.LostFocus
        Try
            Try
                Dim lvwItemSel As System.Windows.Forms.ListViewItem

                If ListView.SelectedItems.Count > 0 Then lvwItemSel = ListView.SelectedItems.Item(0)

                If g_oProfile Is Nothing Or lvwItemSel Is Nothing Then
                    StartStaEdit.Text = ""
                    Exit Sub
                End If

                Dim inputStation As Double

                Try
                    inputStation = valorEstacaV(StartStaEdit.Text, g_oProfile)
                Catch ex As AutoCAD.Runtime.Exception
                    MsgBox("Please input right format for station.")
                    inputStation = g_StartStation
                End Try

                If inputStation < GetRoundedStationVal(g_oProfile.StartingStation, g_oProfile.Alignment) Or inputStation > g_EndStation Then
                    MsgBox("The StartStation Value is out of range")
                    inputStation = g_oProfile.StartingStation
                End If

                g_StartStation = inputStation

                StartStaEdit.Text = g_oProfile.Alignment.GetStationStringWithEquations(inputStation)

            Catch ex As AutoCAD.Runtime.Exception
                MsgBox(ex.Message)
            End Try

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim selectedPoint As System.Windows.Forms.ListViewItem
            If ListView.SelectedItems.Count > 0 Then selectedPoint = ListView.SelectedItems.Item(0)
            If selectedPoint Is Nothing Then
                Exit Sub
            End If

            ' Column 3 is nStationStartIndex; ExecuteButton_Click reads the start of the range
            ' from there.
            selectedPoint.SubItems.Item(3).Text = StartStaEdit.Text

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Frame3.LostFocus

    End Sub
    ''' <summary>
    ''' Clears the shared references. Close then raises FormClosed, which clears them again, and
    ''' Dispose releases the form. Load and ExecuteButton_Click also call this when the hard lock
    ''' check fails.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click

        ' Close the dialog
        Try
            ' dispose global variables to zero
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oProfile = Nothing
            Close()
            Dispose()
        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    Private Sub ExecuteButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExecuteButton.Click
        Dim count As Integer
        Dim lvwItem As Windows.Forms.ListViewItem
        Dim errMsg As String
        Dim startPtSta As Double
        Dim endPtSta As Double
        Dim lastPointRow As Long
        Dim errCode As String

        Dim oProfile As AECC.AeccProfile
        Dim progressNumber As Single
        Dim i As Integer

        Dim retAppend As String

        Try
            ' The hard lock is re-checked on each run; a failure closes the form through
            ' CancelButton_Click.
            errCode = Util.ChecaHardLock()
            If errCode <> "" Then
                MsgBox(errCode)
                CancelButton_Click(sender, e)
                Exit Sub
            End If

            If ListView.Items.Count = 0 Then
                Exit Sub
            End If

            ' The increment is set in Load from GetDefaultInc; anything under 0.01 stops the run
            ' before the report file is touched.
            If DataExtractorVerticalPorEstaca.g_staInc < 0.01 Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If

            ' Initialize progress bar using number of Alignments 
            ' Initialize progress bar VP by number of views ' 

            For i = 0 To ListView.Items.Count - 1
                If ListView.Items.Item(i).Checked = True Then
                    count = count + 1

                End If
            Next

            ' The header takes the first 10 percent and the checked rows share the other 90.
            ' Example: 3 checked rows step by 30 each, giving 10, 40, 70 and 100.
            progressNumber = 90 / count

            progressBarLabel.Enabled = False
            progressBarLabel.Enabled = True
            progressBarLabel.Visible = True
            ProgressBar.Visible = True

            ' Define report file name and file handle ' 

            errMsg = ReportWriter.WriteReportHeader(g_reportFileName, "VERTICALPORESTACA", "")

            ' Any non-empty text from WriteReportHeader is treated as an error message and stops
            ' the run.
            If errMsg <> "" Then
                MsgBox(errMsg)
                Exit Sub
            End If

            ' update progress bar ' 
            ProgressBar.Value = 10
            ' Starting report row. Each append returns a row number as numeric text, which is fed
            ' into the next call so the profile sections follow one another; non-numeric text is
            ' shown as a message and ends the run.
            lastPointRow = 4

            For i = 0 To ListView.Items.Count - 1
                lvwItem = ListView.Items.Item(i)

                If lvwItem.Checked = True Then
                    ' The row index maps straight to g_profileArr, as FillGrid set it up.
                    oProfile = g_profileArr(lvwItem.Index)
                    If Not oProfile Is Nothing Then
                        ' The range comes from the row's station text, so edits in the station
                        ' boxes count only after their TextChanged handlers have written them into
                        ' the row.
                        startPtSta = valorEstacaV(lvwItem.SubItems.Item(nStationStartIndex).Text, oProfile)

                        endPtSta = valorEstacaV(lvwItem.SubItems.Item(nStationEndIndex).Text, oProfile)

                        retAppend = ReportWriter.AppendReportVerticalPorEstaca(oProfile, startPtSta, endPtSta, g_reportFileName, lastPointRow)

                        If IsNumeric(retAppend) Then
                            lastPointRow = Convert.ToInt32(retAppend)
                        Else
                            MsgBox(retAppend)
                            Exit Sub
                        End If

                        ' ProgressBar.Value is an Integer, so the Single step is converted when
                        ' added, and the cap keeps Value within Maximum.
                        If ProgressBar.Value + progressNumber > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = ProgressBar.Value + progressNumber
                        End If

                    End If
                End If

                Err.Number = 1
            Next

            ' Close report file handle, update progress bar, reset cursor and exit ' 
            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            ' The finished file is opened with General.OpenFileByDefaultBrowser.
            General.OpenFileByDefaultBrowser(g_reportFileName)

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' On Error Resume Next lets the handler run when nothing is selected: each statement that
    ''' reads SelectedItems(0) fails and is skipped. g_oProfile must be set before the two
    ''' valorEstacaV calls, which read its alignment's increment. Setting the edit texts fires the
    ''' TextChanged handlers, which write the same text back into the row.
    ''' </summary>
    Private Sub ListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        On Error Resume Next

        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True

        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationEndIndex).Text

        g_oProfile = g_profileArr(ListView.SelectedItems(0).Index)

        g_StartStation = valorEstacaV(StartStaEdit.Text, g_oProfile)
        g_EndStation = valorEstacaV(EndStaEdit.Text, g_oProfile)

    End Sub
    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Try
            ' Get the file name ' 
            Dim dlgFileDlg As System.Windows.Forms.SaveFileDialog

            dlgFileDlg = New System.Windows.Forms.SaveFileDialog()
            With dlgFileDlg
                .DefaultExt = "xls"
                .Title = "Select a XLS File"
                .Filter = "XLS Files|*.XLS"
                .FilterIndex = 1
                .ValidateNames = True
                .FileName = g_reportFileName
                ' The chosen path replaces g_reportFileName and the edit text, so
                ' ExecuteButton_Click writes to the new file.
                If .ShowDialog() Then
                    g_reportFileName = dlgFileDlg.FileName
                    ReportFileNameEdit.Text = g_reportFileName
                Else
                    Exit Sub
                End If
            End With

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The master box sets every row's check to its own state, and ExecuteButton_Click reports only
    ''' the checked rows.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            Dim i As Integer
            If CheckBox1.Checked = True Then
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items.Item(i).Checked = True

                Next

            Else

                For i = 0 To ListView.Items.Count - 1
                    ListView.Items.Item(i).Checked = False

                Next
            End If

        Catch ex As AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Converts station text in "whole+remainder" form to a distance: the part before the first "+"
    ''' times the alignment's StationIndexIncrement, held as Integer, plus the part after it. Val
    ''' reads each part up to its first non-numeric character. With increment 20, "12+5.3" gives
    ''' 12*20 + 5.3 = 245.3, and "7" with no "+" gives 140. The sum is returned as text and
    ''' converted back to Double by the callers.
    ''' </summary>
    Private Function valorEstacaV(ByVal valor As String, ByVal oProfile As AECC.AeccProfile) As String
        Dim final As String = ""
        Dim StaQuebra As String = ""
        Dim Letra As String
        Dim regra As Integer = oProfile.Alignment.StationIndexIncrement
        Dim Soma As Double
        Dim i As Integer
        Dim sjuntar As Boolean
        Dim qtos As Integer
        Dim posMais As Integer


        Letra = ""
        qtos = Len(valor)
        sjuntar = False
        For i = 1 To qtos
            Letra = Mid(valor, i, 1)
            If Letra = "+" Then
                sjuntar = True
                posMais = i + 1
                ' Pushing i past qtos ends the loop at the first "+".
                i = qtos + 1
            Else
                If sjuntar = False And Letra <> "+" Then
                    final = final & Letra
                End If
            End If
        Next
        If sjuntar = True Then
            ' Everything after the first "+" is taken; a second "+" stops Val, so "1+2+3" gives a
            ' remainder of 2.
            StaQuebra = Mid(valor, posMais, qtos - posMais + 1)
        End If
        Soma = Val(final) * regra + (Val(StaQuebra))
        valorEstacaV = Soma
        Return valorEstacaV
    End Function
End Class
