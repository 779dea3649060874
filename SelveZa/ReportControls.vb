Imports Autodesk.AECC.Interop.Land

''' <summary>The form's progress bar, run from 0 to the steps a report takes.</summary>
Friend Class CtrlProgressBar
    Public ProgressBar As ProgressBar

    ''' <summary>The group box around the bar stays as the form lays it out.</summary>
    Public Sub Initialize(ByVal oProgressBar As ProgressBar, ByVal oGroupBox As GroupBox)
        ProgressBar = oProgressBar
    End Sub

    Public Sub ProgressBegin(ByVal iSteps As Integer)
        ProgressBar.Maximum = iSteps
        ProgressBar.Value = 0
    End Sub

    Public Sub PerformStep()
        ProgressBar.PerformStep()
    End Sub

    Public Sub ProgressEnd()
        ProgressBar.Value = ProgressBar.Maximum
    End Sub
End Class

''' <summary>A text box holding a station, written "N+offset".</summary>
Friend Class CtrlStationTextBox
    Public TextBox As TextBox

    Public Sub Initialize(ByVal oTextBox As TextBox)
        TextBox = oTextBox
    End Sub
End Class

''' <summary>The form keeps two of these for boxes it does not show; nothing is asked of them.</summary>
Friend Class CtrlDistanceTextBox
End Class

''' <summary>
''' The list of report rows: corridor, alignment, sample line group, link code, start and end
''' station. A row starts over its group's sample lines; the station boxes show the selected row's
''' range, and a station typed there within that range replaces it.
''' </summary>
Friend Class CtrlCorridorListView
    Private WithEvents m_ListView As ListView
    Private m_Start, m_End As CtrlStationTextBox

    Public Sub Initialize(ByVal oListView As ListView, ByVal oStart As CtrlStationTextBox, ByVal oEnd As CtrlStationTextBox)
        m_ListView = oListView : m_Start = oStart : m_End = oEnd
        m_ListView.View = View.Details
        m_ListView.FullRowSelect = True
        m_ListView.HideSelection = False
        For Each sColumn As String In {"Corredor", "Alinhamento", "Grupo de linhas de amostragem", "Código", "Estaca inicial", "Estaca final"}
            m_ListView.Columns.Add(sColumn, 80)
        Next
        AddHandler m_Start.TextBox.Validated, AddressOf StationTyped
        AddHandler m_End.TextBox.Validated, AddressOf StationTyped
    End Sub

    Public Function WinListView() As ListView
        Return m_ListView
    End Function

    Public Sub AddListItem(ByVal oSampleLineGroup As AeccSampleLineGroup, ByVal sCorridor As String, ByVal sAlignment As String, ByVal sCode As String)
        Dim oStations As List(Of Double) = GroupStations(oSampleLineGroup)
        Dim oItem As ListViewItem = m_ListView.Items.Add(sCorridor)
        oItem.Tag = oSampleLineGroup
        oItem.SubItems.AddRange({sAlignment, oSampleLineGroup.Name, sCode,
                                 oSampleLineGroup.Parent.GetStationStringWithEquations(oStations.Min()),
                                 oSampleLineGroup.Parent.GetStationStringWithEquations(oStations.Max())})
    End Sub

    Private Shared Function GroupStations(ByVal oSampleLineGroup As AeccSampleLineGroup) As List(Of Double)
        Dim oStations As New List(Of Double)
        For Each oSampleLine As AeccSampleLine In oSampleLineGroup.SampleLines
            oStations.Add(oSampleLine.Station)
        Next
        Return oStations
    End Function

    Public Function CorridorName(ByVal oItem As ListViewItem) As String
        Return oItem.Text
    End Function

    Public Function AlignmentName(ByVal oItem As ListViewItem) As String
        Return oItem.SubItems(1).Text
    End Function

    Public Function SampleLineGroupName(ByVal oItem As ListViewItem) As String
        Return oItem.SubItems(2).Text
    End Function

    Public Function ListCode(ByVal oItem As ListViewItem) As String
        Return oItem.SubItems(3).Text
    End Function

    Public Function StartRawStation(ByVal oItem As ListViewItem) As Double
        Return RawStation(oItem, oItem.SubItems(4).Text, Nothing)
    End Function

    Public Function EndRawStation(ByVal oItem As ListViewItem) As Double
        Return RawStation(oItem, oItem.SubItems(5).Text, Nothing)
    End Function

    Private Shared Function RawStation(ByVal oItem As ListViewItem, ByVal sStation As String, ByRef bValid As Boolean) As Double
        Return ReportUtilities.GetRawStation(sStation, CType(oItem.Tag, AeccSampleLineGroup).Parent.StationIndexIncrement, bValid)
    End Function

    Private Sub m_ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_ListView.SelectedIndexChanged
        If m_ListView.SelectedItems.Count = 0 Then Exit Sub
        m_Start.TextBox.Text = m_ListView.SelectedItems(0).SubItems(4).Text
        m_End.TextBox.Text = m_ListView.SelectedItems(0).SubItems(5).Text
    End Sub

    ''' <summary>A station outside the row's sample lines, or not a station, gives the row's back.</summary>
    Private Sub StationTyped(ByVal sender As Object, ByVal e As EventArgs)
        Dim iColumn As Integer = If(sender Is m_Start.TextBox, 4, 5)
        For Each oItem As ListViewItem In m_ListView.SelectedItems
            Dim bValid As Boolean
            Dim dStation As Double = RawStation(oItem, sender.Text, bValid)
            Dim oStations As List(Of Double) = GroupStations(oItem.Tag)
            If bValid AndAlso dStation >= oStations.Min() AndAlso dStation <= oStations.Max() Then
                oItem.SubItems(iColumn).Text = CType(oItem.Tag, AeccSampleLineGroup).Parent.GetStationStringWithEquations(dStation)
            End If
            sender.Text = oItem.SubItems(iColumn).Text
        Next
    End Sub
End Class

''' <summary>The file the report is saved to: its box, filled beside the drawing, and its "..." button.</summary>
Friend Class CtrlSaveReportFile
    Private ReadOnly m_TextBox As TextBox
    Private WithEvents m_Button As Button

    Public Sub New(ByVal oTextBox As TextBox, ByVal oButton As Button)
        m_TextBox = oTextBox : m_Button = oButton
        Dim sDrawing As String = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.Filename
        m_TextBox.Text = IO.Path.Combine(IO.Path.GetDirectoryName(sDrawing), "NotasServico.html")
    End Sub

    Public ReadOnly Property SavePath As String
        Get
            Return m_TextBox.Text
        End Get
    End Property

    Public ReadOnly Property ReportFileType As String
        Get
            Return "HTML"
        End Get
    End Property

    Private Sub m_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Button.Click
        Using oDialog As New SaveFileDialog With {.Filter = "HTML (*.html)|*.html", .FileName = SavePath}
            If oDialog.ShowDialog() = DialogResult.OK Then m_TextBox.Text = oDialog.FileName
        End Using
    End Sub
End Class
