Namespace Enumerador.Relatorios

    Public Enum Tipo_Entrega_Folha_Despacho
        Endereco_De_Entrega
    End Enum

End Namespace
