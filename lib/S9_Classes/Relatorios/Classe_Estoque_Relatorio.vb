Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the stock of the products of a branch (required): the products of the class, subclass, group, family,
''' manufacturer, searches 1 to 3 and supplier chosen (all when none), active ones unless Imprimir_Inativos, with
''' their stock in the branch (the effected entries less exits, Classe_ProdServ_Estoque): those above zero unless
''' Nao_Imprimir_Maior_Zero, those at or below zero with Imprimir_Menor_Igual_Zero, those below zero with
''' Imprimir_Menor_Zero, with the stock available (less the open reservations, Reservados) when asked and a supplier code
''' for the product's with Utilizar_Outro_Tipo_Codigo_Produto. Analitico lists them under their class, Sintetico adds them up per class.
''' Pesquisar_Estoque reads them and raises Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Estoque_Relatorio
    Inherits BindableBase

    Public Const Por_Nome As String = "Nome"
    Public Const Por_Codigo As String = "Código"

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

    ''' <summary>The names the company gives its three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public Property Imprimir_Inativos As Boolean
    Public Property Nao_Imprimir_Maior_Zero As Boolean
    Public Property Imprimir_Menor_Igual_Zero As Boolean
    Public Property Imprimir_Menor_Zero As Boolean

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}
    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Analitico
    Public ReadOnly Property Lista_Ordem As String() = {Por_Nome, Por_Codigo}
    Public Property Ordem As String = Por_Nome

    ''' <summary>The stock available (less the open reservations) is printed beside the stock.</summary>
    Public Property Mostrar_Estoque_Disponivel As Boolean
    ''' <summary>Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) is printed for the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    ''' <summary>
    ''' What the open reservations of goods of the branch hold of each product: the items (not deleted) of its exit movements
    ''' of the kind Reserva whose stock was neither effected nor undone, as the reserved products report reads them.
    ''' </summary>
    Public Shared Function Reservados(Itens As IQueryable(Of View_Movimento_Prod_Serv), Movimentos As IQueryable(Of View_Movimento_Pesquisa), Filial As Integer) As Dictionary(Of Integer, Decimal)
        Dim Reserva = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Reserva))
        Return (From M In Movimentos
                Join I In Itens On I.Ordem_Movimento Equals M.Ordem_Movimento
                Where M.Tipo = Reserva AndAlso Not M.Estoque_Efetivado AndAlso Not M.Desefetivado AndAlso Not I.Linha_Excluida AndAlso
                      M.Ordem_Filial = Filial AndAlso I.Ordem_Prod_Serv.HasValue
                Group I.Quantidade By Produto = I.Ordem_Prod_Serv.Value Into Quantidade = Sum()).ToDictionary(Function(R) R.Produto, Function(R) R.Quantidade)
    End Function

    ''' <summary>The products read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Estoque_Relatorio)

    ''' <summary>
    ''' After a stock option changed: printing the stock at or below zero takes in the stock below zero; the options
    ''' are announced again to the screen.
    ''' </summary>
    Public Sub Atualiza_Propriedades()
        If Imprimir_Menor_Igual_Zero Then Imprimir_Menor_Zero = True
        For Each Nome In {NameOf(Imprimir_Inativos), NameOf(Nao_Imprimir_Maior_Zero), NameOf(Imprimir_Menor_Igual_Zero), NameOf(Imprimir_Menor_Zero)}
            Envia_Propriedade_Alterada(Nome)
        Next
    End Sub

    ''' <summary>Whether a product with that stock is printed, by the stock options.</summary>
    Public Function Imprime(Estoque As Decimal) As Boolean
        If Estoque > 0 Then Return Not Nao_Imprimir_Maior_Zero
        If Estoque = 0 Then Return Imprimir_Menor_Igual_Zero
        Return Imprimir_Menor_Igual_Zero OrElse Imprimir_Menor_Zero
    End Function


    ''' <summary>The products of the filters.</summary>
    Public Function Monta_Query(Produtos As IQueryable(Of Prod_Serv), Fornecedores As IQueryable(Of Prod_Serv_Fornecedores)) As IQueryable(Of Prod_Serv)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
        Dim Inativos = Imprimir_Inativos
        Return Produtos.Where(Function(P) (Inativos OrElse Not P.Inativo) AndAlso
                                          (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                          (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                          (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                          (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3) AndAlso
                                          (Fornecedor = 0 OrElse Fornecedores.Any(Function(F) F.Ordem_Prod_Serv = P.Ordem AndAlso F.Ordem_Cli_For = Fornecedor)))
    End Function

    ''' <summary>Reads the products of the filters with their stock in the branch (required); Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Estoque()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Dim Erro As Exception = Nothing
        Try
            Dim Filial = Chave_Filtro(Detalhe_Filial)
            Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Produtos = Monta_Query(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Contexto.Set(Of Prod_Serv_Fornecedores)().AsNoTracking())
                Dim Saldos = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)()
                              Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                              Where I.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida AndAlso M.Ordem_Filial = Filial AndAlso I.Ordem_Prod_Serv.HasValue
                              Group If(M.Entrada_Saida = Entrada, I.Estoque_Efetivado, -I.Estoque_Efetivado) By Produto = I.Ordem_Prod_Serv.Value Into Saldo = Sum()).
                              ToDictionary(Function(S) S.Produto, Function(S) S.Saldo)
                Dim Classes = Contexto.Set(Of Classes)().AsNoTracking().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)
                Dim Lidos = Produtos.Select(Function(P) New With {P.Ordem, P.Codigo, P.Nome, P.Ordem_Classe}).ToList()
                Dim Codigo = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Lidos.Select(Function(P) P.Codigo), Utilizar_Outro_Tipo_Codigo_Produto, Tipo_Codigo_Trocar)
                Dim Reservas = If(Mostrar_Estoque_Disponivel, Reservados(Contexto.Set(Of View_Movimento_Prod_Serv)(), Contexto.Set(Of View_Movimento_Pesquisa)(), Filial), New Dictionary(Of Integer, Decimal))
                Dim Linhas = Lidos.Select(Function(P) New Linha_Estoque_Relatorio With {
                                              .Ordem = P.Ordem, .Codigo = Codigo(P.Codigo), .Nome = P.Nome,
                                              .Classe = If(Classes.ContainsKey(P.Ordem_Classe), Classes(P.Ordem_Classe), ""),
                                              .Estoque = If(Saldos.ContainsKey(P.Ordem), Saldos(P.Ordem), 0D)}).
                                   Where(Function(L) Imprime(L.Estoque)).ToList()
                For Each Linha In Linhas
                    Linha.Disponivel = Linha.Estoque - If(Reservas.ContainsKey(Linha.Ordem), Reservas(Linha.Ordem), 0D)
                Next
                Lista = If(Ordem = Por_Codigo, Linhas.OrderBy(Function(L) L.Classe).ThenBy(Function(L) L.Codigo), Linhas.OrderBy(Function(L) L.Classe).ThenBy(Function(L) L.Nome)).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>The products added up per class, by class name.</summary>
    Public Shared Function Por_Classe(Linhas As IEnumerable(Of Linha_Estoque_Relatorio)) As List(Of Linha_Estoque_Relatorio)
        Return (From L In Linhas Group L By L.Classe Into Da_Classe = Group Order By Classe
                Select New Linha_Estoque_Relatorio With {.Classe = Classe, .Estoque = Da_Classe.Sum(Function(X) X.Estoque), .Disponivel = Da_Classe.Sum(Function(X) X.Disponivel)}).ToList()
    End Function

    ''' <summary>Prints the products read (Lista): under their class, or one line per class; Logotipo is the branch's logo.</summary>
    Public Sub Abrir_Relatorios(Linhas As IEnumerable(Of Linha_Estoque_Relatorio), Logotipo As String)
        Dim Sintetico = Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico
        Dim Layout As New Modelo_Relatorio("Estoque" & If(Sintetico, " por Classe", ""))
        If Sintetico Then
            Layout.Coluna("Classe", "Classe").Coluna("Estoque", "Estoque", "N3", True)
            If Mostrar_Estoque_Disponivel Then Layout.Coluna("Disponivel", "Disponível", "N3", True)
        Else
            Layout.Campo_Grupo = "Classe"
            Layout.Titulo_Grupo = "Classe: "
            Layout.Coluna("Codigo", "Código").Coluna("Nome", "Produto").Coluna("Estoque", "Estoque", "N3", True)
            If Mostrar_Estoque_Disponivel Then Layout.Coluna("Disponivel", "Disponível", "N3", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        If Not String.IsNullOrEmpty(Logotipo) Then Layout.Imagem.Caminho = Logotipo
        Relatorio.Abrir(If(Sintetico, Por_Classe(Linhas), Linhas.ToList()), Layout)
    End Sub

End Class
