Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the purchases (entry movements not deleted) of a period by supplier: of the branch and supplier chosen
''' and, in the Corporate edition, holding products of the class, subclass, group, family, manufacturer and searches
''' 1 to 3 chosen (all when none). Analitico lists the purchases under each supplier, Sintetico one line per
''' supplier. Pesquisar_Compras reads them and raises Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Compras_Por_Fornecedor_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}
    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Analitico

    ''' <summary>The purchases read by the last search, by supplier and date.</summary>
    Public Property Lista As New List(Of Linha_Compra_Fornecedor)


    ''' <summary>Dates required; the product filters refused (Campo_Corporate) unless the licence grants the Corporate edition.</summary>
    Private Sub Validar()
        Validar_Periodo()
        If Ambiente.Seguranca.Habilita_Corporate Then Exit Sub
        For Each Filtro In {Tuple.Create(CType(Detalhe_Classe, Detalhes_Sub_Tabela), "Classe"), Tuple.Create(CType(Detalhe_SubClasse, Detalhes_Sub_Tabela), "SubClasse"),
                            Tuple.Create(CType(Detalhe_Grupo, Detalhes_Sub_Tabela), "Grupo"), Tuple.Create(CType(Detalhe_Familia, Detalhes_Sub_Tabela), "Familia"),
                            Tuple.Create(CType(Detalhe_Fabricante, Detalhes_Sub_Tabela), "Fabricante"), Tuple.Create(CType(Detalhe_Pesquisa1, Detalhes_Sub_Tabela), "Pesquisa"),
                            Tuple.Create(CType(Detalhe_Pesquisa2, Detalhes_Sub_Tabela), "Pesquisa2"), Tuple.Create(CType(Detalhe_Pesquisa3, Detalhes_Sub_Tabela), "Pesquisa3")}
            If Chave_Filtro(Filtro.Item1) <> 0 Then Throw New Campo_Corporate(Filtro.Item2, Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        Next
    End Sub

    ''' <summary>The purchases of the filters with their supplier (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Compras()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
            Dim Compra = Classe_Ultima_Compra_Relatorio.Tipos_Compra
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
            Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
            Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
            Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
            Dim Por_Produto = Classe <> 0 OrElse Subclasse <> 0 OrElse Grupo <> 0 OrElse Familia <> 0 OrElse Fabricante <> 0 OrElse P1 <> 0 OrElse P2 <> 0 OrElse P3 <> 0
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Produtos = Contexto.Set(Of Prod_Serv)().Where(Function(P) (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                                                     (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                                                     (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                                                     (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3))
                Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)()
                Dim Compras = (From M In Contexto.Set(Of Movimento)().AsNoTracking()
                               Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem
                               Where M.Entrada_Saida = Entrada AndAlso Compra.Contains(M.Tipo_Operacao) AndAlso Not M.Apagado AndAlso
                                     M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                     (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso (Fornecedor = 0 OrElse M.Ordem_Cli_For = Fornecedor) AndAlso
                                     (Not Por_Produto OrElse Itens.Any(Function(I) I.Ordem_Movimento = M.Ordem AndAlso Not I.Linha_Excluida AndAlso
                                                                                    Produtos.Any(Function(P) CType(P.Ordem, Integer?) = I.Ordem_Prod_Serv)))
                               Select C.Codigo, C.Nome, M.Data, M.Sequencia, M.Documento, M.Preco_Final_Somado).ToList()
                Lista = Compras.Select(Function(M) New Linha_Compra_Fornecedor With {.Fornecedor = M.Codigo & " - " & M.Nome, .Data = M.Data, .Sequencia = M.Sequencia,
                                                                                     .Documento = Convert.ToString(M.Documento), .Quantidade = 1, .Total = M.Preco_Final_Somado}).
                                OrderBy(Function(L) L.Fornecedor).ThenBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>The purchases added up per supplier (the number of purchases and their total).</summary>
    Public Shared Function Por_Fornecedor(Linhas As IEnumerable(Of Linha_Compra_Fornecedor)) As List(Of Linha_Compra_Fornecedor)
        Return (From L In Linhas Group L By L.Fornecedor Into Do_Fornecedor = Group Order By Fornecedor
                Select New Linha_Compra_Fornecedor With {.Fornecedor = Fornecedor, .Quantidade = Do_Fornecedor.Sum(Function(X) X.Quantidade),
                                                         .Total = Do_Fornecedor.Sum(Function(X) X.Total)}).ToList()
    End Function

    ''' <summary>Prints the purchases read: under their supplier, or one line per supplier.</summary>
    Public Sub Abrir_Relatorios()
        Dim Sintetico = Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico
        Dim Layout As New Modelo_Relatorio("Compras por Fornecedor" & If(Sintetico, " - Sintético", ""))
        If Sintetico Then
            Layout.Coluna("Fornecedor", "Fornecedor").Coluna("Quantidade", "Compras", "N0", True).Coluna("Total", "Total", "N2", True)
        Else
            Layout.Campo_Grupo = "Fornecedor"
            Layout.Titulo_Grupo = "Fornecedor: "
            Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Compra").Coluna("Documento", "Documento").Coluna("Total", "Total", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro(Ambiente.Configuracao_Produto.PESQUISA_1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Ambiente.Configuracao_Produto.PESQUISA_2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Ambiente.Configuracao_Produto.PESQUISA_3, Detalhe_Pesquisa3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(If(Sintetico, Por_Fornecedor(Lista), Lista), Layout)
    End Sub

End Class
