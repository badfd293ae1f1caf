Namespace Enumerador.Financeiro

    ''' <summary>Adicional: the sign of the value in the cash register (1 comes in, -1 goes out); codes are the numbers.</summary>
    Public Enum Credito_Debito
        <Enumerador(0, "", 1)> Credito
        <Enumerador(1, "", -1)> Debito
        <Enumerador(2, "", 0)> Caixa_Sem_Movimento
        <Enumerador(3, "", 0)> Nenhum
        Sem_Sinal
        <Enumerador(5, "", 1)> Entrar_Caixa
        <Enumerador(6, "", -1)> Sair_Caixa
    End Enum

End Namespace
