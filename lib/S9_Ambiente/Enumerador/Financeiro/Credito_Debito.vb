Namespace Enumerador.Financeiro

    ''' <summary>Adicional: the sign of the value in the cash register (1 comes in, -1 goes out); codes are the numbers.</summary>
    Public Enum Credito_Debito
        <Enumerador(0, "", 1)> Credito
        <Enumerador(1, "", -1)> Debito
        <Enumerador(2, "", 0)> Caixa_Sem_Movimento
        <Enumerador(3, "", 0)> Nenhum
        Sem_Sinal
        ' Put in and taken out of the cash register: the same as Credito and Debito (the money tab's list offers those).
        <Enumerador(0, "", 1)> Entrar_Caixa = Credito
        <Enumerador(1, "", -1)> Sair_Caixa = Debito
    End Enum

End Namespace
