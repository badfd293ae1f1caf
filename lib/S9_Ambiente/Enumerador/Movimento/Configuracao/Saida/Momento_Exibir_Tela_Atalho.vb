Namespace Enumerador.Movimento.Configuracao.Saida

    Public Enum Momento_Exibir_Tela_Atalho
        Apos_Efetivar_Estoque
        Sem_Exibir
        Gravar
        Exibir_Apos_Efetivar_Financeiro
        Exibir_Apos_Receber
    End Enum

End Namespace
