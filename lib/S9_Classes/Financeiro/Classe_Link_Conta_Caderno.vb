Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The account-book entry shown from a link (its Linha, read by Acha1, with its customer, branch and movement).
''' Habilita_Botoes: the link's buttons to other links are enabled.
''' </summary>
Public Class Classe_Link_Conta_Caderno
    Inherits S9Classe_Dados(Of View_Financeiro_Contas_Busca_Conta_Caderno)

    Public Property Habilita_Botoes As Boolean = True

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

End Class
