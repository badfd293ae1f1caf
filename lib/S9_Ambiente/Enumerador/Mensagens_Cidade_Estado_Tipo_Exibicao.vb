Namespace Enumerador

    Public Enum Mensagens_Cidade_Estado_Tipo_Exibicao
        MOVIMENTO
        Dialogo
        Clientes_Estado
    End Enum

End Namespace
