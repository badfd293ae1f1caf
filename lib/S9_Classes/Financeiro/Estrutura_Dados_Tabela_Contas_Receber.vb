Namespace Global.S9_Sync_Classes

    ''' <summary>An account to receive of a contract, as the contract web service (Classe_Controle_Contas) returns it.</summary>
    Public Class Estrutura_Dados_Tabela_Contas_Receber
    End Class

End Namespace
