Imports NPOI.SS.UserModel
Imports C3DDLL
Imports C3DDLL.C3DDLL
Imports Xunit

''' <summary>
''' The Nota de Serviço jobs on Nota.xml (NotaDeServico.xml with a station without right daylight,
''' a sample line without section view, a section 274 m wide and two layouts already there) and
''' their report writer; compiled into the tests of both 003 and 002.
''' </summary>
Public Class NotaTests

    ''' <summary>Runs the drawing job from start to end with prefix NS; returns what it added.</summary>
    Private Shared Function Sheets(ByVal start As String, ByVal [end] As String) As List(Of String)
        Assert.Empty(Jobs.Run(Of frmNotaDeServico)(Jobs.Drawing("Nota.xml"), "executarNS",
            Sub(f)
                Jobs.Find(Of TextBox)(f, "StartStaEdit").Text = start
                Jobs.Find(Of TextBox)(f, "EndStaEdit").Text = [end]
                Jobs.Find(Of TextBox)(f, "PrefixoEdit").Text = "NS"
                Jobs.Find(Of Button)(f, "ExecuteButton").PerformClick()
            End Sub))
        Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Added
    End Function

    Private Shared Function Layouts(ByVal added As List(Of String)) As List(Of String)
        Return added.FindAll(Function(l) l.StartsWith("Layout ")).ConvertAll(Function(l) l.Split(" "c)(1))
    End Function

    ''' <summary>Runs the table job from start to end; returns the report's sheet.</summary>
    Private Shared Function Table(ByVal start As String, ByVal [end] As String) As ISheet
        Return Jobs.Report(Of frmNotaDeServico)("Nota.xml", "executarNSCanal", "RelNotaDeServicoCanal.xls",
            Sub(f)
                Jobs.Find(Of TextBox)(f, "StartStaEdit").Text = start
                Jobs.Find(Of TextBox)(f, "EndStaEdit").Text = [end]
            End Sub)
    End Function

    ''' <summary>The sheet's row from column 1 to last, unwritten cells as "".</summary>
    Private Shared Function Row(ByVal sheet As ISheet, ByVal r As Integer, ByVal last As Integer) As IEnumerable(Of String)
        Return Enumerable.Range(1, last).Select(Function(c) If(Jobs.Cell(sheet, r, c), "").ToString())
    End Function

    ''' <summary>A layout named after the sample line (SL-120) is drawn on as it is.</summary>
    <Fact>
    Public Sub LayoutNamedAfterTheSampleLineIsDrawnOn()
        Dim added As List(Of String) = Sheets("6+00.000", "6+00.000")
        Assert.Equal({"SL-120"}, Layouts(added))
        Assert.Equal("    Block CARIMBO_NS at (8.500, 4.500), scale 1, rotation 0", added(1))
    End Sub

    ''' <summary>The layout an earlier run made (NS_SL-140) is drawn on again, not added twice.</summary>
    <Fact>
    Public Sub LayoutOfAnEarlierRunIsDrawnOnAgain()
        Dim added As List(Of String) = Sheets("7+00.000", "7+00.000")
        Assert.Equal({"NS_SL-140"}, Layouts(added))
        Assert.Equal("    Block CARIMBO_NS at (8.500, 4.500), scale 1, rotation 0", added(1))
    End Sub

    ''' <summary>SL-160 has no section view: it gets no sheet, the sample lines after it do.</summary>
    <Fact>
    Public Sub SampleLineWithoutSectionViewIsSkipped()
        Assert.Equal({"NS_SL-180"}, Layouts(Sheets("8+00.000", "9+00.000")))
    End Sub

    ''' <summary>A section over 240 m wide (SL-180, daylight 268 m right) is drawn at 1:1000.</summary>
    <Fact>
    Public Sub SectionWiderThan240IsDrawnAtOneToThousand()
        Dim added As List(Of String) = Sheets("9+00.000", "9+00.000")
        Assert.StartsWith("    Viewport 270 x 140.5 at (148.500, 122.750), custom scale 1,", added(2))
        Assert.Contains("    Text ""1:1000"" at (267.500, 14.000), height 2, ARIAL", added)
    End Sub

    ''' <summary>The sheet's own layout is turned to 90 degrees.</summary>
    <Fact>
    Public Sub SheetIsPlottedAtNinetyDegrees()
        Assert.EndsWith(", plot rotation ac90degrees)", Sheets("5+00.000", "5+00.000")(0))
    End Sub

    ''' <summary>
    ''' At 5+00 the right daylight falls on the shoulder edge, so only the left OFFSET is there:
    ''' the points count down to 1 at the axis on the left and up from 1 to the last on the right.
    ''' </summary>
    <Fact>
    Public Sub PointsAreNumberedFromTheAxisWithOnlyTheLeftOffset()
        Assert.Equal({"Pto.", "OFFSET", "2", "1", "EIXO", "1", "2"}, Row(Table("5+00.000", "5+00.000"), 5, 9).Where(Function(t) t <> ""))
    End Sub

    ''' <summary>Each table is shifted whole to line up its axis: its first point too.</summary>
    <Fact>
    Public Sub FirstPointIsShiftedWithTheOthers()
        Dim sheet As ISheet = Table("6+00.000", "6+00.000")
        Assert.Equal({"Pto.", "", "OFFSET", "2", "1", "EIXO", "1", "2", "OFFSET"}, Row(sheet, 5, 9))
        Assert.Equal({"Dist", "", "-5,411", "-5", "-3,5", "0", "3,5", "5", "6,766"}, Row(sheet, 6, 9))
    End Sub

    ''' <summary>A second report in the same session holds only its own stations.</summary>
    <Fact>
    Public Sub SecondReportHoldsOnlyItsOwnStations()
        Table("6+00.000", "8+00.000")
        Dim sheet As ISheet = Table("6+00.000", "6+00.000")
        Assert.Single(Enumerable.Range(0, sheet.LastRowNum + 1).Where(Function(r) sheet.GetRow(r) IsNot Nothing AndAlso Row(sheet, r + 1, 1).Single() = "Estaca:"))
    End Sub

    ''' <summary>Running the table job again writes over the report of the first run.</summary>
    <Fact>
    Public Sub ReportIsWrittenOverTheEarlierOne()
        Table("6+00.000", "6+00.000")
        ' The message box a click shows is answered by a timer of its own.
        Assert.Empty(MessageBoxes.Answering(Sub() Jobs.Run(Of frmNotaDeServico)(Jobs.Drawing("Nota.xml"), "executarNSCanal",
            Sub(f) Jobs.Find(Of Button)(f, "ExecuteButton").PerformClick())))
    End Sub

    ''' <summary>A report file that cannot be opened: the writers return the error's text.</summary>
    <Fact>
    Public Sub ServiceNoteReportReturnsItsError()
        Dim missing As String = Jobs.Drawing("Ausente.xls")
        Assert.Contains("Ausente.xls", ReportWriter.AppendReportNotaDeServicoCanal(Nothing, Nothing, Nothing, 0, 0, missing, "Top", 4))
    End Sub

    ''' <summary>So does every append: Excel quits and the error is not lost in Finally.</summary>
    <Fact>
    Public Sub AppendReturnsTheErrorOfAReportThatCannotBeOpened()
        Dim missing As String = Jobs.Drawing("Ausente.xls")
        Assert.Contains("Ausente.xls", ReportWriter.AppendReportVerticalPorEstaca(Nothing, 0, 0, missing, 4))
    End Sub

End Class
