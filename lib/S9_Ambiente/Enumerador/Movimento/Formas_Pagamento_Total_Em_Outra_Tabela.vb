Namespace Enumerador.Movimento

    Public Enum Formas_Pagamento_Total_Em_Outra_Tabela
        Indefinido
    End Enum

End Namespace
