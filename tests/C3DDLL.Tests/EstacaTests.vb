Imports NPOI.SS.UserModel
Imports Autodesk.AECC.Interop.Land
Imports C3DDLL.C3DDLL
Imports Xunit

''' <summary>
''' Horizontal por Estaca and Vertical por Estaca on Drawings/Estaca.xml: an alignment from 0+10 (10) to
''' 30+0 (600), increment 20, with a PC at 155, PT 255, TE 355, EC 395, CE 455, ET 495.
''' </summary>
Public Class EstacaTests

    ''' <summary>The table's rows (label, then the numbers of the next columns) below the header at row 6.</summary>
    Private Shared Function ReadTable(ByVal sheet As ISheet, ByVal columns As Integer) As List(Of Object())
        Dim l As New List(Of Object())
        Dim r As Integer = 6
        While sheet.GetRow(r) IsNot Nothing AndAlso sheet.GetRow(r).GetCell(0) IsNot Nothing
            Dim row As IRow = sheet.GetRow(r)
            Dim values(columns) As Object
            values(0) = row.GetCell(0).StringCellValue
            For c As Integer = 1 To columns
                values(c) = row.GetCell(c).NumericCellValue
            Next
            l.Add(values)
            r += 1
        End While
        Return l
    End Function

    ''' <summary>Station text as the reports print it: whole stations of 20, "+", the rest with 3 decimals.</summary>
    Private Shared Function Label(ByVal station As Double, ByVal tag As String) As String
        Dim rest As Double = station - 20 * Math.Floor(station / 20)
        Return Math.Floor(station / 20) & "+" & rest.ToString("0.000", Globalization.CultureInfo.InvariantCulture) & " " & tag
    End Function

    ''' <summary>Every station of 20 from first to last, then the geometry points, in station order.</summary>
    Private Shared Function Stations(ByVal first As Double, ByVal last As Double) As List(Of Tuple(Of Double, String))
        Dim l As New List(Of Tuple(Of Double, String)) From {
            Tuple.Create(155.0, "PC"), Tuple.Create(255.0, "PT"), Tuple.Create(355.0, "TE"),
            Tuple.Create(395.0, "EC"), Tuple.Create(455.0, "CE"), Tuple.Create(495.0, "ET")}
        For s As Double = first To last Step 20
            l.Add(Tuple.Create(s, ""))
        Next
        l.Sort(Function(a, b) a.Item1.CompareTo(b.Item1))
        Return l
    End Function

    Private Shared Function RunHorizontal(ByVal drive As Action(Of frmHorizontalporEstaca), Optional ByVal drawing As String = "Estaca.xml") As List(Of Object())
        Return ReadTable(Jobs.Report(drawing, "executarhorizontalestaca", "RelHorizontalporEstaca.xls", drive), 2)
    End Function

    ''' <summary>Northing and easting the geometry gives on the first tangent, the arc and the last tangent.</summary>
    Private Shared Sub AssertPoint(ByVal row As Object(), ByVal station As Double, ByVal scs As AeccAlignmentSCSGroup)
        Dim n, e As Double
        If station <= 155 Then
            n = 5000 + station - 10 : e = 1000
        ElseIf station <= 255 Then
            ' Centre 200 m east of the PC; turned by (station - 155) / 200 radians.
            Dim t As Double = (station - 155) / 200
            n = 5145 + 200 * Math.Sin(t) : e = 1200 - 200 * Math.Cos(t)
        ElseIf station >= 495 Then
            n = scs.EndNorthing + (station - 495) * Math.Cos(scs.EndDirection)
            e = scs.EndEasting + (station - 495) * Math.Sin(scs.EndDirection)
        Else
            Return
        End If
        Assert.Equal(n, CDbl(row(1)), 6)
        Assert.Equal(e, CDbl(row(2)), 6)
    End Sub

    ''' <summary>
    ''' The whole alignment: the start row (0+10), every station of 20 from 1+0, each geometry point with
    ''' its tag, and the end 30+0, on the increment, once; coordinates as the geometry gives them.
    ''' </summary>
    <Fact>
    Public Sub HorizontalListsEveryStationAndGeometryPointOnce()
        Dim listed As New List(Of String)
        Dim rows As List(Of Object()) = RunHorizontal(
            Sub(f)
                For Each item As ListViewItem In Jobs.Find(Of ListView)(f, "ListView").Items
                    listed.Add(item.SubItems(1).Text & " " & item.SubItems(3).Text & " " & item.SubItems(4).Text)
                Next
            End Sub)
        Assert.Equal({"Eixo 0+10.000 30+0.000"}, listed)

        Dim expected As List(Of Tuple(Of Double, String)) = Stations(20, 600)
        expected.Insert(0, Tuple.Create(10.0, ""))
        Assert.Equal(expected.ConvertAll(Function(t) Label(t.Item1, t.Item2)), rows.ConvertAll(Function(r) CStr(r(0))))

        Dim scs As AeccAlignmentSCSGroup = New Autodesk.AECC.Interop.UiLand.AeccApplicationClass().ActiveDocument.AlignmentsSiteless.Item(0).Entities.Item(3)
        For i As Integer = 0 To rows.Count - 1
            AssertPoint(rows(i), expected(i).Item1, scs)
        Next
        ' The spiral group's points: TE at its start, EC and CE at its arc's ends, ET at its end.
        Dim ends()() As Double = {New Double() {scs.StartNorthing, scs.StartEasting}, New Double() {scs.Arc.StartNorthing, scs.Arc.StartEasting},
                                  New Double() {scs.Arc.EndNorthing, scs.Arc.EndEasting}, New Double() {scs.EndNorthing, scs.EndEasting}}
        Dim tags() As String = {"TE", "EC", "CE", "ET"}
        For k As Integer = 0 To 3
            Dim row As Object() = rows.Find(Function(r) CStr(r(0)).EndsWith(" " & tags(k)))
            Assert.Equal(ends(k)(0), CDbl(row(1)), 6)
            Assert.Equal(ends(k)(1), CDbl(row(2)), 6)
        Next
    End Sub

    ''' <summary>
    ''' A range from 5+0 to 15+0 typed in the dialog: stations of 20 only inside it; the start, the
    ''' geometry points and the end stay.
    ''' </summary>
    <Fact>
    Public Sub HorizontalRangeKeepsOnlyItsStations()
        Dim rows As List(Of Object()) = RunHorizontal(Sub(f) Jobs.TypeStations(f, 0, "5+0.000", "15+0.000"))

        Dim expected As List(Of Tuple(Of Double, String)) = Stations(100, 300)
        expected.Insert(0, Tuple.Create(10.0, ""))
        expected.Add(Tuple.Create(600.0, ""))
        Assert.Equal(expected.ConvertAll(Function(t) Label(t.Item1, t.Item2)), rows.ConvertAll(Function(r) CStr(r(0))))
    End Sub

    ''' <summary>
    ''' On Drawings/Grupos.xml a spiral-curve group's PT comes before the curve-spiral group's PC: the
    ''' alignment still starts and ends on tangents, so its start and end rows carry no tag.
    ''' </summary>
    <Fact>
    Public Sub HorizontalSpiralCurveGroupPTDoesNotOpenTheStart()
        Dim rows As List(Of Object()) = RunHorizontal(Sub(f)
                                                      End Sub, "Grupos.xml")
        Assert.Equal("0+0.000 ", CStr(rows(0)(0)))
        Assert.Equal("24+5.000 ", CStr(rows(rows.Count - 1)(0)))
        Assert.Equal({"5+0.000 TE", "6+10.000 EC", "9+10.000 PT", "15+10.000 PC", "18+0.000 CE", "19+15.000 ET"},
                     rows.ConvertAll(Function(r) CStr(r(0))).FindAll(Function(l) Not l.EndsWith(" ")))
    End Sub

    ''' <summary>Elevation the ground profile's PVIs give: +2 % from 30, a curve from 190 to 270, -2 % after.</summary>
    Private Shared Function Ground(ByVal station As Double) As Double
        If station <= 190 Then Return 100 + 0.02 * (station - 30)
        If station >= 270 Then Return 104 - 0.02 * (station - 230)
        Dim x As Double = station - 190
        Return 103.2 + 0.02 * x - x * x / 4000
    End Function

    ''' <summary>
    ''' Vertical por Estaca lists the ground profile only; on a profile from 30, off the increment, to 580,
    ''' short of the alignment's end, its table holds the profile's start, every station of 20 from 40 (none
    ''' skipped) to its end 580 once, and the alignment's geometry points, each with the elevation the PVIs give.
    ''' </summary>
    <Fact>
    Public Sub VerticalListsTheGroundProfileAtEveryStation()
        Dim listed As New List(Of String)
        Dim sheet As ISheet = Jobs.Report(Of frmVerticalporEstaca)("Estaca.xml", "executarVerticalEstaca", "RelVerticalporEstaca.xls",
            Sub(f)
                For Each item As ListViewItem In Jobs.Find(Of ListView)(f, "ListView").Items
                    listed.Add(item.SubItems(1).Text & " " & item.SubItems(5).Text)
                Next
            End Sub)
        Assert.Equal({"Terreno Eixo"}, listed)

        Dim rows As List(Of Object()) = ReadTable(sheet, 1)
        Dim expected As List(Of Tuple(Of Double, String)) = Stations(40, 580)
        expected.Insert(0, Tuple.Create(30.0, ""))
        Assert.Equal(expected.ConvertAll(Function(t) Label(t.Item1, t.Item2)), rows.ConvertAll(Function(r) CStr(r(0))))
        For i As Integer = 0 To rows.Count - 1
            Assert.Equal(Ground(expected(i).Item1), CDbl(rows(i)(1)), 9)
        Next
    End Sub

End Class
