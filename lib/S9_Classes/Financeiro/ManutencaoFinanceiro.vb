Imports S9_Classe_Dados

''' <summary>The collection screen's changes run off the screen: the collector of an account and the reading of the accounts in collection.</summary>
Public Module ManutencaoFinanceiro

    ''' <summary>The employee given takes charge of the collection of the account of the step given (by its ID).</summary>
    Public Function AtribuirResponsavelPassoCobrancaAsync(Parametros As ManutencaoFinanceiroParametros) As Task
        Return Task.Run(Sub()
                            Dim Ordem_Conta As Integer
                            Using Contexto = Classe_Cobranca_Manutencao.Conectar()
                                Dim Id = Parametros.Passo_Cobranca_Entity
                                Ordem_Conta = Contexto.Set(Of View_Financeiro_Cobranca_Passos)().Where(Function(P) P.ID = Id).Select(Function(P) P.Ordem_Conta).FirstOrDefault()
                            End Using
                            If Ordem_Conta <> 0 Then Classe_Cobranca_Manutencao.Atribuir_Responsavel(New List(Of Integer) From {Ordem_Conta}, Parametros.Funcionario_Entity)
                        End Sub)
    End Function

    ''' <summary>Reads again the accounts in collection of the controller given.</summary>
    Public Function PesquisarContasCobrancaAsync(Controlador As Classe_Cobranca_Manutencao) As Task
        Return Controlador.Pesquisar_Contas_Em_Cobranca()
    End Function

End Module
