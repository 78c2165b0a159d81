' Stand-in for AutoCAD's COM drawing objects (Autodesk.AutoCAD.Interop, .Interop.Common): layouts,
' paper and model space, viewports, tables, text, lines, circles, blocks and their enums.
' The layout / paper-space behaviour belongs to the Nota de Serviço drawing job: members that
' still call Pending() are filled in with that job (helper ns).
Imports System.Collections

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
        acAttachmentPointTopLeft = 1
        acAttachmentPointTopCenter = 2
        acAttachmentPointTopRight = 3
        acAttachmentPointMiddleLeft = 4
        acAttachmentPointMiddleCenter = 5
        acAttachmentPointMiddleRight = 6
        acAttachmentPointBottomLeft = 7
        acAttachmentPointBottomCenter = 8
        acAttachmentPointBottomRight = 9
    End Enum

    Public Enum AcCellAlignment
        acTopLeft = 1
        acTopCenter = 2
        acTopRight = 3
        acMiddleLeft = 4
        acMiddleCenter = 5
        acMiddleRight = 6
        acBottomLeft = 7
        acBottomCenter = 8
        acBottomRight = 9
    End Enum

    Friend Module PendingMembers
        ''' <summary>For members of the Nota de Serviço drawing job not written yet.</summary>
        Public Function Pending() As Exception
            Return New NotImplementedException("AutoCAD COM drawing objects: filled in with the Nota de Serviço drawing job")
        End Function
    End Module

    Partial Public Class AcadEntity
        Public Overridable ReadOnly Property Document As Object
            Get
                Throw Pending()
            End Get
        End Property
        Public Overridable Sub Delete()
            Throw Pending()
        End Sub
        Public Overridable Sub ScaleEntity(ByVal BasePoint As Object, ByVal ScaleFactor As Double)
            Throw Pending()
        End Sub
    End Class

    Partial Public Class AcadLayer
        Public Property Lock As Boolean
    End Class

    Partial Public Class AcadLayout
        Public Overridable ReadOnly Property Document As Object
            Get
                Throw Pending()
            End Get
        End Property
    End Class

    Partial Public Class AcadLayouts
    End Class

    Partial Public Class AcadPViewport
        Inherits AcadEntity
        Public Sub Display(ByVal bStatus As Boolean)
            Throw Pending()
        End Sub
    End Class

    Partial Public Class AcadTable
        Inherits AcadEntity
        Public Property RowHeight As Double
        Public Sub DeleteRows(ByVal row As Integer, ByVal rows As Integer)
            Throw Pending()
        End Sub
        Public Sub SetCellValue(ByVal row As Integer, ByVal col As Integer, ByVal val As Object)
            Throw Pending()
        End Sub
        Public Sub SetCellTextHeight(ByVal row As Integer, ByVal col As Integer, ByVal TextHeight As Double)
            Throw Pending()
        End Sub
        Public Sub SetCellTextStyle(ByVal row As Integer, ByVal col As Integer, ByVal bstrName As String)
            Throw Pending()
        End Sub
        Public Sub SetAlignment(ByVal rowTypes As Integer, ByVal cellAlignment As AcCellAlignment)
            Throw Pending()
        End Sub
        Public Sub SetCellGridVisibility(ByVal row As Integer, ByVal col As Integer, ByVal edges As Integer, ByVal bValue As Boolean)
            Throw Pending()
        End Sub
    End Class

    Partial Public Class AcadMText
        Inherits AcadEntity
        Public Property Height As Double
        Public Property StyleName As String
        Public Property TextString As String
        Public Property AttachmentPoint As AcAttachmentPoint
    End Class

    Partial Public Class AcadLine
        Inherits AcadEntity
    End Class

    Partial Public Class AcadCircle
        Inherits AcadEntity
    End Class

    Partial Public Class AcadBlock
        Public Property Name As String
    End Class

    Partial Public Class AcadBlocks
        Implements IEnumerable
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw Pending()
        End Function
    End Class

    Partial Public Class AcadPaperSpace
        Public ReadOnly Property Count As Integer
            Get
                Throw Pending()
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Interop

    Partial Public Class AcadDocument
        Public Overridable Property ActiveLayout As Common.AcadLayout
            Get
                Throw Common.Pending()
            End Get
            Set(ByVal value As Common.AcadLayout)
                Throw Common.Pending()
            End Set
        End Property
        Public Overridable ReadOnly Property Layouts As Object
            Get
                Throw Common.Pending()
            End Get
        End Property
        Public Overridable Property ActiveSpace As Common.AcActiveSpace
            Get
                Throw Common.Pending()
            End Get
            Set(ByVal value As Common.AcActiveSpace)
                Throw Common.Pending()
            End Set
        End Property
        Public Overridable ReadOnly Property ActiveLayer As Common.AcadLayer
            Get
                Throw Common.Pending()
            End Get
        End Property
        Public Overridable Property MSpace As Boolean
            Get
                Throw Common.Pending()
            End Get
            Set(ByVal value As Boolean)
                Throw Common.Pending()
            End Set
        End Property
        Public Overridable ReadOnly Property PaperSpace As Common.AcadPaperSpace
            Get
                Throw Common.Pending()
            End Get
        End Property
        Public Overridable ReadOnly Property ModelSpace As Object
            Get
                Throw Common.Pending()
            End Get
        End Property
        Public Overridable ReadOnly Property ActivePViewport As Common.AcadPViewport
            Get
                Throw Common.Pending()
            End Get
        End Property
        Public Overridable ReadOnly Property Blocks As Common.AcadBlocks
            Get
                Throw Common.Pending()
            End Get
        End Property
        Public Overridable Sub Regen(ByVal WhichViewports As Common.AcRegenType)
            Throw Common.Pending()
        End Sub
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.UiLand
    Partial Public Class AeccApplication
        Public Sub ZoomWindow(ByVal LowerLeft As Object, ByVal UpperRight As Object)
            Throw Autodesk.AutoCAD.Interop.Common.Pending()
        End Sub
    End Class
End Namespace
