Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The product labels waiting to be printed (table Etiquetas_Pendentes) of the branch: the label printing screen
''' lists them, and an entry of goods adds its items to them (Adicionar_Itens_Movimento).
''' </summary>
Public Class Classe_Etiquetas_Prod_Serv
    Inherits S9Classe_Dados(Of Etiquetas_Pendentes)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The labels waiting in the current branch, by product, as the list shows them.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Filial As Integer = Ambiente.Filial_Atual.Instancia.Ordem
        Return Contexto_Pesquisa.Set(Of Etiquetas_Pendentes)().Where(Function(E) E.Ordem_Filial = Filial).
            OrderBy(Function(E) E.Prod_Serv_Nome).ThenBy(Function(E) E.Ordem).
            Select(Function(E) New Etiquetas_Pendentes_Grid With {.Ordem = E.Ordem, .Prod_Serv_Codigo = E.Prod_Serv_Codigo, .Prod_Serv_Nome = E.Prod_Serv_Nome,
                                                                 .Cor_Codigo = E.Cor_Codigo, .Cor_Nome = E.Cor_Nome, .Tamanho_Codigo = E.Tamanho_Codigo, .Tamanho_Nome = E.Tamanho_Nome,
                                                                 .Lote = E.Lote, .Quantidade = E.Quantidade, .Filial_Codigo = E.Filial_Codigo, .Filial_Nome = E.Filial_Nome})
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

#Region "Tela de etiquetas"
    ''' <summary>The employee whose labels are kept and printed.</summary>
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    ''' <summary>The customer or supplier a label is made for.</summary>
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    ''' <summary>The branch, class, subclass, group and family of the products whose labels are made from stock.</summary>
    Public ReadOnly Property Detalhe_Filiais As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classes As New Detalhes_Sub_Tabela(Of Classes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Subclasses As New Detalhes_Sub_Tabela(Of Subclasses)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupos As New Detalhes_Sub_Tabela(Of Grupos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familias As New Detalhes_Sub_Tabela(Of Familias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The label of the list being edited or removed (Acha1 reads it).</summary>
    Public Property Item_Selecionado As Etiquetas_Pendentes_Grid

    ''' <summary>Reads the label of Item_Selecionado into Linha.</summary>
    Public Overloads Function Acha1() As Boolean
        If Item_Selecionado Is Nothing Then Return False
        Return Acha1(Item_Selecionado.Ordem)
    End Function

    ''' <summary>Deletes every label waiting in the current branch for the employee of Detalhe_Funcionario (all when none).</summary>
    Public Sub Apagar_Lista()
        Dim Filial As Integer = Ambiente.Filial_Atual.Instancia.Ordem
        Dim Funcionario = If(IsNumeric(Detalhe_Funcionario.Valor_Salvar), CInt(Detalhe_Funcionario.Valor_Salvar), 0)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Apagar = Contexto.Set(Of Etiquetas_Pendentes)().Where(Function(E) E.Ordem_Filial = Filial AndAlso (Funcionario = 0 OrElse E.Ordem_Funcionario = Funcionario)).ToList()
            Contexto.Set(Of Etiquetas_Pendentes)().RemoveRange(Apagar)
            Salvar(Contexto, True)
        End Using
        Pesquisar()
    End Sub
#End Region

End Class
