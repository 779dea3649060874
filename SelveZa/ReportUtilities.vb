Imports Autodesk.AECC.Interop.Land

''' <summary>Helpers of the report: messages, stations, directions and opening the written report.</summary>
Friend Class ReportUtilities

    Public Shared Function ACADMsgBox(ByVal sMessage As String, ByVal sTitle As String, ByVal eStyle As MsgBoxStyle) As MsgBoxResult
        Return MsgBox(sMessage, eStyle, sTitle)
    End Function

    ''' <summary>True when the corridor is one the open drawing lists, so drawn in its model space.</summary>
    Public Shared Function IsCorridorInLayout(ByVal oCorridor As Object) As Boolean
        For Each oListed As Object In DLLC3DDLLApp.AeccXRoadwayDocument.Corridors
            If oListed Is oCorridor Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The distance along the alignment of a station written "N+offset" (N whole increments), in
    ''' the current culture. bValid tells whether the text was a station.
    ''' </summary>
    Public Shared Function GetRawStation(ByVal sStation As String, ByVal dIncrement As Double, ByRef bValid As Boolean) As Double
        Dim sParts() As String = sStation.Split("+"c)
        Dim dIndex As Double = 0, dOffset As Double
        bValid = sParts.Length <= 2 AndAlso Double.TryParse(sParts(sParts.Length - 1), dOffset)
        If sParts.Length = 2 Then bValid = bValid AndAlso Double.TryParse(sParts(0), dIndex)
        Return dIndex * dIncrement + dOffset
    End Function

    Public Shared Function GetStationStringWithDerived(ByVal oAlignment As AeccAlignment, ByVal dStation As Double) As String
        Return oAlignment.GetStationStringWithEquations(dStation)
    End Function

    ''' <summary>The direction from the first point to the second, counterclockwise from east, in radians.</summary>
    Public Shared Function CalcDirRad(ByVal dNorth1 As Double, ByVal dEast1 As Double, ByVal dNorth2 As Double, ByVal dEast2 As Double) As Double
        Return Math.Atan2(dNorth2 - dNorth1, dEast2 - dEast1)
    End Function

    ''' <summary>Opens the report with the program the system associates with it, when there is one.</summary>
    Public Shared Sub OpenFileByDefaultBrowser(ByVal sFileName As String)
        Try
            Process.Start(sFileName)
        Catch ex As System.ComponentModel.Win32Exception
            ' No program opens HTML here; the report stays written at sFileName.
        End Try
    End Sub

End Class

''' <summary>Writes the chosen report file from the HTML written to a temporary file.</summary>
Friend Class ReportConverter

    Public Shared Function GetRandomTempHtmlPath() As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".html")
    End Function

    ''' <summary>HTML is the only type the save box offers, so the report is the HTML itself.</summary>
    Public Shared Sub GenerateReportFileFromHTML(ByVal sHtmlPath As String, ByVal sSavePath As String, ByVal sFileType As String)
        IO.File.Copy(sHtmlPath, sSavePath, True)
        IO.File.Delete(sHtmlPath)
    End Sub

End Class
