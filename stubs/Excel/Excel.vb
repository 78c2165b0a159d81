' Stand-in for Microsoft Excel's interop library (Microsoft.Office.Interop.Excel): the members the
' C3DDLL report writers call. Workbooks are real .xls files written and read through NPOI; cell
' values and merged ranges are kept, formatting calls (fonts, borders, colours, number formats,
' alignment, row heights, column widths) are accepted and ignored.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlHAlign
        xlHAlignLeft = -4131
        xlHAlignCenter = -4108
        xlHAlignRight = -4152
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Enum XlBorderWeight
        xlMedium = -4138
    End Enum

    Public Enum XlColorIndex
        xlColorIndexAutomatic = -4105
    End Enum

    ''' <summary>An Excel instance: its open workbooks; the last one opened or added is active.</summary>
    <ProgId("Excel.Application")>
    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public Property DisplayAlerts As Boolean = True
        Public Property Visible As Boolean
        Public ReadOnly Property ActiveWindow As New Window

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return Workbooks.Item(Workbooks.Count).Sheets(1)
            End Get
        End Property

        Public Sub Quit()
            Workbooks.Clear()
        End Sub
    End Class

    Public Class Window
        Public Property DisplayGridlines As Boolean = True
    End Class

    Public Class Workbooks
        Friend ReadOnly app As Application
        Private ReadOnly books As New List(Of Workbook)

        Friend Sub New(ByVal app As Application)
            Me.app = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return books.Count
            End Get
        End Property

        ''' <summary>1-based, as Excel counts.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Workbook
            Get
                Return books(Index - 1)
            End Get
        End Property

        ''' <summary>A new workbook with one empty sheet.</summary>
        Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
            Dim book As New HSSFWorkbook
            book.CreateSheet("Plan1")
            Return Keep(New Workbook(Me, book, Nothing))
        End Function

        Public Function Open(ByVal Filename As String) As Workbook
            Using stream As FileStream = File.OpenRead(Filename)
                Return Keep(New Workbook(Me, New HSSFWorkbook(stream), Filename))
            End Using
        End Function

        Private Function Keep(ByVal book As Workbook) As Workbook
            books.Add(book)
            Return book
        End Function

        Friend Sub Remove(ByVal book As Workbook)
            books.Remove(book)
        End Sub

        Friend Sub Clear()
            books.Clear()
        End Sub
    End Class

    Public Class Workbook
        Friend ReadOnly owner As Workbooks
        Friend ReadOnly Book As HSSFWorkbook
        Friend FullName As String
        Public ReadOnly Property Sheets As Sheets

        Friend Sub New(ByVal owner As Workbooks, ByVal book As HSSFWorkbook, ByVal fullName As String)
            Me.owner = owner
            Me.Book = book
            Me.FullName = fullName
            Sheets = New Sheets(Me)
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        ''' <summary>Writes the workbook to the file it was opened from or last saved as.</summary>
        Public Sub Save()
            Using stream As New FileStream(FullName, FileMode.Create, FileAccess.Write)
                Book.Write(stream)
            End Using
        End Sub

        ''' <summary>Closes without saving.</summary>
        Public Sub Close()
            owner.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly book As Workbook
        Private ReadOnly made As New Dictionary(Of Integer, Worksheet)

        Friend Sub New(ByVal book As Workbook)
            Me.book = book
        End Sub

        ''' <summary>1-based sheet index.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Worksheet
            Get
                If Not made.ContainsKey(Index) Then made(Index) = New Worksheet(book, book.Book.GetSheetAt(Index - 1))
                Return made(Index)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Friend ReadOnly Sheet As ISheet

        Friend Sub New(ByVal book As Workbook, ByVal sheet As ISheet)
            Me.Book = book
            Me.Sheet = sheet
        End Sub

        ''' <summary>All cells of the sheet (an .xls sheet is 65536 rows by 256 columns).</summary>
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, 65536, 256)
            End Get
        End Property

        ''' <summary>The rectangle spanned by the two ranges.</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Range, ByVal Cell2 As Range) As Range
            Get
                Return New Range(Me, Math.Min(Cell1.Row1, Cell2.Row1), Math.Min(Cell1.Col1, Cell2.Col1),
                                 Math.Max(Cell1.Row2, Cell2.Row2), Math.Max(Cell1.Col2, Cell2.Col2))
            End Get
        End Property

        Public ReadOnly Property Pictures As New Pictures(Me)

        ''' <summary>
        ''' Saves the whole workbook as an .xls file; the workbook then belongs to that file. With
        ''' DisplayAlerts on, Excel asks before replacing a file; no one answers a hidden Excel here,
        ''' and the save fails as when the answer is No.
        ''' </summary>
        Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing, Optional ByVal Password As Object = Nothing,
                          Optional ByVal WriteResPassword As Object = Nothing, Optional ByVal ReadOnlyRecommended As Object = Nothing,
                          Optional ByVal CreateBackup As Object = Nothing, Optional ByVal AddToMru As Object = Nothing,
                          Optional ByVal TextCodepage As Object = Nothing, Optional ByVal TextVisualLayout As Object = Nothing)
            If Book.owner.app.DisplayAlerts AndAlso File.Exists(Filename) Then Throw New COMException("SaveAs: " & Filename & " exists and replacing it was not confirmed", &H800A03EC)
            Book.FullName = Filename
            Book.Save()
        End Sub

        Friend Function Cell(ByVal row As Integer, ByVal col As Integer) As ICell
            Dim r As IRow = If(Sheet.GetRow(row - 1), Sheet.CreateRow(row - 1))
            Return If(r.GetCell(col - 1), r.CreateCell(col - 1))
        End Function

        ''' <summary>The merged region holding the cell, or -1.</summary>
        Friend Function MergedAt(ByVal row As Integer, ByVal col As Integer) As Integer
            For i As Integer = 0 To Sheet.NumMergedRegions - 1
                If Sheet.GetMergedRegion(i).IsInRange(row - 1, col - 1) Then Return i
            Next
            Return -1
        End Function
    End Class

    ''' <summary>A rectangle of cells, 1-based and inclusive.</summary>
    Public Class Range
        Private ReadOnly ws As Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer

        Friend Sub New(ByVal ws As Worksheet, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            Me.ws = ws
            Me.Row1 = row1 : Me.Col1 = col1 : Me.Row2 = row2 : Me.Col2 = col2
        End Sub

        ''' <summary>The cell at (RowIndex, ColumnIndex) counted from this range's top-left cell.</summary>
        Default Public ReadOnly Property Item(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Return New Range(ws, Row1 + RowIndex - 1, Col1 + ColumnIndex - 1, Row1 + RowIndex - 1, Col1 + ColumnIndex - 1)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Writes the value into every cell of the range (a merged area keeps it in its top-left
        ''' cell only): text that reads as a number in the current culture becomes a number, ""
        ''' empties the cell.
        ''' </summary>
        Public WriteOnly Property FormulaR1C1 As Object
            Set(ByVal value As Object)
                Dim text As String = If(value Is Nothing, "", value.ToString())
                Dim number As Double
                Dim isNumber As Boolean = Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, number)
                For r As Integer = Row1 To Row2
                    For c As Integer = Col1 To Col2
                        Dim m As Integer = ws.MergedAt(r, c)
                        If m >= 0 AndAlso (ws.Sheet.GetMergedRegion(m).FirstRow <> r - 1 OrElse ws.Sheet.GetMergedRegion(m).FirstColumn <> c - 1) Then Continue For
                        Dim cell As ICell = ws.Cell(r, c)
                        If text = "" Then
                            cell.SetCellType(CellType.Blank)
                        ElseIf isNumber Then
                            cell.SetCellValue(number)
                        Else
                            cell.SetCellValue(text)
                        End If
                    Next
                Next
            End Set
        End Property

        ''' <summary>
        ''' Merges the range, widened to take in merged areas it overlaps; only the top-left value is
        ''' kept. A single cell is left as it is.
        ''' </summary>
        Public Sub Merge()
            Dim area As New CellRangeAddress(Row1 - 1, Row2 - 1, Col1 - 1, Col2 - 1)
            Dim i As Integer = ws.Sheet.NumMergedRegions - 1
            While i >= 0
                Dim other As CellRangeAddress = ws.Sheet.GetMergedRegion(i)
                If other.FirstRow <= area.LastRow AndAlso area.FirstRow <= other.LastRow AndAlso
                   other.FirstColumn <= area.LastColumn AndAlso area.FirstColumn <= other.LastColumn Then
                    area = New CellRangeAddress(Math.Min(area.FirstRow, other.FirstRow), Math.Max(area.LastRow, other.LastRow),
                                                Math.Min(area.FirstColumn, other.FirstColumn), Math.Max(area.LastColumn, other.LastColumn))
                    ws.Sheet.RemoveMergedRegion(i)
                    i = ws.Sheet.NumMergedRegions
                End If
                i -= 1
            End While
            If area.NumberOfCells < 2 Then Return
            For r As Integer = area.FirstRow To area.LastRow
                Dim row As IRow = ws.Sheet.GetRow(r)
                If row Is Nothing Then Continue For
                For c As Integer = area.FirstColumn To area.LastColumn
                    Dim cell As ICell = row.GetCell(c)
                    If cell IsNot Nothing AndAlso (r <> area.FirstRow OrElse c <> area.FirstColumn) Then cell.SetCellType(CellType.Blank)
                Next
            Next
            ws.Sheet.AddMergedRegion(area)
        End Sub

        ' Formatting: accepted, not written to the file.
        Public Property HorizontalAlignment As Object
        Public Property NumberFormat As Object
        Public Property RowHeight As Object
        Public Property ColumnWidth As Object
        Public ReadOnly Property Font As New Font
        Public ReadOnly Property Borders As New Borders
        Public ReadOnly Property Interior As New Interior

        Public Sub BorderAround(Optional ByVal LineStyle As Object = Nothing, Optional ByVal Weight As Object = Nothing,
                                Optional ByVal ColorIndex As Object = Nothing, Optional ByVal Color As Object = Nothing)
        End Sub
    End Class

    Public Class Font
        Public Property Name As Object
        Public Property Size As Object
        Public Property Color As Object
        Public Property Bold As Object
    End Class

    Public Class Borders
        Public Property Color As Object
    End Class

    Public Class Interior
        Public Property Color As Object
    End Class

    ''' <summary>The pictures of a sheet; Insert places an image file at the top-left cell.</summary>
    Public Class Pictures
        Private ReadOnly ws As Worksheet
        Private ReadOnly items As New List(Of Picture)

        Friend Sub New(ByVal ws As Worksheet)
            Me.ws = ws
        End Sub

        Public Function Item(ByVal Index As Integer) As Picture
            Return items(Index - 1)
        End Function

        Public Function Insert(ByVal Filename As String) As Picture
            Dim bytes As Byte() = File.ReadAllBytes(Filename)
            Dim kind As PictureType = If(Filename.ToLower().EndsWith(".png"), PictureType.PNG, PictureType.JPEG)
            Dim index As Integer = ws.Book.Book.AddPicture(bytes, kind)
            Dim anchor As New HSSFClientAnchor(0, 0, 0, 0, 0, 0, 1, 1)
            ws.Sheet.CreateDrawingPatriarch().CreatePicture(anchor, index).Resize()
            Dim pic As New Picture
            Using image As System.Drawing.Image = System.Drawing.Image.FromFile(Filename)
                pic.Width = image.Width * 72 / image.HorizontalResolution
                pic.Height = image.Height * 72 / image.VerticalResolution
            End Using
            items.Add(pic)
            Return pic
        End Function
    End Class

    ''' <summary>Size in points, from the image's pixels and resolution.</summary>
    Public Class Picture
        Public Property Width As Double
        Public Property Height As Double
    End Class

End Namespace
