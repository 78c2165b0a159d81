' The Notas de Serviço report on Drawings/Selveza.xml, and a report that cannot be saved.
Partial Public Class NotasServicoTests

    ''' <summary>
    ''' Extends the report tests to the Selveza drawing and to a report path that cannot be written.
    ''' The drawing is found by climbing three levels from the sample drawing's path, out of
    ''' Drawings and stubs, into tests/SelveZa.Tests/Drawings. Each test drives the dialog through
    ''' RunReport and checks either the saved rows or the command-line log.
    ''' </summary>
    Private Shared Function SelvezaDrawing() As String
        Return Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(SampleDrawing()))), "tests", "SelveZa.Tests", "Drawings", "Selveza.xml")
    End Function

    <Fact>
    Public Sub Station_without_points_on_the_left_keeps_the_centre_line_in_its_columns()
        Dim table As List(Of List(Of String)) = Report(SelvezaDrawing(), "Ditch")
        ' Times three, as in the main test, this is the station cell; the cell three after it
        ' holds the design elevation.
        Dim centre As Integer = table(1).IndexOf("Estaca") * 3
        ' 6+0 is in fill on the left: no ditch there.
        Dim row As List(Of String) = table(4)
        Assert.Equal("6+0.000", row(centre))
        Assert.Equal("100.000", row(centre + 3))
        ' Every left-side cell must be empty rather than holding centre values moved left.
        Assert.All(row.Take(centre), Sub(c) Assert.Equal("", c))
    End Sub

    <Fact>
    Public Sub Station_beyond_the_design_profile_is_not_reported_with_another_stations_data()
        Dim table As List(Of List(Of String)) = Report(SelvezaDrawing(), "Top")
        Dim centre As Integer = table(1).IndexOf("Estaca") * 3
        ' Skip(3) passes the header rows; only these two stations may remain.
        Assert.Equal(New String() {"5+0.000", "6+0.000"}, table.Skip(3).Select(Function(r) r(centre)))
    End Sub

    <Fact>
    Public Sub Report_that_cannot_be_saved_says_why_and_ends_the_progress()
        ' The random folder is never created, so saving fails.
        Dim report As String = Path.Combine(Path.GetTempPath(), "SemPasta_" & Guid.NewGuid().ToString("N"), "NotasServico.html")
        Dim value As Integer, maximum As Integer
        Dim log As String = RunReport(SampleDrawing(), "",
            Sub(f)
                Find(Of Button)(f, "Button_AddLink").PerformClick()
                Find(Of TextBox)(f, "TextBox_SaveReport").Text = report
                Find(Of Button)(f, "Button_CreateReport").PerformClick()
                value = Find(Of ProgressBar)(f, "ProgressBar_Creating").Value
                maximum = Find(Of ProgressBar)(f, "ProgressBar_Creating").Maximum
            End Sub)
        Assert.Contains("NotasServico.html", log)
        ' The progress bar still ends at its maximum after the failed save.
        Assert.Equal(maximum, value)
    End Sub

End Class
