''' <summary>
''' Turns a serial number into its decimal text, with no padding or grouping.
''' </summary>
Public Class TextoService
    Public Shared Function NumeroDeSerieToString(ByVal NumeroDeSerie As Integer) As String
        Return NumeroDeSerie.ToString
    End Function
End Class
