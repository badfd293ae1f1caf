''' <summary>A column of dates without time.</summary>
Public Class JaltaRioDataGridColuna_Data
    Inherits JaltaRioDataGridColuna_DataHora

    Protected Overrides Function Formato_Padrao() As String
        Return "dd/MM/yyyy"
    End Function

End Class
