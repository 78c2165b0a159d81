' Stand-in for AutoCAD's COM drawing objects (Autodesk.AutoCAD.Interop, .Interop.Common): layouts,
' paper and model space, viewports, tables, text, lines, circles, blocks and their enums.
' Layouts and their entities are kept in the document and listed by the host after a tool.

Namespace Autodesk.AutoCAD.Interop.Common

    Public Enum AcActiveSpace
        acPaperSpace = 0
        acModelSpace = 1
    End Enum

    Public Enum AcPlotRotation
        ac0degrees = 0
        ac90degrees = 1
        ac180degrees = 2
        ac270degrees = 3
    End Enum

    Public Enum AcRegenType
        acActiveViewport = 0
        acAllViewports = 1
    End Enum

    Public Enum AcAttachmentPoint
        acAttachmentPointMiddleCenter = 5
        acAttachmentPointMiddleRight = 6
    End Enum

    Public Enum AcCellAlignment
        acTopRight = 3
    End Enum

    ''' <summary>A point argument (x, y[, z]) as text, and its copy.</summary>
    Friend Module PointText
        Public Function Pt(ByVal p As Object) As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0:0.000}, {1:0.000})", CDbl(p(0)), CDbl(p(1)))
        End Function
        Public Function Copy(ByVal p As Object) As Double()
            Return New Double() {CDbl(p(0)), CDbl(p(1)), If(UBound(p) >= 2, CDbl(p(2)), 0)}
        End Function
    End Module

    Partial Public Class AcadEntity
        Friend Owner As Autodesk.AutoCAD.Interop.AcadDocument
        Friend Space As List(Of AcadEntity)
        Public Overridable ReadOnly Property Document As Object
            Get
                Return Owner
            End Get
        End Property
        Public Overridable Sub Delete()
            Space.Remove(Me)
        End Sub
        ''' <summary>
        ''' AutoCAD's ScaleEntity scales the object about the base point, but this base body does
        ''' nothing, so only a class that overrides it (here the table) changes when scaled.
        ''' </summary>
        Public Overridable Sub ScaleEntity(ByVal BasePoint As Object, ByVal ScaleFactor As Double)
        End Sub
        ''' <summary>One line for the host's listing.</summary>
        Friend Overridable Function Describe() As String
            Return TypeName(Me)
        End Function
    End Class

    Partial Public Class AcadLayer
        Public Property Lock As Boolean
    End Class

    ''' <summary>
    ''' A layout: Model or a paper sheet with its entities, its plotter configuration (margins and
    ''' media from the drawing file's PlotConfig of that name) and plot rotation.
    ''' </summary>
    Partial Public Class AcadLayout
        Friend Owner As Autodesk.AutoCAD.Interop.AcadDocument
        Friend ReadOnly Entities As New List(Of AcadEntity)
        Friend Added As Boolean
        ''' <summary>The sheet's floating viewport that model space is entered in.</summary>
        Friend CurrentViewport As AcadPViewport
        Public Property Name As String
        Public Property ConfigName As String = "None"
        Public Property PlotRotation As AcPlotRotation = AcPlotRotation.ac0degrees

        Public Overridable ReadOnly Property Document As Object
            Get
                Return Owner
            End Get
        End Property

        Private Function Config() As Xml.Linq.XElement
            If ConfigName = "None" Then Return Nothing
            For Each c As Xml.Linq.XElement In Owner.Drawing.Root.Elements("PlotConfig")
                If CStr(c.Attribute("name")) = ConfigName Then Return c
            Next
            Throw New ArgumentException("no plotter configuration " & ConfigName)
        End Function

        Public ReadOnly Property CanonicalMediaName As String
            Get
                Dim c As Xml.Linq.XElement = Config()
                Return If(c Is Nothing, "", CStr(c.Attribute("media")))
            End Get
        End Property

        ''' <summary>Lower-left (left, bottom) and upper-right (right, top) margins in millimetres.</summary>
        Public Sub GetPaperMargins(ByRef LowerLeft As Object, ByRef UpperRight As Object)
            Dim m() As Double = {0, 0, 0, 0}
            Dim c As Xml.Linq.XElement = Config()
            If c IsNot Nothing Then m = Array.ConvertAll(CStr(c.Attribute("margins")).Split(" "c), Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture))
            LowerLeft = New Double() {m(0), m(1)}
            UpperRight = New Double() {m(2), m(3)}
        End Sub

        Friend ReadOnly Property Block As AcadPaperSpace
            Get
                Return New AcadPaperSpace With {.Owner = Owner, .Layout = Me}
            End Get
        End Property
    End Class

    Partial Public Class AcadLayouts
        Implements IEnumerable
        Friend Owner As Autodesk.AutoCAD.Interop.AcadDocument
        Public ReadOnly Property Count As Integer
            Get
                Return Owner.LayoutList.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal Index As Object) As AcadLayout
            Get
                If TypeOf Index Is String Then
                    Dim l As AcadLayout = Owner.LayoutList.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If l Is Nothing Then Throw New ArgumentException("no layout " & CStr(Index))
                    Return l
                End If
                Return Owner.LayoutList(CInt(Index))
            End Get
        End Property
        Public Function Add(ByVal Name As String) As AcadLayout
            If Owner.LayoutList.Exists(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)) Then Throw New ArgumentException("layout " & Name & " exists")
            Dim l As New AcadLayout With {.Name = Name, .Owner = Owner, .Added = True}
            Owner.LayoutList.Add(l)
            Return l
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Owner.LayoutList.GetEnumerator()
        End Function
    End Class

    ''' <summary>A floating viewport: centre and size on the sheet, its scale and the model view it shows.</summary>
    Partial Public Class AcadPViewport
        Inherits AcadEntity
        Friend Center As Double()
        Friend Layout As AcadLayout
        Public Property Width As Double
        Public Property Height As Double
        Public Property CustomScale As Double = 1
        Public Property DisplayLocked As Boolean
        Friend ViewOn As Boolean
        Friend ViewCenter As Double()
        Public Sub Display(ByVal bStatus As Boolean)
            ViewOn = bStatus
        End Sub
        Public Overrides Sub Delete()
            MyBase.Delete()
            If Layout.CurrentViewport Is Me Then Layout.CurrentViewport = Nothing
        End Sub
        Friend Overrides Function Describe() As String
            Dim s As String = "Viewport " & Width & " x " & Height & " at " & Pt(Center) & ", custom scale " & CustomScale
            If ViewCenter IsNot Nothing Then s = s & ", view centre " & Pt(ViewCenter)
            If DisplayLocked Then s = s & ", display locked"
            Return s
        End Function
    End Class

    ''' <summary>A table: rows by columns of cell values.</summary>
    Partial Public Class AcadTable
        Inherits AcadEntity
        Friend InsertionPoint As Double()
        Friend ReadOnly Cells As New List(Of String())
        Friend ColumnWidth As Double
        Public Property RowHeight As Double
        Public Sub DeleteRows(ByVal row As Integer, ByVal rows As Integer)
            Cells.RemoveRange(row, rows)
        End Sub
        Public Overrides Sub ScaleEntity(ByVal BasePoint As Object, ByVal ScaleFactor As Double)
            For i As Integer = 0 To 1
                InsertionPoint(i) = BasePoint(i) + (InsertionPoint(i) - BasePoint(i)) * ScaleFactor
            Next
            RowHeight = RowHeight * ScaleFactor
            ColumnWidth = ColumnWidth * ScaleFactor
        End Sub
        Public Sub SetCellValue(ByVal row As Integer, ByVal col As Integer, ByVal val As Object)
            Cells(row)(col) = CStr(val)
        End Sub
        ''' <summary>
        ''' The cell is read, so a row or column out of range still throws, but the text height is
        ''' not kept anywhere, unlike AutoCAD, which applies it to that cell.
        ''' </summary>
        Public Sub SetCellTextHeight(ByVal row As Integer, ByVal col As Integer, ByVal TextHeight As Double)
            Dim c As String = Cells(row)(col)
        End Sub
        ''' <summary>
        ''' As with text height, only the cell lookup happens; the style name is dropped, whereas
        ''' AutoCAD sets the cell's text style.
        ''' </summary>
        Public Sub SetCellTextStyle(ByVal row As Integer, ByVal col As Integer, ByVal bstrName As String)
            Dim c As String = Cells(row)(col)
        End Sub
        ''' <summary>
        ''' AutoCAD sets the alignment of the given row types; this stub ignores both arguments.
        ''' </summary>
        Public Sub SetAlignment(ByVal rowTypes As Integer, ByVal cellAlignment As AcCellAlignment)
        End Sub
        ''' <summary>
        ''' Only the cell lookup runs; the edges and visibility flag are not stored, whereas AutoCAD
        ''' shows or hides those grid lines of the cell.
        ''' </summary>
        Public Sub SetCellGridVisibility(ByVal row As Integer, ByVal col As Integer, ByVal edges As Integer, ByVal bValue As Boolean)
            Dim c As String = Cells(row)(col)
        End Sub
        Friend Overrides Function Describe() As String
            Dim rows As New List(Of String)
            For Each r As String() In Cells
                rows.Add(String.Join(" | ", r))
            Next
            Return "Table " & Cells.Count & " x " & If(Cells.Count > 0, Cells(0).Length, 0) & " at " & Pt(InsertionPoint) & ", columns " & ColumnWidth & " wide: " & String.Join(" / ", rows)
        End Function
    End Class

    Partial Public Class AcadMText
        Inherits AcadEntity
        Friend InsertionPoint As Double()
        Friend Width As Double
        Public Property Height As Double
        Public Property StyleName As String
        Public Property TextString As String
        Public Property AttachmentPoint As AcAttachmentPoint
        Friend Overrides Function Describe() As String
            Return "Text """ & TextString & """ at " & Pt(InsertionPoint) & ", height " & Height & If(StyleName <> "", ", " & StyleName, "")
        End Function
    End Class

    Partial Public Class AcadLine
        Inherits AcadEntity
        Friend StartPoint, EndPoint As Double()
        Friend Overrides Function Describe() As String
            Return "Line " & Pt(StartPoint) & " - " & Pt(EndPoint)
        End Function
    End Class

    Partial Public Class AcadCircle
        Inherits AcadEntity
        Friend Center As Double()
        Friend Radius As Double
        Friend Overrides Function Describe() As String
            Return "Circle at " & Pt(Center) & ", radius " & Radius
        End Function
    End Class

    ''' <summary>An insert of a block of the drawing.</summary>
    Public Class AcadBlockReference
        Inherits AcadEntity
        Friend InsertionPoint As Double()
        Public Property Name As String
        Friend ScaleX As Double
        Friend Rotation As Double
        Friend Overrides Function Describe() As String
            Return "Block " & Name & " at " & Pt(InsertionPoint) & ", scale " & ScaleX & ", rotation " & Rotation
        End Function
    End Class

    Partial Public Class AcadBlock
        Public Property Name As String
    End Class

    ''' <summary>The drawing's blocks: model and paper space and those the drawing file names.</summary>
    Partial Public Class AcadBlocks
        Implements IEnumerable
        Friend Owner As Autodesk.AutoCAD.Interop.AcadDocument
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim l As New List(Of AcadBlock)
            For Each n As String In Owner.BlockNames()
                l.Add(New AcadBlock With {.Name = n})
            Next
            Return l.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' The entities of a layout (paper space of a sheet, or model space): AutoCAD's ModelSpace is
    ''' the same kind of collection.
    ''' </summary>
    Partial Public Class AcadPaperSpace
        Friend Owner As Autodesk.AutoCAD.Interop.AcadDocument
        Friend Layout As AcadLayout
        Public ReadOnly Property Count As Integer
            Get
                Return Layout.Entities.Count
            End Get
        End Property

        Private Function Keep(Of T As AcadEntity)(ByVal e As T) As T
            e.Owner = Owner
            e.Space = Layout.Entities
            Layout.Entities.Add(e)
            Return e
        End Function

        ''' <summary>
        ''' Only Xscale and Rotation are kept; Yscale and ZScale are ignored, whereas AutoCAD scales
        ''' the insert along each axis by its own factor.
        ''' </summary>
        Public Function InsertBlock(ByVal InsertionPoint As Object, ByVal Name As String, ByVal Xscale As Double, ByVal Yscale As Double, ByVal ZScale As Double, ByVal Rotation As Double) As AcadBlockReference
            If Not Owner.BlockNames().Contains(Name) Then Throw New ArgumentException("no block " & Name)
            Return Keep(New AcadBlockReference With {.InsertionPoint = Copy(InsertionPoint), .Name = Name, .ScaleX = Xscale, .Rotation = Rotation})
        End Function

        Public Function AddPViewport(ByVal Center As Object, ByVal Width As Double, ByVal Height As Double) As AcadPViewport
            Dim v As AcadPViewport = Keep(New AcadPViewport With {.Center = Copy(Center), .Width = Width, .Height = Height, .Layout = Layout})
            Layout.CurrentViewport = v
            Return v
        End Function

        Public Function AddTable(ByVal InsertionPoint As Object, ByVal NumRows As Integer, ByVal NumColumns As Integer, ByVal RowHeight As Double, ByVal ColWidth As Double) As AcadTable
            Dim t As New AcadTable With {.InsertionPoint = Copy(InsertionPoint), .RowHeight = RowHeight, .ColumnWidth = ColWidth}
            For r As Integer = 1 To NumRows
                Dim cells(NumColumns - 1) As String
                t.Cells.Add(cells)
            Next
            Return Keep(t)
        End Function

        Public Function AddMText(ByVal InsertionPoint As Object, ByVal Width As Double, ByVal Text As String) As AcadMText
            Return Keep(New AcadMText With {.InsertionPoint = Copy(InsertionPoint), .Width = Width, .TextString = Text})
        End Function

        Public Function AddLine(ByVal StartPoint As Object, ByVal EndPoint As Object) As AcadLine
            Return Keep(New AcadLine With {.StartPoint = Copy(StartPoint), .EndPoint = Copy(EndPoint)})
        End Function

        Public Function AddCircle(ByVal Center As Object, ByVal Radius As Double) As AcadCircle
            Return Keep(New AcadCircle With {.Center = Copy(Center), .Radius = Radius})
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Interop

    ''' <summary>
    ''' The drawing's layouts and spaces: Model, the drawing file's Layout entries and those a tool
    ''' adds. MSpace is model space entered in the active sheet's current viewport.
    ''' </summary>
    Partial Public Class AcadDocument
        Private _layouts As List(Of Common.AcadLayout)
        Private _active As Common.AcadLayout
        Private _lastPaper As Common.AcadLayout
        Private _mspace As Boolean
        Private ReadOnly _layer As New Common.AcadLayer

        Friend ReadOnly Property LayoutList As List(Of Common.AcadLayout)
            Get
                If _layouts Is Nothing Then
                    _layouts = New List(Of Common.AcadLayout)
                    _layouts.Add(New Common.AcadLayout With {.Name = "Model", .Owner = Me})
                    For Each l As Xml.Linq.XElement In Drawing.Root.Elements("Layout")
                        _layouts.Add(New Common.AcadLayout With {.Name = CStr(l.Attribute("name")), .Owner = Me})
                    Next
                    _active = _layouts(0)
                End If
                Return _layouts
            End Get
        End Property

        Friend Function BlockNames() As List(Of String)
            Dim l As New List(Of String) From {"*Model_Space", "*Paper_Space"}
            For Each b As Xml.Linq.XElement In Drawing.Root.Elements("Block")
                l.Add(CStr(b.Attribute("name")))
            Next
            Return l
        End Function

        ''' <summary>The active sheet, else the last active one, else the first.</summary>
        Private Function PaperLayout() As Common.AcadLayout
            If LayoutList.IndexOf(_active) > 0 Then Return _active
            If _lastPaper IsNot Nothing Then Return _lastPaper
            If LayoutList.Count < 2 Then Throw New InvalidOperationException("the drawing has no paper layout")
            Return LayoutList(1)
        End Function

        Public Overridable Property ActiveLayout As Common.AcadLayout
            Get
                If LayoutList.Count = 0 Then Return Nothing
                Return _active
            End Get
            Set(ByVal value As Common.AcadLayout)
                If Not LayoutList.Contains(value) Then Throw New ArgumentException("not a layout of the drawing")
                _active = value
                _mspace = False
                If LayoutList.IndexOf(value) > 0 Then _lastPaper = value
            End Set
        End Property
        Public Overridable ReadOnly Property Layouts As Object
            Get
                Return New Common.AcadLayouts With {.Owner = Me}
            End Get
        End Property
        ''' <summary>Model space on the Model tab or inside a sheet's viewport, else paper space.</summary>
        Public Overridable Property ActiveSpace As Common.AcActiveSpace
            Get
                If LayoutList.IndexOf(_active) = 0 Or _mspace Then Return Common.AcActiveSpace.acModelSpace
                Return Common.AcActiveSpace.acPaperSpace
            End Get
            Set(ByVal value As Common.AcActiveSpace)
                If value = Common.AcActiveSpace.acModelSpace Then
                    ActiveLayout = LayoutList(0)
                Else
                    ActiveLayout = PaperLayout()
                End If
            End Set
        End Property
        Public Overridable ReadOnly Property ActiveLayer As Common.AcadLayer
            Get
                Return _layer
            End Get
        End Property
        Public Overridable Property MSpace As Boolean
            Get
                Return _mspace
            End Get
            Set(ByVal value As Boolean)
                If value And (LayoutList.IndexOf(_active) = 0 OrElse _active.CurrentViewport Is Nothing) Then
                    Throw New InvalidOperationException("no viewport to enter model space in")
                End If
                _mspace = value
            End Set
        End Property
        Public Overridable ReadOnly Property PaperSpace As Common.AcadPaperSpace
            Get
                Return PaperLayout().Block
            End Get
        End Property
        Public Overridable ReadOnly Property ModelSpace As Object
            Get
                Return LayoutList(0).Block
            End Get
        End Property
        ''' <summary>The current viewport of the active sheet.</summary>
        Public Overridable ReadOnly Property ActivePViewport As Common.AcadPViewport
            Get
                Dim v As Common.AcadPViewport = PaperLayout().CurrentViewport
                If v Is Nothing Then Throw New InvalidOperationException("no active viewport")
                Return v
            End Get
        End Property
        Public Overridable ReadOnly Property Blocks As Common.AcadBlocks
            Get
                Return New Common.AcadBlocks With {.Owner = Me}
            End Get
        End Property
        ''' <summary>
        ''' AutoCAD regenerates the active viewport or all viewports here; this stub does nothing,
        ''' so the argument has no effect.
        ''' </summary>
        Public Overridable Sub Regen(ByVal WhichViewports As Common.AcRegenType)
        End Sub
        ''' <summary>The stand-in holds one drawing, always the active one.</summary>
        Public Sub Activate()
        End Sub

        ''' <summary>The sheets a tool added or drew on with their entities, then model space's entities.</summary>
        Friend Function Listing() As List(Of String)
            Dim lines As New List(Of String)
            If _layouts Is Nothing Then Return lines
            For Each l As Common.AcadLayout In _layouts
                If (l.Added Or l.Entities.Count > 0) And l IsNot _layouts(0) Then
                    lines.Add("Layout " & l.Name & " (" & l.ConfigName & ", " & l.CanonicalMediaName & ", plot rotation " & l.PlotRotation.ToString() & ")")
                    For Each e As Common.AcadEntity In l.Entities
                        lines.Add("    " & e.Describe())
                    Next
                End If
            Next
            For Each e As Common.AcadEntity In _layouts(0).Entities
                lines.Add("Model space: " & e.Describe())
            Next
            Return lines
        End Function
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.UiLand
    Partial Public Class AeccApplication
        ''' <summary>Centres the active sheet's current viewport on the window (nothing on the Model tab).</summary>
        Public Sub ZoomWindow(ByVal LowerLeft As Object, ByVal UpperRight As Object)
            ' AutoCAD zooms so that the window fills the view, which changes the magnification;
            ' this stub keeps CustomScale and only moves the current viewport's view centre to the
            ' window's middle, for example (0, 0) to (100, 50) gives (50, 25, 0), and it does
            ' nothing when the Model tab is active.
            Dim d As Autodesk.AutoCAD.Interop.AcadDocument = ActiveDocument
            If d.ActiveLayout Is d.LayoutList(0) Then Exit Sub
            d.ActivePViewport.ViewCenter = New Double() {(LowerLeft(0) + UpperRight(0)) / 2, (LowerLeft(1) + UpperRight(1)) / 2, 0}
        End Sub
    End Class
End Namespace
