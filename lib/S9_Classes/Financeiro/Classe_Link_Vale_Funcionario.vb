Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The employee voucher shown from a link (its Linha, read by Acha1, with the employee it was given to), found by
''' its own key or through the account it made.
''' </summary>
Public Class Classe_Link_Vale_Funcionario
    Inherits S9Classe_Dados(Of View_Funcionarios_Vales)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The voucher that made the account Ordem_Conta (0 when none).</summary>
    Public Function Retorna_Ordem_Vale(Ordem_Conta As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of View_Funcionarios_Vales)().Where(Function(V) V.Ordem_Financeiro_Contas = Ordem_Conta).
                OrderBy(Function(V) V.Ordem).Select(Function(V) V.Ordem).FirstOrDefault()
        End Using
    End Function

End Class
