Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Layout_Configuravel
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The product labels waiting to be printed (table Etiquetas_Pendentes) of the branch: the label printing screen
''' lists them, and an entry of goods adds its items to them (Adicionar_Itens_Movimento).
''' </summary>
Public Class Classe_Etiquetas_Prod_Serv
    Inherits S9Classe_Dados(Of Etiquetas_Pendentes)

    ''' <summary>A search, generation or printing failed (raised off the screen's thread).</summary>
    Public Event Ocorreu_Erro_Pesquisar(Ex As Exception)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        AddHandler Detalhe_Funcionario.Valor_SalvarChanged, Sub() If Ordem_Funcionario <> 0 Then Pesquisar()
    End Sub

    ''' <summary>The labels waiting in the current branch (of the employee chosen, when there is one), by product, as the list shows them.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Filial As Integer = Ambiente.Filial_Atual.Instancia.Ordem
        Dim Funcionario = Ordem_Funcionario
        Return Contexto_Pesquisa.Set(Of Etiquetas_Pendentes)().Where(Function(E) E.Ordem_Filial = Filial AndAlso (Funcionario = 0 OrElse E.Ordem_Funcionario = Funcionario)).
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
        Dim Funcionario = Ordem_Funcionario
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Apagar = Contexto.Set(Of Etiquetas_Pendentes)().Where(Function(E) E.Ordem_Filial = Filial AndAlso (Funcionario = 0 OrElse E.Ordem_Funcionario = Funcionario)).ToList()
            Contexto.Set(Of Etiquetas_Pendentes)().RemoveRange(Apagar)
            Salvar(Contexto, True)
        End Using
        Pesquisar()
    End Sub

    ''' <summary>The employee chosen (0: none).</summary>
    Private ReadOnly Property Ordem_Funcionario As Integer
        Get
            Return If(IsNumeric(Detalhe_Funcionario.Valor_Salvar), CInt(Detalhe_Funcionario.Valor_Salvar), 0)
        End Get
    End Property

    ''' <summary>
    ''' Lists the labels of the employee chosen, who must be given, each search in its own context (a list may be asked
    ''' again while another is read); a failure of the reading is raised as Ocorreu_Erro_Pesquisar.
    ''' </summary>
    Public Shadows Async Function Pesquisar() As Task
        If Ordem_Funcionario = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário", "Selecione o funcionário.")
        Try
            Await Task.Run(Sub()
                               Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                   Executa_Pesquisa(Monta_Query_Pro(Contexto), 1, False, True)
                               End Using
                           End Sub)
        Catch ex As Exception
            RaiseEvent Ocorreu_Erro_Pesquisar(ex)
        End Try
    End Function

    ''' <summary>
    ''' Writes the label being edited (Linha, with its quantity) for the employee chosen, of the product found (a product
    ''' kept by lot asks its lot) and the customer/supplier chosen, in the current branch; then a new label is started.
    ''' </summary>
    Public Overloads Sub Gravar_Linha(Produto As Funcoes_Util_Dados.Retorno_Encontra_Produto, Lote As Object)
        If Ordem_Funcionario = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário", "Selecione o funcionário.")
        If Produto Is Nothing OrElse Not Produto.Existe Then Throw New Campo_Obrigatorio_Branco("Produto", "O campo 'Produto' deve ser preenchido.")
        If Linha.Quantidade <= 0 Then Throw New Campo_Obrigatorio_Branco("Quantidade", "Informe a quantidade de etiquetas.")
        Dim Texto_Lote = Convert.ToString(If(Lote, "")).Trim()
        If Texto_Lote = "" AndAlso Produto.Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)) Then Throw New Campo_Obrigatorio_Branco("Lote", "Informe o lote do produto.")

        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim Ordem_Produto = Produto.Ordem
        With Linha
            .Ordem_Filial = Filial.Ordem
            .Filial_Codigo = Convert.ToString(Filial.Codigo)
            .Filial_Nome = Convert.ToString(Filial.Nome)
            .Ordem_Funcionario = Ordem_Funcionario
            .Ordem_Prod_Serv = Ordem_Produto
            .Prod_Serv_Codigo = Contexto_Linha.Set(Of Prod_Serv)().Where(Function(P) P.Ordem = Ordem_Produto).Select(Function(P) P.Codigo).FirstOrDefault()
            .Prod_Serv_Nome = Produto.Nome
            .Ordem_Cor = Produto.Ordem_Cor
            .Cor_Codigo = If(Produto.Ordem_Cor = 0, Nothing, Produto.Cor)
            .Cor_Nome = If(Produto.Ordem_Cor = 0, Nothing, Produto.Nome_Cor)
            .Ordem_Tamanho = Produto.Ordem_Tamanho
            .Tamanho_Codigo = If(Produto.Ordem_Tamanho = 0, Nothing, Produto.Tamanho)
            .Tamanho_Nome = If(Produto.Ordem_Tamanho = 0, Nothing, Produto.Nome_Tamanho)
            .Lote = Texto_Lote
            .Ordem_Cli_For = If(IsNumeric(Detalhe_Cli_For.Valor_Salvar), CInt(Detalhe_Cli_For.Valor_Salvar), 0)
            .Cli_For_Codigo = If(.Ordem_Cli_For = 0, Nothing, Convert.ToString(Detalhe_Cli_For.Valor_Chave))
            .Cli_For_Nome = If(.Ordem_Cli_For = 0, Nothing, Convert.ToString(Detalhe_Cli_For.Valor_Detalhe))
        End With
        MyBase.Gravar_Linha()
        Nova_Linha()
    End Sub

    ''' <summary>Deletes the label read by Acha1 and lists the labels again.</summary>
    Public Overrides Sub Apagar_Linha()
        MyBase.Apagar_Linha()
        Pesquisar()
    End Sub
#End Region

#Region "Gerar pelo estoque"
    ''' <summary>The period of the entries the labels are made from (none: the stock on hand).</summary>
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?

    ''' <summary>
    ''' Adds to the employee's labels one line per product, colour and size of the filters (branch, class, subclass,
    ''' group, family; products marked not to print a label are left out): the quantity in stock in the branch chosen (the
    ''' current one when none), or, with a period, the quantity entered in it. Failures are raised as Ocorreu_Erro_Pesquisar.
    ''' </summary>
    Public Async Function Gerar() As Task
        Try
            If Ordem_Funcionario = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário", "Selecione o funcionário.")
            Dim Numero = Function(Valor As Object) If(IsNumeric(Valor), CInt(Valor), 0)
            Dim Filial = Ambiente.Filial_Atual.Instancia
            Dim Filial_Estoque = Numero(Detalhe_Filiais.Valor_Salvar)
            If Filial_Estoque = 0 Then Filial_Estoque = Filial.Ordem
            Dim Classe = Numero(Detalhe_Classes.Valor_Salvar), Subclasse = Numero(Detalhe_Subclasses.Valor_Salvar)
            Dim Grupo = Numero(Detalhe_Grupos.Valor_Salvar), Familia = Numero(Detalhe_Familias.Valor_Salvar)
            Dim Funcionario = Ordem_Funcionario, Inicio = Data_Inicial, Fim = Data_Final
            Await Task.Run(Sub()
                               Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                   Dim Produtos = Contexto.Set(Of Prod_Serv)().Where(Function(P) Not P.Nao_Imprimir_Etiqueta AndAlso
                                       (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                       (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia))
                                   Dim Novas = Etiquetas_Do_Estoque(Produtos, Contexto.Set(Of View_Movimento_Prod_Serv)(), Contexto.Set(Of Movimento)(), Filial_Estoque, Inicio, Fim)
                                   If Novas.Count = 0 Then Throw New Lista_Esta_Vazia("Produtos", "Nenhum produto com estoque para os filtros informados.")
                                   Dim Cores = Contexto.Set(Of Cores)().AsNoTracking().ToDictionary(Function(C) C.Ordem)
                                   Dim Tamanhos = Contexto.Set(Of Tamanhos)().AsNoTracking().ToDictionary(Function(T) T.Ordem)
                                   For Each Etiqueta In Novas
                                       Etiqueta.Ordem_Filial = Filial.Ordem
                                       Etiqueta.Filial_Codigo = Convert.ToString(Filial.Codigo)
                                       Etiqueta.Filial_Nome = Convert.ToString(Filial.Nome)
                                       Etiqueta.Ordem_Funcionario = Funcionario
                                       If Cores.ContainsKey(Etiqueta.Ordem_Cor) Then Etiqueta.Cor_Codigo = Cores(Etiqueta.Ordem_Cor).Codigo : Etiqueta.Cor_Nome = Cores(Etiqueta.Ordem_Cor).Nome
                                       If Tamanhos.ContainsKey(Etiqueta.Ordem_Tamanho) Then Etiqueta.Tamanho_Codigo = Tamanhos(Etiqueta.Ordem_Tamanho).Codigo : Etiqueta.Tamanho_Nome = Tamanhos(Etiqueta.Ordem_Tamanho).Nome
                                       Contexto.Set(Of Etiquetas_Pendentes)().Add(Etiqueta)
                                   Next
                                   Salvar(Contexto, False)
                               End Using
                           End Sub)
            Await Pesquisar()
        Catch ex As Exception
            RaiseEvent Ocorreu_Erro_Pesquisar(ex)
        End Try
    End Function

    ''' <summary>
    ''' The labels of the products of Produtos: per product, colour and size, what the effected items of the movements of
    ''' the branch brought in less what they took out (the stock); with a period (either date), only what the entries
    ''' dated in it brought in. Only positive quantities give a label.
    ''' </summary>
    Public Shared Function Etiquetas_Do_Estoque(Produtos As IQueryable(Of Prod_Serv), Itens As IQueryable(Of View_Movimento_Prod_Serv), Movimentos As IQueryable(Of Movimento),
                                                Ordem_Filial As Integer, Data_Inicial As Date?, Data_Final As Date?) As List(Of Etiquetas_Pendentes)
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Periodo = Data_Inicial.HasValue OrElse Data_Final.HasValue
        Dim Depois_Fim As Date? = If(Data_Final.HasValue, Data_Final.Value.Date.AddDays(1), CType(Nothing, Date?))
        Dim Saldos = From I In Itens
                     Join M In Movimentos On I.Ordem_Movimento Equals M.Ordem
                     Join P In Produtos On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                     Where I.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida AndAlso M.Ordem_Filial = Ordem_Filial AndAlso
                           (Not Periodo OrElse (M.Entrada_Saida = Entrada AndAlso (Not Data_Inicial.HasValue OrElse M.Data >= Data_Inicial) AndAlso
                                                (Not Depois_Fim.HasValue OrElse M.Data < Depois_Fim)))
                     Group By P.Ordem, P.Codigo, P.Nome, I.Ordem_Cor, I.Ordem_Tamanho
                     Into Quantidade = Sum(If(M.Entrada_Saida = Entrada, I.Estoque_Efetivado, -I.Estoque_Efetivado))
                     Where Quantidade > 0
                     Order By Nome
        Return Saldos.ToList().Select(Function(S) New Etiquetas_Pendentes With {.Ordem_Prod_Serv = S.Ordem, .Prod_Serv_Codigo = S.Codigo, .Prod_Serv_Nome = S.Nome,
                                                                                .Ordem_Cor = S.Ordem_Cor, .Ordem_Tamanho = S.Ordem_Tamanho, .Quantidade = S.Quantidade}).ToList()
    End Function
#End Region

#Region "Impressão"
    Private _Configuracoes As Classe_Configuracoes_Filtros
    Private _Modelo_Selecionado As Layout_Impressao
    Private _Ordem_Tabela_Preco As Integer
    Private _Codigo_Barras As String = "Código"

    ''' <summary>The product label layouts (print layouts of the label kinds), active, by name.</summary>
    Public Property Lista_Modelos As List(Of Layout_Impressao)
    Public Property Lista_Tabelas_Preco As List(Of Tabelas_Preco)
    ''' <summary>The code the label's bar code carries: the product's code or its EAN.</summary>
    Public ReadOnly Property Lista_Codigos_Barras As String() = {"Código", "EAN"}

    ''' <summary>The label layout the labels are printed with.</summary>
    Public Property Modelo_Selecionado As Layout_Impressao
        Get
            Return _Modelo_Selecionado
        End Get
        Set(value As Layout_Impressao)
            SetProperty(_Modelo_Selecionado, value)
        End Set
    End Property

    ''' <summary>The price table whose price the labels print.</summary>
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Preco, value)
        End Set
    End Property

    Public Property Codigo_Barras As String
        Get
            Return _Codigo_Barras
        End Get
        Set(value As String)
            SetProperty(_Codigo_Barras, value)
        End Set
    End Property

    ''' <summary>
    ''' Starts a new label and reads the label layouts, the price tables and the settings the user kept in the branch;
    ''' the layout chosen is the one last saved, else the default one, else the first.
    ''' </summary>
    Public Sub Carregar_Configuracoes_Tela()
        Nova_Linha()
        Dim Tipos = {CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enum_Tipos_Layout.Etiquetas)), CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enum_Tipos_Layout.Etiqueta_Pre_Cadastrada))}
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Lista_Modelos = Contexto.Set(Of Layout_Impressao)().AsNoTracking().Where(Function(L) L.Ativo AndAlso Tipos.Contains(L.Tipo_Layout)).OrderBy(Function(L) L.Nome).ToList()
            Lista_Tabelas_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Ordem).ToList()
        End Using
        Envia_Propriedade_Alterada(NameOf(Lista_Modelos))
        Envia_Propriedade_Alterada(NameOf(Lista_Tabelas_Preco))
        _Configuracoes = New Classe_Configuracoes_Filtros(Conexao, Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, "Etiquetas_Prod_Serv", "", True)
        Dim Ultimo = CInt(Val(_Configuracoes.Valor_Campo("Modelo", 0)))
        Modelo_Selecionado = If(Lista_Modelos.FirstOrDefault(Function(L) L.Ordem = Ultimo), If(Lista_Modelos.FirstOrDefault(Function(L) L.Padrao), Lista_Modelos.FirstOrDefault()))
    End Sub

    ''' <summary>Shows the settings kept for the layout chosen: its price table and the code of its bar code.</summary>
    Public Sub Carregar_Configuracoes_Impressoes()
        If _Configuracoes Is Nothing OrElse Modelo_Selecionado Is Nothing Then Exit Sub
        Dim Sufixo = "_" & Modelo_Selecionado.Ordem
        Ordem_Tabela_Preco = CInt(Val(_Configuracoes.Valor_Campo("Tabela_Preco" & Sufixo, If(Lista_Tabelas_Preco.FirstOrDefault()?.Ordem, 0))))
        Codigo_Barras = Convert.ToString(_Configuracoes.Valor_Campo("Codigo_Barras" & Sufixo, Lista_Codigos_Barras(0)))
    End Sub

    ''' <summary>Keeps the settings of the layout chosen, and the layout as the one the screen opens with.</summary>
    Public Sub Gravar_Configuracoes_Impressoes()
        If Modelo_Selecionado Is Nothing Then Throw New Campo_Obrigatorio_Branco("Modelo", "Escolha o modelo de etiqueta.")
        Dim Sufixo = "_" & Modelo_Selecionado.Ordem
        _Configuracoes.Valor_Campo("Modelo") = Modelo_Selecionado.Ordem
        _Configuracoes.Valor_Campo("Tabela_Preco" & Sufixo) = Ordem_Tabela_Preco
        _Configuracoes.Valor_Campo("Codigo_Barras" & Sufixo) = Codigo_Barras
        _Configuracoes.Gravar_Lista_Sync()
    End Sub

    ''' <summary>
    ''' Prints the employee's labels with the layout chosen, each as many times as its quantity, with the price of the
    ''' price table chosen, through the report preview. Failures are raised as Ocorreu_Erro_Pesquisar.
    ''' </summary>
    Public Async Function Imprimir() As Task
        Try
            If Ordem_Funcionario = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário", "Selecione o funcionário.")
            If Modelo_Selecionado Is Nothing Then Throw New Campo_Obrigatorio_Branco("Modelo", "Escolha o modelo de etiqueta.")
            Dim Filial As Integer = Ambiente.Filial_Atual.Instancia.Ordem
            Dim Funcionario = Ordem_Funcionario, Tabela = Ordem_Tabela_Preco, Layout = Modelo_Selecionado.Ordem, Pelo_EAN = Codigo_Barras = "EAN"
            Dim Etiquetas = Await Task.Run(Function()
                                               Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                                   Dim Pendentes = Contexto.Set(Of Etiquetas_Pendentes)().AsNoTracking().Where(Function(E) E.Ordem_Filial = Filial AndAlso E.Ordem_Funcionario = Funcionario).
                                                       OrderBy(Function(E) E.Prod_Serv_Nome).ThenBy(Function(E) E.Ordem).ToList()
                                                   Dim Ordens = Pendentes.Select(Function(E) E.Ordem_Prod_Serv).Distinct().ToList()
                                                   Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Ordens.Contains(P.Ordem)).ToDictionary(Function(P) P.Ordem)
                                                   Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(P) P.Ordem_Tabela_Preco = Tabela AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).
                                                       ToList().GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
                                                   Dim Campos = Contexto.Set(Of Layout_Impressao_Campos)().AsNoTracking().Where(Function(C) C.Ordem_Layout_Impressao = Layout).ToList()
                                                   Return Etiquetas_Impressas(Pendentes, Produtos, Precos, Campos, Pelo_EAN)
                                               End Using
                                           End Function)
            If Etiquetas.Count = 0 Then Throw New Lista_Esta_Vazia("Etiquetas", "Não há etiquetas para imprimir.")
            Dim Modelo As New Modelo_Relatorio(Modelo_Selecionado.Nome)
            Modelo.Coluna(NameOf(Linha_Etiqueta_Prod_Serv.Texto), "")
            Relatorio.Abrir(Etiquetas, Modelo, Titulo_Janela:="Etiquetas - " & Modelo_Selecionado.Nome)
        Catch ex As Exception
            RaiseEvent Ocorreu_Erro_Pesquisar(ex)
        End Try
    End Function

    ''' <summary>
    ''' The labels printed for the labels waiting: each as many times as its quantity (a fraction counts one more), with
    ''' its code (a colour and size add their codes, three digits each), the price of its product in Precos and the bar
    ''' code (the product's EAN when Pelo_EAN and it has one, else the code); its text is the layout's lines (Campos) read
    ''' from the label and its product, or, when the layout has no fields, the name, code, price and bar code.
    ''' </summary>
    Public Shared Function Etiquetas_Impressas(Pendentes As IEnumerable(Of Etiquetas_Pendentes), Produtos As IDictionary(Of Integer, Prod_Serv), Precos As IDictionary(Of Integer, Decimal),
                                               Campos As IList(Of Layout_Impressao_Campos), Pelo_EAN As Boolean) As List(Of Linha_Etiqueta_Prod_Serv)
        Dim Lista As New List(Of Linha_Etiqueta_Prod_Serv)
        For Each Pendente In Pendentes
            Dim Produto As Prod_Serv = Nothing
            Produtos.TryGetValue(Pendente.Ordem_Prod_Serv, Produto)
            Dim Preco As Decimal = 0
            Precos.TryGetValue(Pendente.Ordem_Prod_Serv, Preco)
            Dim Codigo = Pendente.Prod_Serv_Codigo
            If Not String.IsNullOrEmpty(Pendente.Cor_Codigo) AndAlso Not String.IsNullOrEmpty(Pendente.Tamanho_Codigo) Then Codigo &= Right("000" & Pendente.Tamanho_Codigo, 3) & Right("000" & Pendente.Cor_Codigo, 3)
            Dim Etiqueta As New Linha_Etiqueta_Prod_Serv With {
                .Codigo = Codigo, .Nome = Pendente.Prod_Serv_Nome, .Cor = Pendente.Cor_Nome, .Tamanho = Pendente.Tamanho_Nome,
                .Lote = Pendente.Lote, .Data_Validade_Lote = Pendente.Data_Validade_Lote, .Preco = Preco,
                .Codigo_Barras = If(Pelo_EAN AndAlso Produto IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Produto.Cod_Fornec6), Produto.Cod_Fornec6, Codigo)}
            If Campos.Count > 0 Then
                Etiqueta.Texto = String.Join(vbLf, Modulo_Relatorios.Montar_Texto(Campos, {Etiqueta, Produto}, New Object() {}))
            Else
                Etiqueta.Texto = String.Join(vbLf, {Etiqueta.Nome, (Codigo & " " & Etiqueta.Cor & " " & Etiqueta.Tamanho).Trim(), Preco.ToString("C", New Globalization.CultureInfo("pt-BR")), Etiqueta.Codigo_Barras})
            End If
            For i = 1 To CInt(Math.Ceiling(Pendente.Quantidade))
                Lista.Add(Etiqueta)
            Next
        Next
        Return Lista
    End Function
#End Region

End Class
