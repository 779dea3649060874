' Builds a dialog that lists the finished-ground profiles of the drawing's alignments, both
' siteless and in sites, lets the user check rows and narrow each row's start and end station, and
' writes one report file for the checked rows. FillGrid fills the ListView and the g_profileArr
' array in the same order, so a row's Index is also its profile's slot. Selecting a row loads its
' stations into the two edit boxes and sets g_oProfile. LostFocus validates an edit against the
' profile's limits, and TextChanged copies the text back into the row. ExecuteButton_Click then
' parses each checked row's station cells with valorEstacaV and passes them to ReportWriter,
' carrying a value returned by each call into the next. The shared Civil 3D objects in
' DLLC3DDLLCommands must be set before the form loads, and they are cleared when it closes or is
' cancelled.
Imports Autodesk.AECC.Interop.Land
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports ap = Autodesk.AutoCAD.ApplicationServices
Imports C3DDLL.C3DDLL

Public Class frmAlinhamentoVertical

    ''' <summary>
    ''' Profile of the selected row, set only by ListView_SelectedIndexChanged; while it is Nothing
    ''' the station LostFocus handlers just empty their box.
    ''' </summary>
    Private g_oProfile As AeccProfile
    ''' <summary>
    ''' Numeric stations of the selected row's range. Each LostFocus handler uses the other value as
    ''' its bound, so the start cannot pass the end and the end cannot fall below the start.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double
    Private g_sFileName As String
    Private g_reportFileName As String
    ' Grid constants
    Private Const nIncludeIndex As Integer = 0
    ''' <summary>
    ''' Column positions follow ListView subitem order: subitem 0 is the item's own text, left empty
    ''' and carrying the check box, and FillGrid adds subitems 1 to 5 in this order.
    ''' </summary>
    Private Const nNameIndex As Integer = 1
    Private Const nDescriptionIndex As Integer = 2
    Private Const nStationStartIndex As Integer = 3
    Private Const nStationEndIndex As Integer = 4
    Private Const nAlignNameIndex As Integer = 5
    Private Const nLastIndex As Integer = 5

    ''' <summary>
    ''' Header texts indexed by the column constants and filled by GetCaptions.
    ''' </summary>
    Private sCaptionArr() As String

    'Declaração de uma variável array glabal
    Private g_profileArr() As Object

    ''' <summary>
    ''' Clearing the shared references means they must be set again before this form is opened,
    ''' because FillGrid reads them without setting them.
    ''' </summary>
    Private Sub frmAlinhamentoVertical_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            g_oProfile = Nothing
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub frmAlinhamentoVertical_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim db As Autodesk.AutoCAD.DatabaseServices.Database
            Dim doc As ap.Document
            Dim s As String
            Dim oPVP As AeccProfileView
            Dim i As Integer
            Dim profileVpSta() As Object = New Object(5) {}
            '
            doc = Application.DocumentManager.MdiActiveDocument
            db = doc.Database
            s = doc.Name
            '
            Me.g_reportFileName = getDiretorio(s) & "RelAlinhamentoVertical.xls"

            'Update the label with the file name
            Me.ReportFileNameEdit.Text = Me.g_reportFileName
            '
            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            Me.progressBarLabel.Visible = False
            ' Setup the grid
            Call GetCaptions()
            ' Header texts come from sCaptionArr, so GetCaptions must run first. The order of
            ' these Add calls fixes the column indices that the n...Index constants name.
            ListView.Columns.Add(sCaptionArr(nIncludeIndex), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nAlignNameIndex), 80, HorizontalAlignment.Left)

            Call FillGrid()
            ' The station boxes stay disabled until a row is selected, because their handlers need
            ' g_oProfile, and only selection sets it.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Requires DLLC3DDLLCommands.g_oAeccDb and g_oAeccDoc to be set. With no sites and no siteless
    ''' alignments it returns before touching g_profileArr, which then stays Nothing.
    ''' </summary>
    Private Sub FillGrid()
        If DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0 Then
            Exit Sub
        End If

        Dim nGridRow As Long
        Dim oAlign As AeccAlignment
        Dim oProfile As AeccProfile
        Dim oSite As AeccSite
        Dim i As Long
        Dim ListIndex As Long
        Dim StaInc As String

        ListIndex = 0
        For Each oAlign In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
            ' For each profile:
            ' 1)save it in profile array for later use
            ' 2)add a line in the grid
            nGridRow = nGridRow + oAlign.Profiles.Count
            ' The array grows by the alignment's full profile count, not only the finished-ground
            ' ones, so it always has at least as many slots as rows. ListIndex, not nGridRow,
            ' picks the slot, which keeps slot k equal to ListView row k. For example, alignments
            ' with 3 and 2 profiles, of which 1 and 2 are finished-ground, give an upper bound of
            ' 5 while only slots 0 to 2 are filled.
            ReDim Preserve g_profileArr(nGridRow)
            For Each oProfile In oAlign.Profiles
                ' Only finished-ground profiles become rows; other types are skipped but were
                ' still counted in nGridRow.
                If (oProfile.Type = AeccProfileType.aeccFinishedGround) Then
                    Dim oItem As New ListViewItem
                    StaInc = oAlign.StationIndexIncrement
                    oItem.SubItems.Add(oProfile.Name)
                    oItem.SubItems.Add(oProfile.Description)
                    oItem.SubItems.Add(oAlign.GetStationStringWithEquations(oProfile.StartingStation))
                    oItem.SubItems.Add(oAlign.GetStationStringWithEquations(oProfile.EndingStation))
                    oItem.SubItems.Add(oProfile.Alignment.Name)

                    ' Rows start checked, so by default every listed profile is reported.
                    oItem.Checked = True

                    ListView.Items.Add(oItem)
                    CheckBox1.Checked = True
                    g_profileArr(ListIndex) = oProfile
                    ListIndex = ListIndex + 1
                End If
            Next
        Next

        ' -----> Recover all the sites
        For Each oSite In DLLC3DDLLCommands.g_oAeccDb.Sites
            ' Recupera todos os alinhamentos dos sites
            For Each oAlign In oSite.Alignments
                ' For each profile:
                ' 1) save it in profiles array for later use.
                ' 2) add a line in the grid
                nGridRow = nGridRow + oAlign.Profiles.Count
                ' Same sizing and slot rule as the siteless loop. ListIndex continues from that
                ' loop, so site profiles follow siteless ones in both the grid and the array.
                ReDim Preserve g_profileArr(nGridRow)
                For Each oProfile In oAlign.Profiles
                    If (oProfile.Type = AeccProfileType.aeccFinishedGround) Then
                        Dim oItem As New ListViewItem
                        StaInc = oAlign.StationIndexIncrement
                        oItem.SubItems.Add(oProfile.Name)
                        oItem.SubItems.Add(oProfile.Description)
                        oItem.SubItems.Add(oAlign.GetStationStringWithEquations(oProfile.StartingStation))
                        oItem.SubItems.Add(oAlign.GetStationStringWithEquations(oProfile.EndingStation))
                        oItem.SubItems.Add(oProfile.Alignment.Name)

                        oItem.Checked = True

                        ListView.Items.Add(oItem)
                        CheckBox1.Checked = True
                        g_profileArr(ListIndex) = oProfile
                        ListIndex = ListIndex + 1
                    End If
                Next
            Next
        Next

        If (nGridRow = 0) Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Index 6 is allocated but never set; only 0 to 5 match columns.
    ''' </summary>
    Private Sub GetCaptions()
        ReDim sCaptionArr(6)

        sCaptionArr(0) = "Incluir"
        sCaptionArr(1) = "Nome"
        sCaptionArr(2) = "Descrição"
        sCaptionArr(3) = "Estaca Inicial"
        sCaptionArr(4) = "Estaca Final"
        sCaptionArr(5) = "Alinhamento"
    End Sub

    ''' <summary>
    ''' Returns 50 when GetUnitStr reports "Feet" and 25 for any other unit string.
    ''' </summary>
    Private Function GetDefaultInc() As Double
        Dim StaStr As String
        '
        If (GetUnitStr() = "Feet") Then
            GetDefaultInc = 50
        Else
            GetDefaultInc = 25
        End If
    End Function

    ''' <summary>
    ''' Rounds a raw station to the precision of its displayed text: it formats the value with the
    ''' alignment's station equations and parses it back. The parse takes the increment from
    ''' g_oProfile's alignment, which agrees here because both callers pass g_oProfile.Alignment.
    ''' The String from valorEstacaV is converted to Double on return.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, _
                                          ByVal oAlignment As AeccAlignment) As Double
        Dim RoundedStr As String

        '
        RoundedStr = oAlignment.GetStationStringWithEquations(rawVal)
        GetRoundedStationVal = valorEstacaV(RoundedStr, g_oProfile)
    End Function

    ''' <summary>
    ''' Opens the reports help file at a fixed context with no owner window (hParent 0) and keeps
    ''' the returned handle in ReportsHH_hWnd.
    ''' </summary>
    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Dim hParent As Long
        Dim HelpFile As String

        Try
            hParent = 0
            HelpFile = getReportsHelpFile()
            ReportsHH_hWnd = ReportsHtmlHelp(hParent, HelpFile, HH_HELP_CONTEXT, IDH_AECC_REPORTS_CREATE_PVI_STATION_AND_CURVE_REPORT)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            ' A key other than a digit, '.', '+', '-' or backspace beeps, and a typed character is
            ' dropped through e.Handled; the range check happens on LostFocus.
            If Not ((e.KeyChar = Chr(Keys.Back)) Or _
               e.KeyChar >= "0" And e.KeyChar <= "9" Or _
               e.KeyChar = "." Or _
               e.KeyChar = "+" Or _
               e.KeyChar = "-") Then
                ' Control characters such as Enter still pass after the beep; only printable
                ' characters are suppressed.
                Call Beep()
                e.Handled = Not Char.IsControl(e.KeyChar)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the typed end station when the box loses focus and writes it back in the
    ''' alignment's station format.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Dim oItem As ListViewItem
        Dim RetStr As String
        Dim DblVal As Double

        Try
            If ListView.SelectedItems.Count > 0 Then oItem = ListView.SelectedItems.Item(0)

            ' Without a selected row and a profile there is nothing to validate against, so the
            ' box is emptied.
            If (g_oProfile Is Nothing Or oItem Is Nothing) Then
                EndStaEdit.Text = ""
                Exit Sub
            End If

            Try
                ' Only Autodesk runtime exceptions are caught here; on one, the last accepted end
                ' station is kept.
                DblVal = valorEstacaV(EndStaEdit.Text, g_oProfile)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                DblVal = g_EndStation
            End Try

            ' The upper limit is the profile end rounded as displayed, so the text shown for the
            ' real end passes; the lower limit is the current start. A value out of range falls
            ' back to the unrounded profile end.
            If (DblVal > GetRoundedStationVal(g_oProfile.EndingStation, _
                                              g_oProfile.Alignment) Or _
                DblVal < g_StartStation) Then
                MsgBox("The EndStation Value is out of range")
                DblVal = g_oProfile.EndingStation
            End If
            '
            g_EndStation = DblVal
            ' Setting the text raises EndStaEdit_TextChanged, which copies the formatted value
            ' into the selected row, where ExecuteButton_Click reads it.
            RetStr = g_oProfile.Alignment.GetStationStringWithEquations(DblVal)


            EndStaEdit.Text = RetStr
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors every edit into the selected row's end cell, so the row holds the text the report
    ''' will use, even before LostFocus has validated it.
    ''' </summary>
    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Dim oItem As ListViewItem

        ' Set the selected item to the one just checked by the user
        Try
            If ListView.SelectedItems.Count > 0 Then oItem = ListView.SelectedItems.Item(0)
            If Not (oItem Is Nothing) Then
                oItem.SubItems(nStationEndIndex).Text = EndStaEdit.Text
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same key filter as EndStaEdit_KeyPress.
    ''' </summary>
    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        Try
            If Not ((e.KeyChar = Chr(Keys.Back)) Or _
               e.KeyChar >= "0" And e.KeyChar <= "9" Or _
               e.KeyChar = "." Or _
               e.KeyChar = "+" Or _
               e.KeyChar = "-") Then

                Call Beep()
                e.Handled = Not Char.IsControl(e.KeyChar)

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Start counterpart of EndStaEdit_LostFocus: the lower limit is the rounded profile start and
    ''' the upper limit is g_EndStation, and input out of range falls back to the raw profile start.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        '
        ' The following code also defines the expected input start station format
        Dim oItem As ListViewItem
        Dim RetStr As String
        Dim DblVal As Double

        Try
            ' Both the oProfile and the selected item must exist to continue.
            If ListView.SelectedItems.Count > 0 Then oItem = ListView.SelectedItems.Item(0)
            If (g_oProfile Is Nothing Or oItem Is Nothing) Then
                StartStaEdit.Text = ""
                Exit Sub
            End If

            Try
                ' If the parse throws an Autodesk runtime exception, the last accepted start
                ' station is kept.
                DblVal = valorEstacaV(StartStaEdit.Text, g_oProfile)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                DblVal = g_StartStation
            End Try

            If (DblVal < GetRoundedStationVal(g_oProfile.StartingStation, _
                                              g_oProfile.Alignment) Or _
                DblVal > g_EndStation) Then
                MsgBox("The StartStation Value is out of range")
                DblVal = g_oProfile.StartingStation
            End If
            '
            g_StartStation = DblVal
            ' Writing the formatted text triggers StartStaEdit_TextChanged, which updates the
            ' row's start cell.
            RetStr = g_oProfile.Alignment.GetStationStringWithEquations(DblVal)


            StartStaEdit.Text = RetStr
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Dim oItem As ListViewItem

        Try
            ' Set the selected item to the one just checked by the user
            If ListView.SelectedItems.Count > 0 Then oItem = ListView.SelectedItems.Item(0)
            If Not (oItem Is Nothing) Then
                ' This cell is what ExecuteButton_Click parses as the report's first station for
                ' the row.
                oItem.SubItems(nStationStartIndex).Text = StartStaEdit.Text
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus

    End Sub

    ''' <summary>
    ''' Close raises FormClosed, which clears the same shared references again; Dispose then
    ''' releases the form.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            g_oProfile = Nothing

            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            '
            Me.Close()
            Dispose()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Dim oItem As ListViewItem
        Dim RetVal As String
        Dim Prog As Long
        Dim estIni, estFin As Double
        Dim oProfile As AeccProfile

        Try

            Dim retAppend As String
            Dim IncrPerItem As Single
            Dim iIndex As Integer
            Dim selected As Integer

            Dim sChave As String
            ' An empty result lets the report run. Any other text is shown as the reason, and
            ' nothing is written.
            sChave = ChecaHardLock()

            If (sChave <> "") Then
                MsgBox(sChave)
                Exit Sub
            End If

            If (ListView.Items.Count = 0) Then
                Exit Sub
            End If
            'Calcula quantos alinhamentos estao selecionados
            For iIndex = 0 To ListView.Items.Count - 1
                ' Counting the checked rows first lets the 90 percent left after the header be
                ' split evenly. With 3 checked rows each adds 30, so the bar goes 10, 40, 70, 100.
                ' With none checked the division gives infinity, but no row then uses it.
                If ListView.Items(iIndex).Checked = True Then
                    selected = selected + 1
                End If
            Next
            'A barra de progresso é liberada 90 porcento
            IncrPerItem = 90 / selected

            'Enable the progress bar and label
            progressBarLabel.Enabled = False
            progressBarLabel.Enabled = True
            progressBarLabel.Visible = True
            ProgressBar.Visible = True

            ' A non-empty return is an error message, and the run stops before any row is written.
            RetVal = ReportWriter.WriteReportHeader(g_reportFileName, _
                                                    "ALINHAMENTOVERTICAL", _
                                                    "")

            If (RetVal <> "") Then
                MsgBox(RetVal)
                Exit Sub
            Else
                ' Initialize para iniciar a segunda barra (apos setado o cabeçalho)
                ProgressBar.Value = 10

                ' Prog starts at 4 and is passed along. Each numeric result of
                ' AppendReportAlinhamentoVertical becomes the value passed for the next profile. A
                ' non-numeric result is shown as an error and ends the run with the bar still
                ' visible.
                Prog = 4
                For iIndex = 0 To ListView.Items.Count - 1
                    oItem = ListView.Items.Item(iIndex)
                    If (oItem.Checked = True) Then
                        ' oItem.Index doubles as the g_profileArr slot because FillGrid filled
                        ' both in the same order; an empty slot is skipped silently.
                        oProfile = g_profileArr(oItem.Index)
                        If (oProfile Is Nothing = True) Then
                        Else

                            ' Stations come from the row's cell text, so edits made in the boxes
                            ' apply here. valorEstacaV returns text, hence CDbl.
                            estIni = CDbl(valorEstacaV(oItem.SubItems(3).Text, oProfile))

                            estFin = CDbl(valorEstacaV(oItem.SubItems(4).Text, oProfile))

                            retAppend = ReportWriter.AppendReportAlinhamentoVertical(oProfile, _
                                                                            estIni, _
                                                                            estFin, _
                                                                            g_reportFileName, _
                                                                            Prog)

                            If IsNumeric(retAppend) = True Then
                                Prog = Convert.ToInt32(retAppend)
                            Else
                                MsgBox(retAppend)
                                Exit Sub
                            End If

                            'Adiciona valor na barra de progresso
                            If ProgressBar.Value + IncrPerItem > 100 Then
                                ProgressBar.Value = 100
                            Else
                                ProgressBar.Value = ProgressBar.Value + IncrPerItem
                            End If
                        End If
                    End If
                Next
                ProgressBar.Value = 100
                'Deve desativar a barra de progresso e a área dela
                ProgressBar.Visible = False
                progressBarLabel.Visible = False

                ' The report opens only after every checked row was appended without an error
                ' message.
                OpenFileByDefaultBrowser(g_reportFileName)
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' On Error Resume Next skips the failing reads when the selection becomes empty, because
    ''' SelectedItems.Item(0) then fails. The boxes stay enabled with their previous text, and
    ''' g_oProfile is unchanged.
    ''' </summary>
    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        On Error Resume Next

        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True
        ' Setting the texts raises the TextChanged handlers, which write the same values back into
        ' this row.
        StartStaEdit.Text = ListView.SelectedItems.Item(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems.Item(0).SubItems(nStationEndIndex).Text

        g_oProfile = g_profileArr(ListView.SelectedItems.Item(0).Index)

        ' The bounds are parsed from the displayed station text, so they carry the same rounding
        ' as the values the LostFocus checks compare against.
        g_StartStation = valorEstacaV(StartStaEdit.Text, g_oProfile)
        g_EndStation = valorEstacaV(EndStaEdit.Text, g_oProfile)
    End Sub

    ''' <summary>
    ''' The dialog starts at the current report path, and the chosen name becomes the file that
    ''' ExecuteButton_Click writes.
    ''' </summary>
    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Dim oSaveFileDialog As New SaveFileDialog
        Dim RetVal As DialogResult
        '
        With oSaveFileDialog
            .DefaultExt = "xls"
            .Title = "Select a XLS File"
            .Filter = "XLS Files|*.XLS"
            .FilterIndex = 1
            .ValidateNames = True
            .FileName = g_reportFileName
            '
            RetVal = .ShowDialog()
            '
            If RetVal <> 0 Then
                g_reportFileName = oSaveFileDialog.FileName
                'Update the label with the file name.
                Me.ReportFileNameEdit.Text = g_reportFileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Applies this box's state to every row, and the row check boxes decide what
    ''' ExecuteButton_Click reports.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Dim indexItem As Integer
        If CheckBox1.Checked = True Then
            For indexItem = 0 To ListView.Items.Count - 1
                ListView.Items(indexItem).Checked = True
            Next
        Else
            For indexItem = 0 To ListView.Items.Count - 1
                ListView.Items(indexItem).Checked = False
            Next
        End If
    End Sub

    ''' <summary>
    ''' Parses station text of the form index+offset. The text before the first "+" is multiplied by
    ''' the alignment's StationIndexIncrement (held as an Integer), and the text after it is added.
    ''' With increment 20, "12+5.3" gives 12*20 + 5.3 = 245.3. Text without "+" is read as an index
    ''' only, so "250" gives 5000. Val reads the leading number and ignores what follows it, and the
    ''' total is returned as text.
    ''' </summary>
    Private Function valorEstacaV(ByVal valor As String, ByVal oProfile As AeccProfile) As String
        Dim posicao As Integer
        Dim cont As Integer
        Dim estacao As String
        Dim StaQuebra As String
        Dim Soma As Boolean
        Dim letra As String
        Dim StaAdicao As Integer
        Dim posMais As Integer
        Dim totalSta As Double
        Dim incremento As Integer

        estacao = ""
        StaQuebra = ""
        letra = ""
        incremento = oProfile.Alignment.StationIndexIncrement
        StaAdicao = Len(valor)
        Soma = False
        For cont = 1 To StaAdicao
            letra = Mid(valor, cont, 1)
            If (letra = "+") Then
                Soma = True
                posMais = cont + 1
                ' Setting cont past the limit ends the loop at the first "+", with posMais marking
                ' where the offset starts.
                cont = StaAdicao + 1
            Else
                If (Soma = False And letra <> "+") Then
                    estacao = estacao + letra
                End If
            End If
        Next
        If (Soma = True) Then
            ' The offset is everything after the first "+"; any later "+" stops Val there, so
            ' "3+5+2" gives an offset of 5.
            StaQuebra = Mid(valor, posMais, StaAdicao - posMais + 1)
        End If
        totalSta = Val(estacao) * incremento
        totalSta = totalSta + Val(StaQuebra)
        valorEstacaV = CStr(totalSta)
    End Function


End Class
