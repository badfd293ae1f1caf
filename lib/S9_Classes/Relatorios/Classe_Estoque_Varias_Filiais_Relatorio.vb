Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the stock of the products in up to nine branches side by side (one column each, and their sum): the
''' active products of the supplier, class, subclass, group, family, manufacturer and searches 1 to 3 chosen (all
''' when none), each with its stock in each branch (the effected entries less exits). Analitico lists the products
''' under their class, Sintetico adds them up per class. Pesquisar_Estoque reads them and raises Pesquisa_Concluida;
''' Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Estoque_Varias_Filiais_Relatorio
    Inherits BindableBase

    Public Const Maximo_Filiais As Integer = 9

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    ''' <summary>The branches compared, in the order of the columns.</summary>
    Public ReadOnly Property Controlador_Texto_Filial As New ObservableCollection(Of Filiais)

    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the company gives its three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}
    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Analitico

    ''' <summary>The products whose total stock is zero, below zero, or that are inactive are left out.</summary>
    Public Property Nao_Imprimir_Zero As Boolean
    Public Property Nao_Imprimir_Menor_Zero As Boolean
    Public Property Nao_Imprimir_Inativos As Boolean = True
    ''' <summary>The stock shown in each branch is what is available there (less its open reservations, Classe_Estoque_Relatorio.Reservados).</summary>
    Public Property Mostrar_Estoque_Disponivel As Boolean
    ''' <summary>The products by name or code; Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) for the product's own.</summary>
    Public ReadOnly Property Lista_Ordem As String() = {"Nome", "Código"}
    Public Property Ordem As String = "Nome"
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    ''' <summary>The products read by the last search, with the class each is under (Data unused).</summary>
    Public Property Lista As New List(Of Linha_Vendas_Varias_Filiais)
    Private _Classes As New Dictionary(Of String, String)

    ''' <summary>Adds the branches chosen that are not in the list yet, in order; more than nine are refused.</summary>
    Public Sub Adiciona_Filiais(Filiais As IEnumerable(Of Filiais))
        For Each Filial In Filiais
            If Controlador_Texto_Filial.Any(Function(F) F.Ordem = Filial.Ordem) Then Continue For
            If Controlador_Texto_Filial.Count >= Maximo_Filiais Then
                Throw New Exception("É possível escolher no máximo " & Maximo_Filiais & " filiais.")
            End If
            Controlador_Texto_Filial.Add(Filial)
        Next
    End Sub

    ''' <summary>Removes the branch of the key from the list.</summary>
    Public Sub Remove_Filial(Ordem As Integer)
        Dim Filial = Controlador_Texto_Filial.FirstOrDefault(Function(F) F.Ordem = Ordem)
        If Filial IsNot Nothing Then Controlador_Texto_Filial.Remove(Filial)
    End Sub


    ''' <summary>
    ''' The stock of each product (key) in each branch (key) from the effected items given: entries add, exits take
    ''' away. Lines of one product in one branch are summed.
    ''' </summary>
    Public Shared Function Saldos(Movimentos As IEnumerable(Of Tuple(Of Integer, Integer, Boolean, Decimal))) As Dictionary(Of Tuple(Of Integer, Integer), Decimal)
        Dim Resultado As New Dictionary(Of Tuple(Of Integer, Integer), Decimal)
        For Each Item In Movimentos
            Dim Chave_Saldo = Tuple.Create(Item.Item1, Item.Item2)
            Dim Atual As Decimal = 0
            Resultado.TryGetValue(Chave_Saldo, Atual)
            Resultado(Chave_Saldo) = Atual + If(Item.Item3, Item.Item4, -Item.Item4)
        Next
        Return Resultado
    End Function

    ''' <summary>Reads the products of the filters with their stock in each branch of the list; Pesquisa_Concluida tells the end (or the error).</summary>
    Public Sub Pesquisar_Estoque()
        If Controlador_Texto_Filial.Count < 2 Then Throw New Campo_Incorreto("Filial Acesso", "Ao menos duas filiais devem ser escolhidas.")
        Dim Erro As Exception = Nothing
        Try
            Dim Ordens = Controlador_Texto_Filial.Select(Function(F) F.Ordem).ToList()
            Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
            Dim Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo)
            Dim Familia = Chave_Filtro(Detalhe_Familia), Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
            Dim Sem_Inativos = Nao_Imprimir_Inativos
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Fornecedores = Contexto.Set(Of Prod_Serv_Fornecedores)()
                Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().
                    Where(Function(P) (Not Sem_Inativos OrElse Not P.Inativo) AndAlso
                                      (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                      (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                      (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                      (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3) AndAlso
                                      (Fornecedor = 0 OrElse Fornecedores.Any(Function(F) F.Ordem_Prod_Serv = P.Ordem AndAlso F.Ordem_Cli_For = Fornecedor))).
                    Select(Function(P) New With {P.Ordem, P.Codigo, P.Nome, P.Ordem_Classe}).ToList()
                Dim Efetivados = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)()
                                  Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                  Where I.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida AndAlso I.Ordem_Prod_Serv.HasValue AndAlso Ordens.Contains(M.Ordem_Filial)
                                  Group I.Estoque_Efetivado By Produto = I.Ordem_Prod_Serv.Value, M.Ordem_Filial, Entra = (M.Entrada_Saida = Entrada) Into Quantidade = Sum()).ToList()
                Dim Estoque = Saldos(Efetivados.Select(Function(E) Tuple.Create(E.Produto, E.Ordem_Filial, E.Entra, E.Quantidade)))
                If Mostrar_Estoque_Disponivel Then
                    For Each Filial In Ordens
                        For Each Reservado In Classe_Estoque_Relatorio.Reservados(Contexto.Set(Of View_Movimento_Prod_Serv)(), Contexto.Set(Of View_Movimento_Pesquisa)(), Filial)
                            Dim Chave = Tuple.Create(Reservado.Key, Filial), Saldo As Decimal = 0
                            Estoque.TryGetValue(Chave, Saldo)
                            Estoque(Chave) = Saldo - Reservado.Value
                        Next
                    Next
                End If
                Dim Codigo = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Produtos.Select(Function(P) P.Codigo), Utilizar_Outro_Tipo_Codigo_Produto, Tipo_Codigo_Trocar)
                Dim Nomes_Classes = Contexto.Set(Of Classes)().AsNoTracking().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)
                _Classes = New Dictionary(Of String, String)
                Lista = New List(Of Linha_Vendas_Varias_Filiais)
                For Each Produto In Produtos.OrderBy(Function(P) If(Ordem = "Código", P.Codigo, P.Nome))
                    Dim Linha As New Linha_Vendas_Varias_Filiais With {.Codigo = Codigo(Produto.Codigo), .Nome = Produto.Nome}
                    For i = 0 To Ordens.Count - 1
                        Dim Saldo As Decimal = 0
                        Estoque.TryGetValue(Tuple.Create(Produto.Ordem, Ordens(i)), Saldo)
                        Dim Propriedade = GetType(Linha_Vendas_Varias_Filiais).GetProperty("Filial_" & (i + 1))
                        Propriedade.SetValue(Linha, Saldo)
                        Linha.Total += Saldo
                    Next
                    If (Nao_Imprimir_Zero AndAlso Linha.Total = 0) OrElse (Nao_Imprimir_Menor_Zero AndAlso Linha.Total < 0) Then Continue For
                    _Classes(Linha.Codigo) = If(Nomes_Classes.ContainsKey(Produto.Ordem_Classe), Nomes_Classes(Produto.Ordem_Classe), "")
                    Lista.Add(Linha)
                Next
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the products read: under their class, or one line per class; one summed column per branch.</summary>
    Public Sub Abrir_Relatorios()
        Dim Sintetico = Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico
        Dim Layout As New Modelo_Relatorio("Estoque em Várias Filiais" & If(Sintetico, " por Classe", ""))
        Dim Linhas = Lista.Select(Function(L) New With {.Classe = _Classes(L.Codigo), L.Codigo, L.Nome, L.Filial_1, L.Filial_2, L.Filial_3, L.Filial_4,
                                                         L.Filial_5, L.Filial_6, L.Filial_7, L.Filial_8, L.Filial_9, L.Total}).
                           OrderBy(Function(L) L.Classe).ToList()
        If Sintetico Then
            Layout.Coluna("Classe", "Classe")
        Else
            Layout.Campo_Grupo = "Classe"
            Layout.Titulo_Grupo = "Classe: "
            Layout.Coluna("Codigo", "Código").Coluna("Nome", "Produto")
        End If
        For i = 0 To Controlador_Texto_Filial.Count - 1
            Layout.Coluna("Filial_" & (i + 1), Controlador_Texto_Filial(i).Codigo, "N3", True)
        Next
        Layout.Coluna("Total", "Total", "N3", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Filiais") With {.Text = String.Join(", ", Controlador_Texto_Filial.Select(Function(F) F.Codigo & " - " & F.Nome))})
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Layout.Paisagem = Controlador_Texto_Filial.Count > 4
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        If Sintetico Then
            Dim Por_Classe = (From L In Linhas Group L By L.Classe Into Da_Classe = Group
                              Select New With {.Classe = Classe, .Filial_1 = Da_Classe.Sum(Function(X) X.Filial_1), .Filial_2 = Da_Classe.Sum(Function(X) X.Filial_2),
                                               .Filial_3 = Da_Classe.Sum(Function(X) X.Filial_3), .Filial_4 = Da_Classe.Sum(Function(X) X.Filial_4),
                                               .Filial_5 = Da_Classe.Sum(Function(X) X.Filial_5), .Filial_6 = Da_Classe.Sum(Function(X) X.Filial_6),
                                               .Filial_7 = Da_Classe.Sum(Function(X) X.Filial_7), .Filial_8 = Da_Classe.Sum(Function(X) X.Filial_8),
                                               .Filial_9 = Da_Classe.Sum(Function(X) X.Filial_9), .Total = Da_Classe.Sum(Function(X) X.Total)}).ToList()
            Relatorio.Abrir(Por_Classe, Layout)
        Else
            Relatorio.Abrir(Linhas, Layout)
        End If
    End Sub

End Class
