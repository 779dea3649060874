' Stand-in for Excel's COM interop (Microsoft.Office.Interop.Excel): a workbook keeps its cells'
' values; SaveAs and Save write the first sheet as tab-separated text and Workbooks.Open reads such
' a file back. Formatting is accepted and dropped. An Application made visible prints its open
' sheet to standard output, which is what a user sees of a report here.
Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Application holds a Workbooks list, each Workbook holds a Sheets list that grows on demand,
    ''' and every Range reads and writes its Worksheet's Values dictionary under a row-and-column
    ''' key, which ToText turns back into rows.
    ''' </summary>
    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Enum XlBorderWeight
        xlMedium = -4138
    End Enum

    Public Enum XlHAlign
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum

    Public Enum XlColorIndex
        xlColorIndexAutomatic = -4105
    End Enum

    Public Class Application
        Public Property DisplayAlerts As Boolean
        Public ReadOnly Property Workbooks As Workbooks
        Public ReadOnly Property ActiveWindow As New Window()
        Private _visible As Boolean

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                ' In this stub, setting Visible to True prints the last-added workbook's first
                ' sheet to standard output, where Excel would show its window.
                Show()
            End Set
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return Workbooks(Workbooks.Count).Sheets(1)
            End Get
        End Property

        Friend Sub Show()
            If _visible AndAlso Workbooks.Count > 0 Then Console.Write(ActiveSheet.ToText())
        End Sub

        ''' <summary>
        ''' Quit does nothing here, unlike Excel, which closes the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Window
        Public Property DisplayGridlines As Boolean = True
    End Class

    Public Class Workbooks
        Private ReadOnly _app As Application
        Private ReadOnly _books As New List(Of Workbook)()

        Friend Sub New(ByVal app As Application)
            _app = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _books.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Workbook
            Get
                Return _books(index - 1)
            End Get
        End Property

        ''' <summary>
        ''' The template argument is ignored here; Excel bases the new workbook on it.
        ''' </summary>
        Public Function Add(Optional ByVal template As Object = Nothing) As Workbook
            Dim book As New Workbook()
            _books.Add(book)
            Return book
        End Function

        Public Function Open(ByVal fileName As String) As Workbook
            Dim book As Workbook = Add()
            book.Load(fileName)
            _app.Show()
            Return book
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Sheets As New Sheets()
        Public Property FullName As String

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        Friend Sub Load(ByVal fileName As String)
            FullName = fileName
            Dim row As Integer = 0
            For Each line As String In IO.File.ReadAllLines(fileName)
                row += 1
                Dim fields() As String = line.Split(ControlChars.Tab)
                For col As Integer = 0 To fields.Length - 1
                    If fields(col) <> "" Then Sheets(1).Cells(row, col + 1).Value = fields(col)
                Next
            Next
        End Sub

        Public Sub SaveAs(ByVal fileName As String)
            FullName = fileName
            Save()
        End Sub

        ''' <summary>
        ''' Save writes the first sheet as plain tab-separated text whatever the file name, where
        ''' Excel writes a workbook file.
        ''' </summary>
        Public Sub Save()
            IO.File.WriteAllText(FullName, Sheets(1).ToText())
        End Sub

        ''' <summary>
        ''' Close does nothing here, unlike Excel, which closes the workbook.
        ''' </summary>
        Public Sub Close(Optional ByVal saveChanges As Object = Nothing)
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly _sheets As New List(Of Worksheet)()

        Default Public ReadOnly Property Item(ByVal index As Integer) As Worksheet
            Get
                ' Asking for a sheet past the last one creates the missing sheets here, where
                ' Excel fails on an out-of-range index.
                While _sheets.Count < index
                    _sheets.Add(New Worksheet(Me))
                End While
                Return _sheets(index - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Friend ReadOnly Values As New Dictionary(Of Long, Object)()
        Friend ReadOnly Merged As New List(Of Range)()
        Private ReadOnly _owner As Sheets
        Private ReadOnly _pictures As New Pictures()

        Friend Sub New(ByVal owner As Sheets)
            _owner = owner
        End Sub

        ''' <summary>The sheet's pictures (an index of Missing asks for the collection).</summary>
        Public Function Pictures(Optional ByVal index As Object = Nothing) As Pictures
            Return _pictures
        End Function

        Public ReadOnly Property Cells As Range
            Get
                ' Cells is only cell A1 here, not Excel's whole-sheet range, though indexing it
                ' offsets from A1 as in Excel.
                Return New Range(Me, 1, 1, 1, 1)
            End Get
        End Property

        Public Function Range(ByVal cell1 As Range, ByVal cell2 As Range) As Range
            Return New Range(Me, Math.Min(cell1.Row, cell2.Row), Math.Min(cell1.Column, cell2.Column), Math.Max(cell1.Row, cell2.Row), Math.Max(cell1.Column, cell2.Column))
        End Function

        ''' <summary>Writes this sheet, as tab-separated text, to the file given.</summary>
        Public Sub SaveAs(ByVal fileName As String)
            IO.File.WriteAllText(fileName, ToText())
        End Sub

        Friend Shared Function Key(ByVal row As Integer, ByVal col As Integer) As Long
            Return CLng(row) * 100000 + col
        End Function

        ''' <summary>Rows up to the last one used, each up to its last value, tab-separated.</summary>
        Friend Function ToText() As String
            Dim lastRow As Integer = 0
            For Each k As Long In Values.Keys
                lastRow = Math.Max(lastRow, CInt(k \ 100000))
            Next
            Dim sb As New Text.StringBuilder()
            For row As Integer = 1 To lastRow
                Dim fields As New List(Of String)()
                For Each k As Long In Values.Keys
                    If k \ 100000 = row Then
                        Dim col As Integer = CInt(k Mod 100000)
                        While fields.Count < col : fields.Add("") : End While
                        fields(col - 1) = CStr(Values(k)).Replace(ControlChars.Tab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
                    End If
                Next
                sb.Append(String.Join(ControlChars.Tab, fields)).Append(vbLf)
            Next
            Return sb.ToString()
        End Function
    End Class

    ''' <summary>A rectangle of cells. Its value is its top-left cell's; formatting is dropped.</summary>
    Public Class Range
        Private ReadOnly _sheet As Worksheet
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Private ReadOnly _lastRow As Integer, _lastCol As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row As Integer, ByVal col As Integer, ByVal lastRow As Integer, ByVal lastCol As Integer)
            _sheet = sheet : _Row = row : _Column = col : _lastRow = lastRow : _lastCol = lastCol
        End Sub

        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As Range
            Get
                Return New Range(_sheet, Me.Row + row - 1, Column + col - 1, Me.Row + row - 1, Column + col - 1)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>Setting it fills every cell of the range, or the top-left one of a merged range.</summary>
        Public Property Value As Object
            Get
                ' Only the top-left cell's value is returned, where Excel returns an array for a
                ' multi-cell range.
                Dim v As Object = Nothing
                _sheet.Values.TryGetValue(Worksheet.Key(Row, Column), v)
                Return v
            End Get
            Set(ByVal v As Object)
                Dim merged As Boolean = _sheet.Merged.Exists(Function(m) m.Row = Row AndAlso m.Column = Column)
                For r As Integer = Row To If(merged, Row, _lastRow)
                    For c As Integer = Column To If(merged, Column, _lastCol)
                        If v Is Nothing OrElse TypeOf v Is String AndAlso v = "" Then
                            _sheet.Values.Remove(Worksheet.Key(r, c))
                        Else
                            _sheet.Values(Worksheet.Key(r, c)) = v
                        End If
                    Next
                Next
            End Set
        End Property

        Public Property FormulaR1C1 As Object
            Get
                Return Value
            End Get
            Set(ByVal v As Object)
                ' The formula is stored as plain text and never evaluated, unlike Excel.
                Value = v
            End Set
        End Property

        Public Sub Merge()
            _sheet.Merged.Add(Me)
        End Sub

        ''' <summary>
        ''' No border is drawn, and every argument is ignored.
        ''' </summary>
        Public Sub BorderAround(Optional ByVal lineStyle As Object = Nothing, Optional ByVal weight As Object = Nothing, Optional ByVal colorIndex As Object = Nothing, Optional ByVal color As Object = Nothing)
        End Sub

        Public Property HorizontalAlignment As Object
        Public Property NumberFormat As Object
        Public Property RowHeight As Object
        Public Property ColumnWidth As Object
        Public ReadOnly Property Font As New Format()
        Public ReadOnly Property Borders As New Format()
        Public ReadOnly Property Interior As New Format()
    End Class

    ''' <summary>A font, border or interior: its settings are accepted and dropped.</summary>
    Public Class Format
        Public Property Name As Object
        Public Property Size As Object
        Public Property Color As Object
        Public Property Bold As Object
    End Class

    Public Class Pictures
        Private ReadOnly _files As New List(Of String)()

        Public Function Insert(ByVal fileName As String, Optional ByVal converter As Object = Nothing) As Picture
            _files.Add(fileName)
            Return Item(_files.Count)
        End Function

        Default Public ReadOnly Property Item(ByVal index As Object) As Picture
            Get
                Using img As System.Drawing.Image = System.Drawing.Image.FromFile(_files(CInt(index) - 1))
                    Return New Picture With {.Width = img.Width, .Height = img.Height}
                End Using
            End Get
        End Property
    End Class

    Public Class Picture
        Public Property Width As Double
        Public Property Height As Double
    End Class

End Namespace
