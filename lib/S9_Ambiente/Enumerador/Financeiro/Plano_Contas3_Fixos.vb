Namespace Enumerador.Financeiro

    Public Enum Plano_Contas3_Fixos
        Tarifas_Diversas
        Credito_Cli_For
        Credito_de_Clientes_com_Empresa
        CLIENTES
        Devolucao_de_Cheque_a_compensar
        Vale
        Receita_Prestacao_Servicos
    End Enum

End Namespace
