Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway

''' <summary>A corridor offered by the form, with its usable baselines by alignment name.</summary>
Friend Class CCorridor
    Public mObject As IAeccCorridor
    Public mBaselines As New SortedDictionary(Of String, CBaseline)
End Class

''' <summary>A baseline with its sample line groups by name and the link codes it can report.</summary>
Friend Class CBaseline
    Public mObject As IAeccBaseline
    Public mSampleLineGroups As New SortedDictionary(Of String, CSampleLineGroup)
    Public mLinkCodesGroups As New SortedDictionary(Of String, CLinkCodes)
    Public mIsLinkCodesFiltered As Boolean
End Class

Friend Class CSampleLineGroup
    Public mObject As AeccSampleLineGroup
End Class

''' <summary>A link code; mAdded is set while a list row holds it.</summary>
Friend Class CLinkCodes
    Public Property mCodeName As String
    Public mAdded As Boolean
End Class

''' <summary>One section of the report: its points by offset, left and right, and the axis values.</summary>
Friend Class Slope_SectionData
    Public Estaca As Double
    Public Property PNHorizontal As String
    Public PNVertical As String
    Public azimute As String
    Public norte As Double
    Public este As Double
    Public CenterLineInfo As New Slope_PointData
    Public CotaPavimento As New Slope_PointData
    Public CotaTerreno As New Slope_PointData
    Public EGDatas As New Dictionary(Of Integer, List(Of Slope_PointData))
    Public LeftDatas As New SortedDictionary(Of Double, Slope_PointData)
    Public RightDatas As New SortedDictionary(Of Double, Slope_PointData)
    Public LeftEndInfo As Slope_EndInfo
    Public RightEndInfo As Slope_EndInfo
End Class

''' <summary>
''' A point of a section: its code, its offset and elevation as numbers and as text in the section
''' settings (four decimals), and its slope from the point before it.
''' </summary>
Friend Class Slope_PointData
    Public mCodes As String
    Public mOffsetValue, mOffsetRounded As Double
    Public mOffsetString As String
    Public mElevationValue, mElevationRounded As Double
    Public mElevationString As String
    Public mSlope As String

    Public Sub Fill(ByVal sCode As String, ByVal dOffset As Double, ByVal dElevation As Double, ByVal sSlope As String)
        mCodes = sCode
        mOffsetValue = dOffset
        mOffsetString = NSTabela_ExtractData.FormatDistSettings(dOffset, mOffsetRounded, 4)
        mElevationValue = dElevation
        mElevationString = NSTabela_ExtractData.FormatElevSettings(dElevation, mElevationRounded, 4)
        mSlope = sSlope
    End Sub
End Class

''' <summary>How a side ends: cut or fill height, the offset run and the slope of its last link.</summary>
Friend Class Slope_EndInfo
    Public DeltaOffset, EndType, EndSlope As String
End Class

''' <summary>A station with its point and direction on the alignment.</summary>
Friend Class DadosEstaca
    Public estacaD, estacaInicial, estacaFinal As Double
    Public estacaS As String
    Public azimute, norte, este As Double
    Public azimuteS, norteS, esteS As String
End Class
