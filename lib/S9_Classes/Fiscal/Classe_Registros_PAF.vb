Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The PAF-ECF registers file (UC_Fiscal_Registros_PAF): the products of a partial stock are chosen in Detalhe_Produto
''' and added once each. No file describes the registers' layout, so Gerar_Arquivo refuses; Mensagem would report its
''' progress.
''' </summary>
Public Class Classe_Registros_PAF

    Public Event Mensagem(Texto As String)

    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Private ReadOnly _Produtos As New ObservableCollection(Of Prod_Serv)

    ''' <summary>Adds the product chosen; False when none is chosen or it is already in the list.</summary>
    Public Function Adicionar_Produto() As Boolean
        Dim Produto = Detalhe_Produto.Linha_Detalhe
        If Produto Is Nothing OrElse _Produtos.Any(Function(P) P.Ordem = Produto.Ordem) Then Return False
        _Produtos.Add(Produto)
        Return True
    End Function

    Public Sub Remover_Produto(Produto As Prod_Serv)
        _Produtos.Remove(Produto)
    End Sub

    Public Sub Gerar_Arquivo()
        Throw New NotSupportedException("O arquivo de registros do PAF-ECF não é gerado: nenhum layout dos registros está descrito.")
    End Sub

End Class
