' Shared helpers for a Civil 3D reports add-in. They reach the active Civil 3D database through
' COM, open the reports help file, turn station strings into numbers, name the drawing's distance
' unit, sort arrays in place and open a file in Excel. GetUnitStr reads a database held in a
' shared field of DLLC3DDLLCommands, so that field must be assigned before it is called. The help
' context constants pair with the HtmlHelp declaration below.
Option Explicit On
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Interop
Imports Microsoft.Office.Interop
Imports ACADAPP = Autodesk.AutoCAD.ApplicationServices.Application
Imports AECCAPP = Autodesk.AECC.Interop.UiLand.AeccApplication


Namespace C3DDLL
Public Module General
    Public ReportsHH_hWnd As Int64
    ''' <summary>
    ''' HtmlHelp command value that opens a topic by the numeric context ID passed as dwData; the
    ''' IDH constants that follow are those IDs, one per report.
    ''' </summary>
    Public Const HH_HELP_CONTEXT = 15
    Public Const MODVER = "10.4"
    Public Const IDH_AECC_REPORTS_CREATE_PI_STATION_REPORT = 5789
    Public Const IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS = 5790
    Public Const IDH_AECC_REPORTS_CREATE_STAKEOUT_ALIGNMENT_REPORT = 5791
    Public Const IDH_AECC_REPORTS_CREATE_PVI_STATION_AND_CURVE_REPORT = 5792
    Public Const IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_PROFILES = 5793
    Public Const IDH_AECC_REPORTS_CREATE_VERTICAL_CURVE_REPORT = 5794
    Public Const IDH_AECC_REPORTS_CREATE_SLOPE_GRADE_REPORT = 5795
    Public Const IDH_AECC_REPORTS_CREATE_SECTION_DESIGN_REPORT = 5796
    Public Const IDH_AECC_REPORTS_CREATE_PARCEL_VOLUMES_REPORT = 5797
    Public Const IDH_AECC_REPORTS_CREATE_PARCEL_MAPCHECK_REPORT = 5798
    Public Const IDH_AECC_REPORTS_CREATE_STATION_OFFSET_TO_POINTS_REPORT = 5799
    Public Const IDH_AECC_REPORTS_CREATE_HEC_RAS_REPORT = 5800
    Public Declare Function ReportsHtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" _
        (ByVal hwndCaller As Int64, ByVal pszFile As String, ByVal uCommand As Int64, _
        ByVal dwData As Int64) As Int64

    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
        (ByVal hwnd As Int64, ByVal lpOperation As String, ByVal lpFile As String, _
        ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Int64) _
        As Int64

    ''' <summary>
    ''' Gets the AutoCAD COM application from the managed host, loads the Civil 3D land UI
    ''' application by ProgID, and returns the database of its active document.
    ''' </summary>
    Public Function getAeccDb() As Autodesk.AECC.Interop.Land.AeccDatabase
        Dim g_oAcadApp1 As AcadApplication = ACADAPP.AcadApplication
        Dim g_app As Autodesk.AECC.Interop.UiLand.AeccApplication = CType(g_oAcadApp1.GetInterfaceObject("AeccXUiLand.AeccApplication.10.4"), Autodesk.AECC.Interop.UiLand.AeccApplication)
        Dim g_doc1 As Autodesk.AECC.Interop.UiLand.AeccDocument = g_app.ActiveDocument
        getAeccDb = g_doc1.Application.ActiveDocument.Database
    End Function

    Public Function getReportsHelpFile() As String
        Dim oAcadApp As AcadApplication = ACADAPP.AcadApplication
        ' The path is built from AutoCAD's install folder, so it only resolves when the help file
        ' sits in that folder's Help subfolder.
        getReportsHelpFile = oAcadApp.Path() & "\Help\Civil3D2009.chm"
        ' Launches the file with the shell's associated viewer as well as returning its path.
        System.Diagnostics.Process.Start(getReportsHelpFile)
    End Function

    ' Converts an Equation Station To the "raw" number
    '    for example: "1234+56.78"  will return 123456.78
    '
    Public Function GetRawStation(ByVal equaStation As String) As Double
        ' Only the first "+" is removed, and Val then reads digits up to the first character it
        ' cannot parse, so "12+34+5" becomes "1234+5" and yields 1234.
        Dim rawStation As String = Replace(equaStation, "+", "", 1, 1)
        GetRawStation = Val(rawStation)
    End Function


    Public Function GetUnitStr() As String
        Select Case DLLC3DDLLCommands.g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit.Value
            Case Autodesk.AECC.Interop.Land.AeccCoordinateUnitType.aeccCoordinateUnitFoot : GetUnitStr = "Feet"
            Case Autodesk.AECC.Interop.Land.AeccCoordinateUnitType.aeccCoordinateUnitMeter : GetUnitStr = "Meters"
            Case Else : GetUnitStr = ""
        End Select
    End Function

    ''' <summary>
    ''' Sorts the array in place, because the array reference is passed, using late-bound &lt; and
    ''' &gt; comparisons. The value -2 means "not given" and is replaced by the array bounds. For
    ''' {3,1,2} the pivot is 1; the first pass swaps positions 0 and 1 to give {1,3,2} and leaves
    ''' i=1 and j=0, then recursion sorts 0..0 and 1..2.
    ''' </summary>
    Public Sub QuickSort(ByVal varArray As Object, Optional ByVal iLeft As Integer = -2, Optional ByVal iRight As Integer = -2)
        If iLeft = -2 Then
            iLeft = LBound(varArray)
        End If
        If iRight = -2 Then
            iRight = UBound(varArray)
        End If
        If (iLeft < iRight) Then
            Dim i As Integer
            ' This is a recursive subroutine that quickly sorts an array
            ' of items by repeatedly splitting the array into two parts
            ' and then calling itself to sort each part.
            Dim iMid As Integer = (iLeft + iRight) \ 2
            Dim j As Integer
            Dim Pivot
            ' Select a dividing item. Here we use the middle item.
            Pivot = varArray(iMid)
            ' Locate the item that goes in the middle of the array.
            i = iLeft
            j = iRight
            Do
                ' Search the array.
                Do While (varArray(i) < Pivot)
                    i = i + 1
                Loop
                Do While (varArray(j) > Pivot)
                    j = j - 1
                Loop
                ' See if the items are out of order.
                ' If they are, swap them.
                If (i <= j) Then
                    ' Advancing both indices after a swap ensures progress even when both elements
                    ' equal the pivot.
                    SwapElements(varArray, i, j)
                    i = i + 1
                    j = j - 1
                End If
            Loop While (i <= j)
            ' Use recursion to sort each sublist.
            If (j <= iMid) Then
                QuickSort(varArray, iLeft, j)
                QuickSort(varArray, i, iRight)
            Else
                QuickSort(varArray, i, iRight)
                QuickSort(varArray, iLeft, j)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works on the caller's array because the array is passed as a reference.
    ''' </summary>
    Public Sub SwapElements(ByVal varItems As Object, ByVal iItem1 As Integer, ByVal iItem2 As Integer)
        Dim TempValue
        ' Swap the items.
        TempValue = varItems(iItem2)
        varItems(iItem2) = varItems(iItem1)
        varItems(iItem1) = TempValue
    End Sub

    ''' <summary>
    ''' Starts a new visible Excel instance and opens the file there as a workbook, rather than
    ''' using a browser.
    ''' </summary>
    Public Sub OpenFileByDefaultBrowser(ByVal fileName As String)
        'Create excel object
        Dim excelApp As New Microsoft.Office.Interop.Excel.Application
        'Visible
        excelApp.Visible = True
        'Open workbook
        Dim excelWBook As Microsoft.Office.Interop.Excel.Workbook = excelApp.Workbooks.Open(fileName)
    End Sub

End Module
End Namespace
