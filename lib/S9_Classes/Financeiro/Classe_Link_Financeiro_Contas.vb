Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The account shown from a link (its Linha in the accounts detail view, read by Acha1), with its customer,
''' branch and sellers. Habilita_Botoes: the link's buttons to other links are enabled.
''' </summary>
Public Class Classe_Link_Financeiro_Contas
    Inherits S9Classe_Dados(Of View_Financeiro_Contas_Detalhes)

    Public Property Habilita_Botoes As Boolean = True

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

End Class
