''' <summary>The cost sharings a note sending may ask for; each is on when the receipt's setting of its name is.</summary>
Public Class Funcao_Rateio

    Public Enum Enum_Tipo_Rateio
        Rateio_Por_Pessoa
    End Enum

    Public Shared Function Funcao_Ativa(Tipo As Enum_Tipo_Rateio) As Boolean
        Return Tipo = Enum_Tipo_Rateio.Rateio_Por_Pessoa AndAlso Funcao_Geral.Configuracoes.RATEIO_POR_PESSOA
    End Function

End Class
