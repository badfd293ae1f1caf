Namespace Enumerador

    ' Codes: when the movements of an operation effect their stock (Operacoes.Momento_Efetiva_Estoque), one per
    ' option of the operations register's Avançado tab. The screens name some moments in more than one way;
    ' every name of a moment carries its code.
    Public Enum Operacao_Momento_Efetiva_Estoque
        ' On saving the movement.
        No_Gravar = 0
        Efetiva_Ao_Gravar = 0
        ' Once its financial part is effected.
        Apos_Financeiro = 1
        ' At dispatch (the expedition screen, which may take the series and lots).
        Na_Expedicao = 2
        Sempre = 2
        EFETIVAR = 2
        No_Fechamento = 2
        Confirmado_Entrega = 2
        ' On delivery.
        Ao_Entregar = 3
        NA_ENTREGA = 3
        ' By hand.
        Manual = 4
    End Enum

End Namespace
