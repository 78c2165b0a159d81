Imports System.Globalization
Imports System.Threading
Imports NPOI.SS.UserModel
Imports C3DDLL
Imports C3DDLL.C3DDLL
Imports Xunit

''' <summary>
''' Curvas Horizontais - Coordenadas, Horizontal por Estaca and Vertical por Estaca on Drawings/Extract.xml
''' (its alignments are described at its top); 002's tests compile this file too.
''' </summary>
Public Class ExtractTests

    Private Const Coordenadas As String = "executarAlinhamentoHorizontal", CoordenadasXls As String = "RelAlinhamentoHorizontal.xls"
    Private Const Horizontal As String = "executarhorizontalestaca", HorizontalXls As String = "RelHorizontalporEstaca.xls"
    Private Const Vertical As String = "executarVerticalEstaca", VerticalXls As String = "RelVerticalporEstaca.xls"

    ''' <summary>The job's report with only the list rows named checked, and a range typed on each if given.</summary>
    Private Shared Function Run(Of T As Form)(ByVal macro As String, ByVal report As String, ByVal names As String(), Optional ByVal range As String() = Nothing) As ISheet
        Return Jobs.Report(Of T)("Extract.xml", macro, report,
            Sub(f)
                For Each item As ListViewItem In Jobs.Find(Of ListView)(f, "ListView").Items
                    item.Checked = names.Contains(item.SubItems(1).Text)
                    If item.Checked AndAlso range IsNot Nothing Then Jobs.TypeStations(f, item.Index, range(0), range(1))
                Next
            End Sub)
    End Function

    ''' <summary>
    ''' Runs a job under Brazilian number formats (decimal comma), which the host also writes to the
    ''' registry. The plug-in reads its decimal symbol (Ponto) once, when its command class loads in
    ''' a run's first test; it is set as a pt-BR machine's load would set it, and then restored.
    ''' </summary>
    Private Shared Function InPtBr(ByVal job As Func(Of ISheet)) As ISheet
        Dim old As CultureInfo = Thread.CurrentThread.CurrentCulture, oldPonto As String = DLLC3DDLLCommands.Ponto
        Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-BR")
        DLLC3DDLLCommands.Ponto = ","
        Try
            Return job()
        Finally
            Thread.CurrentThread.CurrentCulture = old
            DLLC3DDLLCommands.Ponto = oldPonto
        End Try
    End Function

    Private Shared Function RowOf(ByVal sheet As ISheet, ByVal text As String) As Integer
        Return Enumerable.Range(0, sheet.LastRowNum + 1).First(Function(r) sheet.GetRow(r)?.GetCell(0)?.ToString() = text)
    End Function

    ''' <summary>The Coordenadas table of an alignment: its Y and X rows, 13 cell texts each.</summary>
    Private Shared Function Table(ByVal sheet As ISheet, ByVal name As String) As List(Of String())
        Dim l As New List(Of String())
        Dim r As Integer = RowOf(sheet, "Alinhamento: " & name) + 4
        While sheet.GetRow(r)?.GetCell(1)?.ToString() = If(l.Count Mod 2 = 0, "Y", "X")
            Dim row As IRow = sheet.GetRow(r)
            l.Add(Enumerable.Range(0, 13).Select(Function(c) If(row.GetCell(c)?.ToString(), "")).ToArray())
            r += 1
        End While
        Return l
    End Function

    ''' <summary>Each entry of an alignment's Coordenadas table: its label, start station and end station.</summary>
    Private Shared Function Entries(ByVal sheet As ISheet, ByVal name As String) As List(Of String)
        Return Table(sheet, name).Where(Function(row, i) i Mod 2 = 0).Select(Function(row) row(0) & " " & row(9) & " " & row(12)).ToList()
    End Function

    ''' <summary>Column 1 of a por Estaca table, from the row under its header, two rows below its name.</summary>
    Private Shared Function Labels(ByVal sheet As ISheet, ByVal name As String) As List(Of String)
        Dim l As New List(Of String)
        Dim r As Integer = RowOf(sheet, name) + 3
        While sheet.GetRow(r)?.GetCell(0) IsNot Nothing
            l.Add(sheet.GetRow(r).GetCell(0).StringCellValue)
            r += 1
        End While
        Return l
    End Function

    ''' <summary>Northing on an entry's Y row and easting on its X row of a Coordenadas column (1-based, as Excel).</summary>
    Private Shared Sub AssertPoint(ByVal table As List(Of String()), ByVal row As Integer, ByVal col As Integer, ByVal northing As Double, ByVal easting As Double)
        Assert.Equal(northing, Double.Parse(table(row)(col - 1)), 6)
        Assert.Equal(easting, Double.Parse(table(row + 1)(col - 1)), 6)
    End Sub

    ''' <summary>
    ''' Composta begins with an arc (R 100, 1 rad to the right) whose end is a PCC: its row starts at the
    ''' alignment's start; the compound arc follows, the tangent ends at FIM.
    ''' </summary>
    <Fact>
    Public Sub CoordenadasAlignmentBeginningWithCompoundCurves()
        Dim sheet As ISheet = Run(Of frmAlinhamentoHorizontal)(Coordenadas, CoordenadasXls, {"Composta"})
        Assert.Equal({"INÍCIO 0+0.000 ", "1 0+0.000 5+0.000", "2 5+0.000 10+0.000", "FIM  15+0.000"}, Entries(sheet, "Composta"))
        Dim t As List(Of String()) = Table(sheet, "Composta")
        AssertPoint(t, 2, 5, 5000, 1100)
        AssertPoint(t, 2, 6, 5000, 1000)
        AssertPoint(t, 2, 9, 5000 + 100 * Math.Sin(1), 1100 - 100 * Math.Cos(1))
        ' The compound arc (R 200) turns about the point 200 m right of the PCC.
        AssertPoint(t, 4, 5, 5000 - 100 * Math.Sin(1), 1100 + 100 * Math.Cos(1))
    End Sub

    ''' <summary>
    ''' Alignments without a tangent: Curvas (from 0+10.25, an arc and a reverse arc) lists both curves;
    ''' Arco (a single arc, no PC or PT) its start and end.
    ''' </summary>
    <Fact>
    Public Sub CoordenadasAlignmentsWithoutTangents()
        Dim sheet As ISheet = Run(Of frmAlinhamentoHorizontal)(Coordenadas, CoordenadasXls, {"Curvas", "Arco"})
        Assert.Equal({"INÍCIO 0+10.250 ", "1 0+10.250 5+10.250", "2 5+10.250 10+10.250", "FIM  10+10.250"}, Entries(sheet, "Curvas"))
        Assert.Equal({"INÍCIO 0+0.000 ", "FIM  5+0.000"}, Entries(sheet, "Arco"))
        AssertPoint(Table(sheet, "Arco"), 2, 3, 5000 + 100 * Math.Sin(1), 1100 - 100 * Math.Cos(1))
    End Sub

    ''' <summary>A straight alignment (Dez, one tangent of 50 m) has its start and end.</summary>
    <Fact>
    Public Sub CoordenadasStraightAlignment()
        Dim sheet As ISheet = Run(Of frmAlinhamentoHorizontal)(Coordenadas, CoordenadasXls, {"Dez"})
        Assert.Equal({"INÍCIO 0+0.000 ", "FIM  5+0.000"}, Entries(sheet, "Dez"))
        AssertPoint(Table(sheet, "Dez"), 2, 3, 5050, 1000)
    End Sub

    ''' <summary>
    ''' Ordem's entities are listed as they were drawn, not by station: its table is Ordem2's, the same
    ''' alignment listed by station (each curve with the PI and azimuth of its own tangents).
    ''' </summary>
    <Fact>
    Public Sub CoordenadasEntitiesListedOutOfStationOrder()
        Dim sheet As ISheet = Run(Of frmAlinhamentoHorizontal)(Coordenadas, CoordenadasXls, {"Ordem", "Ordem2"})
        Assert.Equal(10, Table(sheet, "Ordem2").Count)
        Assert.Equal(Table(sheet, "Ordem2"), Table(sheet, "Ordem"))
    End Sub

    ''' <summary>
    ''' With a decimal comma, stations off the metre keep their decimals where the alignment begins or
    ''' ends inside a curve: Fim's start (10.25, in its arc) and end (230.5, its spiral group's row
    ''' relabelled FIM), and Curvas' start and end (10.25, 210.25).
    ''' </summary>
    <Fact>
    Public Sub CoordenadasStartAndEndStationsWithDecimalComma()
        Dim sheet As ISheet = InPtBr(Function() Run(Of frmAlinhamentoHorizontal)(Coordenadas, CoordenadasXls, {"Fim", "Curvas"}))
        Assert.Equal({"INÍCIO 0+10,250 ", "1 0+10,250 3+0,250", "FIM 5+10,250 11+10,500"}, Entries(sheet, "Fim"))
        Assert.Equal({"INÍCIO 0+10,250 ", "1 0+10,250 5+10,250", "2 5+10,250 10+10,250", "FIM  10+10,250"}, Entries(sheet, "Curvas"))
    End Sub

    ''' <summary>Horizontal por Estaca on Dez (increment 10, from 0 to 50): every station of 10 once.</summary>
    <Fact>
    Public Sub HorizontalStationIncrementOfTen()
        Dim sheet As ISheet = Run(Of frmHorizontalporEstaca)(Horizontal, HorizontalXls, {"Dez"})
        Assert.Equal({"0+0.000 ", "1+0.000 ", "2+0.000 ", "3+0.000 ", "4+0.000 ", "5+0.000 "}, Labels(sheet, "Alinhamento: Dez"))
    End Sub

    ''' <summary>With a decimal comma, Frac's start (0+10.25) and end (25+0.5) rows keep their decimals.</summary>
    <Fact>
    Public Sub HorizontalStartAndEndWithDecimalComma()
        Dim rows As List(Of String) = Labels(InPtBr(Function() Run(Of frmHorizontalporEstaca)(Horizontal, HorizontalXls, {"Frac"})), "Alinhamento: Frac")
        Assert.Equal("0+10,250 ", rows(0))
        Assert.Equal({"25+0,000 ", "25+0,500 "}, rows.Skip(rows.Count - 2))
    End Sub

    ''' <summary>
    ''' Longo (to 1010) with the range 0+0 to 49+0 typed: the stations of 20 stop at 49+0 (980), and the
    ''' end row follows, at the alignment's end.
    ''' </summary>
    <Fact>
    Public Sub HorizontalRangeEndingShortOfThousand()
        Dim sheet As ISheet = Run(Of frmHorizontalporEstaca)(Horizontal, HorizontalXls, {"Longo"}, {"0+0.000", "49+0.000"})
        Dim rows As List(Of String) = Labels(sheet, "Alinhamento: Longo")
        Assert.Equal({"49+0.000 ", "50+10.000 "}, rows.Skip(rows.Count - 2))
        Dim last As IRow = sheet.GetRow(RowOf(sheet, "Alinhamento: Longo") + 2 + rows.Count)
        ' 810 m past the PT, which is 0.5 rad round the arc of radius 200 from the PC at 5100.
        Assert.Equal(5100 + 200 * Math.Sin(0.5) + 810 * Math.Cos(0.5), last.GetCell(1).NumericCellValue, 6)
        Assert.Equal(1200 - 200 * Math.Cos(0.5) + 810 * Math.Sin(0.5), last.GetCell(2).NumericCellValue, 6)
    End Sub

    ''' <summary>
    ''' Vertical por Estaca on Grampo's two ground profiles in turn: Terreno A starts (1+10) inside the
    ''' hairpin arc, so its start row is tagged PC; Terreno B starts after the arc's PT, before its PI
    ''' (14+0.105), which it lists on the tangent.
    ''' </summary>
    <Fact>
    Public Sub VerticalProfileStartingInsideACurveThenAnother()
        Dim sheet As ISheet = Run(Of frmVerticalporEstaca)(Vertical, VerticalXls, {"Terreno A", "Terreno B"})
        Assert.Equal("5+10.000 PC", Labels(sheet, "Terreno A")(0))
        Assert.Equal({"12+0.500 ", "13+0.000 ", "14+0.000 ", "14+0.105 PI", "15+0.000 "}, Labels(sheet, "Terreno B").Take(5))
    End Sub

    ''' <summary>With a decimal comma, Terreno B's start (12+0.5) and end (21+0.5) rows keep their decimals.</summary>
    <Fact>
    Public Sub VerticalStartAndEndWithDecimalComma()
        Dim rows As List(Of String) = Labels(InPtBr(Function() Run(Of frmVerticalporEstaca)(Vertical, VerticalXls, {"Terreno B"})), "Terreno B")
        Assert.Equal("12+0,500 ", rows(0))
        Assert.Equal("21+00,50 ", rows.Last())
    End Sub

End Class
