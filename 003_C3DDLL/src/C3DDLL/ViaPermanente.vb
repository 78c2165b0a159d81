Namespace C3DDLL
''' <summary>
''' One alignment entity as the Curvas Horizontais - Dados report prints it: filled by
''' DataExtractorAlinhamentoHorizontal.ExtractDataPontosNotaveisAlinhHorizontalComplementar and
''' written by ReportWriter.AppendReportAlinhamentoHorizontalComplementar. Stations and lengths are
''' in drawing units, directions and angles in radians.
''' </summary>
Public Class ViaPermanente
    ''' <summary>TANGENTE, ESPIRAL or CURVA CIRCULAR; the report picks the block by it.</summary>
    Public tipoElemento As String
    ''' <summary>The entity type's name.</summary>
    Public tipo As String
    Public estaca As Double
    Public estacaInicial As Double
    Public estacaFinal As Double
    ''' <summary>Tangent length and direction.</summary>
    Public d As Double
    Public azimuteT As Double
    ''' <summary>Spiral length, A parameter and the tabled spiral values.</summary>
    Public lc As Double
    Public lx As Double
    Public yc As Double
    Public p As Double
    Public a As Double
    Public sc As Double
    Public lr As Double
    Public s As Double
    Public azimuteInicial As Double
    Public azimuteFinal As Double
    ''' <summary>Arc radius, length, external tangent and delta.</summary>
    Public r As Double
    Public dc As Double
    Public tc As Double
    Public ac As Double
    Public norteInicial As Double
    Public norteFinal As Double
    Public esteInicial As Double
    Public esteFinal As Double
    Public circInicialNorteInicial As Double
    Public circInicialNorteFinal As Double
    Public circInicialEsteInicial As Double
    Public circInicialEsteFinal As Double
    Public circFinalNorteInicial As Double
    Public circFinalNorteFinal As Double
    Public circFinalEsteInicial As Double
    Public circFinalEsteFinal As Double
    ''' <summary>The spiral's PI (SPI).</summary>
    Public centroEspiralNorte As Double
    Public centroEspiralEste As Double
End Class
End Namespace
