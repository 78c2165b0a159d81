Imports Xunit

Public Class FormsTests

    ''' <summary>Typing in a station box after the list's selection was cleared (FormsJobs).</summary>
    <Theory>
    <InlineData("executarAlinhamentoHorizontal")>
    <InlineData("executarAlinhamentoVertical")>
    <InlineData("executarVerticalEstaca")>
    Public Sub StationBoxesWithoutSelectedRow(ByVal macro As String)
        FormsJobs.TypeWithoutSelectedRow(macro)
    End Sub

End Class
