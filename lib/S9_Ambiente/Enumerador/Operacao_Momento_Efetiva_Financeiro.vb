Namespace Enumerador

    ' Codes: when the movements of an operation effect their financial part (Operacoes.Momento_Efetiva_Financeiro),
    ' one per option of the operations register's Avançado tab; every name of a moment carries its code.
    Public Enum Operacao_Momento_Efetiva_Financeiro
        ' On saving the movement.
        Ao_Gravar = 0
        Sim = 0
        Gravar = 0
        ' After delivery.
        Apos_Entrega = 1
        ' By hand.
        Manual = 2
    End Enum

End Namespace
