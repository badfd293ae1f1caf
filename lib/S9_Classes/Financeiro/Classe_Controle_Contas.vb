''' <summary>
''' STAND-IN for the contract web service, a server outside this program that holds the customers' contracts and
''' their accounts to receive (the collection's call/visit step confirms through it). No data of the program holds a
''' contract and no such server is reached: it finds no account of any contract and confirms no step.
''' </summary>
Public Class Classe_Controle_Contas

    ''' <summary>The accounts to receive of the contracts given, as the web service holds them: none, it is not reached.</summary>
    Public Function Pesquisar_Dados_Do_WEB_Service(Contratos As List(Of String)) As List(Of S9_Sync_Classes.Estrutura_Dados_Tabela_Contas_Receber)
        Return New List(Of S9_Sync_Classes.Estrutura_Dados_Tabela_Contas_Receber)
    End Function

    ''' <summary>Confirms the call/visit step of the contract with the web service: not reached, so not confirmed.</summary>
    Public Function Confirmar_Passo_Ligacao_Visita(Contrato As String) As Boolean
        Return False
    End Function

End Class
