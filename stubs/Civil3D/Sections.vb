' Stand-in for Civil 3D's sample lines and sections (Autodesk.AECC.Interop.Land): sample line groups,
' sample lines, their sections and section views. Filled in with the Nota de Serviço jobs (helper ns).

Namespace Autodesk.AECC.Interop.Land

    Partial Public Class AeccSampleLineGroup
    End Class

    Partial Public Class AeccSampleLines
    End Class

    Partial Public Class AeccSampleLine
    End Class

    Partial Public Class AeccSectionView
    End Class

End Namespace
