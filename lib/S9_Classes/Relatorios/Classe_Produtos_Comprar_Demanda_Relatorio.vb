Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the products to buy by demand, on the lookups of the report of the products to buy: the products (goods,
''' active) of the supplier and classification filters chosen (all when none), with their stock and their sales in the
''' branches chosen (the first required, two more optional) over a short and a long window of days counted back from
''' today (Trinta_Dias, Noventa_Dias). A product's demand is its sales in the short window, or the long window's sales
''' brought to the short window's length when larger; the quantity to buy is what the stock lacks to the demand.
''' Listed are the products with something to buy (with Mostrar_Qtde, those whose quantity to buy reaches Qtde_Compra)
''' that were ever bought in the branches chosen (with Mostrar_Prod_Nao_Compra, also those never bought).
''' </summary>
Public Class Classe_Produtos_Comprar_Demanda_Relatorio
    Inherits Classe_Produtos_Comprar_Relatorio

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    ''' <summary>The second and third branches (Detalhe_Filial is the first).</summary>
    Public ReadOnly Property Detalhe_Filial2 As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial3 As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The days of the short and of the long sales window.</summary>
    Public Property Trinta_Dias As Integer = 30
    Public Property Noventa_Dias As Integer = 90
    ''' <summary>The products never bought in the branches chosen are listed too.</summary>
    Public Property Mostrar_Prod_Nao_Compra As Boolean
    ''' <summary>Only the products whose quantity to buy reaches Qtde_Compra are listed.</summary>
    Public Property Mostrar_Qtde As Boolean
    Public Property Qtde_Compra As Decimal
    ''' <summary>By stock (1), name (2), demand (3) or quantity to buy (4).</summary>
    Public Property Ordem_Demanda As Integer = 2
    ''' <summary>Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) is printed for the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    Private _Pesquisa As Task

    ''' <summary>
    ''' Works out each product's demand and quantity to buy from its sales in the two windows (of Trinta_Dias and
    ''' Noventa_Dias days) and its stock, and gives the products to list in the order chosen (1 stock, 2 name, 3 demand,
    ''' 4 quantity to buy).
    ''' </summary>
    Public Shared Function Produtos_A_Comprar_Demanda(Linhas As IEnumerable(Of Linha_Produto_Comprar_Demanda), Trinta_Dias As Integer, Noventa_Dias As Integer,
                                                      Mostrar_Prod_Nao_Compra As Boolean, Mostrar_Qtde As Boolean, Qtde_Compra As Decimal, Ordem As Integer) As List(Of Linha_Produto_Comprar_Demanda)
        For Each Linha In Linhas
            Linha.Demanda = Math.Max(Linha.Vendas_Trinta_Dias, Linha.Vendas_Noventa_Dias * Trinta_Dias / Noventa_Dias)
            Linha.Quantidade = Math.Max(0D, Linha.Demanda - Linha.Estoque)
        Next
        Dim A_Comprar = Linhas.Where(Function(L) (L.Comprado OrElse Mostrar_Prod_Nao_Compra) AndAlso If(Mostrar_Qtde, L.Quantidade >= Qtde_Compra, L.Quantidade > 0)).ToList()
        Select Case Ordem
            Case 1 : Return A_Comprar.OrderBy(Function(L) L.Estoque).ThenBy(Function(L) L.Produto).ToList()
            Case 3 : Return A_Comprar.OrderByDescending(Function(L) L.Demanda).ThenBy(Function(L) L.Produto).ToList()
            Case 4 : Return A_Comprar.OrderByDescending(Function(L) L.Quantidade).ThenBy(Function(L) L.Produto).ToList()
            Case Else : Return A_Comprar.OrderBy(Function(L) L.Produto).ToList()
        End Select
    End Function

    Private Sub Validar_Demanda()
        For Each Detalhe In {Detalhe_Filial, Detalhe_Filial2, Detalhe_Filial3}
            If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe.Valor_Chave)) AndAlso Detalhe.Valor_Salvar Is Nothing Then
                Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
            End If
        Next
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Trinta_Dias <= 0 Then Throw New Campo_Obrigatorio_Branco("Trinta_Dias", "Informe os dias de vendas do primeiro período.")
        If Noventa_Dias <= 0 Then Throw New Campo_Obrigatorio_Branco("Noventa_Dias", "Informe os dias de vendas do segundo período.")
    End Sub

    ''' <summary>
    ''' Checks the choices and reads the products to buy by demand (Lista), away from the screen's thread; while a search
    ''' is running, that search is returned.
    ''' </summary>
    Public Function Pesquisar_Compra_DemandaAsync() As Task
        If _Pesquisa IsNot Nothing AndAlso Not _Pesquisa.IsCompleted Then Return _Pesquisa
        Validar_Demanda()
        Dim Filiais_Escolhidas = {Detalhe_Filial, Detalhe_Filial2, Detalhe_Filial3}.Select(Function(D) Chave_Filtro(D)).Where(Function(F) F <> 0).Distinct().ToList()
        Dim Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Dias_Curto = Trinta_Dias, Dias_Longo = Noventa_Dias, Nao_Compra = Mostrar_Prod_Nao_Compra, Com_Qtde = Mostrar_Qtde, Qtde = Qtde_Compra, Ordem_Lista = Ordem_Demanda
        Dim Inicio_Curto = Date.Today.AddDays(1 - Dias_Curto), Inicio_Longo = Date.Today.AddDays(1 - Dias_Longo)
        Dim Inicio = If(Inicio_Curto < Inicio_Longo, Inicio_Curto, Inicio_Longo)
        _Pesquisa = Task.Run(
            Sub()
                Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
                Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
                Dim Servico = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
                Dim Tipos_Compra = {Enumerador.Operacao_Entrada.Compra, Enumerador.Operacao_Entrada.Compra_Consignado}.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T))).ToList()
                Dim Tipos_Venda = {Enumerador.Operacao_Saida.Venda, Enumerador.Operacao_Saida.Pre_Venda, Enumerador.Operacao_Saida.Dav, Enumerador.Operacao_Saida.DAV_OS,
                                   Enumerador.Operacao_Saida.Entrega_Futura, Enumerador.Operacao_Saida.Venda_Consignado}.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T))).ToList()
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    Dim Do_Fornecedor = Contexto.Set(Of Prod_Serv_Fornecedores)().Where(Function(F) F.Ordem_Cli_For = Fornecedor).Select(Function(F) F.Ordem_Prod_Serv)
                    Dim Filtrados = From P In Contexto.Set(Of Prod_Serv)().AsNoTracking()
                                    Where Not P.Inativo AndAlso P.Tipo <> Servico AndAlso
                                          (Fornecedor = 0 OrElse Do_Fornecedor.Contains(P.Ordem)) AndAlso
                                          (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                          (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                          (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                          (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                    Dim Trocar = Utilizar_Outro_Tipo_Codigo_Produto, Tipo_Codigo = Tipo_Codigo_Trocar
                    Dim Produtos = Filtrados.ToList().Select(Function(P) New With {P.Ordem, .Codigo = If(Trocar, Classe_Inventario_Relatorio.Codigo_Fornecedor(P, Tipo_Codigo), P.Codigo), P.Nome}).ToList()
                    Dim Ordens = Filtrados.Select(Function(P) CType(P.Ordem, Integer?))
                    Dim Itens = From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                                Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                Where Not I.Linha_Excluida AndAlso Filiais_Escolhidas.Contains(M.Ordem_Filial) AndAlso Not M.Apagado AndAlso
                                      Ordens.Contains(I.Ordem_Prod_Serv)
                                Select I, M
                    Dim Estoques = (From X In Itens Where X.I.Estoque_Efetivado <> 0
                                    Group By X.I.Ordem_Prod_Serv Into Estoque = Sum(If(X.M.Entrada_Saida = Entrada, X.I.Estoque_Efetivado, -X.I.Estoque_Efetivado))).
                                   ToDictionary(Function(E) E.Ordem_Prod_Serv.Value, Function(E) E.Estoque)
                    Dim Com_Operacao = From X In Itens
                                       Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals X.M.Ordem
                                       Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                                       Select X.I, X.M, O.Tipo
                    Dim Comprados = New HashSet(Of Integer)((From X In Com_Operacao
                                                             Where X.M.Entrada_Saida = Entrada AndAlso Tipos_Compra.Contains(X.Tipo) AndAlso X.I.Estoque_Efetivado <> 0
                                                             Select X.I.Ordem_Prod_Serv).Distinct().ToList().Select(Function(O) O.Value))
                    Dim Vendas = (From X In Com_Operacao
                                  Where X.M.Entrada_Saida = Saida AndAlso Tipos_Venda.Contains(X.Tipo) AndAlso X.I.Estoque_Efetivado <> 0 AndAlso X.M.Data >= Inicio
                                  Select X.I.Ordem_Prod_Serv, X.M.Data, X.I.Quantidade).ToList().ToLookup(Function(V) V.Ordem_Prod_Serv.Value)
                    Lista = Produtos_A_Comprar_Demanda(Produtos.Select(
                        Function(P) New Linha_Produto_Comprar_Demanda With {
                            .Ordem_Prod_Serv = P.Ordem, .Codigo = P.Codigo, .Produto = P.Nome,
                            .Estoque = If(Estoques.ContainsKey(P.Ordem), Estoques(P.Ordem), 0D),
                            .Vendas_Trinta_Dias = Vendas(P.Ordem).Where(Function(V) V.Data.Value >= Inicio_Curto).Sum(Function(V) V.Quantidade),
                            .Vendas_Noventa_Dias = Vendas(P.Ordem).Where(Function(V) V.Data.Value >= Inicio_Longo).Sum(Function(V) V.Quantidade),
                            .Comprado = Comprados.Contains(P.Ordem)}).ToList(),
                        Dias_Curto, Dias_Longo, Nao_Compra, Com_Qtde, Qtde, Ordem_Lista).Cast(Of Linha_Produto_Comprar)().ToList()
                End Using
            End Sub)
        Return _Pesquisa
    End Function

    ''' <summary>
    ''' Reads the products to buy by demand (or awaits the search running) and prints them, under the name of the report
    ''' chosen (empty: the standard report); no specific reports exist, so Relatorios_Especificos changes nothing. When the
    ''' search fails (choices refused, database) nothing is printed: the search's caller shows why.
    ''' </summary>
    Public Async Function Imprimir_Relatorio(Nome_Relatorio As String, Relatorios_Especificos As Object) As Task
        Try
            Await Pesquisar_Compra_DemandaAsync()
        Catch ex As Exception
            Return
        End Try
        Dim Modelo As New Modelo_Relatorio(If(String.IsNullOrWhiteSpace(Nome_Relatorio), "Produtos a Comprar por Demanda", Nome_Relatorio))
        Modelo.Coluna("Codigo", "Código").Coluna("Produto", "Produto").Coluna("Estoque", "Estoque", "N3")
        Modelo.Coluna("Vendas_Trinta_Dias", "Vendas " & Trinta_Dias & " Dias", "N3", True).Coluna("Vendas_Noventa_Dias", "Vendas " & Noventa_Dias & " Dias", "N3", True)
        Modelo.Coluna("Demanda", "Demanda", "N3", True).Coluna("Quantidade", "Comprar", "N3", True)
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Filtro("Filiais", String.Join(", ", {Detalhe_Filial, Detalhe_Filial2, Detalhe_Filial3}.Where(Function(D) Chave_Filtro(D) <> 0).Select(Function(D) D.Valor_Detalhe)))
        Modelo.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Modelo.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Modelo.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Modelo.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Modelo.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Modelo.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Modelo.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Modelo.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Modelo.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        If Mostrar_Qtde Then Modelo.Filtro("Comprar a partir de", Qtde_Compra, "N3")
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Function

End Class
