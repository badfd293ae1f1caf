Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The suppliers asked in a purchase quotation (Lista); Gravar writes the list as the quotation's
''' suppliers.
''' </summary>
Public Class Classe_Movimento_Cotacao_Compra_Fornecedores
    Inherits S9Classe_Dados(Of View_Movimento_Cotacao_Compra_Fornecedores)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The suppliers of the list.</summary>
    Public ReadOnly Property Itens As IEnumerable(Of View_Movimento_Cotacao_Compra_Fornecedores)
        Get
            If Lista Is Nothing Then Return Enumerable.Empty(Of View_Movimento_Cotacao_Compra_Fornecedores)()
            Return Lista.Cast(Of View_Movimento_Cotacao_Compra_Fornecedores)()
        End Get
    End Property

    ''' <summary>Reads the suppliers of the quotation (none for 0).</summary>
    Public Sub Carregar(Ordem_Cotacao As Integer)
        Dim Linhas As New List(Of View_Movimento_Cotacao_Compra_Fornecedores)
        If Ordem_Cotacao <> 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Linhas = Contexto.Set(Of View_Movimento_Cotacao_Compra_Fornecedores)().Where(Function(F) F.Ordem_Cotacao = Ordem_Cotacao).OrderBy(Function(F) F.Cli_For_Nome).ToList
            End Using
        End If
        Inicia_Lista_Nao_Editavel(Linhas)
    End Sub

    ''' <summary>Writes the list as the suppliers of the quotation (those taken out are deleted).</summary>
    Public Sub Gravar(Ordem_Cotacao As Integer)
        For Each Item In Itens
            Item.Ordem_Cotacao = Ordem_Cotacao
        Next
        Classe_Movimento_Cotacao_Compra.Gravar_Linhas(Conexao, Caminho_ArqID, Itens.ToList, Function(F) F.Ordem_Cotacao = Ordem_Cotacao, Function(F) F.Ordem, Sub(F, O) F.Ordem = O)
    End Sub

End Class
