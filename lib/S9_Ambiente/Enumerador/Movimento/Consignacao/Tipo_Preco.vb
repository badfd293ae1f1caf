Namespace Enumerador.Movimento.Consignacao

    ''' <summary>Whether the consignments searched are settled at the price of their price table or without price (a table is then chosen at the end).</summary>
    Public Enum Tipo_Preco
        COM_PRECO
        SEM_PRECO
    End Enum

End Namespace
