' Writes alignment, profile and corridor data from the AECC interop objects into Excel workbooks
' through COM automation. WriteReportHeader creates and saves the workbook with a title and an
' optional logo. Each Append function then starts its own hidden Excel, opens that file, writes
' its tables from the row the caller passes, saves and quits. It returns a row number as text, or
' an exception message, so callers chain calls by passing each result on. Table values come from
' DataExtractor modules, whose shared arrays are filled by their extract call first. The
' service-note report builds every station table in the matrizExcel grid, then writes the grid so
' every axis column lines up.
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway
Imports C3DDLL.C3DDLL.DLLC3DDLLCommands
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Office.Interop

Namespace C3DDLL
''' <summary>
''' Every field below is module-level, so it keeps its contents between calls for as long as the
''' assembly stays loaded. The service-note functions rely on this to carry write positions and
''' column maxima from the table-building step to the sheet-writing step.
''' </summary>
Public Module ReportWriter

    Dim g_tlbHeadArr() As String ' array of column headers
    Dim minhaLinha As Integer

    Dim g_tlbHeadArr2() As String ' array of column headers
    ''' <summary>
    ''' Grid for the service-note report, indexed as row, column and plane. Plane 0 holds the cell
    ''' text and plane 1 holds a tag that preencheExcel and preencheCells read: C and D mark the
    ''' station caption and value, E marks the point-label row, and B in column 0 marks the four
    ''' rows of a table block. It has 65536 by 257 by 2 elements.
    ''' </summary>
    Public matrizExcel(65535, 256, 1) As String
    ''' <summary>
    ''' Row just past the last service-note table. preencheExcel scans matrizExcel only up to this
    ''' row, so WriteStationTable must set it before the sheet is written.
    ''' </summary>
    Public matrizExcelLastLin As Long = 0
    ''' <summary>
    ''' matrizExcelLastCol1 is the rightmost EIXO column over all tables; matrizExcelLastCol2 is the
    ''' widest table, counted as a matrizNSCompacta index.
    ''' </summary>
    Public matrizExcelLastCol1 As Integer = 0
    Public matrizExcelLastCol2 As Integer = 0

    Dim matriz(1000, 10) As String
    Dim matrizEstacas(10000, 4) As String
    Dim matrizPis(10000, 4) As String
    Dim mesclaDados(10000, 24) As String
    Public mesclaDados2(10000, 25) As String

    ''' <summary>
    ''' Next matrizExcel row for a service-note table. AppendReportNotaDeServicoCanal returns its
    ''' final value as the row where the next report section can start.
    ''' </summary>
    Public matrizExcelLinha As Long = 0

    ''' <summary>
    ''' Six style slots. PreencheEstilos fills indexes 0 to 2; the other three keep structure
    ''' defaults, a Nothing font name with zeros and False.
    ''' </summary>
    Public estilos(5) As estilo

    ''' <summary>
    ''' Font settings that MesclaCelulas applies to the top-left cell of a range before merging it.
    ''' fonteColor is a String, so the Integer returned by RGB is kept as its decimal text.
    ''' </summary>
    Structure estilo
        Public fonte As String
        Public fonteSize As Integer
        Public fonteBold As Boolean
        Public fonteColor As String
        Public fonteAlinhamento As Integer
    End Structure

    ''' <summary>
    ''' Every report function calls this after opening its workbook. The values never change, so
    ''' repeated calls only overwrite slots 0 to 2 with the same settings.
    ''' </summary>
    Private Sub PreencheEstilos()
        estilos(0).fonte = "Arial Unicode"
        estilos(0).fonteAlinhamento = 1
        estilos(0).fonteBold = True
        estilos(0).fonteColor = RGB(0, 0, 0)
        estilos(0).fonteSize = 20
        estilos(1).fonte = "Arial"
        estilos(1).fonteAlinhamento = 1
        estilos(1).fonteBold = False
        estilos(1).fonteColor = RGB(0, 0, 0)
        estilos(1).fonteSize = 1
        estilos(2).fonte = "Arial"
        estilos(2).fonteAlinhamento = 3
        estilos(2).fonteBold = False
        estilos(2).fonteColor = RGB(0, 0, 0)
        estilos(2).fonteSize = 1
    End Sub

    ''' <summary>
    ''' Formats the top-left cell of the rectangle with the given style, then merges the rectangle.
    ''' Formatting only that cell is enough, because a merged range shows the top-left cell's value
    ''' and format.
    ''' </summary>
    Private Sub MesclaCelulas(ByRef xlWorkSheet As Excel.Worksheet, ByVal RowIni As Integer, ByVal ColIni As Integer, ByVal rowFin As Integer, ByVal colFin As Integer, ByVal estilo As estilo)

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
    ''' Releases a runtime wrapper around an Excel COM object, so the Excel process can end once
    ''' Quit has run. Any exception is swallowed, so the caller's next release in its Finally still
    ''' runs. A garbage collection is forced on every call, which finalizes any wrappers still
    ''' pending.
    ''' </summary>
    Private Sub releaseObject(ByVal obj As Object)
        Try
            Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when arq exists but cannot be opened for exclusive reading; this is how a file
    ''' held open by another process shows up. A missing file, or one that opens, returns False, and
    ''' the probe handle is closed at once. Any exception counts as in use, so a denied or invalid
    ''' path also gives True.
    ''' </summary>
    Public Function CheckFile(ByVal arq As String) As Boolean
        Try
            If File.Exists(arq) Then
                File.Open(arq, FileMode.Open, FileAccess.Read, FileShare.None).Close()
            End If
            Return False
        Catch
            Return True
        End Try
    End Function


    ''' <summary>
    ''' Creates the report workbook. It puts the title chosen by origem in row 2, column 1, places
    ''' the logo in row 1 when logotipo.jpg sits beside the assembly, and saves to rptName. The
    ''' Append functions open this file later and write below these rows. A locked file returns a
    ''' message before Excel is started, and any failure inside the Try returns the exception text.
    ''' </summary>
    Public Function WriteReportHeader(ByVal rptName As String, ByVal origem As String, Optional ByVal oCorridorName As String = "") As String
        Dim Titulo As String = ""
        ' origem is matched without regard to case; for example, "NotaDeServicoCanal" selects the
        ' corridor title with oCorridorName appended. A Nothing origem raises here, outside the
        ' Try, so that exception reaches the caller instead of becoming the returned message.
        Select Case origem.ToUpper
            Case "ALINHAMENTOHORIZONTAL"
                Titulo = "Relatório de Alinhamento Horizontal"
            Case "ALINHAMENTOVERTICAL"
                Titulo = "Relatório de Alinhamento Vertical"
            Case "HORIZONTALPORESTACA"
                Titulo = "Relatório de Alinhamento Horizontal por Estaca"
            Case "VERTICALPORESTACA"
                Titulo = "Relatório de Alinhamento Vertical por Estaca"
            Case "ALINHAMENTOHORIZONTALCOMPLEMENTAR"
                Titulo = "Relatório de Alinhamento Horizontal Complementar"
            Case "NOTADESERVICOCANAL"
                Titulo = "Nota de Serviço - " & oCorridorName
            ' Any other origem leaves Titulo empty, so the file is still created, with a blank
            ' title cell.
            Case Else
        End Select

        ' Checked before Excel is started, so a locked report file costs no Excel process.
        If CheckFile(rptName) Then
            Return "O arquivo já está sendo usado em outro processo."
        End If

        Dim missing As Object = System.Reflection.Missing.Value
        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet
        Try
            xlApp = New Excel.Application
            ' Adding with Missing creates a workbook from the default template. Its first sheet
            ' receives the title and logo, and it is the workbook that SaveAs writes.
            xlWorkBook = xlApp.Workbooks.Add(missing)
            xlWorkSheet = xlWorkBook.Sheets(1)
            PreencheEstilos()


            ' The title goes in row 2 because row 1 is kept for the logo, which is merged across
            ' columns 1 to 10 below.
            With xlWorkSheet.Cells(2, 1)
                .FormulaR1C1 = Titulo
                .HorizontalAlignment = 2
                .Font.Name = "Arial Unicode"
                .Font.Size = 20
                .Font.Color = RGB(0, 0, 0)
                .Font.Bold = True
                .RowHeight = 40
            End With
            '----------------Inclui LOGO-----------------
            Dim caminho As String = System.Reflection.Assembly.GetExecutingAssembly.Location
            ' Cuts the file name from the assembly path, leaving the folder where the logo is
            ' looked for.
            caminho = caminho.Substring(0, caminho.LastIndexOf(IO.Path.DirectorySeparatorChar))
            Dim caminhoLogo As String = caminho & "/logotipo.jpg"
            If File.Exists(caminhoLogo) Then
                Dim shapes As Excel.Pictures

                ' The fresh workbook's active sheet is xlWorkSheet, so the picture is inserted on
                ' the report sheet.
                shapes = xlApp.ActiveSheet.Pictures
                shapes.Insert(caminhoLogo)

                ' Item(1) is the picture just inserted, since it is the only one on the new sheet.
                ' Its size is scaled by 72/96, so a height of 200 becomes 150, and the height is
                ' capped at 400.
                Dim mWidth As Double = shapes.Item(1).Width * 72 / 96
                Dim mHeight As Double = shapes.Item(1).Height * 72 / 96
                If mHeight > 400 Then mHeight = 400

                ' Row 1 is merged across columns 1 to 10 and given the scaled height plus 8, so a
                ' height of 150 gives a row of 158. The cap keeps the row at most 408, within
                ' Excel's maximum row height of 409 points.
                With xlWorkSheet.Range(xlWorkSheet.Cells(1, 1), xlWorkSheet.Cells(1, 10))
                    .Merge()
                    .Cells.RowHeight = System.Convert.ToInt16(mHeight) + 8
                End With
            End If
            '---------------Fim inclusao logo------------------------------


            ' With DisplayAlerts off, the hidden Excel replaces an existing file of the same name
            ' without asking.
            xlApp.DisplayAlerts = False
            ' Passing Missing for every optional argument leaves Excel's defaults in place for
            ' format, password and the other options, so the workbook is saved under rptName.
            xlWorkSheet.SaveAs(rptName, missing, missing, missing, missing, missing, missing, missing, missing)
        Catch ex As Exception
            Return ex.Message
        Finally
            ' Close, Quit and the releases run on every path, so no hidden Excel instance is left
            ' running; Excel or the workbook is Nothing when it failed to start or be added.
            If xlWorkBook IsNot Nothing Then xlWorkBook.Close()
            If xlApp IsNot Nothing Then xlApp.Quit()
            releaseObject(xlApp)
            releaseObject(xlWorkBook)
            releaseObject(xlWorkSheet)
        End Try

    End Function


    ''' <summary>
    ''' Appends a station-by-station profile table: the profile name at lastrow, a two-column header
    ''' two rows lower, then one row per entry of DataExtractorVerticalPorEstaca.matrizDadosFinais
    ''' for the station range passed in. rptName must already exist; WriteReportHeader creates it.
    ''' Returns the row for the next section as text, or the exception message.
    ''' </summary>
    Public Function AppendReportVerticalPorEstaca(ByVal oProfile As AeccProfile, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal rptName As String, ByVal lastrow As Long) As String

        Dim missing As Object = System.Reflection.Missing.Value
        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet

        Try
            xlApp = New Excel.Application
            ' The new Excel instance has only this workbook open, so Item(1) is the report and its
            ' first worksheet is the sheet that WriteReportHeader titled.
            xlApp.Workbooks.Open(rptName)
            xlWorkBook = xlApp.Workbooks.Item(1)
            xlWorkSheet = xlWorkBook.Worksheets.Item(1)
            PreencheEstilos()

            ' Layout from a starting row L: the name goes in L, the header in L + 2, and the data
            ' from L + 3; row L + 1 stays blank.
            xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = oProfile.Name
            xlWorkSheet.Cells(lastrow, 1).HorizontalAlignment = 2
            lastrow = lastrow + 2
            xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = "Estaca"
            xlWorkSheet.Cells(lastrow, 2).FormulaR1C1 = "Cota"

            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 2))
                .Borders.Color = RGB(0, 0, 0)
                .Interior.Color = RGB(211, 211, 211) 'gray
                .Font.Size = 10
                .Font.Name = "Arial Unicode MS"
                .Font.Bold = True
                .HorizontalAlignment = 3
            End With

            ' Fills the extractor's shared matrizDadosFinais and linhaDadosFinais, which the loop
            ' below reads, so it has to run before that loop.
            DataExtractorVerticalPorEstaca.ExtractData(oProfile, stationStart, stationEnd)

            Dim col As Integer
            lastrow = lastrow + 1
            ' Rows 0 to linhaDadosFinais - 1 are copied, each to sheet row lastrow + index. When
            ' the extractor gives no rows the loop is skipped, and the frame below covers only the
            ' header row.
            For linha As Integer = 0 To DataExtractorVerticalPorEstaca.linhaDadosFinais - 1
                For col = 0 To 2
                    With xlWorkSheet.Cells(linha + lastrow, col + 1)
                        .FormulaR1C1 = DataExtractorVerticalPorEstaca.matrizDadosFinais(linha, col)
                        .Font.Size = 10
                        .Font.Name = "Arial Unicode MS"
                        ' The pattern is applied to every copied cell, including the station
                        ' column; a number format leaves text values as they are.
                        .NumberFormat = "#.##0,0000"
                        If col = 0 Then .HorizontalAlignment = 3
                    End With
                Next
            Next

            ' Frames the rows from the header (lastrow - 1) through the last data row. Example:
            ' lastrow 8 after the increment and 4 data rows frame rows 7 to 11.
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 1, 1), xlWorkSheet.Cells(lastrow + DataExtractorVerticalPorEstaca.linhaDadosFinais - 1, 2))
                .Borders.Color = RGB(0, 0, 0)
                ' Borders.Color draws every inner cell edge, and BorderAround then adds a medium
                ' outline around the whole range.
                .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
                .HorizontalAlignment = 3
                .Cells.ColumnWidth = 12
                ' Gridlines are hidden in the active window of the hidden instance. The setting is
                ' kept with the sheet view when the workbook is saved in the Finally.
                xlApp.ActiveWindow.DisplayGridlines = False
            End With
            ' Leaves three blank rows after the table. Example: called with lastrow 5 and 4 data
            ' rows, the header goes in 7, the data in 8 to 11, and 15 is returned.
            Return (lastrow + DataExtractorVerticalPorEstaca.linhaDadosFinais + 3).ToString

        Catch ex As Exception

            ' The exception text is returned in place of a row number, so a caller parsing the
            ' result must tell the two apart.
            Return ex.Message

        Finally
            ' Alerts are off so Save and Close do not prompt. The save also runs after an
            ' exception, keeping whatever rows were already written; when the report could not
            ' be opened there is no workbook to save.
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
    ''' Appends a vertical-alignment table for the profile. The name goes at lastrow, a two-row
    ''' header starts at lastrow + 2 for finished-grade profiles, and data starts at lastrow + 4,
    ''' taken from DataExtractorAlinhamentoVertical, where a cell may span several rows. Returns the
    ''' next section row as text, or the exception message.
    ''' </summary>
    Public Function AppendReportAlinhamentoVertical(ByVal oProfile As AeccProfile, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal rptName As String, ByVal lastrow As Long) As String
        Dim missing As Object = System.Reflection.Missing.Value
        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet

        Try
            xlApp = New Excel.Application
            xlApp.Workbooks.Open(rptName)
            xlWorkBook = xlApp.Workbooks.Item(1)
            xlWorkSheet = xlWorkBook.Worksheets.Item(1)
            PreencheEstilos()
            Dim Titulo As String = ""

            xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = oProfile.Name
            lastrow = lastrow + 2
            ' Only finished-grade profiles get the header block. An existing-ground profile shows
            ' a message box, and any other type writes no header; in every case the data rows
            ' below are still extracted and written.
            If oProfile.Type = AeccProfileType.aeccProfileExistingGround Then
                ' MsgBox is modal, so the report waits here until the user closes the box.
                MsgBox("Solicitar desenvolvimento para ExistingGround")
            ElseIf oProfile.Type = AeccProfileType.aeccProfileFinishedGrade Then
                ' Columns 1 to 5 each get one caption, merged over both header rows.
                For i As Integer = 1 To 5
                    'CURV(CURVA Nº), Ponto, ESTACA, COTA, DECLIVIDADE
                    Select Case i
                        Case 1
                            Titulo = " Curva Nº "
                        Case 2
                            Titulo = " Ponto "
                        Case 3
                            Titulo = " Estaca "
                        Case 4
                            Titulo = " Cota "
                        Case 5
                            Titulo = " Declividade "
                    End Select
                    ' Merging before writing puts the caption into the merged area, which spans
                    ' rows lastrow and lastrow + 1 of column i.
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, i), xlWorkSheet.Cells(lastrow + 1, i))
                        .Interior.Color = RGB(211, 211, 211)
                        .Merge()
                        .FormulaR1C1 = Titulo
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                Next
                ' Columns 6 and 7 share a merged Comprimento caption in the first header row, with
                ' L1 and L2 under it. Columns 9 and 10 repeat the pattern for Constante K with K1
                ' and K2, while Fmáx(m) in column 8 spans both rows.
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 7))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = " Comprimento "
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                ' The range is a single cell, so the merge changes nothing; the block only fills,
                ' labels and borders that cell.
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, 6), xlWorkSheet.Cells(lastrow + 1, 6))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = " L1 "
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, 7), xlWorkSheet.Cells(lastrow + 1, 7))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = " L2 "
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 8), xlWorkSheet.Cells(lastrow + 1, 8))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = "Fmáx(m)"
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 9), xlWorkSheet.Cells(lastrow, 10))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = " Constante K "
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, 9), xlWorkSheet.Cells(lastrow + 1, 9))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = " K1 "
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, 10), xlWorkSheet.Cells(lastrow + 1, 10))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = " K2 "
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
            End If

            '####################################  EXTRAI DADOS ######################################################
            DataExtractorAlinhamentoVertical.ExtractDataAlinhamentoVertical(oProfile, stationStart, stationEnd)
            ' Data starts below both header rows, four rows after the name, whether or not the
            ' header was written.
            lastrow = lastrow + 2
            Dim col As Integer
            Dim contaLinhasRowSpanEstaca As Integer = 0
            ' Each of the linhaDadosFinais rows is written across ten columns; indexes 0 to 9 map
            ' to sheet columns 1 to 10.
            For linha As Integer = 0 To DataExtractorAlinhamentoVertical.linhaDadosFinais - 1
                For col = 0 To 9
                    'verifica dados anteriores

                    If IsNothing(DataExtractorAlinhamentoVertical.matrizDadosFinais(linha, col)) Then
                        ' Unset slots are replaced in the shared extractor array itself, so the
                        ' value written below is empty text rather than Nothing.
                        DataExtractorAlinhamentoVertical.matrizDadosFinais(linha, col) = ""
                    End If

                    ' An unset row span counts as 0, which means a single-row cell.
                    If IsNothing(DataExtractorAlinhamentoVertical.matrizDadosFinaisRowSpan(linha, col)) Then
                        DataExtractorAlinhamentoVertical.matrizDadosFinaisRowSpan(linha, col) = 0
                    End If
                    ' A span of k rows extends the range by k - 1 rows, so 0 and 1 both give a
                    ' single cell.
                    contaLinhasRowSpanEstaca = DataExtractorAlinhamentoVertical.matrizDadosFinaisRowSpan(linha, col)

                    If contaLinhasRowSpanEstaca > 0 Then
                        contaLinhasRowSpanEstaca = contaLinhasRowSpanEstaca - 1
                    End If


                    ' Example: a span of 3 at data index 2, with data starting at row 9, merges
                    ' rows 11 to 13 of that column and writes the value once into the merged area.
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + linha, col + 1), xlWorkSheet.Cells(lastrow + linha + contaLinhasRowSpanEstaca, col + 1))
                        If contaLinhasRowSpanEstaca > 0 Then
                            ' merge
                            .Merge()
                        End If
                        .FormulaR1C1 = DataExtractorAlinhamentoVertical.matrizDadosFinais(linha, col)
                        .Font.Size = 10
                        .Font.Name = "Arial Unicode MS"
                        .HorizontalAlignment = 3
                        ' Columns 0, 5 and 6 get the format "0". Columns 3, 4 and 7 to 9 get the
                        ' "#.##0,0000" pattern. Columns 1 and 2 keep the sheet default.
                        Select Case col
                            Case 0, 5, 6
                                .NumberFormat = "0"
                            Case 3, 4, 7, 8, 9
                                .NumberFormat = "#.##0,0000"
                        End Select
                    End With
                Next
            Next
            '#########################################################################################################

            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 2, 1), xlWorkSheet.Cells(lastrow + DataExtractorAlinhamentoVertical.linhaDadosFinais - 1, 10))
                ' The frame runs from the first header row, lastrow - 2, through the last data
                ' row, across columns 1 to 10.
                .Borders.Color = RGB(0, 0, 0)
                .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
                .HorizontalAlignment = 3
                .Cells.ColumnWidth = 14

                xlApp.ActiveWindow.DisplayGridlines = False
            End With
            ' Example: called with lastrow 5 and 3 data rows, the header rows are 7 and 8, the
            ' data is in 9 to 11, and 15 is returned, leaving rows 12 to 14 blank.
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
    ''' Appends station-by-station coordinates for the alignment. "Alinhamento: " plus the alignment
    ''' name goes at lastrow, a three-column header two rows lower, and data rows from
    ''' DataExtractorHorizontalPorEstaca follow. The row arithmetic matches
    ''' AppendReportVerticalPorEstaca, so a starting row L with n data rows returns L + n + 6.
    ''' </summary>
    Public Function AppendReportHorizontalPorEstaca(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal rptName As String, ByVal lastrow As Long) As String

        Dim missing As Object = System.Reflection.Missing.Value
        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet

        Try
            xlApp = New Excel.Application
            xlApp.Workbooks.Open(rptName)
            xlWorkBook = xlApp.Workbooks.Item(1)
            xlWorkSheet = xlWorkBook.Worksheets.Item(1)
            PreencheEstilos()

            xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = "Alinhamento: " & oAlignment.Name
            lastrow = lastrow + 2
            xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = "Estaca"
            xlWorkSheet.Cells(lastrow, 2).FormulaR1C1 = "Norte"
            xlWorkSheet.Cells(lastrow, 3).FormulaR1C1 = "Este"
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 3))
                .Borders.Color = RGB(0, 0, 0)
                .Interior.Color = RGB(211, 211, 211) 'gray
                .Font.Size = 10
                .Font.Name = "Arial Unicode MS"
                .Font.Bold = True
                .HorizontalAlignment = 3
            End With
            '####################################  EXTRAI DADOS ######################################################

            DataExtractorHorizontalPorEstaca.ExtractDataPI(oAlignment, stationStart, stationEnd)

            Dim col As Integer
            ' ExtractDataPI, called just above, fills the matrizDadosFinais and linhaDadosFinais
            ' of DataExtractorHorizontalPorEstaca that this loop reads. Data begins on the row
            ' right after the header.
            lastrow = lastrow + 1
            For linha As Integer = 0 To DataExtractorHorizontalPorEstaca.linhaDadosFinais - 1
                For col = 0 To 2
                    ' Each of the three value columns goes one sheet column to the right, so index
                    ' 0 lands in column 1. Only that first column gets its own alignment setting.
                    With xlWorkSheet.Cells(linha + lastrow, col + 1)
                        .FormulaR1C1 = DataExtractorHorizontalPorEstaca.matrizDadosFinais(linha, col)
                        .Font.Size = 10
                        .Font.Name = "Arial Unicode MS"
                        .NumberFormat = "#.##0,0000"
                        If col = 0 Then .HorizontalAlignment = 3
                    End With
                Next
            Next
            '#########################################################################################################

            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 1, 1), xlWorkSheet.Cells(lastrow + DataExtractorHorizontalPorEstaca.linhaDadosFinais - 1, 3))
                ' The frame covers the header row (lastrow - 1) through the last data row, over
                ' columns 1 to 3; with no data it frames only the header.
                .Borders.Color = RGB(0, 0, 0)
                .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
                .HorizontalAlignment = 3
                .Cells.ColumnWidth = 15

                xlApp.ActiveWindow.DisplayGridlines = False
            End With
            ' Example: lastrow 5 and 10 data rows put the header in 7 and the data in 8 to 17, and
            ' 21 is returned.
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
    ''' Appends the curve table for the alignment. The title goes at lastrow, a two-row grouped
    ''' header starts at lastrow + 2, and from lastrow + 4 come the rows of
    ''' DataExtractorAlinhamentoHorizontal.dadosfinais across 13 columns, with per-cell row spans
    ''' applied. Returns the next section row as text, or the exception message.
    ''' </summary>
    Public Function AppendReportAlinhamentoHorizontal(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal rptName As String, ByVal lastrow As Long) As String
        Dim missing As Object = System.Reflection.Missing.Value
        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet

        Try

            xlApp = New Excel.Application
            xlApp.Workbooks.Open(rptName)
            xlWorkBook = xlApp.Workbooks.Item(1)
            xlWorkSheet = xlWorkBook.Worksheets.Item(1)
            PreencheEstilos()
            Dim Titulo As String = ""

            xlWorkSheet.Cells(lastrow, 1).FormulaR1C1 = "Alinhamento: " & oAlignment.Name

            lastrow = lastrow + 2
            ' CURVA Nº fills a 2-by-2 block: columns 1 and 2 over both header rows. COORDENADAS PI
            ' and AZIMUTE each span both rows of a single column.
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow + 1, 2))
                .Interior.Color = RGB(211, 211, 211)
                .Merge()
                .FormulaR1C1 = " CURVA Nº "
                .HorizontalAlignment = 3
                .Borders.Color = RGB(0, 0, 0)
            End With

            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow + 1, 3))
                .Interior.Color = RGB(211, 211, 211)
                .Merge()
                .FormulaR1C1 = " COORDENADAS PI "
                .HorizontalAlignment = 3
                .Borders.Color = RGB(0, 0, 0)
            End With
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow + 1, 4))
                .Interior.Color = RGB(211, 211, 211)
                .Merge()
                .FormulaR1C1 = " AZIMUTE "
                .HorizontalAlignment = 3
                .Borders.Color = RGB(0, 0, 0)
            End With
            ' COORDENADAS spans columns 5 to 9 and ESTACA spans columns 10 to 13, in the first
            ' header row only; the loop below fills the second row beneath them.
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 9))
                .Interior.Color = RGB(211, 211, 211)
                .Merge()
                .FormulaR1C1 = " COORDENADAS "
                .HorizontalAlignment = 3
                .Borders.Color = RGB(0, 0, 0)
            End With
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 10), xlWorkSheet.Cells(lastrow, 13))
                .Interior.Color = RGB(211, 211, 211)
                .Merge()
                .FormulaR1C1 = " ESTACA "
                .HorizontalAlignment = 3
                .Borders.Color = RGB(0, 0, 0)
            End With

            ' cc is the sheet column, so each caption lands under its group: columns 5 to 9 under
            ' COORDENADAS and columns 10 to 13 under ESTACA.
            For cc As Integer = 5 To 13
                Select Case cc
                    Case 5
                        Titulo = " CC "
                    Case 6
                        Titulo = " TE ou PC "
                    Case 7
                        Titulo = " EC "
                    Case 8
                        Titulo = " CE "
                    Case 9
                        Titulo = " ET ou PT "
                    Case 10
                        Titulo = " INICIAL/TE/PC "
                    Case 11
                        Titulo = " EC "
                    Case 12
                        Titulo = " CE "
                    Case 13
                        Titulo = " ET/PT/FIM "
                End Select
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + 1, cc), xlWorkSheet.Cells(lastrow + 1, cc))
                    .Interior.Color = RGB(211, 211, 211)
                    .FormulaR1C1 = Titulo
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
            Next


            '####################################  EXTRAI DADOS ######################################################
            DataExtractorAlinhamentoHorizontal.ExtractDataPIAlinhHorizontal(oAlignment, stationStart, stationEnd)

            Dim col As Integer
            Dim contaLinhasRowSpanEstaca As Integer = 0
            ' Data starts below the second header row. ExtractDataPIAlinhHorizontal, called just
            ' above, fills the dadosfinais, dadosfinaisRowSpan and linhaFinal that this loop
            ' reads.
            lastrow = lastrow + 2

            For linha As Integer = 0 To DataExtractorAlinhamentoHorizontal.linhaFinal - 1
                ' Indexes 0 to 12 map to sheet columns 1 to 13, the full width of the header.
                For col = 0 To 12
                    'verifica dados anteriores
                    If IsNothing(DataExtractorAlinhamentoHorizontal.dadosfinais(linha, col)) Then
                        ' Unset cells are set to empty text in the shared array itself, so the
                        ' write below never passes Nothing.
                        DataExtractorAlinhamentoHorizontal.dadosfinais(linha, col) = ""
                    End If
                    If IsNothing(DataExtractorAlinhamentoHorizontal.dadosfinaisRowSpan(linha, col)) Then
                        DataExtractorAlinhamentoHorizontal.dadosfinaisRowSpan(linha, col) = 0
                    End If
                    ' As in AppendReportAlinhamentoVertical, a span of k rows merges the cell with
                    ' the k - 1 rows below it, and 0 or 1 keeps it single. Example: a span of 2 at
                    ' data index 0 merges rows lastrow and lastrow + 1.
                    contaLinhasRowSpanEstaca = DataExtractorAlinhamentoHorizontal.dadosfinaisRowSpan(linha, col)

                    If contaLinhasRowSpanEstaca > 0 Then
                        contaLinhasRowSpanEstaca = contaLinhasRowSpanEstaca - 1
                    End If


                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow + linha, col + 1), xlWorkSheet.Cells(lastrow + linha + contaLinhasRowSpanEstaca, col + 1))
                        If contaLinhasRowSpanEstaca > 0 Then
                            ' merge
                            .Merge()
                        End If
                        .FormulaR1C1 = DataExtractorAlinhamentoHorizontal.dadosfinais(linha, col)
                        .Font.Size = 10
                        .Font.Name = "Arial Unicode MS"
                        .HorizontalAlignment = 3
                        ' The match is on the sheet column. Columns 1 and 2 keep their text,
                        ' columns 3 and 5 to 9 get the numeric pattern, and columns 4 and 10 to 13
                        ' are left unformatted.
                        Select Case col + 1
                            Case 1, 2
                            Case 3, 5, 6, 7, 8, 9
                                .NumberFormat = "#.##0,0000"
                        End Select

                    End With
                Next
            Next
            '#######################################################################################################
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 2, 1), xlWorkSheet.Cells(lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal - 1, 13))
                ' Frames the whole table, from the first header row through the last data row,
                ' across columns 1 to 13.
                .Borders.Color = RGB(0, 0, 0)
                .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
                .HorizontalAlignment = 3
                .Cells.ColumnWidth = 14

            End With
            ' Column 3 is widened after the width of 14 set for all columns above, so this order
            ' matters: set first, it would be overwritten.
            With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow - 2, 3), xlWorkSheet.Cells(lastrow + DataExtractorAlinhamentoHorizontal.linhaFinal - 1, 3))
                .Cells.ColumnWidth = 18
            End With

            xlApp.ActiveWindow.DisplayGridlines = False
            ' Example: lastrow 5 and 6 data rows put the header rows in 7 and 8 and the data in 9
            ' to 14, and 18 is returned.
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
    ''' Appends one block per element in DataExtractorAlinhamentoHorizontal.listaDados, which
    ''' ExtractDataPIAlinhHorizComplementar fills. Each block has a merged title with the element
    ''' type, two header rows, then labelled parameter rows whose count depends on the type. Blocks
    ''' follow one another with no blank row between them. Returns a row number as text, or the
    ''' exception message.
    ''' </summary>
    Public Function AppendReportAlinhamentoHorizontalComplementar(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal rptName As String, ByVal lastrow As Long) As String
        Dim missing As Object = System.Reflection.Missing.Value
        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet

        Try
            xlApp = New Excel.Application
            xlApp.Workbooks.Open(rptName)
            xlWorkBook = xlApp.Workbooks.Item(1)
            xlWorkSheet = xlWorkBook.Worksheets.Item(1)
            PreencheEstilos()

            ' Must run before the loop, which reads listaDados. The list it leaves decides how
            ' many blocks are written, and an empty list writes nothing.
            DataExtractorAlinhamentoHorizontal.ExtractDataPIAlinhHorizComplementar(oAlignment, stationStart, stationEnd)
            For Each dado As ViaPermanente In DataExtractorAlinhamentoHorizontal.listaDados
                ' Each block starts with the element type merged across columns 1 to 6 at the
                ' current lastrow; every later write moves lastrow down.
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 6))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = dado.tipoElemento.ToString
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                lastrow = lastrow + 1
                ' The second header row puts Elementos over columns 1 to 3, which hold parameter,
                ' value and description, and the notable-point caption over columns 4 to 6, which
                ' hold station, north and east.
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 3))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = "Elementos"
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 6))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = "Coordenadas dos Pontos Notáveis"
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                lastrow = lastrow + 1
                ' The third header row names each of the six columns. These Merge calls cover one
                ' cell each, so the cells stay unmerged.
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = "Parâm"
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = "Valor"
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = "Descr."
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = "Km"
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = "Norte"
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                    .Interior.Color = RGB(211, 211, 211)
                    .Merge()
                    .FormulaR1C1 = "Este"
                    .HorizontalAlignment = 3
                    .Borders.Color = RGB(0, 0, 0)
                End With
                ' lastrow now points at the first parameter row, three rows below the block title.
                lastrow = lastrow + 1

                ' TANGENTE is an exact match, but the other types are substring matches. Any type
                ' text containing ESPIRAL takes the spiral layout, even if it also contains
                ' CIRCULAR. A type matching none of the three gets only its three header rows.
                If dado.tipoElemento.Equals("TANGENTE") Then
                    ' Tangent rows: D with the start station and coordinates, then AZ with the end
                    ' station and coordinates. Example: a block titled at row 20 uses rows 23 and
                    ' 24 for these, and the next block starts at 25.
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "D:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.d.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = "Início:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        ' Each station value is passed, with the alignment, to
                        ' Util.formataEstacaExibeAlinhHorizontal, and the text it returns is
                        ' written. The numeric fields are written through their ToString text.
                        .FormulaR1C1 = Util.formataEstacaExibeAlinhHorizontal(oAlignment, dado.estacaInicial)
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = dado.norteInicial.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = dado.esteInicial.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "AZ:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.azimuteT.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = "Fim:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = Util.formataEstacaExibeAlinhHorizontal(oAlignment, dado.estacaFinal)
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = dado.norteFinal.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = dado.esteFinal.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                ElseIf dado.tipoElemento.Contains("ESPIRAL") Then
                    ' Spiral rows, eleven in all: Tipo, Lc, Lx, Yc, P, A, Azi, Azf, Sc, Lr and S
                    ' in columns 1 and 2. Only the first three rows also carry the TS, SPI and SC
                    ' points in columns 3 to 6. Example: a spiral titled at row 30 fills rows 33
                    ' to 43, and the next block starts at 44.
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "Tipo:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.tipo.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = "TS:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = Util.formataEstacaExibeAlinhHorizontal(oAlignment, dado.estacaInicial)
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = dado.norteInicial.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = dado.esteInicial.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "Lc:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.lc.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = "SPI:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        ' The SPI row has no station value; its coordinates come from
                        ' centroEspiralNorte and centroEspiralEste.
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = dado.centroEspiralNorte.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = dado.centroEspiralEste.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "Lx:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.lx.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = "SC:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = Util.formataEstacaExibeAlinhHorizontal(oAlignment, dado.estacaFinal)
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = dado.norteFinal.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = dado.esteFinal.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "Yc:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.yc.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        ' From the Yc row on, columns 3 to 6 are written as empty text but still
                        ' bordered, so the block keeps a full six-column grid.
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "P:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.p.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "A:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.a.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "Azi:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.azimuteInicial.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "Azf:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.azimuteFinal.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "Sc:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.sc.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With

                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "Lr:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.lr.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "S:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.s.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                ElseIf dado.tipoElemento.Contains("CIRCULAR") Then
                    ' Circular rows, six in all: R, DC, TC, Azi, Azf and AC in columns 1 and 2,
                    ' with SC, CC, CS and VC captions in column 3 on the first four. Example: a
                    ' curve titled at row 50 fills rows 53 to 58, and the next block starts at 59.
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "R:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.r.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = "SC:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = Util.formataEstacaExibeAlinhHorizontal(oAlignment, dado.estacaInicial)
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = dado.norteInicial.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = dado.esteInicial.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "DC:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.dc.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = "CC"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    ' The CC and VC rows hold coordinates from the circInicial fields but no
                    ' station value.
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = dado.circInicialNorteInicial.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = dado.circInicialEsteInicial.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "TC:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.tc.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = "CS:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = Util.formataEstacaExibeAlinhHorizontal(oAlignment, dado.estacaFinal)
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = dado.norteFinal.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = dado.esteFinal.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "Azi:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.azimuteInicial.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = "VC:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = dado.circInicialNorteFinal.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = dado.circInicialEsteFinal.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "Azf:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.azimuteFinal.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    lastrow = lastrow + 1
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 1), xlWorkSheet.Cells(lastrow, 1))
                        .FormulaR1C1 = "AC:"
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 2), xlWorkSheet.Cells(lastrow, 2))
                        .FormulaR1C1 = dado.ac.ToString
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 3), xlWorkSheet.Cells(lastrow, 3))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 4), xlWorkSheet.Cells(lastrow, 4))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 5), xlWorkSheet.Cells(lastrow, 5))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    With xlWorkSheet.Range(xlWorkSheet.Cells(lastrow, 6), xlWorkSheet.Cells(lastrow, 6))
                        .FormulaR1C1 = ""
                        .HorizontalAlignment = 3
                        .Borders.Color = RGB(0, 0, 0)
                    End With
                    ' Leaves lastrow on the row after the block, where the next element's title
                    ' goes.
                    lastrow = lastrow + 1
                End If

            Next

            xlApp.ActiveWindow.DisplayGridlines = False
            ' Adds DataExtractorAlinhamentoHorizontal.linhaFinal, as it stands after
            ' ExtractDataPIAlinhHorizComplementar, plus 3 to the row after the last block.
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
    ''' Builds stake-out tables for every station key in g_oSlopeStakeData into matrizExcel and then
    ''' writes them to the sheet. On success it returns matrizExcelLinha, the row after the last table,
    ''' as text; on failure the exception message.
    ''' </summary>
    Public Function AppendReportNotaDeServicoCanal(ByVal oCorridor As AeccCorridor, ByVal oBaseline As AeccBaseline, ByVal oSampleLineGroup As AeccSampleLineGroup, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal rptName As String, ByVal sCodeName As String, ByVal lastrow As Long) As String
        Dim missing As Object = System.Reflection.Missing.Value
        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet

        Try
            ' Both are maxima accumulated across tables, so they are reset for each report, and
            ' matrizExcel and its last row are emptied, so no cell of an earlier call stays.
            matrizExcelLastCol1 = 0
            matrizExcelLastCol2 = 0
            Array.Clear(matrizExcel, 0, matrizExcel.Length)
            matrizExcelLastLin = 0
            xlApp = New Excel.Application
            xlApp.Workbooks.Open(rptName)
            xlWorkBook = xlApp.Workbooks.Item(1)
            xlWorkSheet = xlWorkBook.Worksheets.Item(1)
            PreencheEstilos()

            ' matrizExcelLinha is the write position shared with WriteStationTable, which moves it
            ' down five rows per table.
            matrizExcelLinha = lastrow
            lastrow = lastrow + 2
            Dim oAlignment As AeccAlignment = oCorridor.Baselines().Item(0).Alignment
            ' Fills g_oSlopeStakeData for the station range, passing sCodeName. The loop below
            ' handles one table per key.
            DataExtractorNotaDeServico.ExtractDataNSCanal(oCorridor, oBaseline, oSampleLineGroup, stationStart, stationEnd, sCodeName)
            Dim i As Integer
            Dim stationNumber As Double
            ' Keys is read once and indexed by position, so stations are handled in the order the
            ' collection returns them. Each key is converted to Double when it is assigned to
            ' stationNumber.
            Dim stationKeys As Object = DataExtractorNotaDeServico.g_oSlopeStakeData.Keys()
            ' With no stations the loop does not run, and preencheExcel then finds no tagged rows
            ' to frame.
            For i = 0 To DataExtractorNotaDeServico.g_oSlopeStakeData.Count - 1
                stationNumber = stationKeys(i)
                AppendSingleTable(oCorridor, stationNumber, xlWorkSheet)
            Next
            ' Runs only after every station has been handled, because the column shift it applies
            ' depends on matrizExcelLastCol1 taken over all tables built.
            preencheExcel(xlWorkSheet)

            xlApp.ActiveWindow.DisplayGridlines = False
            ' By now matrizExcelLinha is the row after the last table's blank spacer row, as
            ' WriteStationTable leaves it.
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
    ''' Copies arrData without its first and last element into row linhaNS of matrizNSExcel,
    ''' starting at column 1; column 0 is left for the row label. Example: bounds 0..5 copy elements
    ''' 1..4 into columns 1..4.
    ''' </summary>
    Private Sub WriteOneTableRow(ByVal arrData As Object, ByVal linhaNS As Integer)
        Dim j As Integer, sidepos As Integer
        Dim p3 As Integer
        j = linhaNS
        sidepos = 1
        ' Example: bounds 1 to 6 copy elements 2 to 5 into columns 1 to 4, because sidepos starts
        ' at 1 whatever LBound is. An array with fewer than three elements copies nothing.
        For p3 = LBound(arrData) + 1 To UBound(arrData) - 1
            ' Writes into the shared DataExtractorNotaDeServico.matrizNSExcel, the array that
            ' WriteStationTable compacts.
            DataExtractorNotaDeServico.matrizNSExcel(j, sidepos) = arrData(p3)
            sidepos = sidepos + 1
        Next
    End Sub

    ''' <summary>
    ''' Builds one station table in matrizExcel from matrizNSExcel rows 0..2 (point, distance,
    ''' elevation). The steps are: compact, sort by distance, label points relative to the axis,
    ''' then copy with layout tags and advance matrizExcelLinha by five rows.
    ''' </summary>
    Private Sub WriteStationTable(ByVal arrData As Object, ByVal linhaNS As Integer, ByVal estaca As String)
        Dim j As Integer, master As Integer, sidepos As Integer
        Dim p2 As Integer, p3 As Integer
        Dim numerico As Double
        Dim stTexto As String
        Dim txLen As Integer

        ' Column 0 of matrizNSCompacta holds the row labels; the point columns start at 1.
        DataExtractorNotaDeServico.matrizNSCompacta(0, 0) = "Pto." : DataExtractorNotaDeServico.matrizNSCompacta(1, 0) = "Dist" : DataExtractorNotaDeServico.matrizNSCompacta(2, 0) = "Cota"
        sidepos = 1
        ' One pass per row: Pto., Dist and Cota. Each pass resets sidepos and contaColuna, so
        ' contaColuna ends as the kept-column count of the last pass, which equals the count of
        ' every pass.
        For master = 0 To 2 'Pto. Dist Cota
            ' p2 walks the matrizNSExcel columns, and sidepos marks the next free matrizNSCompacta
            ' column.
            p2 = 0
            sidepos = 1
            DataExtractorNotaDeServico.contaColuna = 0
            ' Compacts matrizNSExcel into matrizNSCompacta, dropping every column whose Pto., Dist and Cota
            ' cells are all empty. After this, matrizNSCompacta columns 1..contaColuna hold only filled
            ' points. The skip test does not depend on master, so all three passes keep the same
            ' columns.
            While p2 < UBound(arrData)
                ' The scan stops before UBound(arrData), so matrizNSExcel columns 0 to UBound - 1
                ' are examined; arrData is used only for its upper bound.
                If DataExtractorNotaDeServico.matrizNSExcel(0, p2) = "" And DataExtractorNotaDeServico.matrizNSExcel(1, p2) = "" And DataExtractorNotaDeServico.matrizNSExcel(2, p2) = "" Then
                    p2 = p2 + 1
                Else
                    ' Kept columns are packed to the left from column 1, in their original order.
                    DataExtractorNotaDeServico.matrizNSCompacta(master, sidepos) = DataExtractorNotaDeServico.matrizNSExcel(master, p2)
                    p2 = p2 + 1
                    sidepos = sidepos + 1
                    DataExtractorNotaDeServico.contaColuna = DataExtractorNotaDeServico.contaColuna + 1
                End If
            End While
        Next master

        '----------------ordena----------------------
        p2 = DataExtractorNotaDeServico.contaColuna
        ' Bubble sort of columns 1 to contaColuna by numeric distance. Each pass carries the
        ' largest remaining distance to position p2, so the positions after it are final. Example:
        ' 5m, -2m, 0m become -2m, 0m, 5m in the first pass, and the second pass swaps nothing.
        While p2 > 1
            For p3 = 1 To p2 - 1
                stTexto = DataExtractorNotaDeServico.matrizNSCompacta(1, p3)
                txLen = Len(stTexto)
                ' The last character, the unit suffix, is dropped before Val; for example, "-3.5m"
                ' gives -3.5. Val reads a leading number with a dot as the decimal separator and
                ' gives 0 for text that starts with no number. An empty entry makes Mid$ raise,
                ' since the length becomes -1.
                stTexto = Mid$(stTexto, 1, txLen - 1)
                numerico = Val(stTexto)
                '--------------------------------------
                stTexto = DataExtractorNotaDeServico.matrizNSCompacta(1, p3 + 1)
                txLen = Len(stTexto)
                stTexto = Mid$(stTexto, 1, txLen - 1)
                Dim numerico2 As Double
                numerico2 = Val(stTexto)
                ' Strictly greater, so equal distances keep their order. All three rows move
                ' together, so each point's label, distance and elevation stay in one column.
                If numerico > numerico2 Then
                    Dim t0 As String = DataExtractorNotaDeServico.matrizNSCompacta(0, p3)
                    Dim t1 As String = DataExtractorNotaDeServico.matrizNSCompacta(1, p3)
                    Dim t2 As String = DataExtractorNotaDeServico.matrizNSCompacta(2, p3)

                    DataExtractorNotaDeServico.matrizNSCompacta(0, p3) = DataExtractorNotaDeServico.matrizNSCompacta(0, p3 + 1)
                    DataExtractorNotaDeServico.matrizNSCompacta(1, p3) = DataExtractorNotaDeServico.matrizNSCompacta(1, p3 + 1)
                    DataExtractorNotaDeServico.matrizNSCompacta(2, p3) = DataExtractorNotaDeServico.matrizNSCompacta(2, p3 + 1)
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p3 + 1) = t0
                    DataExtractorNotaDeServico.matrizNSCompacta(1, p3 + 1) = t1
                    DataExtractorNotaDeServico.matrizNSCompacta(2, p3 + 1) = t2

                End If
            Next p3
            p2 = p2 - 1
        End While

        'preencher 1a coluna
        p2 = UBound(arrData) - 1
        ' Scans from UBound(arrData) - 1 down to column 1 and relabels every Daylight point as
        ' OFFSET; the numbering below treats an OFFSET as the outer limit of its side.
        While p2 > 0
            If DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = "Daylight" Then
                DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = "OFFSET"
            End If

            p2 = p2 - 1
        End While

        'seta codigo da estaca
        Dim colunaOffset As Integer = -1
        ' -1 means no such column. colunaNegativa starts at 0 by default, and the blocks below test
        ' it with > 0, so both 0 and -1 mean not found.
        Dim colunaOffset2 As Integer = -1, posicaoEixo As Integer = -1, colunaNegativa As Integer
        ' Counts the OFFSET columns found so far. A third one is ignored, because neither test
        ' matches a count of 2.
        Dim contaNumeroOFFSET As Integer
        Dim h As Integer

        ' The first OFFSET column goes to colunaOffset and the second to colunaOffset2. The test for
        ' the second comes before the test for the first, so one column cannot satisfy both in the
        ' same pass. Because of the sort, colunaOffset is the left one when both exist.
        For h = 1 To DataExtractorNotaDeServico.contaColuna
            If DataExtractorNotaDeServico.matrizNSCompacta(0, h) = "OFFSET" And contaNumeroOFFSET = 1 Then
                colunaOffset2 = h
                contaNumeroOFFSET = contaNumeroOFFSET + 1
            End If

            If DataExtractorNotaDeServico.matrizNSCompacta(0, h) = "OFFSET" And contaNumeroOFFSET = 0 Then
                colunaOffset = h
                contaNumeroOFFSET = contaNumeroOFFSET + 1
            End If

            ' Because the columns are sorted, the last negative distance seen is the one nearest
            ' the axis; for example, -4m, -1m, 2m leave colunaNegativa at 2.
            stTexto = DataExtractorNotaDeServico.matrizNSCompacta(1, h) : txLen = Len(stTexto) : stTexto = Mid$(stTexto, 1, txLen - 1)
            If Val(stTexto) < 0 Then
                colunaNegativa = h
            End If

            ' This has to run before the suffix is stripped below, because it matches "0m" with
            ' its unit. A point at exactly zero distance becomes EIXO and sets colunaNegativa back
            ' to -1, so the second numbering block is skipped.
            If DataExtractorNotaDeServico.matrizNSCompacta(1, h) = "0m" Then
                posicaoEixo = h
                DataExtractorNotaDeServico.matrizNSCompacta(0, h) = "EIXO"
                colunaNegativa = -1
            End If

            ' From here on, the Dist and Cota rows of matrizNSCompacta hold bare numbers without the unit
            ' suffix; the Pto. row keeps its text.
            stTexto = DataExtractorNotaDeServico.matrizNSCompacta(1, h) : txLen = Len(stTexto) : stTexto = Mid$(stTexto, 1, txLen - 1)
            DataExtractorNotaDeServico.matrizNSCompacta(1, h) = stTexto
            stTexto = DataExtractorNotaDeServico.matrizNSCompacta(2, h) : txLen = Len(stTexto) : stTexto = Mid$(stTexto, 1, txLen - 1)
            DataExtractorNotaDeServico.matrizNSCompacta(2, h) = stTexto


        Next h

        'preencher 1a coluna (continua) (ok)

        If posicaoEixo > 0 Then
            'situacao 1 : tem OFFSET direita e OFFSET esquerda
            If colunaOffset > 0 And colunaOffset2 > 0 Then
                ' Points are numbered outward from the axis: descending to 1 next to it on the
                ' left, ascending from 1 on the right. Example: colunaOffset = 1, posicaoEixo = 4,
                ' colunaOffset2 = 7 gives columns 2, 3 the labels 2, 1 and columns 5, 6 the labels
                ' 1, 2. The OFFSET columns keep their label.
                master = posicaoEixo - colunaOffset - 1
                For p2 = colunaOffset + 1 To posicaoEixo - 1
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master - 1
                Next p2
                master = 1
                For p2 = posicaoEixo + 1 To colunaOffset2 - 1
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master + 1
                Next p2

            End If
            'situacao 2 : não tem OFFSET direita e OFFSET esquerda
            If colunaOffset < 0 And colunaOffset2 < 0 Then
                ' Without OFFSET columns, every column is numbered. master counts down to 1 left
                ' of the axis, becomes 0 at EIXO, and is raised back to 1 for the first column on
                ' the right. Example: posicaoEixo 3 and contaColuna 5 give 2, 1, EIXO, 1, 2.
                master = posicaoEixo - 1
                For p2 = 1 To DataExtractorNotaDeServico.contaColuna
                    If p2 <> posicaoEixo Then
                        DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    End If
                    If p2 = posicaoEixo Then
                        DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = "EIXO"
                    End If
                    If p2 < posicaoEixo Then
                        master = master - 1
                    End If
                    If p2 = posicaoEixo Then
                        master = master + 1
                    End If
                    If p2 > posicaoEixo Then
                        master = master + 1
                    End If
                Next p2
            End If

            'situacao 3 : tem OFFSET direita mas não tem OFFSET esquerda
            If colunaOffset > 0 And colunaOffset > posicaoEixo And colunaOffset2 < 0 Then
                ' The only OFFSET lies right of the axis. Example: posicaoEixo 3 and colunaOffset
                ' 6 give columns 1 and 2 the labels 2, 1 and columns 4 and 5 the labels 1, 2;
                ' columns after the OFFSET keep their labels.
                master = posicaoEixo - 1
                For p2 = 1 To posicaoEixo - 1
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master - 1
                Next p2
                master = 1
                For p2 = posicaoEixo + 1 To colunaOffset - 1
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master + 1
                Next p2
            End If

            'situacao 4 : tem OFFSET esquerda mas não tem OFFSET direita
            If colunaOffset > 0 And colunaOffset < posicaoEixo And colunaOffset2 < 0 Then
                ' The only OFFSET lies left of the axis. Left numbering starts after it and counts
                ' down to 1 at the axis; right numbering runs to the last column.
                master = posicaoEixo - colunaOffset - 1
                For p2 = colunaOffset + 1 To posicaoEixo - 1
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master - 1
                Next p2
                ' Example: colunaOffset 1, posicaoEixo 3 and contaColuna 6 give column 2 the label
                ' 1 and columns 4 to 6 the labels 1, 2, 3.
                master = 1
                For p2 = posicaoEixo + 1 To DataExtractorNotaDeServico.contaColuna
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master + 1
                Next p2
            End If

        End If

        'caso o eixo seja positivo, o offset ficara negativo
        If colunaNegativa > 0 And posicaoEixo < 0 Then
            'situacao 1 : tem OFFSET direita e OFFSET esquerda
            If colunaOffset > 0 And colunaOffset2 > 0 Then
                ' No point sits exactly on the axis; it falls between colunaNegativa and
                ' colunaNegativa + 1. The second loop starts at colunaNegativa + 1 and overwrites
                ' the label the first loop gave that column, leaving it at 1.
                master = colunaNegativa - colunaOffset
                For p2 = colunaOffset + 1 To colunaNegativa + 1
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master - 1
                Next p2
                ' Example: colunaOffset 1, colunaNegativa 3 and colunaOffset2 6 give columns 2 to
                ' 5 the labels 2, 1, 1, 2. Column 4 first gets 0 from the loop above and is then
                ' overwritten with 1.
                master = 1
                For p2 = colunaNegativa + 1 To colunaOffset2 - 1
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master + 1
                Next p2

            End If

            'situacao 2 : não tem OFFSET direita e OFFSET esquerda
            If colunaOffset < 0 And colunaOffset2 < 0 Then
                ' Example: colunaNegativa = 2 and contaColuna = 4 give columns 1..4 the labels 2,
                ' 1, 1, 2.
                master = colunaNegativa
                For p2 = 1 To colunaNegativa
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master - 1
                Next p2
                master = 1
                For p2 = colunaNegativa + 1 To DataExtractorNotaDeServico.contaColuna
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master + 1
                Next p2
            End If

            'situacao 3 : tem OFFSET direita mas não tem OFFSET esquerda
            If colunaOffset > 0 And colunaOffset > colunaNegativa And colunaOffset2 < 0 Then
                ' master only moves away from colunaNegativa; at p2 = colunaNegativa it stays the
                ' same. Example: colunaNegativa = 2 and colunaOffset = 5 give columns 1..4 the
                ' labels 2, 1, 1, 2.
                master = colunaNegativa
                For p2 = 1 To colunaOffset - 1
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    If p2 < colunaNegativa Then
                        master = master - 1
                    End If
                    If p2 > colunaNegativa Then
                        master = master + 1
                    End If
                Next p2
            End If

            'situacao 4 : tem OFFSET esquerda mas não tem OFFSET direita
            If colunaOffset > 0 And colunaOffset < colunaNegativa And colunaOffset2 < 0 Then
                ' Example: colunaOffset = 1 and colunaNegativa = 3 give columns 2, 3 the labels 2,
                ' 1, and the columns after them 1, 2, and so on.
                master = colunaNegativa - colunaOffset
                For p2 = colunaOffset + 1 To colunaNegativa
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master - 1
                Next p2
                master = 1
                For p2 = colunaNegativa + 1 To DataExtractorNotaDeServico.contaColuna
                    DataExtractorNotaDeServico.matrizNSCompacta(0, p2) = master
                    master = master + 1
                Next p2
            End If

        End If

        '-----------seta cabecalho 2a linha-----------
        DataExtractorNotaDeServico.matrizNSExcel(0, 0) = "Pto." : DataExtractorNotaDeServico.matrizNSExcel(1, 0) = "Dist" : DataExtractorNotaDeServico.matrizNSExcel(2, 0) = "Cota"
        ' Station caption row. The C and D tags tell preencheCells to put the caption in sheet
        ' column 1 and the station text in column 2, with no column shift.
        matrizExcel(matrizExcelLinha, 1, 0) = "Estaca:"
        matrizExcel(matrizExcelLinha, 1, 1) = "C"
        ' The station text has rplDe replaced by rplPara before it is stored.
        matrizExcel(matrizExcelLinha, 2, 0) = estaca.Replace(rplDe, rplPara)
        matrizExcel(matrizExcelLinha, 2, 1) = "D"
        ' The three data rows follow directly below the station row.
        matrizExcelLinha = matrizExcelLinha + 1
        'preencher matrizEIxo Excel
        'titulos primeira linha

        Dim i, maximoColunas As Integer
        maximoColunas = 0
        ' Copies matrizNSCompacta columns 0..contaColuna one column to the right, so the row labels Pto.,
        ' Dist and Cota land in column 1. matrizExcelLastCol1 becomes the rightmost column holding
        ' EIXO across all tables built so far, and matrizExcelLastCol2 the largest matrizNSCompacta index
        ' seen.
        For j = 0 To 2
            i = 0
            ' Copies columns 0 to contaColuna of the three compacted rows. Only the Pto. row is
            ' tagged E, which preencheCells uses to choose the whole-number format for point
            ' labels.
            While i < DataExtractorNotaDeServico.contaColuna + 1
                matrizExcel(matrizExcelLinha + j, i + 1, 0) = DataExtractorNotaDeServico.matrizNSCompacta(j, i)
                If j = 0 Then matrizExcel(matrizExcelLinha + j, i + 1, 1) = "E"

                'coloca a variavel matrizExcelLastCol1
                If (matrizExcel(matrizExcelLinha + j, i + 1, 0) = "EIXO") AndAlso (matrizExcelLastCol1 < i) Then matrizExcelLastCol1 = i + 1
                'coloca a variavel matrizExcelLastCol2
                If matrizExcelLastCol2 < i Then matrizExcelLastCol2 = i
                i = i + 1
                If i > maximoColunas Then maximoColunas = i
            End While
        Next j


        Dim linha As Long
        ' matrizExcelLinha already points past the station row, so this tags the station row and
        ' the three data rows, which are the four rows preencheExcel frames as one block.
        For linha = matrizExcelLinha - 1 To matrizExcelLinha + 2
            matrizExcel(linha, 0, 1) = "B"
        Next linha

        ' Example: matrizExcelLinha = 10 on entry puts the station in row 10 and data in rows 11..13;
        ' the next table starts at 15, leaving row 14 blank. matrizExcel has rows only up to
        ' 65535, so matrizExcelLinha must stay below that.
        matrizExcelLinha = matrizExcelLinha + 4
        ' matrizExcelLastLin ends as the start row of the next table, which stays blank when no
        ' further table is built.
        matrizExcelLastLin = matrizExcelLinha

    End Sub

    ''' <summary>
    ''' Writes one matrizExcel cell to the sheet. "C" and "D" cells go to columns 1 and 2; all
    ''' others go to col + desloc, except column 1, the row labels, which is never shifted. A
    ''' negative shift is treated as none.
    ''' </summary>
    Private Sub preencheCells(ByRef xlWorkSheet As Excel.Worksheet, ByRef lin As Long, ByRef col As Integer, ByVal desloc As Integer)
        If desloc < 0 Then desloc = 0
        ' An unset cell becomes empty text in matrizExcel, so IsNumeric and Replace below always
        ' work on a String.
        If IsNothing(matrizExcel(lin, col, 0)) Then
            matrizExcel(lin, col, 0) = ""
        End If

        ' Tags are checked before the value, so a C or D cell goes to a fixed column and desloc is
        ' ignored.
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
                ' Reads the station text from column 2 of the grid, whatever col the tag was found
                ' in.
                .FormulaR1C1 = matrizExcel(lin, 2, 0)
                .Font.Size = 10
                .Font.Name = "Arial Unicode MS"
                .HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
            End With
        Else
            ' Column 1 holds the Pto., Dist and Cota labels, so it stays in place while the data
            ' columns move by desloc.
            If col <= 1 Then desloc = 0
            With xlWorkSheet.Range(xlWorkSheet.Cells(lin, col + desloc), xlWorkSheet.Cells(lin, col + desloc))
                .Font.Size = 10
                .Font.Name = "Arial Unicode MS"
                ' Numeric text has its dot decimal changed to a comma, both in the grid and on the
                ' sheet; for example, "12.5" becomes "12,5". E cells, the point numbers, get
                ' "#.##0" and the others get "#.##0,000". Text such as EIXO or OFFSET is written
                ' unchanged, with no number format.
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
    ''' Writes matrizExcel rows 4 to matrizExcelLastLin to the sheet, shifting each table so its
    ''' EIXO column lands in the same sheet column. It then merges each station caption row and
    ''' frames each four-row block. matrizExcelLastCol2 is raised twice here, so this must run once
    ''' per build, after the reset in AppendReportNotaDeServicoCanal. Grid rows above 4 are never
    ''' written.
    ''' </summary>
    Private Sub preencheExcel(ByRef xlWorkSheet As Excel.Worksheet)
        ' desloc is not reset per row. The Dist and Cota rows hold no EIXO and reuse the shift
        ' found on the Pto. row above them. matrizExcelLastCol2 is raised by one first because it
        ' held a matrizNSCompacta index, while matrizExcel columns sit one to the right.
        Dim lin As Long = 0, i As Integer = 0, desloc As Integer = 0, col As Integer = 0
        'situacao 1 : preencher eixo=MAIOR i E CALCULAR DESLOCAMENTO = OFFSET ESQ MAIOR EIXO - MAIOR I 
        matrizExcelLastCol2 = matrizExcelLastCol2 + 1
        'situacao 2: desloca eixo = 2
        For lin = 4 To matrizExcelLastLin
            ' Station rows also hold no EIXO and inherit the last desloc; this has no effect
            ' there, because their C and D cells ignore the shift.
            For col = 1 To matrizExcelLastCol2
                ' Example: matrizExcelLastCol1 = 6 and EIXO in column 4 give desloc 3, so the
                ' axis goes to sheet column 7. A table whose EIXO is in column 6 gets desloc 1
                ' and also lands in column 7.
                If matrizExcel(lin, col, 0) = "EIXO" Then desloc = matrizExcelLastCol1 - col + 1 : Exit For
            Next col
            ' The left side is written from the axis outward, then the right side. preencheCells
            ' leaves column 1 unshifted, so the row labels stay in column 1.
            For i = matrizExcelLastCol1 To 1 Step -1
                preencheCells(xlWorkSheet, lin, i, desloc)
            Next i
            ' Right of the axis, the columns run to matrizExcelLastCol2, which is now one past the
            ' largest compacted index and so covers the widest table's last point.
            For i = matrizExcelLastCol1 + 1 To matrizExcelLastCol2
                preencheCells(xlWorkSheet, lin, i, desloc)
            Next i
        Next lin

        'preencher estaca alinhamento

        'mescla divisoes verticais
        lin = 4
        ' Raised once more, so the merges and frames reach one column past the last unshifted data
        ' column.
        matrizExcelLastCol2 = matrizExcelLastCol2 + 1
        While lin < matrizExcelLastLin
            ' A station row: the cells from column 3 to matrizExcelLastCol2, right of the station
            ' value, are merged into one.
            If matrizExcel(lin, 2, 1) = "D" Then 'estaca
                With xlWorkSheet.Range(xlWorkSheet.Cells(lin, 3), xlWorkSheet.Cells(lin, matrizExcelLastCol2))
                    .Merge()
                End With
            End If


            ' The station row is the first B row of its block, so the frame covers it and the
            ' three data rows, and the scan then jumps past them. The blank spacer row after each
            ' block advances the scan by one.
            If matrizExcel(lin, 0, 1) = "B" Then
                With xlWorkSheet.Range(xlWorkSheet.Cells(lin, 1), xlWorkSheet.Cells(lin + 3, matrizExcelLastCol2))
                    .Borders.Color = RGB(0, 0, 0)
                    .BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic, Excel.XlColorIndex.xlColorIndexAutomatic)
                End With
                'linha global para avancar Alinhamento
                lin = lin + 4
            Else
                lin = lin + 1
            End If
        End While



    End Sub
End Module
End Namespace
