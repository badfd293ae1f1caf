Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The general commissions report: the sales (exit movements not deleted, of an operation that generates commission) of
''' the period, of the branch, seller and commissioned person chosen (all when none), each under its sellers with the
''' commissions of the commissions by sale (Classe_Comissoes_Por_Venda_Relatorio.Calcular, at once and in instalments),
''' figured on the sale's items whose products are of the class, subclass, family, group and searches chosen (all when
''' none). Comissao_De only names the seller search: no register holds a technician's rate.
''' </summary>
Public Class Classe_Comissoes_Simples_Movimento_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Comissionado As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Data_Inicio As New Detalhes_Lista_Estatica
    Public ReadOnly Property Detalhe_Data_Fim As New Detalhes_Lista_Estatica
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupos As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the company gives its three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    ''' <summary>Whose commission the screen's 'Comissão de' box asks (a code of the technician lists).</summary>
    Public Property Comissao_De As Integer

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Comissao_Venda)

    ''' <summary>The period starts on the current month, up to today.</summary>
    Public Sub Inicializacao()
        If Detalhe_Data_Inicio.Valor_Salvar Is Nothing Then Detalhe_Data_Inicio.Valor_Salvar = New Date(Date.Today.Year, Date.Today.Month, 1)
        If Detalhe_Data_Fim.Valor_Salvar Is Nothing Then Detalhe_Data_Fim.Valor_Salvar = Date.Today
    End Sub

    ''' <summary>The sale with its products and services totalled from the items chosen alone, and the commissioned person they name.</summary>
    Public Shared Function Venda_Dos_Itens(Venda As Movimento, Itens As IEnumerable(Of View_Movimento_Prod_Serv)) As Movimento
        Dim Servico = CStr(Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Return New Movimento With {.Ordem = Venda.Ordem, .Sequencia = Venda.Sequencia, .Data = Venda.Data, .Ordem_Cli_For = Venda.Ordem_Cli_For,
                                   .Ordem_Comissionado = Classe_Comissoes_Por_Venda_Relatorio.Comissionado_Dos_Itens(Itens.OrderBy(Function(I) I.Numero_Linha).Select(Function(I) I.Ordem_Comissionado), 0),
                                   .Ordem_Vendedor1 = Venda.Ordem_Vendedor1, .Ordem_Vendedor2 = Venda.Ordem_Vendedor2,
                                   .Preco_Total_Prod = Itens.Where(Function(I) I.Tipo <> Servico).Sum(Function(I) I.Preco_Total_Com_Desconto),
                                   .Preco_Total_Serv = Itens.Where(Function(I) I.Tipo = Servico).Sum(Function(I) I.Preco_Total_Com_Desconto)}
    End Function

    ''' <summary>Checks the fields and reads the commissions (Linhas); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Comissoes()
        Dim Filial = Chave_Filtro(Detalhe_Filial)
        If Filial = 0 AndAlso Convert.ToString(Detalhe_Filial.Valor_Chave).Trim() <> "" Then Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        Dim Inicio, Fim As Date
        Classe_Comissoes_Por_Venda_Relatorio.Ler_Periodo(Detalhe_Data_Inicio, Detalhe_Data_Fim, Inicio, Fim)

        Dim Erro As Exception = Nothing
        Try
            Dim Vendedor = Chave_Filtro(Detalhe_Vendedor), Comissionado = Chave_Filtro(Detalhe_Comissionado)
            Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Familia = Chave_Filtro(Detalhe_Familia), Grupo = Chave_Filtro(Detalhe_Grupos)
            Dim P1 = Chave_Filtro(Detalhe_Pesquisa_1), P2 = Chave_Filtro(Detalhe_Pesquisa_2), P3 = Chave_Filtro(Detalhe_Pesquisa_3)
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Itens = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                             Join M In Classe_Comissoes_Por_Venda_Relatorio.Consulta_Vendas(Contexto, Filial, Inicio, Fim, Vendedor, 0) On I.Ordem_Movimento Equals M.Ordem
                             Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                             Where Not I.Linha_Excluida AndAlso (Comissionado = 0 OrElse I.Ordem_Comissionado = Comissionado) AndAlso
                                   (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                   (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso
                                   (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                             Select Item = I, Venda = M).ToList()
                Dim Vendas = Itens.GroupBy(Function(X) X.Venda.Ordem).
                    Select(Function(G) Venda_Dos_Itens(G.First().Venda, G.Select(Function(X) X.Item))).ToList()
                Linhas = Classe_Comissoes_Por_Venda_Relatorio.Calcular(Contexto, Vendas, Vendedor, Classe_Comissoes_Por_Venda_Relatorio.Ambas)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the lines read, the sales under each seller with his commission and the totals.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout = Classe_Comissoes_Por_Venda_Relatorio.Novo_Layout("Comissões", Detalhe_Data_Inicio, Detalhe_Data_Fim, Detalhe_Filial, Detalhe_Vendedor, Detalhe_Comissionado)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupos.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa_1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa_2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa_3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
