Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The product labels waiting to be printed (table Etiquetas_Pendentes) of the branch: the label printing screen
''' lists them, and an entry of goods adds its items to them (Adicionar_Itens_Movimento).
''' </summary>
Public Class Classe_Etiquetas_Prod_Serv
    Inherits S9Classe_Dados(Of Etiquetas_Pendentes)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The labels waiting in the current branch, by product.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Filial As Integer = Ambiente.Filial_Atual.Instancia.Ordem
        Return Contexto_Pesquisa.Set(Of Etiquetas_Pendentes)().Where(Function(E) E.Ordem_Filial = Filial).
            OrderBy(Function(E) E.Prod_Serv_Nome).ThenBy(Function(E) E.Ordem)
    End Function

    ''' <summary>
    ''' Adds to the labels waiting in the current branch one line per product, colour and size of the items of a
    ''' movement, with the quantity entered and the movement's customer/supplier.
    ''' </summary>
    Public Sub Adicionar_Itens_Movimento(Itens As IEnumerable(Of Movimento_Item))
        Dim Linhas = Itens.Select(Function(I) I.Linha_Banco_Dados).Where(Function(L) L IsNot Nothing).ToList()
        If Linhas.Count = 0 Then Exit Sub
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim Funcionario As Integer = Ambiente.Usuario_Atual.Instancia.Ordem
        Dim Movimento = Linhas(0).Ordem_Movimento
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Cli_For = Contexto.Set(Of Movimento)().Where(Function(M) M.Ordem = Movimento).Select(Function(M) M.Ordem_Cli_For).FirstOrDefault()
            For Each Etiqueta In Etiquetas_Dos_Itens(Linhas)
                Etiqueta.Ordem_Filial = Filial.Ordem
                Etiqueta.Filial_Codigo = Convert.ToString(Filial.Codigo)
                Etiqueta.Filial_Nome = Convert.ToString(Filial.Nome)
                Etiqueta.Ordem_Funcionario = Funcionario
                Etiqueta.Ordem_Cli_For = Cli_For
                Contexto.Set(Of Etiquetas_Pendentes)().Add(Etiqueta)
            Next
            Salvar(Contexto, False)
        End Using
    End Sub

    ''' <summary>
    ''' The labels of movement items: one per product, colour and size, with the quantities summed; items of no product
    ''' or of no quantity give none.
    ''' </summary>
    Public Shared Function Etiquetas_Dos_Itens(Itens As IEnumerable(Of View_Movimento_Prod_Serv)) As List(Of Etiquetas_Pendentes)
        Return Itens.Where(Function(I) I.Ordem_Prod_Serv.GetValueOrDefault() <> 0 AndAlso I.Quantidade > 0).
            GroupBy(Function(I) New With {Key .Produto = I.Ordem_Prod_Serv.Value, Key I.Ordem_Cor, Key I.Ordem_Tamanho}).
            Select(Function(G) New Etiquetas_Pendentes With {
                .Ordem_Prod_Serv = G.Key.Produto,
                .Ordem_Cor = G.Key.Ordem_Cor,
                .Ordem_Tamanho = G.Key.Ordem_Tamanho,
                .Prod_Serv_Codigo = G.First().Codigo,
                .Prod_Serv_Nome = G.First().Nome,
                .Quantidade = G.Sum(Function(I) I.Quantidade)}).ToList()
    End Function

End Class
