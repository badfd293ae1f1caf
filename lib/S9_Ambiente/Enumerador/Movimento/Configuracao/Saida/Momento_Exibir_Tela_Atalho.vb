Namespace Enumerador.Movimento.Configuracao.Saida

    ' Codes: when a sale screen shows its shortcut screen (MOMENTO_EXIBIR_TELA_ATALHO), one per option of the exit
    ' settings' general options. The sale screen and the market layout name two of the moments differently; both
    ' names of a moment carry its code.
    Public Enum Momento_Exibir_Tela_Atalho
        ' Once the financial part is effected.
        Exibir_Apos_Efetivar_Financeiro = 0
        Sem_Exibir = 0
        ' Once the stock is effected.
        Apos_Efetivar_Estoque = 1
        ' On saving, while the financial part is not effected.
        Gravar = 2
        Exibir_Apos_Receber = 2
        ' Never.
        Nunca = 3
    End Enum

End Namespace
