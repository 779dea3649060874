' Writes engineering reports into an Excel workbook through COM interop. WriteReportHeader creates
' the file with a title and an optional logo. Each AppendReport function then reopens that file,
' writes one titled table starting at a row the caller gives, saves, and returns the row where the
' next table can begin. The table contents come from extractor modules whose arrays are read right
' after the extraction call. The service-note report instead stages its layout in the module array
' matrizExcel, tagging cells with letters; preencheExcel then copies it to the sheet, shifting
' each block so its EIXO column lines up. Every function starts and quits its own Excel instance
' and releases the COM wrappers in a Finally block.
Imports System.Runtime.InteropServices.Marshal
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway
Imports C3DDLL.C3DDLL.DataExtractorHorizontalPorEstaca
Imports C3DDLL.C3DDLL.DataExtractorAlinhamentoHorizontal

Namespace C3DDLL

    Public Module ReportWriter

        ''' <summary>
        ''' Captions for the service-note blocks. AppendReportNotaDeServicoCanal sets them, and
        ''' WriteOneTableRow2 writes them down column 1 of every block.
        ''' </summary>
        Private g_tlbHeadArr() As String
        ''' <summary>
        ''' Row cursor into matrizExcel while the service note is built. It starts at the caller's
        ''' lastrow, so staged rows equal sheet rows, and it grows by five per station: one station
        ''' row plus four entry rows.
        ''' </summary>
        Private minhaLinha As Integer
        Private g_tlbHeadArr2() As String

        ''' <summary>
        ''' Staging grid indexed (row, column, plane). Plane 0 holds the cell text and plane 1 a tag
        ''' letter read by preencheCells and preencheExcel. "C" and "D" mark the label and value
        ''' cells of a station row, "B" in column 0 marks the first of a block's four rows, and "E"
        ''' selects the whole-number format.
        ''' </summary>
        Public matrizExcel(65535, 256, 1) As String
        ''' <summary>
        ''' Last staged row that preencheExcel copies. It is set to minhaLinha - 1 once every
        ''' station has been staged.
        ''' </summary>
        Public matrizExcelLastLin As Long = 0
        ''' <summary>
        ''' Widest count over all stations of the columns left of EIXO: captions, left end and left
        ''' points. preencheExcel moves every block's EIXO to the column just after this count.
        ''' </summary>
        Public matrizExcelLastCol1 As Integer = 0
        ''' <summary>
        ''' While staging, the widest count of columns right of EIXO. Afterwards it is turned into
        ''' the last column index, and preencheExcel then enlarges it further.
        ''' </summary>
        Public matrizExcelLastCol2 As Integer = 0

        ''' <summary>
        ''' Six style slots. PreencheEstilos fills indexes 0 to 2 only, so the other slots keep
        ''' default field values.
        ''' </summary>
        Public estilos(5) As estilo
        ''' <summary>
        ''' Font settings that MesclaCelulas applies together to the top-left cell of a merged
        ''' range.
        ''' </summary>
        Public Structure estilo
            Dim fonte As String
            Dim fonteSize As Integer
            Dim fonteBold As Boolean
            Dim fonteColor As String
            Dim fonteAlinhamento As Integer
        End Structure

        ''' <summary>
        ''' Refills slots 0, 1 and 2 with the same values on every call, so the repeated calls from
        ''' each report function leave them unchanged. fonteColor is a String, so the RGB integer is
        ''' stored as text and converted back when it is assigned to Font.Color.
        ''' </summary>
        Private Sub PreencheEstilos()
            'Cabeçalho 
            estilos(0).fonte = "Arial Unicode"
            estilos(0).fonteAlinhamento = 1
            estilos(0).fonteBold = True
            estilos(0).fonteColor = RGB(0, 0, 0)
            estilos(0).fonteSize = 20

            'Subcabeçalho
            estilos(1).fonte = "Arial"
            estilos(1).fonteAlinhamento = 1
            estilos(1).fonteBold = False
            estilos(1).fonteColor = RGB(0, 0, 0)
            estilos(1).fonteSize = 1

            'Dados
            estilos(2).fonte = "Arial"
            estilos(2).fonteAlinhamento = 3
            estilos(2).fonteBold = False
            estilos(2).fonteColor = RGB(0, 0, 0)
            estilos(2).fonteSize = 1


        End Sub
        ''' <summary>
        ''' Styles the top-left cell first and then merges the rectangle from (RowIni, ColIni) to
        ''' (rowFin, colFin). A merged range shows the content and format of its top-left cell, so
        ''' styling that one cell is enough. Equal start and end coordinates format a single cell.
        ''' </summary>
        Private Sub MesclaCelulas(ByRef xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal RowIni As Integer,
                                  ByVal ColIni As Integer, ByVal rowFin As Integer, ByVal colFin As Integer,
                                  ByVal estilo As estilo)

            With xlWorkSheet
                .Cells(RowIni, ColIni).HorizontalAlignment = estilo.fonteAlinhamento
                .Cells(RowIni, ColIni).Font.Name = estilo.fonte
                .Cells(RowIni, ColIni).Font.Size = estilo.fonteSize
                .Cells(RowIni, ColIni).Font.Color = estilo.fonteColor
                .Cells(RowIni, ColIni).Font.Bold = estilo.fonteBold
                .Range(.Cells(RowIni, ColIni), .Cells(rowFin, colFin)).Merge()
            End With

        End Sub

        ''' <summary>
        ''' Drops the runtime wrapper's reference to a COM object so the Excel process can end. Any
        ''' failure is swallowed. GC.Collect in Finally runs in every case, letting other pending
        ''' wrappers be finalized. Setting obj to Nothing only clears the local parameter.
        ''' </summary>
        Private Sub releaseObject(ByVal obj As Object)
            Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
                obj = Nothing
            Catch ex As Exception
                obj = Nothing
            Finally
                GC.Collect()
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only when opening an existing file with FileShare.None throws, as happens
        ''' when another process already holds it open. A missing file, or an open that succeeds,
        ''' returns False. WriteReportHeader uses this to refuse a report file that is in use.
        ''' </summary>
        Public Function CheckFile(ByVal arq As String) As Boolean
            Dim canRead As Boolean = True
            Try
                If System.IO.File.Exists(arq) Then
                    Dim fs As System.IO.FileStream = Nothing
                    ' Exclusive share mode makes the open fail if any other handle to the file
                    ' exists. The stream is closed at once because only the attempt matters.
                    fs = System.IO.File.Open(arq, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
                    fs.Close()
                End If
                ' Reached for a free file and for a file that does not exist.
                Return False
            Catch ex As Exception
                ' Any exception from the open, not only a sharing conflict, is reported as "in
                ' use".
                Return True
            End Try
        End Function

        'Função usada pelo comando C_CRIRELATORIO
        Public Function WriteReportHeader(ByVal rptName As String, ByVal origem As String, Optional ByVal oCorridorName As String = "") As String
            ' Creates the report file: the title in row 2 and an optional logo over row 1, saved
            ' to rptName. On failure it returns the busy message or the exception text. On success
            ' it reaches End Function with no Return, so the result is Nothing. The Append
            ' functions later open this file and write from the row their caller passes.
            Dim retMsg As String = ""
            Dim tituloRelat As String = ""

            'Vamos montar um novo arquivo
            Select Case origem.ToUpper
                ' origem is upper-cased before matching, so the match ignores case. An unknown
                ' value leaves the title empty, and the file is still created.
                Case "ALINHAMENTOHORIZONTAL"
                    tituloRelat = "Relatório de Alinhamento Horizontal"
                Case "ALINHAMENTOVERTICAL"
                    tituloRelat = "Relatório de Alinhamento Vertical"
                Case "HORIZONTALPORESTACA"
                    tituloRelat = "Relatório de Alinhamento Horizontal por Estaca"
                Case "VERTICALPORESTACA"
                    tituloRelat = "Relatório de Alinhamento Vertical por Estaca"
                Case "ALINHAMENTOHORIZONTALCOMPLEMENTAR"
                    tituloRelat = "Relatório de Alinhamento Horizontal Complementar"
                Case "NOTADESERVICOCANAL"
                    ' oCorridorName is used only by this case, and it defaults to empty.
                    tituloRelat = "Nota de Serviço - " & oCorridorName
            End Select

            ' A file that is in use is rejected before any Excel instance is started, so nothing
            ' needs cleaning up on this path.
            If (CheckFile(rptName) = True) Then
                Return "O arquivo já está sendo usado em outro processo."
            End If

            'Some useful values.
            Dim missing As System.Object = System.Reflection.Missing.Value
            '0) Create an instance of Excel
            Dim excelApp As New Microsoft.Office.Interop.Excel.Application
            ' The new workbook has Excel's default sheets. Sheet 1 becomes the report sheet, and
            ' the Append functions open it as Worksheets(1).
            Dim excelWorkBook As Microsoft.Office.Interop.Excel.Workbook = excelApp.Workbooks.Add(missing)
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing

            Try
                ' get worksheets collection.
                xlWorkSheet = excelWorkBook.Sheets(1)

                PreencheEstilos()


                ' The title goes in row 2 so that row 1 stays free for the logo, which is merged
                ' across A1:J1 below.
                With xlWorkSheet.Cells(2, 1)
                    .FormulaR1C1 = tituloRelat
                    .HorizontalAlignment = 2

                    .Font.Name = "Arial Unicode"
                    .Font.Size = 20
                    .Font.Color = RGB(0, 0, 0)
                    .Font.Bold = True
                    .RowHeight = 40

                End With

                Dim targetPath As String
                ' Location is the full path of the running DLL. Cutting it at the last directory
                ' separator leaves its folder, where the logo file is looked up.
                Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
                targetPath = currentAssembly.Location
                targetPath = targetPath.Substring(0, targetPath.LastIndexOf(IO.Path.DirectorySeparatorChar))
                Dim logoTipoPath As String
                Dim logoHeight As Double
                Dim logoWidth As Double
                Dim logoPict As Object

                ' Windows accepts "/" as a path separator as well as "\", so the mixed path still
                ' resolves.
                logoTipoPath = targetPath + "/logotipo.jpg"
                If System.IO.File.Exists(logoTipoPath) Then

                    ' Pictures is taken from the active sheet, which in a workbook just created is
                    ' sheet 1, the same sheet written above.
                    logoPict = excelApp.ActiveSheet.Pictures(System.Type.Missing)
                    logoPict.Insert(logoTipoPath, System.Type.Missing)
                    ' The picture size is scaled by 72/96. For example, a picture 160 wide gives
                    ' 120, and one 600 high gives 450, which the next line caps at 400.
                    logoWidth = (logoPict.Item(1).Width * 72) / 96
                    logoHeight = (logoPict.Item(1).Height * 72) / 96
                    ' The cap plus the 8 added below keeps the row at most 408 points high, within
                    ' Excel's row-height limit of 409 points.
                    If logoHeight > 400 Then logoHeight = 400

                    Dim xlrangeCustom As Microsoft.Office.Interop.Excel.Range
                    ' Merging A1:J1 gives the logo one wide cell. Only the row height is taken
                    ' from the picture, with 8 extra points.
                    xlrangeCustom = xlWorkSheet.Range(xlWorkSheet.Cells(1, 1), xlWorkSheet.Cells(1, 10))
                    xlrangeCustom.Merge()
                    ' Convert.ToInt16 rounds the height to a whole number before the 8 is added.
                    ' For example, 120.6 becomes 121, giving a row height of 129.
                    xlrangeCustom.Cells.RowHeight = Convert.ToInt16(logoHeight) + 8

                    xlrangeCustom = Nothing
                End If

                ' With alerts on, Excel may show a dialog during SaveAs, for instance when a file
                ' of that name already exists.
                excelApp.DisplayAlerts = True

                ' Saving through the worksheet saves its whole workbook under rptName.
                xlWorkSheet.SaveAs(rptName)

            Catch ex As Exception
                ' The Finally block still closes and quits Excel after this Return.
                Return ex.Message
            Finally
                ' The workbook has just been saved, so Close normally raises no save prompt. Close
                ' and Quit run before the wrappers are released.
                excelWorkBook.Close()
                excelApp.Quit()

                releaseObject(excelApp)
                releaseObject(excelWorkBook)
                releaseObject(xlWorkSheet)
            End Try
        End Function

        ''' <summary>
        ''' Appends one profile's station and elevation table at row lastrow of the first sheet in
        ''' rptName. It returns, as text, the row for the next table, or the exception message; a
        ''' caller tells the two apart only by their content. Example: lastrow = 10 puts the name in
        ''' row 10, the header in row 12 and n data rows from row 13. The result is 13 + n + 3, so
        ''' with n = 5 rows 18 to 20 stay blank and "21" is returned.
        ''' </summary>
        Public Function AppendReportVerticalPorEstaca(ByVal oProfile As Autodesk.AECC.Interop.Land.AeccProfile,
                                         ByVal stationStart As Double,
                                         ByVal stationEnd As Double,
                                         ByVal rptName As String, _
                                         ByVal lastrow As Long) As String
            Dim missing As System.Object = System.Reflection.Missing.Value
            Dim excelApp As Microsoft.Office.Interop.Excel.Application
            Dim excelWorkBook As Microsoft.Office.Interop.Excel.Workbook
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet

            Try
                'Abertura do arquivo de relatório
                excelApp = New Microsoft.Office.Interop.Excel.Application
                ' Workbooks(1) is the file just opened, because this Excel instance was started a
                ' line earlier with no workbooks.
                excelApp.Workbooks.Open(rptName)
                excelWorkBook = excelApp.Workbooks(1)
                xlWorkSheet = excelWorkBook.Worksheets(1)

                PreencheEstilos()

                'Nome do perfil
                xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = oProfile.Name
                ' The same numeric alignment code 2 is used for the title cell in
                ' WriteReportHeader.
                xlWorkSheet.Cells(lastrow, 1).HorizontalAlignment = 2
                ' One blank row separates the profile name from the header.
                lastrow = lastrow + 2

                'Escreve cabeçalho
                xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = "Estaca"
                xlWorkSheet.Cells(lastrow, 2).FormulaR1C1 = "Cota"

                ' Only the two header cells get the grey fill and bold font. Data cells are
                ' formatted one by one in the loop below.
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 2))
                    .Borders.Color = RGB(0, 0, 0)
                    .Interior.Color = RGB(211, 211, 211)
                    .Font.Size = 10
                    .Font.Name = "Arial Unicode MS"
                    .Font.Bold = True
                    .HorizontalAlignment = 3
                End With

                'Vamos varrer o perfil e gravar no arquivo
                DataExtractorVerticalPorEstaca.ExtractData(oProfile, stationStart, stationEnd)

                ' The loop reads what the extractor module holds after ExtractData:
                ' linhaDadosFinais is the row count, and matrizDadosFinais(i, j) is the text of
                ' row i, column j.
                Dim targObj As Object
                Dim j As Integer
                Dim i As Integer
                ' lastrow now points at the header row, so adding 1 makes it the first data row.
                ' The frame and the return value below count from this new value.
                lastrow = lastrow + 1
                ' With linhaDadosFinais = 0 the body is skipped, and only the header row is
                ' framed.
                For i = 0 To DataExtractorVerticalPorEstaca.linhaDadosFinais - 1
                    For j = 0 To 2
                        targObj = xlWorkSheet.Cells(i + lastrow, j + 1)
                        targObj.FormulaR1C1 = DataExtractorVerticalPorEstaca.matrizDadosFinais(i, j)
                        targObj.Font.Size = 10
                        targObj.Font.Name = "Arial Unicode MS"
                        ' Every written cell gets the same number format pattern. It changes only
                        ' how numeric values are shown.
                        targObj.NumberFormat = "#.##0,0000"
                        ' Only the first column is centered here. The range formatting below
                        ' centers the framed columns afterwards.
                        If j = 0 Then targObj.HorizontalAlignment = 3
                    Next
                Next i

                ' The frame runs from the header row (lastrow - 1) to the last data row (lastrow +
                ' n - 1).
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 1, 1),
                                       xlWorkSheet.Cells(lastrow + DataExtractorVerticalPorEstaca.linhaDadosFinais - 1, 2))
                    .Borders.Color = RGB(0, 0, 0)
                    .BorderAround(Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous,
                            Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium,
                            Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic,
                            Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic)
                    .HorizontalAlignment = 3
                    ' ColumnWidth set through a range resizes the whole sheet columns, so earlier
                    ' tables in the same columns get this width too.
                    .Cells.ColumnWidth = 12
                End With

                ' ActiveWindow belongs to this instance and shows the opened report. The gridline
                ' setting is kept with the workbook when it is saved below.
                excelApp.ActiveWindow.DisplayGridlines = False

                ' lastrow is already the first data row here, so the value is first data row + row
                ' count + 3.
                Return (lastrow + DataExtractorVerticalPorEstaca.linhaDadosFinais + 3).ToString
            Catch ex As System.Exception
                Return ex.Message
            Finally
                ' Alerts are off so that Save, Close and Quit run without a dialog. This block
                ' runs even after a caught exception, so a partly written table is still saved;
                ' a report that could not be opened has no workbook to save.
                excelApp.DisplayAlerts = False
                If Not excelWorkBook Is Nothing Then
                    excelWorkBook.Save()
                    excelWorkBook.Close()
                End If
                excelApp.Quit()

                releaseObject(excelApp)
                releaseObject(excelWorkBook)
                releaseObject(xlWorkSheet)
            End Try
        End Function

        ''' <summary>
        ''' Appends a vertical-curve table for oProfile: the name at lastrow, a two-row header from
        ''' lastrow + 2, and data from lastrow + 4. It returns, as text, the first data row +
        ''' linhaDadosFinais + 3, or the exception message. For example, lastrow = 10 gives header
        ''' rows 12 and 13 and data from row 14; with 6 data rows the result is "23".
        ''' </summary>
        Public Function AppendReportAlinhamentoVertical(ByVal oProfile As Autodesk.AECC.Interop.Land.AeccProfile,
                                         ByVal stationStart As Double,
                                         ByVal stationEnd As Double,
                                         ByVal rptName As String,
                                         ByVal lastrow As Long) As String
            Dim missing As System.Object = System.Reflection.Missing.Value
            Dim excelApp As Microsoft.Office.Interop.Excel.Application
            Dim excelWorkBook As Microsoft.Office.Interop.Excel.Workbook
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet

            Try
                'Abertura do arquivo de relatório
                excelApp = New Microsoft.Office.Interop.Excel.Application
                excelApp.Workbooks.Open(rptName)
                excelWorkBook = excelApp.Workbooks(1)
                xlWorkSheet = excelWorkBook.Worksheets(1)

                PreencheEstilos()

                'Nome do perfil
                xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = oProfile.Name
                ' Unlike the other tables, the profile name gets no explicit alignment.
                lastrow = lastrow + 2

                'Escreve cabeçalho
                Dim talstr As String = ""
                With xlWorkSheet
                    ' Only finished-ground profiles get header captions. For an existing-ground
                    ' profile a message box is shown, and the code still extracts and writes the
                    ' data rows below the header rows, which stay blank.
                    If (oProfile.Type = Autodesk.AECC.Interop.Land.AeccProfileType.aeccExistingGround) Then
                        MsgBox("Solicitar desenvolvimento para ExistingGround")
                    ElseIf (oProfile.Type = Autodesk.AECC.Interop.Land.AeccProfileType.aeccFinishedGround) Then


                        ' Columns 1 to 5 each merge the two header rows into one caption cell.
                        For i = 1 To 5
                            Select Case i
                                Case 1 : talstr = " Curva Nº "
                                Case 2 : talstr = " Ponto "
                                Case 3 : talstr = " Estaca "
                                Case 4 : talstr = " Cota "
                                Case 5 : talstr = " Declividade "
                            End Select
                            With .Range(.Cells(lastrow, i), .Cells(lastrow + 1, i))
                                .Interior.Color = RGB(211, 211, 211)
                                .Merge()
                                .FormulaR1C1 = talstr
                                .HorizontalAlignment = 3
                                .Borders.Color = RGB(0, 0, 0)
                            End With
                        Next

                        ' =====================================================================
                        ' comprimento
                        With .Range(.Cells(lastrow, 6), .Cells(lastrow, 7))
                            ' Comprimento spans columns 6 and 7 in the first header row. L1 and L2
                            ' sit under it, one per column, in the second row.
                            .Interior.Color = RGB(211, 211, 211)
                            .Merge()
                            .FormulaR1C1 = " Comprimento "
                            .HorizontalAlignment = 3
                            .Borders.Color = RGB(0, 0, 0)
                        End With
                        ' =====================================================================
                        ' L1 e L2
                        With .Range(.Cells(lastrow + 1, 6), .Cells(lastrow + 1, 6))
                            ' Merging a one-cell range leaves it unchanged, so L1 and L2 are plain
                            ' formatted cells.
                            .Interior.Color = RGB(211, 211, 211)
                            .Merge()
                            .FormulaR1C1 = " L1 "
                            .HorizontalAlignment = 3
                            .Borders.Color = RGB(0, 0, 0)
                        End With

                        With .Range(.Cells(lastrow + 1, 7), .Cells(lastrow + 1, 7))
                            .Interior.Color = RGB(211, 211, 211)
                            .Merge()
                            .FormulaR1C1 = " L2 "
                            .HorizontalAlignment = 3
                            .Borders.Color = RGB(0, 0, 0)
                        End With
                        ' =====================================================================

                        ' Fmàx(m)
                        With .Range(.Cells(lastrow, 8), .Cells(lastrow + 1, 8))
                            ' Fmáx(m) occupies column 8 across both header rows.
                            .Interior.Color = RGB(211, 211, 211)
                            .Merge()
                            .FormulaR1C1 = "Fmáx(m)"
                            .HorizontalAlignment = 3
                            .Borders.Color = RGB(0, 0, 0)
                        End With

                        ' =====================================================================

                        ' Constante K
                        With .Range(.Cells(lastrow, 9), .Cells(lastrow, 10))
                            ' Constante K spans columns 9 and 10 in the first header row, with K1
                            ' and K2 under it.
                            .Interior.Color = RGB(211, 211, 211)
                            .Merge()
                            .FormulaR1C1 = " Constante K "
                            .HorizontalAlignment = 3
                            .Borders.Color = RGB(0, 0, 0)
                        End With

                        With .Range(.Cells(lastrow + 1, 9), .Cells(lastrow + 1, 9))
                            .Interior.Color = RGB(211, 211, 211)
                            .Merge()
                            .FormulaR1C1 = " K1 "
                            .HorizontalAlignment = 3
                            .Borders.Color = RGB(0, 0, 0)
                        End With

                        With .Range(.Cells(lastrow + 1, 10), .Cells(lastrow + 1, 10))
                            .Interior.Color = RGB(211, 211, 211)
                            .Merge()
                            .FormulaR1C1 = " K2 "
                            .HorizontalAlignment = 3
                            .Borders.Color = RGB(0, 0, 0)
                        End With

                    End If

                End With

                ' Extraction runs after the header is drawn. The loop reads the module's
                ' matrizDadosFinais, its span companion matrizDadosFinaisRowSpan, and the row
                ' count linhaDadosFinais.
                DataExtractorAlinhamentoVertical.ExtractDataAlinhamentoVertical(oProfile, stationStart, stationEnd)
                ' Moves past both header rows to the first data row.
                lastrow = lastrow + 2

                ' Inserir conteudo da tabela   
                Dim hh, extraRows As Integer
                extraRows = 0

                hh = -1
                With xlWorkSheet
                    ' Each data row fills ten columns, j = 0 to 9, written to sheet columns 1 to
                    ' 10.
                    For i = 0 To DataExtractorAlinhamentoVertical.linhaDadosFinais - 1
                        For j = 0 To 9


                            ' Empty entries are replaced inside the extractor's own arrays: a
                            ' missing text becomes "" and a missing span becomes 0. Any later
                            ' reader of those arrays sees the replaced values.
                            If IsNothing(DataExtractorAlinhamentoVertical.matrizDadosFinais(i, j)) Then DataExtractorAlinhamentoVertical.matrizDadosFinais(i, j) = ""

                            If IsNothing(DataExtractorAlinhamentoVertical.matrizDadosFinaisRowSpan(i, j)) Then DataExtractorAlinhamentoVertical.matrizDadosFinaisRowSpan(i, j) = 0

                            ' A span n greater than 1 covers n rows downward from this one. For
                            ' example, span 3 gives extraRows 2 and merges rows lastrow+i to
                            ' lastrow+i+2 in column j+1. Spans 0 and 1 both write a single cell.
                            extraRows = DataExtractorAlinhamentoVertical.matrizDadosFinaisRowSpan(i, j)
                            If extraRows > 0 Then extraRows = extraRows - 1

                            ' The range covers this cell plus the rows the span reaches. Text and
                            ' formats are set on the whole range, so after a merge they apply to
                            ' the merged cell.
                            Dim targObj = .Range(.Cells(lastrow + i, j + 1), .Cells(lastrow + i + extraRows, j + 1))
                            If extraRows > 0 Then targObj.Merge


                            targObj.FormulaR1C1 = DataExtractorAlinhamentoVertical.matrizDadosFinais(i, j)
                            targObj.Font.Size = 10
                            targObj.Font.Name = "Arial Unicode MS"
                            targObj.HorizontalAlignment = 3
                            ' Formats are chosen by the zero-based index j. Indexes 0, 5 and 6 get
                            ' the whole-number format, and 3, 4, 7, 8 and 9 the four-decimal
                            ' pattern. Indexes 1 and 2 get no format here.
                            Select Case j
                                Case 0, 5, 6
                                    targObj.NumberFormat = "0"
                                Case 3, 4, 7, 8, 9
                                    targObj.NumberFormat = "#.##0,0000"
                            End Select

                        Next
                    Next i


                    ' The frame starts at lastrow - 2, the first header row, and ends at the last
                    ' data row, across columns 1 to 10.
                    With .Range(.Cells(lastrow - 2, 1), .Cells(lastrow + DataExtractorAlinhamentoVertical.linhaDadosFinais - 1, 10))
                        .Borders.Color = RGB(0, 0, 0)
                        .BorderAround(Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous,
                            Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium,
                            Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic,
                            Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic)
                        .HorizontalAlignment = 3
                        ' Sets the width of sheet columns 1 to 10 for the whole sheet.
                        .Cells.ColumnWidth = 14
                    End With
                End With

                excelApp.ActiveWindow.DisplayGridlines = False

                ' Same rule as the other tables: first data row + row count + 3, as text.
                Return (lastrow + DataExtractorAlinhamentoVertical.linhaDadosFinais + 3).ToString
            Catch ex As System.Exception
                Return ex.Message
            Finally

                excelApp.DisplayAlerts = False
                If Not excelWorkBook Is Nothing Then
                    excelWorkBook.Save()
                    excelWorkBook.Close()
                End If
                excelApp.Quit()

                releaseObject(excelApp)
                releaseObject(excelWorkBook)
                releaseObject(xlWorkSheet)
            End Try
        End Function

        ''' <summary>
        ''' Same layout and return rule as AppendReportVerticalPorEstaca, but the table lists
        ''' station, north and east for oAlignment in three columns. The data come from
        ''' DataExtractorHorizontalPorEstaca after ExtractDataPI. For lastrow = 10 and 4 rows, the
        ''' header is row 12, the data fill rows 13 to 16, and the result is "20".
        ''' </summary>
        Public Function AppendReportHorizontalPorEstaca(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment,
                                                 ByVal stationStart As Double,
                                                 ByVal stationEnd As Double,
                                                 ByVal rptName As String, _
                                                 ByVal lastrow As Long) As String
            Dim missing As System.Object = System.Reflection.Missing.Value
            Dim excelApp As Microsoft.Office.Interop.Excel.Application
            Dim excelWorkBook As Microsoft.Office.Interop.Excel.Workbook
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet

            Try
                'Abertura do arquivo de relatório
                excelApp = New Microsoft.Office.Interop.Excel.Application
                excelApp.Workbooks.Open(rptName)
                excelWorkBook = excelApp.Workbooks(1)
                xlWorkSheet = excelWorkBook.Worksheets(1)

                PreencheEstilos()


                'nome do alinhamento
                xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = "Alinhamento: " & oAlignment.Name
                ' One blank row separates the alignment name from the header.
                lastrow = lastrow + 2

                'Escreve cabeçalho
                xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = "Estaca"
                xlWorkSheet.Cells(lastrow, 2).FormulaR1C1 = "Norte"
                xlWorkSheet.Cells(lastrow, 3).FormulaR1C1 = "Este"

                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 3))
                    .Borders.Color = RGB(0, 0, 0)
                    .Interior.Color = RGB(211, 211, 211)
                    .Font.Size = 10
                    .Font.Name = "Arial Unicode MS"
                    .Font.Bold = True
                    .HorizontalAlignment = 3
                End With

                'Vamos varrer o alinhamento e gravar no arquivo
                DataExtractorHorizontalPorEstaca.ExtractDataPI(oAlignment, stationStart, stationEnd)

                ' The loop reads DataExtractorHorizontalPorEstaca.matrizDadosFinais and
                ' linhaDadosFinais as they stand after ExtractDataPI.
                Dim targObj As Object
                Dim j As Integer
                Dim i As Integer
                ' From here lastrow is the first data row. The frame and the return value are both
                ' computed from it.
                lastrow = lastrow + 1
                For i = 0 To DataExtractorHorizontalPorEstaca.linhaDadosFinais - 1
                    For j = 0 To 2
                        targObj = xlWorkSheet.Cells(i + lastrow, j + 1)
                        targObj.FormulaR1C1 = DataExtractorHorizontalPorEstaca.matrizDadosFinais(i, j)
                        targObj.Font.Size = 10
                        targObj.Font.Name = "Arial Unicode MS"
                        ' All three columns get the same numeric pattern. Only the station column
                        ' is centered in the loop; the frame below centers the rest.
                        targObj.NumberFormat = "#.##0,0000"
                        If j = 0 Then targObj.HorizontalAlignment = 3
                    Next
                Next i

                ' The frame covers the header row (lastrow - 1) through the last data row, in
                ' columns 1 to 3.
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 1, 1),
                                       xlWorkSheet.Cells(lastrow + DataExtractorHorizontalPorEstaca.linhaDadosFinais - 1, 3))
                    .Borders.Color = RGB(0, 0, 0)
                    .BorderAround(Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous,
                            Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium,
                            Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic,
                            Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic)
                    .HorizontalAlignment = 3
                    ' Sets the width of sheet columns 1 to 3, which also affects earlier tables in
                    ' those columns.
                    .Cells.ColumnWidth = 15
                End With


                excelApp.ActiveWindow.DisplayGridlines = False

                ' The result is the first data row + row count + 3, as text, the same rule the
                ' other tables use.
                Return (lastrow + DataExtractorHorizontalPorEstaca.linhaDadosFinais + 3).ToString

            Catch ex As System.Exception
                Return ex.Message
            Finally
                excelApp.DisplayAlerts = False
                If Not excelWorkBook Is Nothing Then
                    excelWorkBook.Save()
                    excelWorkBook.Close()
                End If
                excelApp.Quit()

                releaseObject(excelApp)
                releaseObject(excelWorkBook)
                releaseObject(xlWorkSheet)
            End Try
        End Function
        ''' <summary>
        ''' Appends the horizontal-curve table of oAlignment: the name at lastrow, two header rows,
        ''' then 13 data columns. The data come from DataExtractorAlinhamentoHorizontal.dadosfinais,
        ''' with the row count in linhaFinal and vertical merges taken from dadosfinaisRowSpan. The
        ''' return follows the same rule as the other tables: first data row + row count + 3, as
        ''' text, or the exception message.
        ''' </summary>
        Public Function AppendReportAlinhamentoHorizontal(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment,
                                                 ByVal stationStart As Double,
                                                 ByVal stationEnd As Double,
                                                 ByVal rptName As String, _
                                                 ByVal lastrow As Long) As String
            Dim missing As System.Object = System.Reflection.Missing.Value
            Dim excelApp As Microsoft.Office.Interop.Excel.Application
            Dim excelWorkBook As Microsoft.Office.Interop.Excel.Workbook
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet

            Try
                'Abertura do arquivo de relatório
                excelApp = New Microsoft.Office.Interop.Excel.Application
                excelApp.Workbooks.Open(rptName)
                excelWorkBook = excelApp.Workbooks(1)
                xlWorkSheet = excelWorkBook.Worksheets(1)

                PreencheEstilos()


                'nome do alinhamento
                xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = "Alinhamento: " & oAlignment.Name
                lastrow = lastrow + 2

                'Escreve cabeçalho
                Dim talstr As String = ""
                With xlWorkSheet
                    ' CURVA Nº takes a 2×2 block, columns 1 and 2 across both header rows, so data
                    ' column 2 has no caption of its own.
                    With .Range(.Cells(lastrow, 1), .Cells(lastrow + 1, 2))
                        .Interior.Color = RGB(211, 211, 211)
                        .Merge()
                        .FormulaR1C1 = " CURVA Nº "
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With

                    ' COORDENADAS PI and AZIMUTE each fill one column across both header rows.
                    With .Range(.Cells(lastrow, 3), .Cells(lastrow + 1, 3))
                        .Interior.Color = RGB(211, 211, 211)
                        .Merge()
                        .FormulaR1C1 = " COORDENADAS PI "
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With

                    With .Range(.Cells(lastrow, 4), .Cells(lastrow + 1, 4))
                        .Interior.Color = RGB(211, 211, 211)
                        .Merge()
                        .FormulaR1C1 = " AZIMUTE "
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With

                    ' COORDENADAS spans columns 5 to 9 and ESTACA spans columns 10 to 13 in the
                    ' first header row. The loop below fills the second row under them.
                    With .Range(.Cells(lastrow, 5), .Cells(lastrow, 9))
                        .Interior.Color = RGB(211, 211, 211)
                        .Merge()
                        .FormulaR1C1 = " COORDENADAS "
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With

                    With .Range(.Cells(lastrow, 10), .Cells(lastrow, 13))
                        .Interior.Color = RGB(211, 211, 211)
                        .Merge()
                        .FormulaR1C1 = " ESTACA "
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With

                    ' Second-row captions go one per column and are not merged. Columns 5 to 9
                    ' hold coordinate points and columns 10 to 13 hold stations.
                    For i = 5 To 13
                        Select Case i
                            Case 5 : talstr = " CC "
                            Case 6 : talstr = " TE ou PC "
                            Case 7 : talstr = " EC "
                            Case 8 : talstr = " CE "
                            Case 9 : talstr = " ET ou PT "
                            Case 10 : talstr = " INICIAL/TE/PC "
                            Case 11 : talstr = " EC "
                            Case 12 : talstr = " CE "
                            Case 13 : talstr = " ET/PT/FIM "
                        End Select
                        With .Range(.Cells(lastrow + 1, i), .Cells(lastrow + 1, i))
                            .Interior.Color = RGB(211, 211, 211)
                            .FormulaR1C1 = talstr
                            .HorizontalAlignment = 3
                            .Borders.Color = RGB(0, 0, 0)
                        End With
                    Next
                End With


                ' The loop reads the module's dadosfinais, dadosfinaisRowSpan and linhaFinal as
                ' they stand after this call.
                DataExtractorAlinhamentoHorizontal.ExtractDataPIAlinhHorizontal(oAlignment, stationStart, stationEnd)
                ' Moves past both header rows to the first data row.
                lastrow = lastrow + 2

                ' Inserir conteudo da tabela   
                Dim hh, extraRows As Integer
                extraRows = 0

                hh = -1
                With xlWorkSheet
                    For i = 0 To DataExtractorAlinhamentoHorizontal.linhaFinal - 1
                        ' Thirteen columns per data row, j = 0 to 12, written to sheet columns 1
                        ' to 13.
                        For j = 0 To 12


                            ' The replacements write into the extractor's arrays: a missing text
                            ' becomes "" and a missing span becomes 0.
                            If IsNothing(DataExtractorAlinhamentoHorizontal.dadosfinais(i, j)) Then DataExtractorAlinhamentoHorizontal.dadosfinais(i, j) = ""

                            If IsNothing(DataExtractorAlinhamentoHorizontal.dadosfinaisRowSpan(i, j)) Then DataExtractorAlinhamentoHorizontal.dadosfinaisRowSpan(i, j) = 0

                            ' A span of 3 merges this row and the next two in the same column.
                            ' Spans 0 and 1 write a single cell.
                            extraRows = DataExtractorAlinhamentoHorizontal.dadosfinaisRowSpan(i, j)
                            If extraRows > 0 Then extraRows = extraRows - 1

                            Dim targObj = .Range(.Cells(lastrow + i, j + 1), .Cells(lastrow + i + extraRows, j + 1))
                            If extraRows > 0 Then targObj.Merge


                            targObj.FormulaR1C1 = DataExtractorAlinhamentoHorizontal.dadosfinais(i, j)
                            targObj.Font.Size = 10
                            targObj.Font.Name = "Arial Unicode MS"
                            targObj.HorizontalAlignment = 3
                            ' The format is chosen by sheet column number j + 1. Case 1 sets
                            ' nothing on purpose. Columns 3 and 5 to 9 get the four-decimal
                            ' pattern, and the rest get no format here.
                            Select Case j + 1
                                Case 1
                                Case 3, 5, 6, 7, 8, 9
                                    targObj.NumberFormat = "#.##0,0000"
                            End Select

                        Next
                    Next i


                    ' The frame runs from the first header row (lastrow - 2) to the last data row,
                    ' across columns 1 to 13.
                    With .Range(.Cells(lastrow - 2, 1), .Cells(lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal - 1, 13))
                        .Borders.Color = RGB(0, 0, 0)

                        .BorderAround(Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous,
                            Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium,
                            Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic,
                            Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic)

                        .HorizontalAlignment = 3
                        .Cells.ColumnWidth = 14
                    End With

                    ' Column 3 is widened after the block width of 14 has been set, so it ends at
                    ' 18. The reverse order would leave it at 14.
                    With .Range(.Cells(lastrow - 2, 3), .Cells(lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal - 1, 3))
                        .Cells.ColumnWidth = 18
                    End With

                End With


                excelApp.ActiveWindow.DisplayGridlines = False

                ' First data row + linhaFinal + 3, as text.
                Return (lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal + 3).ToString

            Catch ex As System.Exception
                Return ex.Message
            Finally
                excelApp.DisplayAlerts = False
                If Not excelWorkBook Is Nothing Then
                    excelWorkBook.Save()
                    excelWorkBook.Close()
                End If
                excelApp.Quit()

                releaseObject(excelApp)
                releaseObject(excelWorkBook)
                releaseObject(xlWorkSheet)
            End Try
        End Function

        ''' <summary>
        ''' Appends the complementary curve table. Curva Nº and Deflexão fill columns 1 and 2 across
        ''' both header rows, transition-curve elements fill columns 3 to 9, and circular-curve
        ''' elements fill columns 10 to 13. The data come from matrizFinalPE and
        ''' matrizFinalPERowSpan of DataExtractorAlinhamentoHorizontal after
        ''' ExtractDataPIAlinhHorizComplementar, with the row count read from linhaFinal. The return
        ''' rule matches the other tables.
        ''' </summary>
        Public Function AppendReportAlinhamentoHorizontalComplementar(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment,
                                                 ByVal stationStart As Double,
                                                 ByVal stationEnd As Double,
                                                 ByVal rptName As String, _
                                                 ByVal lastrow As Long) As String
            Dim missing As System.Object = System.Reflection.Missing.Value
            Dim excelApp As Microsoft.Office.Interop.Excel.Application
            Dim excelWorkBook As Microsoft.Office.Interop.Excel.Workbook
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet

            Try
                'Abertura do arquivo de relatório
                excelApp = New Microsoft.Office.Interop.Excel.Application
                excelApp.Workbooks.Open(rptName)
                excelWorkBook = excelApp.Workbooks(1)
                xlWorkSheet = excelWorkBook.Worksheets(1)

                PreencheEstilos()


                'nome do alinhamento
                xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = "Alinhamento: " & oAlignment.Name
                lastrow = lastrow + 2

                'Escreve cabeçalho
                Dim talstr As String = ""
                With xlWorkSheet
                    With .Range(.Cells(lastrow, 1), .Cells(lastrow + 1, 1))
                        .Interior.Color = RGB(211, 211, 211)
                        .Merge()
                        .FormulaR1C1 = " Curva Nº "
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With

                    With .Range(.Cells(lastrow, 2), .Cells(lastrow + 1, 2))
                        .Interior.Color = RGB(211, 211, 211)
                        .Merge()
                        .FormulaR1C1 = " Deflexão "
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With

                    ' Curva de Transição spans columns 3 to 9 and Curva Circular spans columns 10
                    ' to 13 in the first header row.
                    With .Range(.Cells(lastrow, 3), .Cells(lastrow, 9))
                        .Interior.Color = RGB(211, 211, 211)
                        .Merge()
                        .FormulaR1C1 = " Curva de Transição "
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With

                    With .Range(.Cells(lastrow, 10), .Cells(lastrow, 13))
                        .Interior.Color = RGB(211, 211, 211)
                        .Merge()
                        .FormulaR1C1 = " Curva Circular "
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With

                    ' Second-row captions go one per column, under the two group titles.
                    For i = 3 To 13
                        Select Case i
                            Case 3 : talstr = " Lc "
                            Case 4 : talstr = " Ang. Espiral "
                            Case 5 : talstr = " Xc "
                            Case 6 : talstr = " Yc "
                            Case 7 : talstr = " TI "
                            Case 8 : talstr = " Tc "
                            Case 9 : talstr = " Ts "
                            Case 10 : talstr = " R "
                            Case 11 : talstr = " Ac "
                            Case 12 : talstr = " T "
                            Case 13 : talstr = " D "
                        End Select
                        With .Range(.Cells(lastrow + 1, i), .Cells(lastrow + 1, i))
                            .Interior.Color = RGB(211, 211, 211)
                            .FormulaR1C1 = talstr
                            .HorizontalAlignment = 3
                            .Borders.Color = RGB(0, 0, 0)
                        End With
                    Next


                End With

                ' The loop reads matrizFinalPE, matrizFinalPERowSpan and linhaFinal as they stand
                ' after this call.
                DataExtractorAlinhamentoHorizontal.ExtractDataPIAlinhHorizComplementar(oAlignment, stationStart, stationEnd)
                ' Moves past both header rows to the first data row.
                lastrow = lastrow + 2


                ' Inserir conteudo da tabela   
                Dim hh, extraRows As Integer
                extraRows = 0
                hh = -1
                With xlWorkSheet
                    For i = 0 To DataExtractorAlinhamentoHorizontal.linhaFinal - 1
                        ' j runs 0 to 14, so sheet columns 1 to 15 are written for each row.
                        For j = 0 To 14


                            ' Missing entries are replaced inside the extractor's arrays, as in
                            ' the other tables.
                            If IsNothing(DataExtractorAlinhamentoHorizontal.matrizFinalPE(i, j)) Then DataExtractorAlinhamentoHorizontal.matrizFinalPE(i, j) = ""

                            If IsNothing(DataExtractorAlinhamentoHorizontal.matrizFinalPERowSpan(i, j)) Then DataExtractorAlinhamentoHorizontal.matrizFinalPERowSpan(i, j) = 0

                            ' A span n greater than 1 merges n rows downward in column j + 1;
                            ' spans 0 and 1 write one cell.
                            extraRows = DataExtractorAlinhamentoHorizontal.matrizFinalPERowSpan(i, j)
                            If extraRows > 0 Then extraRows = extraRows - 1

                            Dim targObj = .Range(.Cells(lastrow + i, j + 1), .Cells(lastrow + i + extraRows, j + 1))
                            If extraRows > 0 Then targObj.Merge


                            targObj.FormulaR1C1 = DataExtractorAlinhamentoHorizontal.matrizFinalPE(i, j)
                            targObj.Font.Size = 10
                            targObj.Font.Name = "Arial Unicode MS"
                            targObj.HorizontalAlignment = 3
                            ' Formats by sheet column: columns 1 and 3 are whole numbers; columns
                            ' 5 to 8, 10, 12 and 13 show three decimals; column 9 shows two
                            ' decimals; the rest get no format.
                            Select Case j + 1
                                Case 1, 3
                                    targObj.NumberFormat = "0"
                                Case 5, 6, 7, 8, 10, 12, 13
                                    targObj.NumberFormat = "#.##0,000"
                                Case 9
                                    targObj.NumberFormat = "#.##0,00"
                            End Select

                        Next
                    Next i


                    ' The frame covers the first header row through the last data row, in columns
                    ' 1 to 13, and the width of those columns is set to 12.
                    With .Range(.Cells(lastrow - 2, 1), .Cells(lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal - 1, 13))
                        .Borders.Color = RGB(0, 0, 0)

                        .BorderAround(Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous,
                            Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium,
                            Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic,
                            Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic)

                        .HorizontalAlignment = 3
                        .Cells.ColumnWidth = 12
                    End With

                End With


                excelApp.ActiveWindow.DisplayGridlines = False

                ' First data row + linhaFinal + 3, as text.
                Return (lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal + 3).ToString

            Catch ex As System.Exception
                Return ex.Message
            Finally
                excelApp.DisplayAlerts = False
                If Not excelWorkBook Is Nothing Then
                    excelWorkBook.Save()
                    excelWorkBook.Close()
                End If
                excelApp.Quit()

                releaseObject(excelApp)
                releaseObject(excelWorkBook)
                releaseObject(xlWorkSheet)
            End Try
        End Function

        '================================================================================================================
        Public Function AppendReportNotaDeServicoCanal(ByVal oCorridor As AeccCorridor,
                                                       ByVal oBaseline As AeccBaseline,
                                                       ByVal oSampleLineGroup As AeccSampleLineGroup,
                                                       ByVal stationStart As Double,
                                                       ByVal stationEnd As Double,
                                                       ByVal rptName As String,
                                                       ByVal sCodeName As String,
                                                       ByVal lastrow As Long) As Long
            ' Builds the service-note table for a corridor, one block per station key of
            ' DataExtractorNotaDeServico.g_oSlopeStakeData. Each block is a station row followed
            ' by four entry rows. Unlike the other Append functions, it returns a Long: minhaLinha
            ' + 3 on success, or lastrow unchanged after showing the error in a message box. For
            ' example, lastrow = 4 with two stations stages rows 4 to 13 and returns 17.
            Dim excelApp As Microsoft.Office.Interop.Excel.Application
            Dim excelWorkBook As Microsoft.Office.Interop.Excel.Workbook
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet

            Try
                'Abertura do arquivo de relatório
                excelApp = New Microsoft.Office.Interop.Excel.Application
                excelApp.Workbooks.Open(rptName)
                excelWorkBook = excelApp.Workbooks(1)
                xlWorkSheet = excelWorkBook.Worksheets(1)

                PreencheEstilos()

                ' The extraction runs first; the loop below then walks the keys of
                ' g_oSlopeStakeData.
                DataExtractorNotaDeServico.ExtractDataNSCanal(oCorridor, oBaseline, oSampleLineGroup, stationStart, stationEnd, sCodeName)

                ' matrizExcel rows are sheet rows. Cells left from an earlier report are cleared.
                Array.Clear(matrizExcel, 0, matrizExcel.Length)
                ' Four captions make every block four rows tall, which matches the + 4 step in
                ' AppendSingleTable.
                g_tlbHeadArr = {"Código", "Afastamento", "Cota", "Inclinação"}
                ' Staging starts at the caller's row, so staged row numbers are sheet row numbers.
                minhaLinha = lastrow
                ' Module fields keep their values between calls, so the width counters restart at
                ' 0 for each report.
                matrizExcelLastCol1 = 0
                matrizExcelLastCol2 = 0
                ' Stations are staged in the key order of the collection. Each call moves
                ' minhaLinha down five rows.
                For Each dStation As Double In DataExtractorNotaDeServico.g_oSlopeStakeData.Keys
                    AppendSingleTable(oCorridor, dStation, xlWorkSheet)
                Next
                ' minhaLinha points one past the last block, so this is the last staged row.
                matrizExcelLastLin = minhaLinha - 1
                ' AppendSingleTable leaves in matrizExcelLastCol2 the widest right side, counted
                ' from the EIXO column, which preencheExcel puts at matrizExcelLastCol1 + 1.
                matrizExcelLastCol2 = matrizExcelLastCol1 + 1 + matrizExcelLastCol2

                ' preencheExcel copies staged rows 4 to matrizExcelLastLin to the sheet, then
                ' merges and frames them.
                preencheExcel(xlWorkSheet)

                excelApp.ActiveWindow.DisplayGridlines = False

                Return minhaLinha + 3
            Catch ex As System.Exception
                MsgBox(ex.Message)
                ' The caller gets back its own starting row, so the next table starts where this
                ' one would have.
                Return lastrow
            Finally
                excelApp.DisplayAlerts = False
                If Not excelWorkBook Is Nothing Then
                    excelWorkBook.Save()
                    excelWorkBook.Close()
                End If
                excelApp.Quit()

                releaseObject(excelApp)
                releaseObject(excelWorkBook)
                releaseObject(xlWorkSheet)
            End Try
        End Function


        Private matriz(1000, 10) As String
        Private matrizEstacas(10000, 4) As String
        Private matrizPis(10000, 4) As String
        Private mesclaDados(10000, 24) As String
        Public mesclaDados2(10000, 25) As String
        Public local_Lastrow As Long = 0

        ''' <summary>
        ''' Stages one station block and widens the report's column counts. Example: 3 left and 2
        ''' right points use columns 3 to 5 for the left points, EIXO at 6, columns 7 and 8 for the
        ''' right points and the right end at 9. That makes matrizExcelLastCol1 at least 5 and
        ''' matrizExcelLastCol2 at least 3.
        ''' </summary>
        Private Sub AppendSingleTable(ByVal oCorridor As AeccCorridor,
                                      ByVal dStation As Double,
                                      ByRef xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet)
            ' ponto is indexed by module constants: nLeftIndex and nRightIndex give keyed
            ' collections of points, and nLeftEndIndex and nRightEndIndex give the entry arrays of
            ' the two ends.
            Dim ponto As Object = DataExtractorNotaDeServico.g_oSlopeStakeData.Item(dStation)
            Dim oLeft As Object = ponto(DataExtractorNotaDeServico.nLeftIndex)
            Dim oRight As Object = ponto(DataExtractorNotaDeServico.nRightIndex)
            ' keys is indexed with UBound, so it is used as an array, and the loop walks it from
            ' its last index down to 0.
            Dim keys As Object = oLeft.Keys
            Dim i As Integer
            ' col starts at 2, the left end's column. Every later write first adds 1, so the
            ' columns stay contiguous.
            Dim col As Integer = 2
            Dim eixo As Integer

            ' Column 1 holds the captions and column 2 the left end; the left points follow from
            ' the farthest in, then EIXO, the right points from the nearest out and the right end.
            WriteOneTableRow2(g_tlbHeadArr, 1, oCorridor.Baselines.Item(0).Alignment.GetStationStringWithEquations(dStation))
            ' This runs after WriteOneTableRow2, which has already moved minhaLinha to the first
            ' entry row.
            WriteOneTableRow(ponto(DataExtractorNotaDeServico.nLeftEndIndex), col)
            For i = UBound(keys) To 0 Step -1
                col = col + 1
                WriteOneTableRow(oLeft.Item(keys(i)), col)
            Next
            col = col + 1
            eixo = col
            ' EIXO is written on the first entry row, where the captions and points also start. It
            ' is the marker preencheExcel looks for when aligning this block.
            matrizExcel(minhaLinha, eixo, 0) = "EIXO"
            ' The right points follow the enumeration order of oRight.Keys, with no explicit sort.
            For Each key As Object In oRight.Keys
                col = col + 1
                WriteOneTableRow(oRight.Item(key), col)
            Next
            col = col + 1
            WriteOneTableRow(ponto(DataExtractorNotaDeServico.nRightEndIndex), col)

            ' eixo - 1 counts the columns left of EIXO, and col - eixo counts those to its right,
            ' the right end included.
            matrizExcelLastCol1 = Math.Max(matrizExcelLastCol1, eixo - 1)
            matrizExcelLastCol2 = Math.Max(matrizExcelLastCol2, col - eixo)
            ' Four entry rows; together with the station row, each station uses five rows.
            minhaLinha = minhaLinha + 4
        End Sub


        ''' <summary>
        ''' Writes one point's entries (code, offset, elevation, slope), or an end's (cut or fill,
        ''' distance, slope), down column coluna of the block starting at minhaLinha.
        ''' </summary>
        Private Sub WriteOneTableRow(ByVal arrData As Object, ByVal coluna As Integer)
            Dim i As Integer
            ' Entry i goes to row minhaLinha + i, so a four-entry array fills exactly the four
            ' block rows. The cursor is not moved here.
            For i = 0 To UBound(arrData)
                matrizExcel(minhaLinha + i, coluna, 0) = arrData(i)
            Next
        End Sub


        ''' <summary>
        ''' Writes the station row at minhaLinha, tagged "C" (the "Estaca:" label) and "D" (estaca
        ''' in column 2), then starts the block on the next row, tagged "B", with arrData's
        ''' captions down column coluna.
        ''' </summary>
        Private Sub WriteOneTableRow2(ByVal arrData As Object, ByVal coluna As Integer, ByVal estaca As String)
            ' Column 1 of the station row gets only its tag, because preencheCells writes the
            ' fixed label itself. The station text goes in column 2 next to its tag.
            matrizExcel(minhaLinha, 1, 1) = "C"
            matrizExcel(minhaLinha, 2, 0) = estaca
            matrizExcel(minhaLinha, 2, 1) = "D"
            minhaLinha = minhaLinha + 1
            ' Column 0 is never copied to the sheet. Its tag is read only by the framing pass of
            ' preencheExcel.
            matrizExcel(minhaLinha, 0, 1) = "B"
            WriteOneTableRow(arrData, coluna)
        End Sub

        ''' <summary>
        ''' Writes staged cell (lin, col) to the sheet. A "C" tag puts a bold "Estaca:" in column 1,
        ''' and a "D" tag puts the station text in column 2. Any other cell goes to column col +
        ''' desloc, except columns 1 and 2, which never shift. A negative shift is clamped to 0.
        ''' </summary>
        Private Sub preencheCells(ByRef xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet, ByRef lin As Long, ByRef col As Integer, ByVal desloc As Integer)
            If desloc < 0 Then
                desloc = 0
            End If
            ' Nothing becomes "" so that IsNumeric and Replace below work on a string. Empty cells
            ' are still written, which clears their target cell.
            If IsNothing(matrizExcel(lin, col, 0)) Then
                matrizExcel(lin, col, 0) = ""
            End If

            ' A tag decides the target column by itself, whatever col and desloc are.
            If matrizExcel(lin, col, 1) = "C" Then
                With xlWorkSheet.Range(xlWorkSheet.Cells(lin, 1), xlWorkSheet.Cells(lin, 1))
                    .FormulaR1C1 = "Estaca:"
                    .Font.Size = 10
                    .Font.Name = "Arial Unicode MS"
                    .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                    .Font.Bold = True
                End With

            ElseIf matrizExcel(lin, col, 1) = "D" Then
                With xlWorkSheet.Range(xlWorkSheet.Cells(lin, 2), xlWorkSheet.Cells(lin, 2))
                    .FormulaR1C1 = matrizExcel(lin, 2, 0)
                    .Font.Size = 10
                    .Font.Name = "Arial Unicode MS"
                    .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight
                End With
            Else

                ' Captions (column 1) and the left end (column 2) keep their columns, so only the
                ' points and EIXO move.
                If col <= 2 Then
                    desloc = 0
                End If
                With xlWorkSheet.Range(xlWorkSheet.Cells(lin, col + desloc), xlWorkSheet.Cells(lin, col + desloc))
                    .Font.Size = 10
                    .Font.Name = "Arial Unicode MS"
                    ' Numeric text has its periods replaced by commas before it is written. The
                    ' tag picks the format: "E" gets no decimals, anything else three decimals.
                    ' Non-numeric text gets no number format here.
                    If IsNumeric(matrizExcel(lin, col, 0)) Then
                        matrizExcel(lin, col, 0) = matrizExcel(lin, col, 0).Replace(".", ",")
                        If matrizExcel(lin, col, 1) = "E" Then
                            .NumberFormat = "#.##0"
                        Else
                            .NumberFormat = "#.##0,000"
                        End If

                    End If
                    .FormulaR1C1 = matrizExcel(lin, col, 0)
                    ' preencheExcel passes only columns from 1 upward, so the cells it sends take
                    ' the right-aligned branch.
                    If col = 0 Then
                        .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
                        .Font.Bold = True
                    Else
                        .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight
                    End If

                End With
            End If
        End Sub


        ''' <summary>
        ''' Copies matrizExcel to the sheet in two passes. The first writes rows 4 to
        ''' matrizExcelLastLin, shifting each block so its EIXO lands in column matrizExcelLastCol1
        ''' + 1. The second merges each station row from column 3 to the right edge and frames each
        ''' four-row block. matrizExcelLastCol2 grows by one before each pass: with a value of 9 on
        ''' entry, the search reaches column 10 and the merge and frame reach column 11.
        ''' </summary>
        Private Sub preencheExcel(ByRef xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet)

            Dim j As Long = 0
            Dim desloc As Integer = 0
            Dim i As Integer
            Dim rang As Microsoft.Office.Interop.Excel.Range

            ' The first pass scans one column past the staged right edge.
            matrizExcelLastCol2 = matrizExcelLastCol2 + 1


            ' Copying starts at sheet row 4, so staged rows before row 4 are not written.
            For j = 4 To matrizExcelLastLin

                ' #41 - DATA >>  preenche as estacas
                For i = 1 To matrizExcelLastCol2
                    ' Only the first entry row of a block holds EIXO. The station row and the
                    ' other three entry rows find no match, so they keep the previous row's shift.
                    If matrizExcel(j, i, 0) = "EIXO" Then
                        ' The shift moves the "EIXO" column to matrizExcelLastCol1 + 1. For
                        ' example, with matrizExcelLastCol1 = 6 and "EIXO" in column 4, the shift
                        ' is 3 and column 4 is written to column 7. If a row has no "EIXO", desloc
                        ' keeps the previous row's shift, or 0 before the first match.
                        desloc = matrizExcelLastCol1 - i + 1
                        Exit For
                    End If
                Next

                ' Each column maps to col + desloc. With desloc = 2, staged columns 3 to 5 land in
                ' columns 5 to 7, while columns 1 and 2 stay in place.
                For i = matrizExcelLastCol1 To 1 Step -1
                    preencheCells(xlWorkSheet, j, i, desloc)
                Next

                For i = matrizExcelLastCol1 + 1 To matrizExcelLastCol2
                    preencheCells(xlWorkSheet, j, i, desloc)
                Next

            Next
            ' The second pass restarts at row 4 and uses a right edge one column beyond the first
            ' pass.
            j = 4
            matrizExcelLastCol2 = matrizExcelLastCol2 + 1
            ' Example: station row 4 carries "D", so it is merged and j moves on by 1. Row 5
            ' carries "B", so rows 5 to 8 are framed and j jumps to 9, the next station row. The
            ' loop stops before matrizExcelLastLin, the last row of the final block, which never
            ' starts a block.
            While j < matrizExcelLastLin
                If matrizExcel(j, 2, 1) = "D" Then
                    ' On the station row, columns 3 through the right edge become one merged cell,
                    ' leaving columns 1 and 2 for the label and the station text.
                    With xlWorkSheet.Range(xlWorkSheet.Cells(j, 3), xlWorkSheet.Cells(j, matrizExcelLastCol2))
                        .Merge()
                    End With
                End If
                If matrizExcel(j, 0, 1) = "B" Then
                    ' The frame covers the block's four entry rows, from column 1 to the right
                    ' edge, with inner borders and a medium outline.
                    With xlWorkSheet.Range(xlWorkSheet.Cells(j, 1), xlWorkSheet.Cells(j + 3, matrizExcelLastCol2))
                        .Borders.Color = RGB(0, 0, 0)
                        .BorderAround(Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous,
                                     Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium,
                                     Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic,
                                     Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic)
                    End With
                    ' Skipping the rest of the block lands on the next station row.
                    j = j + 4
                Else
                    j = j + 1
                End If
            End While

        End Sub

    End Module

End Namespace
