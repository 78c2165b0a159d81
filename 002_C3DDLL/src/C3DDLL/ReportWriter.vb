' Builds Excel reports of Civil 3D alignment, profile and corridor data through Excel COM
' automation. WriteReportHeader creates and saves a new workbook with a title and an optional
' logo. Each AppendReport method then reopens that file in a new Excel instance, runs its
' extractor, writes a titled table from the given row and saves in Finally. Each returns the next
' free row as text, or an exception message, so callers chain tables by passing the returned row
' back in. The service note is buffered instead: WriteStationTable compacts, sorts and numbers one
' station's points from DataExtractorNotaDeServico arrays into the module-level matrizExcel
' buffer, and preencheExcel copies the whole buffer to the sheet at the end, aligning every
' station's EIXO in one column. The buffer and its counters are module state shared by all calls;
' AppendReportNotaDeServicoCanal resets them.
Imports System.IO
Imports C3DDLL.C3DDLL
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway
Imports Microsoft.Office.Interop

Namespace C3DDLL
Partial Public Module ReportWriter
   ''' <summary>
   ''' Buffer for the service note, indexed (row, column, layer). Layer 0 holds cell text. Layer 1
   ''' holds a marker: "C" for the "Estaca:" label cell, "D" for the station value cell, "E" for
   ''' point-name cells, and "B" in column 0 of each row of a station box. preencheExcel uses the
   ''' row and column as sheet coordinates, so buffer row 15 becomes sheet row 15.
   ''' </summary>
   Public matrizExcel(0 To 65535, 0 To 256, 0 To 1) As String
   ''' <summary>
   ''' Row after the last station block, set by WriteStationTable; preencheExcel copies rows 4
   ''' through this value.
   ''' </summary>
   Public matrizExcelLastLin As Long = 0
   ''' <summary>
   ''' Buffer column of the EIXO point, raised by WriteStationTable as stations are added.
   ''' preencheExcel shifts each row so that its EIXO lands in sheet column matrizExcelLastCol1 + 1.
   ''' </summary>
   Public matrizExcelLastCol1 As Integer = 0
   ''' <summary>
   ''' Highest raw matrizNSCompacta index seen, not a column number; preencheExcel adds 1 before use.
   ''' </summary>
   Public matrizExcelLastCol2 As Integer = 0

   Private g_tlbHeadArr() As String
   Private minhaLinha As Integer
   Private g_tlbHeadArr2() As String
   Private matriz(1000, 10) As String
   Private matrizEstacas(10000, 4) As String
   Private matrizPis(10000, 4) As String
   Private mesclaDados(10000, 24) As String
   Public mesclaDados2(10000, 25) As String
   ''' <summary>
   ''' Six slots, of which PreencheEstilos fills only 0 to 2 (title, station and data).
   ''' </summary>
   Public estilos(5) As estilo
   ''' <summary>
   ''' Next sheet row for service-note blocks. WriteStationTable advances it by 5 per station.
   ''' </summary>
   Public matrizExcelLinha As Long = 0

   ''' <summary>
   ''' Rewrites the same three style values on every call, so it can run once per report, as every
   ''' report method here does, without building up state. The alignment numbers are passed by
   ''' MesclaCelulas straight to HorizontalAlignment.
   ''' </summary>
   Private Sub PreencheEstilos()
      ' TITULO
      estilos(0).fonte = "Arial Unicode"
      estilos(0).fonteAlinhamento = 1
      estilos(0).fonteBold = True
      estilos(0).fonteColor = RGB(0, 0, 0)
      estilos(0).fonteSize = 20

      ' ESTACAO
      estilos(1).fonte = "Arial"
      estilos(1).fonteAlinhamento = 1
      estilos(1).fonteBold = False
      estilos(1).fonteColor = RGB(0, 0, 0)
      estilos(1).fonteSize = 1

      ' DADOS
      estilos(2).fonte = "Arial"
      estilos(2).fonteAlinhamento = 3
      estilos(2).fonteBold = False
      estilos(2).fonteColor = RGB(0, 0, 0)
      estilos(2).fonteSize = 1
   End Sub

   ''' <summary>
   ''' Styles only the top-left cell and then merges the range; once the range is merged, Excel
   ''' shows it with that cell's content and formatting. Example: RowIni 3, ColIni 1, rowFin 3,
   ''' colFin 10 gives one cell over A3:J3.
   ''' </summary>
   Private Sub MesclaCelulas(ByRef xlWorkSheet As Excel.Worksheet, RowIni As Integer, ColIni As Integer, rowFin As Integer, colFin As Integer, estilo As estilo)
      With xlWorkSheet
         .Cells(RowIni, ColIni).HorizontalAlignment = estilo.fonteAlinhamento
         .Cells(RowIni, ColIni).Font.Name = estilo.fonte
         .Cells(RowIni, ColIni).Font.Size = estilo.fonteSize
         .Cells(RowIni, ColIni).Font.Color = estilo.fonteColor
         .Cells(RowIni, ColIni).Font.Bold = estilo.fonteBold

         .Range(.Cells(RowIni, ColIni), .Cells(rowFin, colFin)).Merge
      End With
   End Sub

   ''' <summary>
   ''' Drops one COM reference on an Excel object and forces a garbage collection in Finally so the
   ''' Excel process can end. Exceptions are swallowed, so a report method can release all three of
   ''' its objects even when some were never created.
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
   ''' Returns True when the file exists but cannot be opened with FileShare.None because another
   ''' process holds it, and also on any other open error. A missing file returns False because the
   ''' Open is skipped and the flag is then cleared. A file that opens and closes at once also
   ''' returns False.
   ''' </summary>
   Public Function CheckFile(arq As String) As Boolean
      CheckFile = True

      Try
         If File.Exists(arq) Then
            File.Open(arq, FileMode.Open, FileAccess.Read, FileShare.None).Close()
         End If
         CheckFile = False
      Catch
         CheckFile = True
      End Try
   End Function

   ''' <summary>
   ''' Creates a workbook, writes the title in row 2 and the optional logo in row 1, saves it as
   ''' rptName and quits Excel. Returns a message when the file is locked or a step throws. On
   ''' success it reaches End Function without a Return and yields Nothing, so callers treat Nothing
   ''' as success. The Append methods later reopen the same file.
   ''' </summary>
   Public Function WriteReportHeader(rptName As String, origem As String, Optional oCorridorName As String = "") As String
      Dim relTitle As String = ""
      Dim adicional As String = ""
      ' The comparison uses the upper-cased origem, so any casing matches. An unmatched value
      ' leaves relTitle empty and the title cell blank. oCorridorName is used only in the
      ' NOTADESERVICOCANAL title.
      Select Case origem.ToUpper
         Case "ALINHAMENTOHORIZONTAL"
            relTitle = "Relatório de Alinhamento Horizontal"
         Case "ALINHAMENTOVERTICAL"
            relTitle = "Relatório de Alinhamento Vertical"
         Case "HORIZONTALPORESTACA"
            relTitle = "Relatório de Alinhamento Horizontal por Estaca"
         Case "VERTICALPORESTACA"
            relTitle = "Relatório de Alinhamento Vertical por Estaca"
         Case "ALINHAMENTOHORIZONTALCOMPLEMENTAR"
            relTitle = "Relatório de Alinhamento Horizontal Complementar"
         Case "NOTADESERVICOCANAL"
            relTitle = "Nota de Serviço - " & oCorridorName
      End Select

      ' Checked before Excel starts, so a locked report returns at once without starting an Excel
      ' process.
      If CheckFile(rptName) Then
         Return "O arquivo já está sendo usado em outro processo."
      End If

      ' Missing.Value makes Workbooks.Add use its default template.
      Dim obj As Object = System.Reflection.Missing.Value
      Dim xlApp As Excel.Application
      Dim xlWorkBook As Excel.Workbook
      Dim xlWorkSheet As Excel.Worksheet
      Try
         ' Each call starts its own Excel process; Finally closes the workbook, quits Excel and
         ' releases the references.
         xlApp = New Excel.Application
         xlWorkBook = xlApp.Workbooks.Add(obj)
         xlWorkSheet = xlWorkBook.Sheets(1)

         PreencheEstilos()

         ' Row 2 holds the title and row 1 is kept for the logo, so the Append callers begin their
         ' tables further down.
         With xlWorkSheet.Cells(2, 1) ' TITULO LINHA 2
            .FormulaR1C1 = relTitle
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Font.Name = "Arial Unicode"
            .Font.Size = 20
            .Font.Color = RGB(0, 0, 0)
            .Font.Bold = True
            .RowHeight = 40
         End With

         ' INSER LOGOTIPO
         Dim folder As String = Reflection.Assembly.GetExecutingAssembly.Location
         ' Cuts the assembly path at its last separator to get the DLL's folder; logotipo.jpg is
         ' inserted only when it sits in that folder.
         folder = folder.Substring(0, folder.LastIndexOf(IO.Path.DirectorySeparatorChar))
         Dim sImagem As String = folder & "/logotipo.jpg"
         If IO.File.Exists(sImagem) = True Then
            With xlApp.ActiveSheet
               Dim Pic As Excel.Pictures = xlApp.ActiveSheet.Pictures
               Pic.Insert(sImagem)
               ' The picture size is scaled by 72/96 and the height is capped at 400. Only the
               ' height is used, to size row 1. Example: a picture 200 high gives 150, so row 1
               ' becomes 158 high. The cap keeps the value plus 8 within Int16 for
               ' Convert.ToInt16.
               Dim pwidth As Double = (Pic.Item(1).Width * 72) / 96
               Dim pheight As Double = (Pic.Item(1).Height * 72) / 96
               If pheight > 400 Then pheight = 400
               ' Merges A1:J1 so the logo row spans the first ten columns.
               With .Range(xlWorkSheet.Cells(1, 1), xlWorkSheet.Cells(1, 10))
                  .Merge()
                  .Cells.RowHeight = System.Convert.ToInt16(pheight + 8)
               End With
            End With
         End If

         ' Alerts off: the hidden Excel replaces an existing report without asking.
         xlApp.DisplayAlerts = False
         ' The file format is the one Excel picks for the rptName extension; any file already
         ' there is replaced.
         xlWorkSheet.SaveAs(rptName)
      Catch ex As Exception
         Return ex.Message
      Finally
         ' Close runs without saving, so only the SaveAs above keeps the file. Excel or the
         ' workbook is Nothing when it failed to start or be added.
         If xlWorkBook IsNot Nothing Then xlWorkBook.Close()
         If xlApp IsNot Nothing Then xlApp.Quit()
         releaseObject(xlApp)
         releaseObject(xlWorkBook)
         releaseObject(xlWorkSheet)
      End Try
   End Function


   ''' <summary>
   ''' Writes the profile name at lastrow, a two-column Estaca/Cota header two rows below it and one
   ''' row per extracted station after that. Example: lastrow 10 with 5 data rows puts the header at
   ''' 12, data at 13 to 17, and returns "21", which leaves rows 18 to 20 blank. Because an
   ''' exception message is also returned as text, callers must parse the result to tell the two
   ''' apart.
   ''' </summary>
   Public Function AppendReportVerticalPorEstaca(oProfile As AeccProfile, stationStart As Double, stationEnd As Double, rptName As String, lastrow As Long) As String
      Dim obj As Object = System.Reflection.Missing.Value
      Dim xlApp As Excel.Application
      Dim xlWorkBook As Excel.Workbook
      Dim xlWorkSheet As Excel.Worksheet
      Try
         xlApp = New Excel.Application
         ' The report is opened in the new instance and taken as that instance's first workbook.
         xlApp.Workbooks.Open(rptName)
         xlWorkBook = xlApp.Workbooks.Item(1)
         xlWorkSheet = xlWorkBook.Worksheets(1)

         PreencheEstilos()

         With xlWorkSheet.Cells(lastrow, 1)
            .FormulaR1C1 = oProfile.Name
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
         End With

         lastrow = lastrow + 2
         With xlWorkSheet
            .Cells(lastrow, 1).FormulaR1C1 = "Estaca"
            .Cells(lastrow, 2).FormulaR1C1 = "Cota"
         End With

         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 2))
            .Borders.Color = RGB(0, 0, 0)
            .Interior.Color = RGB(211, 211, 211)
            .Font.Size = 10
            .Font.Name = "Arial Unicode MS"
            .Font.Bold = True
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
         End With

         Dim iRow As Integer
         Dim iCol As Integer

         ' ExtractData fills the shared linhaDadosFinais and matrizDadosFinais before the loop
         ' reads them. With zero rows the loop is skipped, and only the header and the border are
         ' drawn.
         DataExtractorVerticalPorEstaca.ExtractData(oProfile, stationStart, stationEnd)
         lastrow = lastrow + 1
         For iRow = 0 To DataExtractorVerticalPorEstaca.linhaDadosFinais - 1
            For iCol = 0 To 2
               ' Data row iRow goes to sheet row lastrow + iRow, and each written cell gets the
               ' same font and number format.
               With xlWorkSheet.Cells(iRow + lastrow, iCol + 1)
                  .FormulaR1C1 = DataExtractorVerticalPorEstaca.matrizDadosFinais(iRow, iCol)
                  .Font.Size = 10
                  .Font.Name = "Arial Unicode MS"
                  .NumberFormat = "#.##0,0000"
                  If iCol = 0 Then
                     .HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                  End If
               End With
            Next
         Next

         ' After the increment above, lastrow - 1 is the header row, so the box covers the header
         ' and every data row.
         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 1, 1), xlWorkSheet.Cells(lastrow + DataExtractorVerticalPorEstaca.linhaDadosFinais - 1, 2))
            .Borders.Color = RGB(0, 0, 0)
            .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
            .Cells.ColumnWidth = 12
         End With

         xlApp.ActiveWindow.DisplayGridlines = False

         ' Adds three blank rows between this table and the next table the caller appends.
         Return (lastrow + DataExtractorVerticalPorEstaca.linhaDadosFinais + 3).ToString
      Catch ex As Exception
         Return ex.Message
      Finally
         ' Save sits in Finally, as in every append method here, so rows written before an
         ' exception are still kept; when the report could not be opened there is no workbook.
         If xlWorkBook IsNot Nothing Then
            xlApp.DisplayAlerts = False
            xlWorkBook.Save()
            xlWorkBook.Close()
         End If
         If xlApp IsNot Nothing Then xlApp.Quit()
         releaseObject(xlApp)
         releaseObject(xlWorkBook)
         releaseObject(xlWorkSheet)
      End Try
   End Function


   ''' <summary>
   ''' Writes the profile name, a two-row merged header over ten columns, and the vertical curve
   ''' table from DataExtractorAlinhamentoVertical. The header is drawn only for finished-grade
   ''' profiles. An existing-ground profile shows a message box, and the extraction and data loop
   ''' below still run. Returns lastrow + 4 + rows + 3 as text, or an exception message.
   ''' </summary>
   Public Function AppendReportAlinhamentoVertical(oProfile As AeccProfile, stationStart As Double, stationEnd As Double, rptName As String, lastrow As Long) As String
      Dim obj As Object = System.Reflection.Missing.Value
      Dim xlApp As Excel.Application
      Dim xlWorkBook As Excel.Workbook
      Dim xlWorkSheet As Excel.Worksheet
      Try
         xlApp = New Excel.Application
         xlApp.Workbooks.Open(rptName)
         xlWorkBook = xlApp.Workbooks.Item(1)
         xlWorkSheet = xlWorkBook.Worksheets(1)

         PreencheEstilos()

         Dim iRow As Integer
         Dim iCol As Integer
         Dim sTitulo As String = ""

         With xlWorkSheet.Cells(lastrow, 1)
            .FormulaR1C1 = oProfile.Name
         End With

         lastrow = lastrow + 2
         If oProfile.Type = AeccProfileType.aeccProfileTypeExistingGround Then
            MsgBox("Solicitar desenvolvimento para ExistingGround")
         ElseIf oProfile.Type = AeccProfileType.aeccProfileTypeFinishedGrade Then
            ' Columns 1 to 5 each get one title merged down over both header rows. Columns 6-7 and
            ' 9-10 get a group title on the first row with L1/L2 or K1/K2 below it. Column 8 spans
            ' both rows.
            For iRow = 1 To 5
               Select Case iRow
                  Case 1
                     sTitulo = " Curva Nº "
                  Case 2
                     sTitulo = " Ponto "
                  Case 3
                     sTitulo = " Estaca "
                  Case 4
                     sTitulo = " Cota "
                  Case 5
                     sTitulo = " Declividade "
               End Select
               With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, iRow), xlWorkSheet.Cells(lastrow + 1, iRow))
                  .Interior.Color = RGB(211, 211, 211)
                  .Merge()
                  .FormulaR1C1 = sTitulo
                  .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                  .Borders.Color = RGB(0, 0, 0)
               End With
            Next

            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 7))
               .Interior.Color = RGB(211, 211, 211)
               .Merge()
               .FormulaR1C1 = " Comprimento "
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
               .Borders.Color = RGB(0, 0, 0)
            End With
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, 6), xlWorkSheet.Cells(lastrow + 1, 6))
               .Interior.Color = RGB(211, 211, 211)
               .Merge()
               .FormulaR1C1 = " L1 "
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
               .Borders.Color = RGB(0, 0, 0)
            End With
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, 7), xlWorkSheet.Cells(lastrow + 1, 7))
               .Interior.Color = RGB(211, 211, 211)
               .Merge()
               .FormulaR1C1 = " L2 "
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
               .Borders.Color = RGB(0, 0, 0)
            End With

            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 8), xlWorkSheet.Cells(lastrow + 1, 8))
               .Interior.Color = RGB(211, 211, 211)
               .Merge()
               .FormulaR1C1 = "Fmáx(m)"
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
               .Borders.Color = RGB(0, 0, 0)
            End With

            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 9), xlWorkSheet.Cells(lastrow, 10))
               .Interior.Color = RGB(211, 211, 211)
               .Merge()
               .FormulaR1C1 = " Constante K "
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
               .Borders.Color = RGB(0, 0, 0)
            End With
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, 9), xlWorkSheet.Cells(lastrow + 1, 9))
               .Interior.Color = RGB(211, 211, 211)
               .Merge()
               .FormulaR1C1 = " K1 "
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
               .Borders.Color = RGB(0, 0, 0)
            End With
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, 10), xlWorkSheet.Cells(lastrow + 1, 10))
               .Interior.Color = RGB(211, 211, 211)
               .Merge()
               .FormulaR1C1 = " K2 "
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
               .Borders.Color = RGB(0, 0, 0)
            End With
         End If

         ' Fills matrizDadosFinais with cell text and matrizDadosFinaisRowSpan with vertical
         ' spans, both indexed (row, column 0..9), before the loop below reads them.
         DataExtractorAlinhamentoVertical.ExtractDataAlinhamentoVertical(oProfile, stationStart, stationEnd)
         ' Data starts below the two header rows.
         lastrow = lastrow + 2
         Dim rowspan As Integer = 0
         Dim lastrowspan As Integer = -1
         For iRow = 0 To DataExtractorAlinhamentoVertical.linhaDadosFinais - 1
            For iCol = 0 To 9
               ' Null entries are written back into the extractor's shared arrays as "" and 0, so
               ' any later reader of those arrays sees the replaced values.
               If IsNothing(DataExtractorAlinhamentoVertical.matrizDadosFinais(iRow, iCol)) Then
                  DataExtractorAlinhamentoVertical.matrizDadosFinais(iRow, iCol) = ""
               End If
               If IsNothing(DataExtractorAlinhamentoVertical.matrizDadosFinaisRowSpan(iRow, iCol)) Then
                  DataExtractorAlinhamentoVertical.matrizDadosFinaisRowSpan(iRow, iCol) = 0
               End If
               ' A span n above 1 merges n sheet rows from this row down; 0 and 1 both give a
               ' single cell. Example: span 3 on data row 2 merges rows lastrow + 2 to lastrow + 4
               ' in that column.
               rowspan = DataExtractorAlinhamentoVertical.matrizDadosFinaisRowSpan(iRow, iCol)
               If rowspan > 0 Then
                  rowspan = rowspan - 1
               End If
               Dim celula As Excel.Range = xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + iRow, iCol + 1), xlWorkSheet.Cells(lastrow + iRow + rowspan, iCol + 1))
               If rowspan > 0 Then
                  celula.Merge()
               End If

               With celula
                  .FormulaR1C1 = DataExtractorAlinhamentoVertical.matrizDadosFinais(iRow, iCol)
                  .Font.Size = 10
                  .Font.Name = "Arial Unicode MS"
                  .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                  ' Columns 0, 5 and 6 get a whole-number format, columns 1 and 2 keep the
                  ' default, and the rest get four decimals.
                  Select Case iCol
                     Case 0, 5, 6
                        .NumberFormat = "0"
                     Case 3, 4, 7, 8, 9
                        .NumberFormat = "#.##0,0000"
                  End Select
               End With
               lastrowspan = rowspan
            Next
         Next

         ' The box starts at lastrow - 2, the first header row, and covers columns 1 to 10.
         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 2, 1), xlWorkSheet.Cells(lastrow + DataExtractorAlinhamentoVertical.linhaDadosFinais - 1, 10))
            .Borders.Color = RGB(0, 0, 0)
            .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Cells.ColumnWidth = 14
         End With

         xlApp.ActiveWindow.DisplayGridlines = False

         Return (lastrow + DataExtractorAlinhamentoVertical.linhaDadosFinais + 3).ToString
      Catch ex As Exception
         Return ex.Message
      Finally
         If xlWorkBook IsNot Nothing Then
            xlApp.DisplayAlerts = False
            xlWorkBook.Save()
            xlWorkBook.Close()
         End If
         If xlApp IsNot Nothing Then xlApp.Quit()
         releaseObject(xlApp)
         releaseObject(xlWorkBook)
         releaseObject(xlWorkSheet)
      End Try
   End Function

   ''' <summary>
   ''' Uses the vertical per-station layout with three columns (station, north and east) filled by
   ''' DataExtractorHorizontalPorEstaca.ExtractDataPI. Example: lastrow 10 with 4 rows puts the
   ''' header at 12 and data at 13 to 16, and returns "20".
   ''' </summary>
   Public Function AppendReportHorizontalPorEstaca(oAlignment As AeccAlignment, stationStart As Double, stationEnd As Double, rptName As String, lastrow As Long) As String
      Dim obj As Object = System.Reflection.Missing.Value
      Dim xlApp As Excel.Application
      Dim xlWorkBook As Excel.Workbook
      Dim xlWorkSheet As Excel.Worksheet
      Try
         xlApp = New Excel.Application
         xlApp.Workbooks.Open(rptName)
         xlWorkBook = xlApp.Workbooks.Item(1)
         xlWorkSheet = xlWorkBook.Worksheets(1)

         PreencheEstilos()

         With xlWorkSheet.Cells(lastrow, 1)
            .FormulaR1C1 = "Alinhamento: " & oAlignment.Name
         End With

         lastrow = lastrow + 2
         With xlWorkSheet
            .Cells(lastrow, 1).FormulaR1C1 = "Estaca"
            .Cells(lastrow, 2).FormulaR1C1 = "Norte"
            .Cells(lastrow, 3).FormulaR1C1 = "Este"
         End With
         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 3))
            .Borders.Color = RGB(0, 0, 0)
            .Interior.Color = RGB(211, 211, 211)
            .Font.Size = 10
            .Font.Name = "Arial Unicode MS"
            .Font.Bold = True
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
         End With

         Dim iRow As Integer
         Dim iCol As Integer

         ' The data comes from the shared linhaDadosFinais and matrizDadosFinais, which this call
         ' fills just before the loop reads them.
         DataExtractorHorizontalPorEstaca.ExtractDataPI(oAlignment, stationStart, stationEnd)
         lastrow = lastrow + 1
         For iRow = 0 To DataExtractorHorizontalPorEstaca.linhaDadosFinais - 1
            For iCol = 0 To 2
               With xlWorkSheet.Cells(iRow + lastrow, iCol + 1)
                  .FormulaR1C1 = DataExtractorHorizontalPorEstaca.matrizDadosFinais(iRow, iCol)
                  .Font.Size = 10
                  .Font.Name = "Arial Unicode MS"
                  .NumberFormat = "#.##0,0000"
                  If iCol = 0 Then
                     .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                  End If
               End With
            Next
         Next

         ' The box runs from the header row, lastrow - 1, to the last data row across columns 1 to
         ' 3.
         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 1, 1), xlWorkSheet.Cells(lastrow + DataExtractorHorizontalPorEstaca.linhaDadosFinais - 1, 3))
            .Borders.Color = RGB(0, 0, 0)
            .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Cells.ColumnWidth = 15
         End With

         xlApp.ActiveWindow.DisplayGridlines = False

         Return (lastrow + DataExtractorHorizontalPorEstaca.linhaDadosFinais + 3).ToString
      Catch ex As Exception
         Return ex.Message
      Finally
         If xlWorkBook IsNot Nothing Then
            xlApp.DisplayAlerts = False
            xlWorkBook.Save()
            xlWorkBook.Close()
         End If
         If xlApp IsNot Nothing Then xlApp.Quit()
         releaseObject(xlApp)
         releaseObject(xlWorkBook)
         releaseObject(xlWorkSheet)
      End Try
   End Function


   ''' <summary>
   ''' Writes a 13-column curve table. Merged group titles fill the first header row and sub-headers
   ''' for columns 5 to 13 fill the second. Data comes from
   ''' DataExtractorAlinhamentoHorizontal.dadosfinais, with vertical merges from dadosfinaisRowSpan.
   ''' Returns lastrow + 4 + linhaFinal + 3 as text, or an exception message.
   ''' </summary>
   Public Function AppendReportAlinhamentoHorizontal(oAlignment As AeccAlignment, stationStart As Double, stationEnd As Double, rptName As String, lastrow As Long) As String
      Dim obj As Object = System.Reflection.Missing.Value
      Dim xlApp As Excel.Application
      Dim xlWorkBook As Excel.Workbook
      Dim xlWorkSheet As Excel.Worksheet
      Try
         xlApp = New Excel.Application
         xlApp.Workbooks.Open(rptName)
         xlWorkBook = xlApp.Workbooks.Item(1)
         xlWorkSheet = xlWorkBook.Worksheets(1)

         PreencheEstilos()

         Dim iRow As Integer
         Dim iCol As Integer
         Dim sTitulo As String = ""

         With xlWorkSheet.Cells(lastrow, 1)
            .FormulaR1C1 = "Alinhamento: " & oAlignment.Name
         End With

         lastrow = lastrow + 2
         ' CURVA Nº covers columns 1 and 2 and both header rows. Columns 3 and 4 span both rows.
         ' COORDENADAS and ESTACA span columns 5 to 9 and 10 to 13 on the first row only.
         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow + 1, 2))
            .Interior.Color = RGB(211, 211, 211)
            .Merge()
            .FormulaR1C1 = " CURVA Nº "
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Borders.Color = RGB(0, 0, 0)
         End With

         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow + 1, 3))
            .Interior.Color = RGB(211, 211, 211)
            .Merge()
            .FormulaR1C1 = " COORDENADAS PI "
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Borders.Color = RGB(0, 0, 0)
         End With

         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow + 1, 4))
            .Interior.Color = RGB(211, 211, 211)
            .Merge()
            .FormulaR1C1 = " AZIMUTE "
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Borders.Color = RGB(0, 0, 0)
         End With

         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 9))
            .Interior.Color = RGB(211, 211, 211)
            .Merge()
            .FormulaR1C1 = " COORDENADAS "
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Borders.Color = RGB(0, 0, 0)
         End With

         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 10), xlWorkSheet.Cells(lastrow, 13))
            .Interior.Color = RGB(211, 211, 211)
            .Merge()
            .FormulaR1C1 = " ESTACA "
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Borders.Color = RGB(0, 0, 0)
         End With

         ' Here iRow holds a sheet column from 5 to 13 on the second header row.
         For iRow = 5 To 13
            Select Case iRow
               Case 5
                  sTitulo = " CC "
               Case 6
                  sTitulo = " TE ou PC "
               Case 7
                  sTitulo = " EC "
               Case 8
                  sTitulo = " CE "
               Case 9
                  sTitulo = " ET ou PT "
               Case 10
                  sTitulo = " INICIAL/TE/PC "
               Case 11
                  sTitulo = " EC "
               Case 12
                  sTitulo = " CE "
               Case 13
                  sTitulo = " ET/PT/FIM "
            End Select

            ' Each sub-header is a single cell that is shaded and bordered but not merged.
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, iRow), xlWorkSheet.Cells(lastrow + 1, iRow))
               .Interior.Color = RGB(211, 211, 211)
               .FormulaR1C1 = sTitulo
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
               .Borders.Color = RGB(0, 0, 0)
            End With
         Next

         ' linhaFinal is shared with the complementary report's extractor, so each method reads it
         ' only right after its own extraction call.
         DataExtractorAlinhamentoHorizontal.ExtractDataPIAlinhHorizontal(oAlignment, stationStart, stationEnd)
         lastrow = lastrow + 2
         Dim rowspan As Integer = 0
         Dim lastrowspan As Integer = -1
         For iRow = 0 To DataExtractorAlinhamentoHorizontal.linhaFinal - 1
            For iCol = 0 To 12
               If IsNothing(DataExtractorAlinhamentoHorizontal.dadosfinais(iRow, iCol)) Then
                  DataExtractorAlinhamentoHorizontal.dadosfinais(iRow, iCol) = ""
               End If
               If IsNothing(DataExtractorAlinhamentoHorizontal.dadosfinaisRowSpan(iRow, iCol)) Then
                  DataExtractorAlinhamentoHorizontal.dadosfinaisRowSpan(iRow, iCol) = 0
               End If
               rowspan = DataExtractorAlinhamentoHorizontal.dadosfinaisRowSpan(iRow, iCol)
               If rowspan > 0 Then
                  rowspan = rowspan - 1
               End If
               Dim celula As Excel.Range = xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + iRow, iCol + 1), xlWorkSheet.Cells(lastrow + iRow + rowspan, iCol + 1))
               If rowspan > 0 Then
                  celula.Merge()
               End If

               With celula
                  .FormulaR1C1 = DataExtractorAlinhamentoHorizontal.dadosfinais(iRow, iCol)
                  .Font.Size = 10
                  .Font.Name = "Arial Unicode MS"
                  .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                  ' Column 1 is matched but keeps the default format. Columns 3 and 5 to 9 get
                  ' four decimals, and the other columns keep their text as written.
                  Select Case iCol + 1
                     Case 1
                     Case 3, 5, 6, 7, 8, 9
                        celula.NumberFormat = "#.##0,0000"
                  End Select

               End With
               lastrowspan = rowspan
            Next
         Next
         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 2, 1), xlWorkSheet.Cells(lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal - 1, 13))
            .Borders.Color = RGB(0, 0, 0)
            .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Cells.ColumnWidth = 14
         End With
         ' Column 3, the PI coordinates, is widened after the box has set every column to 14, so
         ' it ends at 18.
         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 2, 3), xlWorkSheet.Cells(lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal - 1, 3))
            .Cells.ColumnWidth = 18
         End With
         xlApp.ActiveWindow.DisplayGridlines = False

         Return (lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal + 3).ToString
      Catch ex As Exception
         Return ex.Message
      Finally
         If xlWorkBook IsNot Nothing Then
            xlApp.DisplayAlerts = False
            xlWorkBook.Save()
            xlWorkBook.Close()
         End If
         If xlApp IsNot Nothing Then xlApp.Quit()
         releaseObject(xlApp)
         releaseObject(xlWorkBook)
         releaseObject(xlWorkSheet)
      End Try
   End Function

   ''' <summary>
   ''' Writes the transition and circular curve parameters. Curve number and deflection span both
   ''' header rows, and the group titles cover columns 3 to 9 and 10 to 13 with sub-headers below
   ''' them. Data comes from matrizFinalPE and matrizFinalPERowSpan, which
   ''' ExtractDataPIAlinhHorizComplementar fills. The return value follows the same lastrow + 4 +
   ''' rows + 3 rule.
   ''' </summary>
   Public Function AppendReportAlinhamentoHorizontalComplementar(oAlignment As AeccAlignment, stationStart As Double, stationEnd As Double, rptName As String, lastrow As Long) As String
      Dim obj As Object = System.Reflection.Missing.Value
      Dim xlApp As Excel.Application
      Dim xlWorkBook As Excel.Workbook
      Dim xlWorkSheet As Excel.Worksheet
      Try
         xlApp = New Excel.Application
         xlApp.Workbooks.Open(rptName)
         xlWorkBook = xlApp.Workbooks.Item(1)
         xlWorkSheet = xlWorkBook.Worksheets(1)

         PreencheEstilos()

         Dim iRow As Integer
         Dim iCol As Integer
         Dim sTitulo As String = ""

         With xlWorkSheet.Cells(lastrow, 1)
            .FormulaR1C1 = "Alinhamento: " & oAlignment.Name
         End With

         lastrow = lastrow + 2
         ' Curva Nº and Deflexão each merge two rows in a single column.
         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow + 1, 1))
            .Interior.Color = RGB(211, 211, 211)
            .Merge()
            .FormulaR1C1 = " Curva Nº "
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Borders.Color = RGB(0, 0, 0)
         End With

         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow + 1, 2))
            .Interior.Color = RGB(211, 211, 211)
            .Merge()
            .FormulaR1C1 = " Deflexão "
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Borders.Color = RGB(0, 0, 0)
         End With

         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 9))
            .Interior.Color = RGB(211, 211, 211)
            .Merge()
            .FormulaR1C1 = " Curva de Transição "
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Borders.Color = RGB(0, 0, 0)
         End With

         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 10), xlWorkSheet.Cells(lastrow, 13))
            .Interior.Color = RGB(211, 211, 211)
            .Merge()
            .FormulaR1C1 = " Curva Circular "
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Borders.Color = RGB(0, 0, 0)
         End With

         ' Here iRow is the sheet column, 3 to 13, that receives each sub-header.
         For iRow = 3 To 13
            Select Case iRow
               Case 3
                  sTitulo = " Lc "
               Case 4
                  sTitulo = " Ang. Espiral "
               Case 5
                  sTitulo = " Xc "
               Case 6
                  sTitulo = " Yc "
               Case 7
                  sTitulo = " TI "
               Case 8
                  sTitulo = " Tc "
               Case 9
                  sTitulo = " Ts "
               Case 10
                  sTitulo = " R "
               Case 11
                  sTitulo = " Ac "
               Case 12
                  sTitulo = " T "
               Case 13
                  sTitulo = " D "
            End Select

            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, iRow), xlWorkSheet.Cells(lastrow + 1, iRow))
               .Interior.Color = RGB(211, 211, 211)
               .FormulaR1C1 = sTitulo
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
               .Borders.Color = RGB(0, 0, 0)
            End With
         Next

         ' This fills matrizFinalPE and sets linhaFinal, which is the same counter the other
         ' horizontal report reads.
         DataExtractorAlinhamentoHorizontal.ExtractDataPIAlinhHorizComplementar(oAlignment, stationStart, stationEnd)
         lastrow = lastrow + 2
         Dim rowspan As Integer = 0
         Dim lastrowspan As Integer = -1
         For iRow = 0 To DataExtractorAlinhamentoHorizontal.linhaFinal - 1
            For iCol = 0 To 14
               If IsNothing(DataExtractorAlinhamentoHorizontal.matrizFinalPE(iRow, iCol)) Then
                  DataExtractorAlinhamentoHorizontal.matrizFinalPE(iRow, iCol) = ""
               End If
               If IsNothing(DataExtractorAlinhamentoHorizontal.matrizFinalPERowSpan(iRow, iCol)) Then
                  DataExtractorAlinhamentoHorizontal.matrizFinalPERowSpan(iRow, iCol) = 0
               End If
               rowspan = DataExtractorAlinhamentoHorizontal.matrizFinalPERowSpan(iRow, iCol)
               If rowspan > 0 Then
                  rowspan = rowspan - 1
               End If
               Dim celula As Excel.Range = xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + iRow, iCol + 1), xlWorkSheet.Cells(lastrow + iRow + rowspan, iCol + 1))
               If rowspan > 0 Then
                  celula.Merge()
               End If

               With celula
                  .FormulaR1C1 = DataExtractorAlinhamentoHorizontal.matrizFinalPE(iRow, iCol)
                  .Font.Size = 10
                  .Font.Name = "Arial Unicode MS"
                  .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                  ' Columns 1 and 3 get a whole-number format, column 9 two decimals, and columns
                  ' 5 to 8, 10, 12 and 13 three decimals. Columns 2, 4 and 11 keep their text as
                  ' written.
                  Select Case iCol + 1
                     Case 1, 3
                        .NumberFormat = "0"
                     Case 5, 6, 7, 8, 10, 12, 13
                        .NumberFormat = "#.##0,000"
                     Case 9
                        .NumberFormat = "#.##0,00"
                  End Select

               End With
               lastrowspan = rowspan
            Next
         Next
         ' Every column in the box is set to width 12.
         With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 2, 1), xlWorkSheet.Cells(lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal - 1, 13))
            .Borders.Color = RGB(0, 0, 0)
            .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Cells.ColumnWidth = 12
         End With
         xlApp.ActiveWindow.DisplayGridlines = False

         Return (lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal + 3).ToString
      Catch ex As Exception
         Return ex.Message
      Finally
         If xlWorkBook IsNot Nothing Then
            xlApp.DisplayAlerts = False
            xlWorkBook.Save()
            xlWorkBook.Close()
         End If
         If xlApp IsNot Nothing Then xlApp.Quit()
         releaseObject(xlApp)
         releaseObject(xlWorkBook)
         releaseObject(xlWorkSheet)
      End Try
   End Function

   ''' <summary>
   ''' Builds a corridor's service note. Resets the module buffer, extracts slope-stake data between
   ''' stationStart and stationEnd, and passes each station key with the sheet to AppendSingleTable.
   ''' preencheExcel then copies matrizExcel to the sheet. Blocks start at lastrow. The result is
   ''' the row after the last block, as text, or an exception message.
   ''' </summary>
   Public Function AppendReportNotaDeServicoCanal(oCorridor As AeccCorridor, oBaseline As AeccBaseline, oSampleLineGroup As AeccSampleLineGroup, stationStart As Double, stationEnd As Double, rptName As String, sCodeName As String, lastrow As Long) As String
      Dim obj As Object = System.Reflection.Missing.Value
      Dim xlApp As Excel.Application
      Dim xlWorkBook As Excel.Workbook
      Dim xlWorkSheet As Excel.Worksheet
      Try
         ' Both counters persist in the module, and preencheExcel increments matrizExcelLastCol2,
         ' so they are zeroed before each report; the buffer and its last row are emptied too.
         matrizExcelLastCol1 = 0
         matrizExcelLastCol2 = 0
         ' Sets every buffer entry, 65536 × 257 × 2, to Nothing; preencheCells turns Nothing back
         ' into "" when it reads a cell.
         Array.Clear(matrizExcel, 0, matrizExcel.Length)
         matrizExcelLastLin = 0
         xlApp = New Excel.Application
         xlApp.Workbooks.Open(rptName)
         xlWorkBook = xlApp.Workbooks.Item(1)
         xlWorkSheet = xlWorkBook.Worksheets(1)

         PreencheEstilos()

         Dim iRow As Integer
         Dim sTitulo As String = ""
         ' Blocks start at the caller's row because matrizExcel rows map one to one onto sheet
         ' rows.
         matrizExcelLinha = lastrow
         lastrow = lastrow + 2
         Dim oAlignment As AeccAlignment = oCorridor.Baselines(0).Alignment
         DataExtractorNotaDeServico.ExtractDataNSCanal(oCorridor, oBaseline, oSampleLineGroup, stationStart, stationEnd, sCodeName)
         Dim iStation As Double

         ' Stations are visited in the order of g_oSlopeStakeData.Keys, read by position, and each
         ' key is taken as a Double.
         Dim arrEstacas = DataExtractorNotaDeServico.g_oSlopeStakeData.Keys

         ' The count comes from the dictionary, so an empty extraction writes no blocks and the
         ' method returns lastrow unchanged.
         For iRow = 0 To DataExtractorNotaDeServico.g_oSlopeStakeData.Count - 1
            iStation = arrEstacas(iRow)
            AppendSingleTable(oCorridor, iStation, xlWorkSheet)
         Next

         ' The sheet is written only here; up to this point each station has only filled
         ' matrizExcel.
         preencheExcel(xlWorkSheet)
         xlApp.ActiveWindow.DisplayGridlines = False

         ' Example: starting at row 10 with one station, the block takes rows 10 to 13, row 14
         ' stays blank, and "15" is returned.
         Return matrizExcelLinha.ToString
      Catch ex As Exception
         Return ex.Message
      Finally
         If xlWorkBook IsNot Nothing Then
            xlApp.DisplayAlerts = False
            xlWorkBook.Save()
            xlWorkBook.Close()
         End If
         If xlApp IsNot Nothing Then xlApp.Quit()
         releaseObject(xlApp)
         releaseObject(xlWorkBook)
         releaseObject(xlWorkSheet)
      End Try
   End Function

   ''' <summary>
   ''' Copies arrData into row linhaNS of matrizNSExcel from column 1, dropping its first and last
   ''' elements. With bounds 0..5, elements 1..4 fill columns 1..4.
   ''' </summary>
   Private Sub WriteOneTableRow(arrData As Object, linhaNS As Integer)
      Dim linha As Integer
      Dim coluna As Integer
      linha = linhaNS
      coluna = 1
      ' With fewer than three elements the range is empty and nothing is copied.
      For iRow = LBound(arrData) + 1 To UBound(arrData) - 1
         DataExtractorNotaDeServico.matrizNSExcel(linha, coluna) = arrData(iRow)
         coluna = coluna + 1
      Next

   End Sub


   ''' <summary>
   ''' Builds one station block of the service note from matrizNSExcel rows 0..2. It drops empty
   ''' columns, sorts by distance, and renames and numbers the points. It then copies the result
   ''' into matrizExcel at matrizExcelLinha. Distance and elevation strings carry a one-character
   ''' suffix that is cut off. An empty string there makes Mid throw ArgumentException.
   ''' </summary>
   Private Sub WriteStationTable(arrData As Object, linhaNS As Integer, estaca As String)
      Dim linha As Integer

      Dim e1 As Long
      Dim k1 As Long
      Dim sTextoDist As String
      Dim l1 As Integer
      Dim nDistLen As Integer
      Dim dDist As Double
      Dim dDistSeguinte As Double
      Dim sDistValor As String
      Dim colunaEixo As Integer
      Dim sTrocaPto As String
      Dim sTrocaDist As String
      Dim sTrocaCota As String
      Dim colunaOffset As Integer
      Dim colunaNegativa As Integer

      ' Column 0 of matrizNSCompacta holds the row labels, so compacted points start at column 1.
      DataExtractorNotaDeServico.matrizNSCompacta(0, 0) = "Pto."
      DataExtractorNotaDeServico.matrizNSCompacta(1, 0) = "Dist"
      DataExtractorNotaDeServico.matrizNSCompacta(2, 0) = "Cota"
      e1 = 0
      Dim i As Integer
      i = 1
      ' Each of the three rows is compacted separately. A column is skipped only when all three
      ' rows are empty there, so every row drops the same columns and they stay aligned.
      ' contaColuna restarts per row and ends as the count of kept columns. Example: columns 0..5
      ' with 2 and 4 blank keep 0, 1, 3 and 5 as matrizNSCompacta columns 1..4, and contaColuna = 4.
      Do Until e1 > 2

         k1 = 0
         i = 1
         DataExtractorNotaDeServico.contaColuna = 0
         ' Scans buffer columns 0 through UBound(arrData, 1) - 1.
         Do While k1 < UBound(arrData, 1)

            ' The blank test reads all three matrizNSExcel rows at k1, whichever row e1 is
            ' copying.
            If DataExtractorNotaDeServico.matrizNSExcel(0, k1) = "" And DataExtractorNotaDeServico.matrizNSExcel(1, k1) = "" And DataExtractorNotaDeServico.matrizNSExcel(2, k1) = "" Then
               k1 = k1 + 1
            Else
               DataExtractorNotaDeServico.matrizNSCompacta(e1, i) = DataExtractorNotaDeServico.matrizNSExcel(e1, k1)
               k1 = k1 + 1
               i = i + 1
               DataExtractorNotaDeServico.contaColuna = DataExtractorNotaDeServico.contaColuna + 1
            End If
         Loop

         e1 = e1 + 1
      Loop

      ' Bubble sort on the Dist row. Each pass compares neighbours 1 to k1 - 1 and moves the
      ' largest remaining distance right, swapping Pto., Dist and Cota together. Val reads each
      ' distance after its last character is cut, so "-3.5m" gives -3.5. Example: -3m, 5m, 0m sort
      ' to -3m, 0m, 5m. A count of 0 or 1 skips the sort.
      k1 = DataExtractorNotaDeServico.contaColuna

      Do Until k1 <= 1
         For l1 = 1 To k1 - 1
            sTextoDist = DataExtractorNotaDeServico.matrizNSCompacta(1, l1)
            nDistLen = Len(sTextoDist)
            sDistValor = Mid(sTextoDist, 1, nDistLen - 1)
            dDist = Val(sDistValor)

            sTextoDist = DataExtractorNotaDeServico.matrizNSCompacta(1, l1 + 1)
            nDistLen = Len(sTextoDist)
            sDistValor = Mid(sTextoDist, 1, nDistLen - 1)
            dDistSeguinte = Val(sDistValor)

            If dDist > dDistSeguinte Then
               sTrocaPto = DataExtractorNotaDeServico.matrizNSCompacta(0, l1)
               sTrocaDist = DataExtractorNotaDeServico.matrizNSCompacta(1, l1)
               sTrocaCota = DataExtractorNotaDeServico.matrizNSCompacta(2, l1)
               DataExtractorNotaDeServico.matrizNSCompacta(0, l1) = DataExtractorNotaDeServico.matrizNSCompacta(0, l1 + 1)
               DataExtractorNotaDeServico.matrizNSCompacta(1, l1) = DataExtractorNotaDeServico.matrizNSCompacta(1, l1 + 1)
               DataExtractorNotaDeServico.matrizNSCompacta(2, l1) = DataExtractorNotaDeServico.matrizNSCompacta(2, l1 + 1)
               DataExtractorNotaDeServico.matrizNSCompacta(0, l1 + 1) = sTrocaPto
               DataExtractorNotaDeServico.matrizNSCompacta(1, l1 + 1) = sTrocaDist
               DataExtractorNotaDeServico.matrizNSCompacta(2, l1 + 1) = sTrocaCota
            End If
         Next
         k1 = k1 - 1
      Loop

      ' The rename scan runs from column UBound(arrData, 1) - 1 down to 1, so the labels in column
      ' 0 are never renamed.
      linha = UBound(arrData, 1) - 1

      ' arruma "Davilingt" Para "Offset"
      Do Until linha <= 0
         If DataExtractorNotaDeServico.matrizNSCompacta(0, linha) = "Daylight" Then
            DataExtractorNotaDeServico.matrizNSCompacta(0, linha) = "OFFSET"
         End If
         linha = linha - 1
      Loop

      colunaOffset = -1
      Dim colunaOffset2 As Integer
      colunaOffset2 = -1

      Dim cdist As String
      Dim cdistvalor As String
      Dim cdistlen As Integer

      ' controleOffset is given no value, so by the language rule it starts at 0; it counts the
      ' OFFSET columns found.
      Dim controleOffset As Integer

      colunaEixo = -1

      ' Visits only the kept columns, 1 to contaColuna.
      For k1 = 1 To DataExtractorNotaDeServico.contaColuna
         ' The count-1 test comes before the count-0 test so one column cannot be taken as both
         ' the first and the second OFFSET. Only the first two OFFSET columns are recorded.
         ' colunaOffset and colunaOffset2 stay -1 when absent.
         If DataExtractorNotaDeServico.matrizNSCompacta(0, k1) = "OFFSET" And controleOffset = 1 Then
            colunaOffset2 = k1
            controleOffset = controleOffset + 1
         End If

         If DataExtractorNotaDeServico.matrizNSCompacta(0, k1) = "OFFSET" And controleOffset = 0 Then
            colunaOffset = k1
            controleOffset = controleOffset + 1
         End If

         ' The distance still carries its suffix here, so the last character is cut before Val
         ' parses it.
         cdist = DataExtractorNotaDeServico.matrizNSCompacta(1, k1)
         cdistlen = Len(cdist)
         cdistvalor = Mid(cdist, 1, cdistlen - 1)
         dDist = Val(cdistvalor)


         ' After the sort, colunaNegativa ends as the last negative column. colunaNegativa starts at 0, so "colunaNegativa >
         ' 0" below means at least one negative distance was seen.
         If dDist < 0 Then colunaNegativa = k1

         ' Only the literal "0m" marks the centreline; "0.0m" does not. The sort puts zero after
         ' all negatives, so resetting colunaNegativa here keeps the colunaNegativa block below from running when an
         ' EIXO exists.
         If DataExtractorNotaDeServico.matrizNSCompacta(1, k1) = "0m" Then
            colunaEixo = k1
            DataExtractorNotaDeServico.matrizNSCompacta(0, k1) = "EIXO"
            colunaNegativa = -1
         End If

         ' The suffix is cut from Dist and Cota in place after the "0m" test above, so later steps
         ' and the sheet see plain numbers such as "0" and "12.5".
         cdist = DataExtractorNotaDeServico.matrizNSCompacta(1, k1)
         cdistlen = Len(cdist)
         cdistvalor = Mid(cdist, 1, cdistlen - 1)
         DataExtractorNotaDeServico.matrizNSCompacta(1, k1) = cdistvalor

         cdist = DataExtractorNotaDeServico.matrizNSCompacta(2, k1)
         cdistlen = Len(cdist)
         cdistvalor = Mid(cdist, 1, cdistlen - 1)
         DataExtractorNotaDeServico.matrizNSCompacta(2, k1) = cdistvalor


      Next

      ' With a centreline, points between an OFFSET and EIXO count down toward EIXO and points
      ' after EIXO count up from 1. OFFSET columns, and columns beyond them, keep their names.
      If colunaEixo > 0 Then

         If colunaOffset > 0 And colunaOffset2 > 0 Then
            ' Example: OFFSET at 1, EIXO at 4 and OFFSET at 7 give columns 2 and 3 the names "2"
            ' and "1", and columns 5 and 6 the names "1" and "2".
            e1 = colunaEixo - colunaOffset - 1
            For e = colunaOffset + 1 To colunaEixo - 1
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 - 1
            Next
            e1 = 1
            For e = colunaEixo + 1 To colunaOffset2 - 1
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 + 1
            Next
         End If
         If colunaOffset < 0 And colunaOffset2 < 0 Then
            ' Example: EIXO at column 3 of 5. e1 starts at 2 and gives "2", "1", EIXO, "1", "2";
            ' it steps down before EIXO and up from EIXO on.
            e1 = colunaEixo - 1
            For e = 1 To DataExtractorNotaDeServico.contaColuna
               If e <> colunaEixo Then
                  DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               End If
               If e = colunaEixo Then
                  DataExtractorNotaDeServico.matrizNSCompacta(0, e) = "EIXO"
               End If
               If e < colunaEixo Then
                  e1 = e1 - 1
               End If
               If e = colunaEixo Then
                  e1 = e1 + 1
               End If

               If e > colunaEixo Then
                  e1 = e1 + 1
               End If
            Next

         End If
         If colunaOffset > 0 And colunaOffset > colunaEixo And colunaOffset2 < 0 Then
            ' Left of EIXO, every column from 1 counts down to 1. Right of it, counting stops
            ' before the OFFSET, which keeps its label along with the columns after it.
            e1 = colunaEixo - 1
            For e = 1 To colunaEixo - 1
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 - 1
            Next
            e1 = 1
            For e = colunaEixo + 1 To colunaOffset - 1
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 + 1
            Next

         End If
         ' One OFFSET left of centre: the left side counts down to 1 after it, the right side up
         ' from 1 to the last column.
         If colunaOffset > 0 And colunaOffset < colunaEixo And colunaOffset2 < 0 Then
            ' Example: OFFSET at 2, EIXO at 5, 7 columns. Columns 3 and 4 get "2" and "1", columns
            ' 6 and 7 get "1" and "2", and column 1, before the OFFSET, keeps its name.
            e1 = colunaEixo - colunaOffset - 1
            For e = colunaOffset + 1 To colunaEixo - 1
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 - 1
            Next
            e1 = 1
            For e = colunaEixo + 1 To DataExtractorNotaDeServico.contaColuna
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 + 1
            Next
         End If
      End If

      ' This block is used only when no "0m" column exists. colunaNegativa, the last negative distance,
      ' then stands in for the centre, and no point is named EIXO.
      If colunaNegativa > 0 And colunaEixo < 0 Then

         If colunaOffset > 0 And colunaOffset2 > 0 Then
            ' Example: OFFSET at 1, last negative at 3, OFFSET at 6. Columns 2 and 3 get "2" and
            ' "1", column 4 gets "0" and then "1", and column 5 gets "2".
            e1 = colunaNegativa - colunaOffset
            ' This loop runs one column past colunaNegativa and gives that column 0. The next loop
            ' overwrites it with 1.
            For e = colunaOffset + 1 To colunaNegativa + 1
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 - 1
            Next
            e1 = 1
            For e = colunaNegativa + 1 To colunaOffset2 - 1
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 + 1
            Next
         End If
         ' With no OFFSET, columns 1..colunaNegativa are numbered colunaNegativa down to 1 and the rest 1 upward.
         ' The two points either side of the centre are therefore both 1.
         If colunaOffset < 0 And colunaOffset2 < 0 Then
            ' Example: 5 columns with the last negative at 2 give "2", "1", "1", "2", "3".
            e1 = colunaNegativa
            For e = 1 To colunaNegativa
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 - 1
            Next
            e1 = 1
            For e = colunaNegativa + 1 To DataExtractorNotaDeServico.contaColuna
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 + 1
            Next
         End If
         If colunaOffset > 0 And colunaOffset > colunaNegativa And colunaOffset2 < 0 Then
            ' e1 keeps its value at colunaNegativa, so the centre column and the one after it
            ' share a number. Example: last negative 2 and OFFSET at 5 give columns 1 to 4 the
            ' names "2", "1", "1", "2".
            e1 = colunaNegativa
            For e = 1 To colunaOffset - 1
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               If e < colunaNegativa Then e1 = e1 - 1
               If e > colunaNegativa Then e1 = e1 + 1
            Next

         End If
         If colunaOffset > 0 And colunaOffset < colunaNegativa And colunaOffset2 < 0 Then
            ' Example: OFFSET at 1, last negative 3, 5 columns. Columns 2 and 3 get "2" and "1",
            ' and columns 4 and 5 get "1" and "2".
            e1 = colunaNegativa - colunaOffset
            For e = colunaOffset + 1 To colunaNegativa
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 - 1
            Next
            e1 = 1
            For e = colunaNegativa + 1 To DataExtractorNotaDeServico.contaColuna
               DataExtractorNotaDeServico.matrizNSCompacta(0, e) = CStr(e1)
               e1 = e1 + 1
            Next
         End If
      End If

      DataExtractorNotaDeServico.matrizNSExcel(0, 0) = "Pto."
      DataExtractorNotaDeServico.matrizNSExcel(1, 0) = "Dist"
      DataExtractorNotaDeServico.matrizNSExcel(2, 0) = "Cota"
      ' Station row. Column 1 holds "Estaca:" marked "C", and column 2 holds the station text
      ' marked "D". preencheCells writes both at fixed columns 1 and 2, whatever the shift.
      matrizExcel(matrizExcelLinha, 1, 0) = "Estaca:"
      matrizExcel(matrizExcelLinha, 1, 1) = "C"
      ' rplDe is replaced by rplPara from DLLC3DDLLCommands before the station text is stored.
      matrizExcel(matrizExcelLinha, 2, 0) = estaca.Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
      matrizExcel(matrizExcelLinha, 2, 1) = "D"
      matrizExcelLinha = matrizExcelLinha + 1
      Dim colLast As Integer = 0
      e1 = 0
      Do Until e1 > 2
         k1 = 0
         ' Copies columns 0 to contaColuna of each row, labels included, into buffer rows
         ' matrizExcelLinha to matrizExcelLinha + 2.
         Do While k1 < DataExtractorNotaDeServico.contaColuna + 1
            ' matrizNSCompacta column k1 goes to buffer column k1 + 1, so the Pto., Dist and Cota labels
            ' land in sheet column 1.
            matrizExcel(matrizExcelLinha + e1, k1 + 1, 0) = DataExtractorNotaDeServico.matrizNSCompacta(e1, k1)
            If e1 = 0 Then
               matrizExcel(matrizExcelLinha + e1, k1 + 1, 1) = "E"
            End If
            ' matrizExcelLastCol1 only increases, to one past the EIXO's compact index, so it
            ' carries over across stations.
            If matrizExcel(matrizExcelLinha + e1, k1 + 1, 0) = "EIXO" Then
               If matrizExcelLastCol1 < k1 Then
                  matrizExcelLastCol1 = k1 + 1
               End If
            End If
            ' Keeps the largest compact index seen in any station; preencheExcel turns it into the
            ' last column to copy.
            If matrizExcelLastCol2 < k1 Then
               matrizExcelLastCol2 = k1
            End If
            k1 = k1 + 1
            ' sets a marca do numero de colunas
            If k1 > colLast Then colLast = k1
         Loop
         e1 = e1 + 1
      Loop

      ' Marks the station row and the three data rows with "B" in column 0. preencheExcel reads
      ' only the first of them to start a box and then jumps past the rest.
      For e1 = matrizExcelLinha - 1 To matrizExcelLinha + 2
         matrizExcel(e1, 0, 1) = "B"
      Next

      ' Block layout: with matrizExcelLinha = 10 on entry, the station row is 10 and the data rows
      ' are 11 to 13. Row 14 stays blank, and the next station starts at 15.
      matrizExcelLinha = matrizExcelLinha + 4
      ' matrizExcelLastLin points at the next station row, so preencheExcel's copy loop also
      ' covers one empty row after the last spacer.
      matrizExcelLastLin = matrizExcelLinha
   End Sub

   ''' <summary>
   ''' Writes one buffer cell to the sheet. Cells marked "C" and "D" go to fixed columns 1 and 2.
   ''' Every other cell goes to column col + desloc, with column 1 left unshifted, so the point
   ''' table moves right while the labels stay in place.
   ''' </summary>
   Private Sub preencheCells(ByRef xlWorkSheet As Excel.Worksheet, ByRef lin As Long, ByRef col As Integer, desloc As Integer)
      ' When a row's EIXO lies right of matrizExcelLastCol1 + 1 the shift is negative; it is cut
      ' to 0 so that no cell moves left.
      If desloc < 0 Then desloc = 0

      ' Array.Clear leaves Nothing, which is replaced by "" so the comparisons and Replace below
      ' work on a string.
      If IsNothing(matrizExcel(lin, col, 0)) Then
         matrizExcel(lin, col, 0) = ""
      End If

      If matrizExcel(lin, col, 1) = "C" Then
         With xlWorkSheet.Range(xlWorkSheet.Cells(lin, 1), xlWorkSheet.Cells(lin, 1))
            .FormulaR1C1 = "Estaca:"
            .Font.Size = 10
            .Font.Name = "Arial Unicode MS"
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
            .Font.Bold = True
         End With
      ElseIf matrizExcel(lin, col, 1) = "D" Then

         With xlWorkSheet.Range(xlWorkSheet.Cells(lin, 2), xlWorkSheet.Cells(lin, 2))
            .FormulaR1C1 = matrizExcel(lin, 2, 0)
            .Font.Size = 10
            .Font.Name = "Arial Unicode MS"
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
         End With
      Else
         ' Column 1 is never shifted, so the row labels stay in column 1.
         If col <= 1 Then
            desloc = 0
         End If
         With xlWorkSheet.Range(xlWorkSheet.Cells(lin, col + desloc), xlWorkSheet.Cells(lin, col + desloc))
            .Font.Size = 10
            .Font.Name = "Arial Unicode MS"

            ' In numeric text the dot is replaced by a comma, so "12.5" is written as "12,5".
            ' Point-name cells marked "E" get a whole-number format, and Dist and Cota cells get
            ' three decimals. Text such as "EIXO" or "OFFSET" is written unchanged.
            If IsNumeric(matrizExcel(lin, col, 0)) Then
               matrizExcel(lin, col, 0) = matrizExcel(lin, col, 0).Replace(".", ",")
               If matrizExcel(lin, col, 1) = "E" Then
                  .NumberFormat = "#.##0"
               Else
                  .NumberFormat = "#.##0,000"
               End If
            End If
            .FormulaR1C1 = matrizExcel(lin, col, 0)
            If col = 0 Then
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
               .Font.Bold = True
            Else
               .HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
            End If
         End With
      End If

   End Sub

   ''' <summary>
   ''' Copies matrizExcel to the sheet row by row from row 4 to matrizExcelLastLin, then merges the
   ''' station header cells and draws a box around each station. It must run after every station of
   ''' the report has been buffered, because it reads the final matrizExcelLastCol1 and
   ''' matrizExcelLastCol2 and changes matrizExcelLastCol2.
   ''' </summary>
   Private Sub preencheExcel(ByRef xlWorkSheet As Excel.Worksheet)
      Dim lin As Long = 0
      Dim col As Integer = 0
      Dim desloc As Integer = 0
      Dim k As Integer = 0
      ' Example: a largest index of 7 makes buffer columns 1 to 8 the ones copied.
      matrizExcelLastCol2 = matrizExcelLastCol2 + 1
      Dim maxLinsStation As Long = matrizExcelLastLin
      ' Rows below 4 are never copied, so a block must start at sheet row 4 or later to appear.
      For lin = 4 To maxLinsStation
         ' desloc is not reset per row, so the Dist and Cota rows, which hold no EIXO, reuse the
         ' shift found on the Pto. row above them; rows before any EIXO use 0. Example:
         ' matrizExcelLastCol1 6 with EIXO at column 4 gives desloc 3, so EIXO goes to sheet
         ' column 7, the same column a station with EIXO at 6 reaches with desloc 1.
         For k = 1 To matrizExcelLastCol2
            If matrizExcel(lin, k, 0) = "EIXO" Then
               desloc = matrizExcelLastCol1 - k + 1
               Exit For
            End If
         Next

         ' Columns up to matrizExcelLastCol1 are written right to left and the rest left to right.
         ' Each buffer column maps to its own sheet column.
         For col = matrizExcelLastCol1 To 1 Step -1
            preencheCells(xlWorkSheet, lin, col, desloc)
         Next
         For col = matrizExcelLastCol1 + 1 To matrizExcelLastCol2
            preencheCells(xlWorkSheet, lin, col, desloc)
         Next
      Next
      ' DADOS ESTACAS
      lin = 4
      ' A second increment widens the merge and the border one column past the last copied buffer
      ' column.
      matrizExcelLastCol2 = matrizExcelLastCol2 + 1

      ' Walks the block layout written by WriteStationTable. A "D" row is a station header whose
      ' columns from 3 onward are merged. A "B" row starts a four-row box: the station row plus
      ' the Pto., Dist and Cota rows. After a box the scan jumps 4 rows to the blank spacer row,
      ' which then advances by 1.
      While lin < matrizExcelLastLin
         If matrizExcel(lin, 2, 1) = "D" Then
            With xlWorkSheet.Range(xlWorkSheet.Cells(lin, 3), xlWorkSheet.Cells(lin, matrizExcelLastCol2))
               .Merge()
            End With
         End If
         If matrizExcel(lin, 0, 1) = "B" Then
            With xlWorkSheet.Range(xlWorkSheet.Cells(lin, 1), xlWorkSheet.Cells(lin + 3, matrizExcelLastCol2))
               .Borders.Color = RGB(0, 0, 0)
               .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
            End With
            lin = lin + 4
         Else
            lin = lin + 1
         End If
      End While

   End Sub
   ''' <summary>
   ''' Font settings that MesclaCelulas applies to a cell. fonteColor is a String, so it holds the
   ''' RGB result as text.
   ''' </summary>
   Public Structure estilo
      Dim fonte As String
      Dim fonteSize As Integer
      Dim fonteBold As Boolean
      Dim fonteColor As String
      Dim fonteAlinhamento As Integer
   End Structure

End Module
End Namespace
