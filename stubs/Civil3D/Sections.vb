' Stand-in for Civil 3D's sample lines and sections (Autodesk.AECC.Interop.Land): sample line groups,
' sample lines, their sections and section views. Members calling Pending() are filled in with the
' Nota de Serviço jobs (helper ns).
Imports System.Collections

Namespace Autodesk.AECC.Interop.Land

    Friend Module PendingSections
        Public Function Pending() As Exception
            Return New NotImplementedException("sample lines and sections: filled in with the Nota de Serviço jobs")
        End Function
    End Module

    Partial Public Class AeccAlignment
        Public Overridable ReadOnly Property SampleLineGroups As AeccSampleLineGroups
            Get
                Throw Pending()
            End Get
        End Property
    End Class

    Partial Public Class AeccSampleLineGroups
        Implements IEnumerable
        Default Public ReadOnly Property Item(ByVal index As Object) As AeccSampleLineGroup
            Get
                Throw Pending()
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw Pending()
        End Function
    End Class

    Partial Public Class AeccSampleLineGroup
        Public Property Name As String
        Public Overridable ReadOnly Property SampleLines As AeccSampleLines
            Get
                Throw Pending()
            End Get
        End Property
    End Class

    Partial Public Class AeccSampleLines
        Implements IEnumerable
        Public ReadOnly Property Count As Integer
            Get
                Throw Pending()
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Object) As AeccSampleLine
            Get
                Throw Pending()
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw Pending()
        End Function
    End Class

    Partial Public Class AeccSampleLine
        Public Property Name As String
        Public Property Station As Double
        Public Overridable ReadOnly Property SectionViews As AeccSectionViews
            Get
                Throw Pending()
            End Get
        End Property
        Public Overridable ReadOnly Property Sections As AeccSections
            Get
                Throw Pending()
            End Get
        End Property
        Public Overridable Sub GetBoundingBox(ByRef MinPoint As Object, ByRef MaxPoint As Object)
            Throw Pending()
        End Sub
    End Class

    Partial Public Class AeccSectionViews
        Public ReadOnly Property Count As Integer
            Get
                Throw Pending()
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Object) As AeccSectionView
            Get
                Throw Pending()
            End Get
        End Property
    End Class

    Partial Public Class AeccSectionView
        Public Overridable ReadOnly Property ElevationMin As Double
            Get
                Throw Pending()
            End Get
        End Property
        Public Overridable ReadOnly Property ElevationMax As Double
            Get
                Throw Pending()
            End Get
        End Property
        Public Overridable ReadOnly Property OffsetLeft As Double
            Get
                Throw Pending()
            End Get
        End Property
        Public Overridable ReadOnly Property OffsetRight As Double
            Get
                Throw Pending()
            End Get
        End Property
        Public Overridable Sub GetBoundingBox(ByRef MinPoint As Object, ByRef MaxPoint As Object)
            Throw Pending()
        End Sub
    End Class

    Partial Public Class AeccSections
        Default Public ReadOnly Property Item(ByVal index As Object) As AeccSection
            Get
                Throw Pending()
            End Get
        End Property
    End Class

    Partial Public Class AeccSection
        Public Overridable Function ElevationAt(ByVal Offset As Double) As Double
            Throw Pending()
        End Function
    End Class

End Namespace
