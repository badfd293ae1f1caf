Imports System.Linq.Expressions
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes

''' <summary>
''' The price re-markings (table Remarcacao_Precos): a named set of product filters (Detalhe_*: product, class,
''' subclass, group, family, the three searches, maker, supplier, currency, branch) and of rules
''' (Controlador_Regras) that write new prices of the products filtered into a destination price list. The products
''' are reviewed one by one (Controlador_Lista_Produtos, when Confirmar_Remarcacao) or re-marked at once
''' (Remarcar_Precos_Async).
''' </summary>
Public Class Classe_Remarcacao_Preco
    Inherits S9Classe_Dados(Of Remarcacao_Precos)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto_Pesquisa As String = ""
    Private _Controlador_Lista_Produtos As Classe_Remarcacao_Preco_Lista_Produtos
    Private _Controlador_Configuracoes As Classe_Remarcacao_Preco_Configuracoes

    Private Shared ReadOnly Property Conexao_Principal As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

#Region "Filtros"
    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Moeda As New Detalhes_Sub_Tabela(Of Moedas, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial_Classificacao As New Detalhes_Sub_Tabela(Of Filiais, Remarcacao_Precos)(Conexao_Principal, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the installation gives the three product searches.</summary>
    Public ReadOnly Property Campo_Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Campo_Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Campo_Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Private Iterator Function Pares_Filtros() As IEnumerable(Of Tuple(Of Detalhes_Sub_Tabela, Func(Of Remarcacao_Precos, Integer), Action(Of Remarcacao_Precos, Integer)))
        Yield Par(Detalhe_Produto, Function(R) R.Ordem_Prod_Serv, Sub(R, V) R.Ordem_Prod_Serv = V)
        Yield Par(Detalhe_Moeda, Function(R) R.Ordem_Moeda, Sub(R, V) R.Ordem_Moeda = V)
        Yield Par(Detalhe_Classe, Function(R) R.Ordem_Classe, Sub(R, V) R.Ordem_Classe = V)
        Yield Par(Detalhe_SubClasse, Function(R) R.Ordem_Subclasse, Sub(R, V) R.Ordem_Subclasse = V)
        Yield Par(Detalhe_Grupo, Function(R) R.Ordem_Grupo, Sub(R, V) R.Ordem_Grupo = V)
        Yield Par(Detalhe_Familia, Function(R) R.Ordem_Familia, Sub(R, V) R.Ordem_Familia = V)
        Yield Par(Detalhe_Pesquisa1, Function(R) R.Ordem_Pesquisa1, Sub(R, V) R.Ordem_Pesquisa1 = V)
        Yield Par(Detalhe_Pesquisa2, Function(R) R.Ordem_Pesquisa2, Sub(R, V) R.Ordem_Pesquisa2 = V)
        Yield Par(Detalhe_Pesquisa3, Function(R) R.Ordem_Pesquisa3, Sub(R, V) R.Ordem_Pesquisa3 = V)
        Yield Par(Detalhe_Fabricante, Function(R) R.Ordem_Fabricante, Sub(R, V) R.Ordem_Fabricante = V)
        Yield Par(Detalhe_Fornecedor, Function(R) R.Ordem_Fornecedor, Sub(R, V) R.Ordem_Fornecedor = V)
        Yield Par(Detalhe_Filial_Classificacao, Function(R) R.Ordem_Filial, Sub(R, V) R.Ordem_Filial = V)
    End Function

    Private Shared Function Par(Detalhe As Detalhes_Sub_Tabela, Ler As Func(Of Remarcacao_Precos, Integer), Escrever As Action(Of Remarcacao_Precos, Integer)) As Tuple(Of Detalhes_Sub_Tabela, Func(Of Remarcacao_Precos, Integer), Action(Of Remarcacao_Precos, Integer))
        Return Tuple.Create(Detalhe, Ler, Escrever)
    End Function

    ''' <summary>Shows the filters of the row in the code fields.</summary>
    Private Sub Carregar_Filtros()
        For Each P In Pares_Filtros()
            Dim Ordem = If(Linha Is Nothing, 0, P.Item2.Invoke(Linha))
            If Ordem = 0 Then
                P.Item1.Desabilita_Buscas = True
                P.Item1.Valor_Salvar = Nothing
                P.Item1.Valor_Chave = Nothing
                P.Item1.Valor_Detalhe = Nothing
                P.Item1.Desabilita_Buscas = False
            Else
                P.Item1.Valor_Salvar = Ordem
            End If
        Next
    End Sub

    ''' <summary>Keeps the code fields' rows as the row's filters.</summary>
    Private Sub Guardar_Filtros()
        For Each P In Pares_Filtros()
            Dim Valor = P.Item1.Valor_Salvar
            P.Item3.Invoke(Linha, If(Valor Is Nothing OrElse Convert.ToString(Valor) = "", 0, CInt(Valor)))
        Next
    End Sub
#End Region

#Region "Registro"
    ''' <summary>Corporate Plus functions (exporting the prices before re-marking) are offered.</summary>
    Public ReadOnly Property Habilita_Funcoes_Corporate_Plus As Boolean
        Get
            Return Ambiente.Seguranca.Habilita_Corporate_Plus
        End Get
    End Property

    ''' <summary>The products are reviewed one by one before their new prices are written.</summary>
    Public Property Confirmar_Remarcacao As Boolean
        Get
            Return Linha IsNot Nothing AndAlso Linha.Confirmar_Remarcacao
        End Get
        Set(value As Boolean)
            If Linha Is Nothing Then Exit Property
            Linha.Confirmar_Remarcacao = value
            Envia_Propriedade_Alterada("Confirmar_Remarcacao")
        End Set
    End Property

    Public ReadOnly Property Controlador_Regras As New Classe_Remarcacao_Preco_Regra

    Public ReadOnly Property Controlador_Configuracoes As Classe_Remarcacao_Preco_Configuracoes
        Get
            If _Controlador_Configuracoes Is Nothing Then _Controlador_Configuracoes = New Classe_Remarcacao_Preco_Configuracoes
            Return _Controlador_Configuracoes
        End Get
    End Property

    Public ReadOnly Property Controlador_Lista_Produtos As Classe_Remarcacao_Preco_Lista_Produtos
        Get
            Return _Controlador_Lista_Produtos
        End Get
    End Property

    ''' <summary>The price lists the rules take prices from and write them to.</summary>
    Public ReadOnly Property Lista_Tabelas_Preco As List(Of Tabelas_Preco)
        Get
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Return Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
            End Using
        End Get
    End Property

    ''' <summary>A price to try the rule being edited on, and the price it gives (kept by the rules' controller, which the rule form shows).</summary>
    Public Property Valor_Atual_Exemplo As Decimal
        Get
            Return Controlador_Regras.Valor_Atual_Exemplo
        End Get
        Set(value As Decimal)
            Controlador_Regras.Valor_Atual_Exemplo = value
        End Set
    End Property

    Public Property Valor_Calculado_Exemplo As Decimal
        Get
            Return Controlador_Regras.Valor_Calculado_Exemplo
        End Get
        Set(value As Decimal)
            Controlador_Regras.Valor_Calculado_Exemplo = value
        End Set
    End Property

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Carregar_Filtros()
        Controlador_Regras.Pesquisar(0)
        Envia_Propriedade_Alterada("Confirmar_Remarcacao")
    End Sub

    Public Overrides Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        Dim Achou = MyBase.Acha1(Ordem, Incluir, Novo_Contexto)
        If Achou Then
            Carregar_Filtros()
            Controlador_Regras.Pesquisar(Linha.Ordem)
            Envia_Propriedade_Alterada("Confirmar_Remarcacao")
        End If
        Return Achou
    End Function

    ''' <summary>Reads the re-marking of key Valor (the search's row key).</summary>
    Public Overloads Function Acha1(Valor As Object) As Boolean
        If Valor Is Nothing OrElse Not IsNumeric(Valor) Then Return False
        Return Acha1(CLng(Valor))
    End Function

    ''' <summary>Checks the name (required, not another re-marking's) and writes the row with its filters.</summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome")
        Linha.Nome = Linha.Nome.Trim()
        If Busca_Nome_Repetido(Linha.Nome) <> "" Then Throw New Campo_Incorreto("Nome", "Já existe uma remarcação com o nome '" & Linha.Nome & "'.")
        Guardar_Filtros()
        MyBase.Gravar_Linha()
        Controlador_Regras.Pesquisar(Linha.Ordem)
    End Sub

    ''' <summary>Deletes the re-marking with its rules.</summary>
    Public Overrides Sub Apagar_Linha()
        Dim Ordem = Linha.Ordem
        If Ordem <> 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
                Contexto.Set(Of View_Remarcacao_Precos_Regras)().RemoveRange(Contexto.Set(Of View_Remarcacao_Precos_Regras)().Where(Function(R) R.Ordem_Remarcacao_Precos = Ordem).ToList())
                Contexto.SaveChanges()
            End Using
        End If
        MyBase.Apagar_Linha()
    End Sub

    ''' <summary>The name of another re-marking called Nome, or "" when there is none.</summary>
    Public Function Busca_Nome_Repetido(Nome As String) As String
        If String.IsNullOrWhiteSpace(Nome) Then Return ""
        Dim Texto = Nome.Trim()
        Dim Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outro = Contexto.Set(Of Remarcacao_Precos)().AsNoTracking().FirstOrDefault(Function(R) R.Nome = Texto AndAlso R.Ordem <> Atual)
            Return If(Outro Is Nothing, "", Outro.Nome)
        End Using
    End Function

    ''' <summary>The row found by Acha1_Pesquisa (Linha stays).</summary>
    Public Property Linha_Pesquisa As Object

    ''' <summary>Reads into Linha_Pesquisa, without tracking, what Selecao makes of the first row of T meeting Condicao.</summary>
    Public Function Acha1_Pesquisa(Of T As Class, TRetorno)(Condicao As Expression(Of Func(Of T, Boolean)), Selecao As Expression(Of Func(Of T, TRetorno))) As Boolean
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Linha_Pesquisa = Contexto.Set(Of T)().AsNoTracking().Where(Condicao).Select(Selecao).FirstOrDefault()
        End Using
        Return Linha_Pesquisa IsNot Nothing
    End Function

    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Texto = _Texto_Pesquisa
        Dim Consulta = Contexto_Pesquisa.Set(Of Remarcacao_Precos)().AsQueryable()
        If Texto <> "" Then Consulta = Consulta.Where(Function(R) R.Nome.Contains(Texto))
        Return Consulta.OrderBy(Function(R) R.Nome)
    End Function
#End Region

#Region "Remarcação"
    ''' <summary>The products of the re-marking's filters (active ones), by name.</summary>
    Public Function Produtos_Filtrados(Contexto As S9DbContext) As IQueryable(Of Prod_Serv)
        Dim R = Linha
        Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Not P.Inativo)
        If R.Ordem_Prod_Serv <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem = R.Ordem_Prod_Serv)
        If R.Ordem_Classe <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Classe = R.Ordem_Classe)
        If R.Ordem_Subclasse <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Subclasse = R.Ordem_Subclasse)
        If R.Ordem_Grupo <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Grupo = R.Ordem_Grupo)
        If R.Ordem_Familia <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Familia = R.Ordem_Familia)
        If R.Ordem_Pesquisa1 <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Pesquisa1 = R.Ordem_Pesquisa1)
        If R.Ordem_Pesquisa2 <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Pesquisa2 = R.Ordem_Pesquisa2)
        If R.Ordem_Pesquisa3 <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Pesquisa3 = R.Ordem_Pesquisa3)
        If R.Ordem_Fabricante <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Fabricante = R.Ordem_Fabricante)
        If R.Ordem_Moeda <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Moeda = R.Ordem_Moeda)
        If R.Ordem_Filial <> 0 Then
            Dim Da_Filial = Contexto.Set(Of Prod_Serv_Filial)().Where(Function(F) F.Ordem_Filial = R.Ordem_Filial).Select(Function(F) F.Ordem_Prod_Serv)
            Produtos = Produtos.Where(Function(P) Da_Filial.Contains(P.Ordem))
        End If
        If R.Ordem_Fornecedor <> 0 Then
            Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Operacao.Entrada))
            Dim Comprados = From M In Contexto.Set(Of Movimento)()
                            Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On I.Ordem_Movimento Equals M.Ordem
                            Where M.Entrada_Saida = Entrada AndAlso M.Ordem_Cli_For = R.Ordem_Fornecedor AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida
                            Select I.Ordem_Prod_Serv
            Produtos = Produtos.Where(Function(P) Comprados.Contains(P.Ordem))
        End If
        Return Produtos.OrderBy(Function(P) P.Nome)
    End Function

    ''' <summary>Starts the one-by-one review of the products, from the first rule.</summary>
    Public Sub Inicializa_Controlador_Lista_Produtos()
        _Controlador_Lista_Produtos = New Classe_Remarcacao_Preco_Lista_Produtos(Me)
        Envia_Propriedade_Alterada("Controlador_Lista_Produtos")
    End Sub

    ''' <summary>
    ''' Applies every rule to every product filtered and writes the new prices; tells how many prices were written (or
    ''' why none could be).
    ''' </summary>
    Public Function Remarcar_Precos_Async() As Task(Of String)
        Return Task.Run(Function() As String
                            Try
                                If Linha Is Nothing OrElse Linha.Ordem = 0 Then Return "Grave a remarcação antes de remarcar os preços."
                                Dim Lista_Produtos As New Classe_Remarcacao_Preco_Lista_Produtos(Me)
                                If Lista_Produtos.Lista_Regras.Count = 0 Then Return "A remarcação não tem regras."
                                Dim Total As Integer = 0
                                Lista_Produtos.Remarcar_Precos(False)
                                Do
                                    Total += Lista_Produtos.Gravar_Lista_Produtos()
                                    Lista_Produtos.Remarcar_Precos(True)
                                Loop While Lista_Produtos.Lista_Regras.Count > 0
                                Return Total & " preço(s) remarcado(s)."
                            Catch ex As Exception
                                Return ex.Message
                            End Try
                        End Function)
    End Function
#End Region

End Class
