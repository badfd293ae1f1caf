Namespace Enumerador.Financeiro

    Public Enum Tipo_Tela_Lancamento_Credito
        Cliente
        Fornecedor
    End Enum

End Namespace
