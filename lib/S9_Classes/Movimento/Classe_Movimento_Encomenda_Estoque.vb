Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The stock check of the customer orders: the branch (the current one at first), the supplier and the customer whose
''' orders are checked.
''' </summary>
Public Class Classe_Movimento_Encomenda_Estoque
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public Sub New()
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Detalhe_Filial.Valor_Salvar = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

End Class
