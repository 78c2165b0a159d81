' The Notas de Serviço report (ReportForm_NotasServico.Run) on the sample drawing, the dialog driven
' as a user would: controls set and buttons clicked while it is shown modally.
Imports System.Reflection
Imports System.Text.RegularExpressions

Public Class NotasServicoTests

    Private Shared ReadOnly Plugin As Assembly = Assembly.Load("SelveZa")

    Private Shared Function SampleDrawing() As String
        Dim d As DirectoryInfo = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not Directory.Exists(Path.Combine(d.FullName, "stubs", "Drawings"))
            d = d.Parent
        End While
        Return Path.Combine(d.FullName, "stubs", "Drawings", "Sample.xml")
    End Function

    ''' <summary>
    ''' Opens the drawing, runs the toolbox macro ReportForm_NotasServico.Run and, once the dialog is
    ''' shown, hands it to drive (then closes it). Returns what the run wrote on the command line.
    ''' </summary>
    Private Shared Function RunReport(ByVal drawing As String, ByVal input As String, ByVal drive As Action(Of Form)) As String
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(drawing)
        Dim out As New StringWriter()
        Dim oldOut As TextWriter = Console.Out, oldIn As TextReader = Console.In
        Console.SetOut(out)
        Console.SetIn(New StringReader(input))
        Dim timer As New Timer With {.Interval = 50}
        Dim failure As Exception = Nothing
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.Name = "ReportForm_NotasServico" Then
                        timer.Stop()
                        Try
                            drive(f)
                        Catch ex As Exception
                            failure = ex
                        End Try
                        f.Close()
                        Exit For
                    End If
                Next
            End Sub
        timer.Start()
        Try
            Plugin.GetType("SelveZa.ReportForm_NotasServico").GetMethod("Run").Invoke(Nothing, Nothing)
        Finally
            timer.Dispose()
            Console.SetOut(oldOut)
            Console.SetIn(oldIn)
        End Try
        If failure IsNot Nothing Then Throw New Exception("driving the dialog: " & failure.Message, failure)
        Return out.ToString()
    End Function

    Private Shared Function Find(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>The text of each cell of each table row of the report, in order.</summary>
    Private Shared Function Rows(ByVal html As String) As List(Of List(Of String))
        Dim result As New List(Of List(Of String))
        For Each tr As Match In Regex.Matches(html, "<tr>(.*?)</tr>", RegexOptions.Singleline)
            Dim cells As New List(Of String)
            For Each td As Match In Regex.Matches(tr.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline)
                cells.Add(Net.WebUtility.HtmlDecode(td.Groups(1).Value.Trim()))
            Next
            result.Add(cells)
        Next
        Return result
    End Function

    ''' <summary>Adds the link code, runs Criar Relatório on the drawing and returns the report's rows.</summary>
    Private Shared Function Report(ByVal drawing As String, ByVal code As String) As List(Of List(Of String))
        Dim html As String = Path.Combine(Path.GetTempPath(), "NotasServico_" & Guid.NewGuid().ToString("N") & ".html")
        RunReport(drawing, "",
            Sub(f)
                Find(Of ComboBox)(f, "Combo_Link").SelectedItem = code
                Find(Of Button)(f, "Button_AddLink").PerformClick()
                Find(Of TextBox)(f, "TextBox_SaveReport").Text = html
                Find(Of Button)(f, "Button_CreateReport").PerformClick()
            End Sub)
        Dim table As List(Of List(Of String)) = Rows(File.ReadAllText(html))
        File.Delete(html)
        Return table
    End Function

    Private Shared Function Text(ByVal value As Double) As String
        Return value.ToString("F3")
    End Function

    ''' <summary>
    ''' One link code added (Top, the code of every link of the assembly's surface), Criar Relatório: a row per sample line station of the group, in which
    ''' the centre columns hold the station, the notable points and the design, ground and cut/fill
    ''' elevations, and each side the offset, elevation and slope (from the point before it,
    ''' outward from the centre line) of each corridor point the drawing's assembly gives there.
    ''' </summary>
    <Fact>
    Public Sub Report_gives_each_sample_line_station_with_both_sides_and_the_centre_line()
        Dim code As String = "Top"
        Dim table As List(Of List(Of String)) = Report(SampleDrawing(), code)

        Dim doc As Autodesk.AECC.Interop.UiRoadway.AeccRoadwayDocument = New Autodesk.AECC.Interop.UiRoadway.AeccRoadwayApplicationClass().ActiveDocument
        Dim baseline As Autodesk.AECC.Interop.Roadway.AeccBaseline = doc.Corridors.Item(0).Baselines.Item(0)
        Dim al As Autodesk.AECC.Interop.Land.AeccAlignment = baseline.Alignment
        Dim stations As New List(Of Double)
        For Each line As Autodesk.AECC.Interop.Land.AeccSampleLine In al.SampleLineGroups.Item(0).SampleLines
            stations.Add(line.Station)
        Next
        Dim geometryPoints As New Dictionary(Of Integer, String) From {{260, "PC"}, {261, "PT"}, {262, "PCC"}, {263, "PCR"}, {264, "TE"}, {265, "ET"}, {272, "CE"}, {273, "EC"}}
        Dim verticalPoints As New List(Of KeyValuePair(Of Double, String))
        For Each pvi As Autodesk.AECC.Interop.Land.AeccProfilePVI In baseline.Profile.PVIs
            If TypeOf pvi Is Autodesk.AECC.Interop.Land.AeccProfilePVICurve Then
                verticalPoints.Add(New KeyValuePair(Of Double, String)(CType(pvi, Autodesk.AECC.Interop.Land.AeccProfilePVICurve).BeginStation, "PCV"))
                verticalPoints.Add(New KeyValuePair(Of Double, String)(CType(pvi, Autodesk.AECC.Interop.Land.AeccProfilePVICurve).EndStation, "PTV"))
            End If
        Next

        ' Header row 2: the left side's codes, the six centre line columns, the right side's codes.
        Dim headers As List(Of String) = table(1)
        Dim centre As Integer = headers.IndexOf("Estaca")
        Assert.Equal(stations.Count + 3, table.Count)
        For r As Integer = 0 To stations.Count - 1
            Dim cells As List(Of String) = table(r + 3)
            Dim st As Double = stations(r)
            Dim design As Double = baseline.Profile.ElevationAt(st)
            Dim ground As Double = al.SampleLineGroups.Item(0).SampleLines.Item(r).Sections.Item(0).ElevationAt(0)
            Dim whole As Integer = CInt(Math.Floor(st / al.StationIndexIncrement + 0.0000001))
            Assert.Equal(whole & "+" & (st - whole * al.StationIndexIncrement).ToString("0.000"), cells(centre * 3))

            ' Notable points: a geometry point at the station; a vertical curve's start or end from
            ' this station up to the next (the last one given wins).
            Dim horizontal As String = "", vertical As String = ""
            For Each p As Autodesk.AECC.Interop.Land.AeccAlignmentStation In al.GetStations()
                If Math.Abs(p.Station - st) < 0.0005 AndAlso geometryPoints.ContainsKey(p.GeometryPointType) Then horizontal = geometryPoints(p.GeometryPointType)
            Next
            For Each v As KeyValuePair(Of Double, String) In verticalPoints
                If v.Key >= st AndAlso (If(r < stations.Count - 1, v.Key < stations(r + 1), v.Key = st)) Then vertical = v.Value
            Next
            Assert.Equal(horizontal, cells(centre * 3 + 1))
            Assert.Equal(vertical, cells(centre * 3 + 2))
            Assert.Equal(Text(design), cells(centre * 3 + 3))
            Assert.Equal(Text(ground), cells(centre * 3 + 4))
            Assert.Equal(Text(design - ground), cells(centre * 3 + 5))

            ' Corridor points by offset: offset, elevation, and the column of the point's code.
            Dim points As New SortedDictionary(Of Double, Double())
            For Each link As Autodesk.AECC.Interop.Roadway.AeccCalculatedLink In baseline.AppliedAssembly(st).GetLinksByCode(code)
                For Each p As Autodesk.AECC.Interop.Roadway.AeccCalculatedPoint In link.CalculatedPoints
                    Dim soe() As Double = p.GetStationOffsetElevationToBaseline()
                    Dim col As Integer = If(soe(1) < 0, headers.IndexOf(p.CorridorCodes(0)) * 3, (headers.IndexOf(p.CorridorCodes(0), centre + 6) - 6 - centre) * 3 + centre * 3 + 6)
                    points(soe(1)) = New Double() {soe(1), soe(2) + design, col}
                Next
            Next
            For Each side As Integer In New Integer() {-1, 1}
                Dim last() As Double = points(0.0)
                For Each p() As Double In points.Values.Where(Function(v) Math.Sign(v(0)) = side).OrderBy(Function(v) Math.Abs(v(0)))
                    Assert.Equal(Text(p(0)), cells(CInt(p(2))))
                    Assert.Equal(Text(p(1)), cells(CInt(p(2)) + 1))
                    Assert.Equal((p(1) - last(1)) / Math.Abs(p(0) - last(0)) * 100, Double.Parse(cells(CInt(p(2)) + 2)), 2)
                    last = p
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub Adding_the_same_link_code_twice_says_it_is_already_listed()
        Dim listed As Integer = 0
        Dim log As String = RunReport(SampleDrawing(), "",
            Sub(f)
                Find(Of Button)(f, "Button_AddLink").PerformClick()
                Find(Of Button)(f, "Button_AddLink").PerformClick()
                listed = Find(Of ListView)(f, "ListView_Corridors").Items.Count
            End Sub)
        Assert.Equal(1, listed)
        Assert.Contains("Este código de link já foi adicionado à lista.", log)
    End Sub

    <Fact>
    Public Sub Pick_button_selects_the_corridor_named_at_the_prompt_after_rejecting_an_alignment()
        Dim selected As Object = Nothing
        Dim log As String = RunReport(SampleDrawing(), "Eixo Principal" & vbLf & "Corredor Principal" & vbLf,
            Sub(f)
                Find(Of ComboBox)(f, "Combo_Corridor").SelectedIndex = -1
                Find(Of Button)(f, "Button_SelectCorridor").PerformClick()
                selected = Find(Of ComboBox)(f, "Combo_Corridor").SelectedItem
            End Sub)
        Assert.Equal("Corredor Principal", selected)
        Assert.Contains("O objeto selecionado não é um corredor.", log)
    End Sub

    <Fact>
    Public Sub Drawing_without_corridors_gets_a_message_and_no_dialog()
        Dim drawing As String = Path.Combine(Path.GetTempPath(), "SemCorredor_" & Guid.NewGuid().ToString("N") & ".xml")
        Dim x As XDocument = XDocument.Load(SampleDrawing())
        x.Root.Elements("Corridor").Remove()
        x.Save(drawing)
        Dim shown As Boolean = False
        Dim log As String = RunReport(drawing, "", Sub(f) shown = True)
        File.Delete(drawing)
        Assert.False(shown)
        Assert.Contains("O desenho Sample.dwg não contém corredores.", log)
    End Sub

End Class
