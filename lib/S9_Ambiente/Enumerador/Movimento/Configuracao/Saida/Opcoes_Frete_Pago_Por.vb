Namespace Enumerador.Movimento.Configuracao.Saida

    Public Enum Opcoes_Frete_Pago_Por
        Sem_Opcao
        Cliente
    End Enum

End Namespace
