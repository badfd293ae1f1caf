Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The customer credit entry shown from a link (its Linha, read by Acha1, with its customer and branch), found by
''' its own key or through the account it made. Habilita_Botoes: the link's buttons to other links are enabled.
''' </summary>
Public Class Classe_Link_Credito_Cli_For
    Inherits S9Classe_Dados(Of View_Financeiro_Credito)

    Public Property Habilita_Botoes As Boolean = True

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The credit entry of the account Ordem_Conta (0 when none).</summary>
    Public Function Retorna_Ordem_Credito(Ordem_Conta As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of View_Financeiro_Credito)().Where(Function(C) C.Ordem_Financeiro_Contas = Ordem_Conta).
                OrderBy(Function(C) C.Ordem).Select(Function(C) C.Ordem).FirstOrDefault()
        End Using
    End Function

End Class
