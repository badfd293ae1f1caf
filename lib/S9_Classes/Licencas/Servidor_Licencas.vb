''' <summary>
''' Stands in for the licence server that confirms serial numbers and release codes. How the maker confirms them is
''' not known here, so it refuses every code: no serial, release code or branch release passes it.
''' </summary>
Public Class Servidor_Licencas

    ''' <summary>Whether the code is a valid release of the serial number for the company. Always False (see above).</summary>
    Public Shared Function Confirmar(Numero_Serie As String, Cod_Empresa As String, Codigo As String) As Boolean
        Return False
    End Function

End Class
