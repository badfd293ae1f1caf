Imports System.Globalization
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the products to buy: the products (goods, active) of the branch chosen (required) that have a minimum or
''' ideal stock there and whose stock is at or below the minimum, of the supplier and classification filters chosen
''' (all when none), with what lacks to the ideal stock and the quantity to buy (what lacks less what is still to
''' receive of the purchase orders made in the period asked). It can show the sales of a period (in total or month by
''' month), the products' suppliers and, instead of the product's code, the supplier's code. The choices of the screen
''' are kept per branch and user (Gravar_Configuracoes) and read back when it opens.
''' </summary>
Public Class Classe_Produtos_Comprar_Relatorio
    Inherits BindableBase

    Private Const Nome_Tela As String = "Tela_Rel_Produtos_Comprar"

    ''' <summary>The choices kept by Gravar_Configuracoes, by the name of their property.</summary>
    Private Shared ReadOnly Campos_Configuracao As String() = {"Imprimir_Codigo_Fornec_Grade", "Imprimir_Fornecedores", "Buscar_Ultimos_Pedidos_Feitos",
        "Pedidos_Data_De", "Pedidos_Data_Ate", "Mostrar_Coluna_Vendas", "Venda_De", "Venda_Ate", "Tipo_Mostrar", "Tipo_Relatorio", "Ordem"}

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

    ''' <summary>The names the settings give the three custom product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    ''' <summary>The supplier's code of the product (its first one) is printed instead of the product's code (Corporate).</summary>
    Public Property Imprimir_Codigo_Fornec_Grade As Boolean
    ''' <summary>The suppliers of each product are printed.</summary>
    Public Property Imprimir_Fornecedores As Boolean
    ''' <summary>What is still to receive of the purchase orders made between Pedidos_Data_De and Pedidos_Data_Ate is shown and not bought again (Corporate).</summary>
    Public Property Buscar_Ultimos_Pedidos_Feitos As Boolean
    Public Property Pedidos_Data_De As Date?
    Public Property Pedidos_Data_Ate As Date?
    ''' <summary>The sales between Venda_De and Venda_Ate are shown.</summary>
    Public Property Mostrar_Coluna_Vendas As Boolean
    Public Property Venda_De As Date?
    Public Property Venda_Ate As Date?
    ''' <summary>The sales in total (2) or month by month too (3, Corporate).</summary>
    Public Property Tipo_Mostrar As Integer = 2
    ''' <summary>The analytic report (Corporate) shows the minimum and ideal stock and what lacks to the ideal.</summary>
    Public Property Tipo_Relatorio As Tipo_Relatorio_Produtos_Comprar = Tipo_Relatorio_Produtos_Comprar.Sintetico
    ''' <summary>Tipo_Relatorio by the id of the screen's kind box.</summary>
    Public Property Id_Tipo_Relatorio As Integer
        Get
            Return Tipo_Relatorio
        End Get
        Set(value As Integer)
            Tipo_Relatorio = CType(value, Tipo_Relatorio_Produtos_Comprar)
        End Set
    End Property
    ''' <summary>By stock (1), name (2), what lacks to the ideal (3) or quantity to buy (4).</summary>
    Public Property Ordem As Integer = 2
    ''' <summary>The kinds and orders the screen lists (the ids of Id_Tipo_Relatorio and Ordem with their names).</summary>
    Public ReadOnly Property Lista_Tipos_Relatorio As New Dictionary(Of Integer, String) From {{1, "Sintético"}, {2, "Analítico"}}
    Public ReadOnly Property Lista_Ordens As New Dictionary(Of Integer, String) From {{1, "Físico"}, {2, "Descrição"}, {3, "Ab. Ideal"}, {4, "Quant"}}

    ''' <summary>The products read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Produto_Comprar)

    Private ReadOnly _Configuracoes As Classe_Configuracoes_Filtros

    Public Sub New()
        Dim Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Dim Usuario = If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
        If Filial <> 0 Then Detalhe_Filial.Valor_Salvar = Filial
        _Configuracoes = New Classe_Configuracoes_Filtros(Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Filial, Usuario, Nome_Tela, "", True)
        Ler_Configuracoes()
    End Sub

    Private Sub Ler_Configuracoes()
        For Each Campo In Campos_Configuracao
            Dim Valor = _Configuracoes.Valor_Campo(Campo)
            If Valor Is Nothing Then Continue For
            Dim Propriedade = Me.GetType().GetProperty(Campo)
            Dim Tipo = If(Nullable.GetUnderlyingType(Propriedade.PropertyType), Propriedade.PropertyType)
            Propriedade.SetValue(Me, If(Tipo.IsEnum, [Enum].Parse(Tipo, CStr(Valor)), Convert.ChangeType(Valor, Tipo, CultureInfo.InvariantCulture)))
            Envia_Propriedade_Alterada(Campo)
        Next
        Envia_Propriedade_Alterada("Id_Tipo_Relatorio")
    End Sub

    ''' <summary>Keeps the screen's choices for the branch and user; Recarregar reads them back afterwards.</summary>
    Public Sub Gravar_Configuracoes(Recarregar As Boolean)
        For Each Campo In Campos_Configuracao
            _Configuracoes.Valor_Campo(Campo) = Me.GetType().GetProperty(Campo).GetValue(Me)
        Next
        _Configuracoes.Gravar_Lista_Sync()
        If Recarregar Then Ler_Configuracoes()
    End Sub

    ''' <summary>
    ''' The products at or below their minimum stock among the lines given, with what lacks to the ideal stock (to the
    ''' minimum when there is no ideal) and the quantity to buy (what lacks less what is already ordered), in the order
    ''' chosen (1 stock, 2 name, 3 what lacks to the ideal, 4 quantity to buy).
    ''' </summary>
    Public Shared Function Produtos_A_Comprar(Linhas As IEnumerable(Of Linha_Produto_Comprar), Ordem As Integer) As List(Of Linha_Produto_Comprar)
        Dim A_Comprar = Linhas.Where(Function(L) L.Estoque <= L.Estoque_Minimo).ToList()
        For Each Linha In A_Comprar
            Linha.Abaixo_Ideal = Math.Max(0D, If(Linha.Estoque_Ideal > 0, Linha.Estoque_Ideal, Linha.Estoque_Minimo) - Linha.Estoque)
            Linha.Quantidade = Math.Max(0D, Linha.Abaixo_Ideal - Linha.Pedidos)
        Next
        Select Case Ordem
            Case 1 : Return A_Comprar.OrderBy(Function(L) L.Estoque).ThenBy(Function(L) L.Produto).ToList()
            Case 3 : Return A_Comprar.OrderByDescending(Function(L) L.Abaixo_Ideal).ThenBy(Function(L) L.Produto).ToList()
            Case 4 : Return A_Comprar.OrderByDescending(Function(L) L.Quantidade).ThenBy(Function(L) L.Produto).ToList()
            Case Else : Return A_Comprar.OrderBy(Function(L) L.Produto).ToList()
        End Select
    End Function

    Private Sub Validar()
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filial.Valor_Chave)) AndAlso Detalhe_Filial.Valor_Salvar Is Nothing Then
            Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        End If
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            If Imprimir_Codigo_Fornec_Grade Then Throw New Campo_Corporate("Codigo Fornec Grade", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Buscar_Ultimos_Pedidos_Feitos Then Throw New Campo_Corporate("Mostrar Pedidos", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Mostrar_Coluna_Vendas AndAlso Tipo_Mostrar = 3 Then Throw New Campo_Corporate("Tipo_Mostrar", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Tipo_Relatorio = Tipo_Relatorio_Produtos_Comprar.Analitico Then Throw New Campo_Corporate("Tipo_Relatorio", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If
        If Mostrar_Coluna_Vendas Then
            If Not Venda_De.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial Vendas", "Informe a data inicial das vendas.")
            If Not Venda_Ate.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final Vendas", "Informe a data final das vendas.")
            If Venda_Ate.Value.Date < Venda_De.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final deve ser igual ou posterior à data inicial.")
        End If
        If Buscar_Ultimos_Pedidos_Feitos Then
            If Not Pedidos_Data_De.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial Pedidos", "Informe a data inicial dos pedidos.")
            If Not Pedidos_Data_Ate.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final Pedidos", "Informe a data final dos pedidos.")
        End If
    End Sub

    ''' <summary>Checks the choices and reads the products to buy (Lista), away from the screen's thread.</summary>
    Public Function Pesquisar_Produtos() As Task
        Validar()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Com_Pedidos = Buscar_Ultimos_Pedidos_Feitos, Com_Vendas = Mostrar_Coluna_Vendas, Mes_A_Mes = Tipo_Mostrar = 3
        Dim Com_Fornecedores = Imprimir_Fornecedores, Codigo_Fornecedor = Imprimir_Codigo_Fornec_Grade, Ordem_Lista = Ordem
        Dim Pedidos_De = Pedidos_Data_De.GetValueOrDefault().Date, Pedidos_Fim = Pedidos_Data_Ate.GetValueOrDefault().Date.AddDays(1)
        Dim Vendas_De = Venda_De.GetValueOrDefault().Date, Vendas_Fim = Venda_Ate.GetValueOrDefault().Date.AddDays(1)
        Return Task.Run(
            Sub()
                Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
                Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
                Dim Servico = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
                Dim Tipos_Pedido = {Enumerador.Operacao_Entrada.Pedido_de_Compra, Enumerador.Operacao_Entrada.Pedido_Compra}.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T))).ToList()
                Dim Tipos_Venda = {Enumerador.Operacao_Saida.Venda, Enumerador.Operacao_Saida.Pre_Venda, Enumerador.Operacao_Saida.Dav, Enumerador.Operacao_Saida.DAV_OS,
                                   Enumerador.Operacao_Saida.Entrega_Futura, Enumerador.Operacao_Saida.Venda_Consignado}.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T))).ToList()
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    Dim Do_Fornecedor = Contexto.Set(Of Prod_Serv_Fornecedores)().Where(Function(F) F.Ordem_Cli_For = Fornecedor).Select(Function(F) F.Ordem_Prod_Serv)
                    Dim Produtos = (From P In Contexto.Set(Of Prod_Serv)().AsNoTracking()
                                    Join E In Contexto.Set(Of View_Prod_Serv_Estoque_Min_Ideal)() On E.Ordem_Prod_Serv Equals P.Ordem
                                    Where E.Ordem_Filial = Filial AndAlso (E.Estoque_Minimo > 0 OrElse E.Estoque_Ideal > 0) AndAlso Not P.Inativo AndAlso P.Tipo <> Servico AndAlso
                                          (Fornecedor = 0 OrElse Do_Fornecedor.Contains(P.Ordem)) AndAlso
                                          (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                          (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                          (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                          (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                                    Select P.Ordem, P.Codigo, P.Nome, P.Cod_Fornec1, E.Estoque_Minimo, E.Estoque_Ideal).ToList()
                    Dim Ordens = Produtos.Select(Function(P) CType(P.Ordem, Integer?)).ToList()
                    Dim Itens = From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                                Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                Where Not I.Linha_Excluida AndAlso M.Ordem_Filial = Filial AndAlso Not M.Apagado AndAlso Ordens.Contains(I.Ordem_Prod_Serv)
                                Select I, M
                    ' A purchase order still to come, confirmed or not, counts among the orders and not in the stock.
                    Dim Estoques = (From X In Itens Where X.I.Estoque_Efetivado <> 0 AndAlso Not (X.M.Entrada_Saida = Entrada AndAlso Tipos_Pedido.Contains(X.M.Tipo_Operacao))
                                    Group By X.I.Ordem_Prod_Serv Into Estoque = Sum(If(X.M.Entrada_Saida = Entrada, X.I.Estoque_Efetivado, -X.I.Estoque_Efetivado))).
                                   ToDictionary(Function(E) E.Ordem_Prod_Serv.Value, Function(E) E.Estoque)
                    Dim Pedidos As New Dictionary(Of Integer, Decimal)
                    If Com_Pedidos Then
                        Pedidos = (From X In Itens
                                   Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals X.M.Ordem
                                   Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                                   Where X.M.Entrada_Saida = Entrada AndAlso Tipos_Pedido.Contains(O.Tipo) AndAlso Not V.Desefetivado AndAlso
                                         X.M.Data >= Pedidos_De AndAlso X.M.Data < Pedidos_Fim
                                   Group By X.I.Ordem_Prod_Serv Into Saldo = Sum(X.I.Quantidade)).
                                  ToDictionary(Function(P) P.Ordem_Prod_Serv.Value, Function(P) P.Saldo)
                    End If
                    Dim Vendas = If(Not Com_Vendas, Nothing,
                                    (From X In Itens
                                     Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals X.M.Ordem
                                     Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                                     Where X.M.Entrada_Saida = Saida AndAlso Tipos_Venda.Contains(O.Tipo) AndAlso X.I.Estoque_Efetivado <> 0 AndAlso
                                           X.M.Data >= Vendas_De AndAlso X.M.Data < Vendas_Fim
                                     Select X.I.Ordem_Prod_Serv, X.M.Data, X.I.Quantidade).ToList().ToLookup(Function(V) V.Ordem_Prod_Serv.Value))
                    Dim Fornecedores As ILookup(Of Integer, String) = Nothing
                    If Com_Fornecedores Then
                        Fornecedores = (From F In Contexto.Set(Of Prod_Serv_Fornecedores)().AsNoTracking()
                                        Join C In Contexto.Set(Of Cli_For)() On F.Ordem_Cli_For Equals C.Ordem
                                        Where Ordens.Contains(F.Ordem_Prod_Serv)
                                        Select F.Ordem_Prod_Serv, C.Nome).ToList().ToLookup(Function(F) F.Ordem_Prod_Serv, Function(F) F.Nome)
                    End If
                    Lista = Produtos_A_Comprar(Produtos.Select(
                        Function(P)
                            Dim Linha As New Linha_Produto_Comprar With {
                                .Ordem_Prod_Serv = P.Ordem, .Produto = P.Nome, .Estoque_Minimo = P.Estoque_Minimo, .Estoque_Ideal = P.Estoque_Ideal,
                                .Codigo = If(Codigo_Fornecedor AndAlso Not String.IsNullOrWhiteSpace(P.Cod_Fornec1), P.Cod_Fornec1.Trim(), P.Codigo),
                                .Estoque = If(Estoques.ContainsKey(P.Ordem), Estoques(P.Ordem), 0D),
                                .Pedidos = If(Pedidos.ContainsKey(P.Ordem), Pedidos(P.Ordem), 0D)}
                            If Fornecedores IsNot Nothing Then Linha.Fornecedores = String.Join(", ", Fornecedores(P.Ordem))
                            If Vendas IsNot Nothing Then
                                Linha.Vendas = Vendas(P.Ordem).Sum(Function(V) V.Quantidade)
                                If Mes_A_Mes Then
                                    Linha.Vendas_Meses = String.Join("; ", Vendas(P.Ordem).GroupBy(Function(V) New Date(V.Data.Value.Year, V.Data.Value.Month, 1)).OrderBy(Function(G) G.Key).
                                                                          Select(Function(G) G.Key.ToString("MM/yyyy") & ": " & G.Sum(Function(V) V.Quantidade).ToString("N3", New CultureInfo("pt-BR"))))
                                End If
                            End If
                            Return Linha
                        End Function), Ordem_Lista)
                End Using
            End Sub)
    End Function

    ''' <summary>Prints the products read: the analytic report also shows the minimum and ideal stock and what lacks to the ideal.</summary>
    Public Sub Abrir_Relatorio()
        Dim Modelo As New Modelo_Relatorio("Produtos a Comprar")
        Modelo.Coluna("Codigo", "Código").Coluna("Produto", "Produto")
        If Imprimir_Fornecedores Then Modelo.Coluna("Fornecedores", "Fornecedores")
        Modelo.Coluna("Estoque", "Estoque", "N3")
        If Tipo_Relatorio = Tipo_Relatorio_Produtos_Comprar.Analitico Then
            Modelo.Coluna("Estoque_Minimo", "Mínimo", "N3").Coluna("Estoque_Ideal", "Ideal", "N3").Coluna("Abaixo_Ideal", "Abaixo do Ideal", "N3", True)
        End If
        If Buscar_Ultimos_Pedidos_Feitos Then Modelo.Coluna("Pedidos", "Pedidos", "N3", True)
        If Mostrar_Coluna_Vendas Then
            Modelo.Coluna("Vendas", "Vendas", "N3", True)
            If Tipo_Mostrar = 3 Then Modelo.Coluna("Vendas_Meses", "Vendas Mês a Mês")
        End If
        Modelo.Coluna("Quantidade", "Comprar", "N3", True)
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Modelo.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Modelo.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Modelo.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Modelo.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Modelo.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Modelo.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Modelo.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Modelo.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Modelo.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        If Mostrar_Coluna_Vendas Then Modelo.Filtro("Vendas", Venda_De.Value.ToString("dd/MM/yyyy") & " a " & Venda_Ate.Value.ToString("dd/MM/yyyy"))
        If Buscar_Ultimos_Pedidos_Feitos Then Modelo.Filtro("Pedidos", Pedidos_Data_De.Value.ToString("dd/MM/yyyy") & " a " & Pedidos_Data_Ate.Value.ToString("dd/MM/yyyy"))
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
