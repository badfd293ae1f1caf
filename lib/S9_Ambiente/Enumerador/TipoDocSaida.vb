Namespace Enumerador

    Public Enum TipoDocSaida
        PEDIDO_VENDA_MERCADO
    End Enum

End Namespace
