''' <summary>Whether the customer's standalone note is on (the receipt's setting CLIENTE_NOTA_AVULSA): the note then goes without the observation screen.</summary>
Public Class Funcao_Cliente_Nota_Avulsa

    Public Shared Function Funcao_Ativa() As Boolean
        Return Funcao_Geral.Configuracoes.CLIENTE_NOTA_AVULSA
    End Function

End Class
