Namespace Enumerador.Relatorios

    Public Enum Tipo_Entrega_Folha_Despacho
        Endereco_De_Entrega
        Endereco_Principal
        Endereco_De_Cobranca
    End Enum

End Namespace
