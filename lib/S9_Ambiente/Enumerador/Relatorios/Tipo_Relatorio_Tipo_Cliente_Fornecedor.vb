Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Tipo_Cliente_Fornecedor
        Clientes_Normal
        Clientes_Prospect
        Clientes_Fornecedores
        Clientes_Funcionarios
    End Enum

End Namespace
