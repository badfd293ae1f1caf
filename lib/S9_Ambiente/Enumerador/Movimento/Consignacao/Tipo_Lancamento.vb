Namespace Enumerador.Movimento.Consignacao

    ''' <summary>How the settlement's quantities are entered (the items screen's modes, in the order of its choices): in the grid, by keyboard, or by the barcode reader.</summary>
    Public Enum Tipo_Lancamento
        Grade = 0
        Teclado = 1
        Leitor_Code_Pro = 2
    End Enum

End Namespace
