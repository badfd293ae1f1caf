''' <summary>
''' The insurance company a sale is represented for (the movement's Companhia_Seguradora, its
''' code): a customer/supplier of the register read by its code.
''' </summary>
Public Class Classe_Movimento_Seguradora_Representante
    Inherits Classe_Cli_For_Movimento

    ''' <summary>Reads the insurance company of the code given (none when the code is not found).</summary>
    Public Sub Edita(Codigo As String)
        If String.IsNullOrWhiteSpace(Codigo) OrElse Not Acha1_Movimento_Codigo(Codigo, Somente_Ativos:=False) Then Nova_Linha()
    End Sub

End Class
