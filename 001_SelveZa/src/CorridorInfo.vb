''' <summary>
''' What the dialog keeps of one corridor: its baselines keyed by alignment name.
''' </summary>
Friend Class CCorridor
    Public mObject As Autodesk.AECC.Interop.Roadway.IAeccCorridor
    Public mBaselines As New SortedDictionary(Of String, CBaseline)
End Class

''' <summary>
''' What the dialog keeps of one baseline: its alignment's sample line groups and the corridor's
''' link codes, both keyed by name.
''' </summary>
Friend Class CBaseline
    Public mObject As Autodesk.AECC.Interop.Roadway.IAeccBaseline
    Public mSampleLineGroups As New SortedDictionary(Of String, CSampleLineGroup)
    Public mLinkCodesGroups As New SortedDictionary(Of String, CLinkCodes)
    ''' <summary>
    ''' Set once FilterLinkCode has dropped the codes no sample line has.
    ''' </summary>
    Public mIsLinkCodesFiltered As Boolean = False
End Class

Friend Class CSampleLineGroup
    Public mObject As Autodesk.AECC.Interop.Land.AeccSampleLineGroup
End Class

''' <summary>
''' A link code of a baseline; mAdded is set while the code is in the report list.
''' </summary>
Friend Class CLinkCodes
    Public mCodeName As String
    Public mAdded As Boolean = False
End Class
