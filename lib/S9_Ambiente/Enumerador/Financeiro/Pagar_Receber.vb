Namespace Enumerador.Financeiro

    Public Enum Pagar_Receber
        Receber
        Pagar
        Nulo
        A_Receber
        Indefinido
        Saida
    End Enum

End Namespace
