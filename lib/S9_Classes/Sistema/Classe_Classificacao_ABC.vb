Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The ABC classification of the products. The last classification is kept in the screen's settings of the branch
''' (Configuracoes): Inicializar reads them, Consultar_Ultimo takes the last one kept (Nothing when none was) and puts its
''' shares and period back on the screen. Gerar classifies the products by their sales of the period (by value sold, or by
''' quantity with Tipo 1; of this branch, or of every branch with Classificar 1): from the product sold most down, those
''' within Perc_A of the total are class A, the next within Perc_B class B, the rest (and those not sold) class C; each
''' product keeps its class (Prod_Serv.Classificacao_ABC).
''' </summary>
Public Class Classe_Classificacao_ABC
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Tela_Configuracoes As String = "CLASSIFICACAO_PRODUTOS_ABC"
    Public Const Funcao_Ultima As String = "ULTIMA_CLASSIFICACAO"

    Private _Controlador_Configuracao As Classe_Configuracoes
    Private _Ultima_Classificacao As Configuracoes

    Public Property Ultima_Classificacao As Configuracoes
        Get
            Return _Ultima_Classificacao
        End Get
        Set(value As Configuracoes)
            SetProperty(_Ultima_Classificacao, value)
        End Set
    End Property

    Public Async Function Inicializar() As Task
        Dim Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        _Controlador_Configuracao = Await Task.Run(Function() New Classe_Configuracoes(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID,
                                                                                       Filial, Tela_Configuracoes, Funcao_Ultima, False, False))
    End Function

    Public Function Consultar_Ultimo() As Task
        Ultima_Classificacao = _Controlador_Configuracao.Configuracao(Funcao_Ultima)
        Dim Partes = If(Ultima_Classificacao Is Nothing, "", If(Ultima_Classificacao.Valor, "")).Split(";"c)
        If Partes.Length = 6 Then
            Dim Cultura = Globalization.CultureInfo.InvariantCulture
            Perc_A = Decimal.Parse(Partes(0), Cultura) : Perc_B = Decimal.Parse(Partes(1), Cultura)
            Data_Inicial = Date.Parse(Partes(2), Cultura) : Data_Final = Date.Parse(Partes(3), Cultura)
            Tipo = CInt(Partes(4)) : Classificar = CInt(Partes(5))
        End If
        Return Task.CompletedTask
    End Function

    Private _Tipo As Integer
    Private _Classificar As Integer
    Private _Data_Inicial As Date? = Date.Today.AddMonths(-12)
    Private _Data_Final As Date? = Date.Today
    Private _Perc_A As Decimal = 80
    Private _Perc_B As Decimal = 15

    ''' <summary>What is summed of the sales: 0 the value sold, 1 the quantity.</summary>
    Public Property Tipo As Integer
        Get
            Return _Tipo
        End Get
        Set(value As Integer)
            SetProperty(_Tipo, value)
        End Set
    End Property

    ''' <summary>Whose sales count: 0 those of this branch, 1 those of every branch.</summary>
    Public Property Classificar As Integer
        Get
            Return _Classificar
        End Get
        Set(value As Integer)
            SetProperty(_Classificar, value)
        End Set
    End Property

    Public Property Data_Inicial As Date?
        Get
            Return _Data_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicial, value)
        End Set
    End Property

    Public Property Data_Final As Date?
        Get
            Return _Data_Final
        End Get
        Set(value As Date?)
            SetProperty(_Data_Final, value)
        End Set
    End Property

    ''' <summary>The share (%) of the total the class A products make.</summary>
    Public Property Perc_A As Decimal
        Get
            Return _Perc_A
        End Get
        Set(value As Decimal)
            SetProperty(_Perc_A, value)
        End Set
    End Property

    ''' <summary>The share (%) of the total the class B products make, after those of class A.</summary>
    Public Property Perc_B As Decimal
        Get
            Return _Perc_B
        End Get
        Set(value As Decimal)
            SetProperty(_Perc_B, value)
        End Set
    End Property

    ''' <summary>Period and both shares required (A and B together under 100%).</summary>
    Public Sub Validar()
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Data_Final.Value < Data_Inicial.Value Then Throw New Campo_Incorreto("Data Final", "A data final deve ser maior ou igual à data inicial.")
        If Perc_A <= 0 Then Throw New Campo_Obrigatorio_Branco("Perc_A", "Informe o percentual dos produtos A.")
        If Perc_B <= 0 Then Throw New Campo_Obrigatorio_Branco("Perc_B", "Informe o percentual dos produtos B.")
        If Perc_A + Perc_B >= 100 Then Throw New Campo_Incorreto("Perc_B", "A soma dos percentuais A e B deve ser menor que 100%.")
    End Sub

    ''' <summary>
    ''' The class of each product sold in the period (exits not deleted, items not deleted) of the branch (0: every
    ''' branch), by the value sold or by the quantity (Por_Quantidade), by the rule of the ABC curve report.
    ''' </summary>
    Public Shared Function Classes_Produtos(Itens As IQueryable(Of View_Movimento_Prod_Serv), Movimentos As IQueryable(Of Movimento), Inicio As Date, Fim As Date,
                                            Ordem_Filial As Integer, Por_Quantidade As Boolean, Percentual_A As Decimal, Percentual_B As Decimal) As Dictionary(Of Integer, String)
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim De = Inicio.Date, Ate = Fim.Date.AddDays(1)
        Dim Vendidos = (From I In Itens
                        Join M In Movimentos On I.Ordem_Movimento Equals M.Ordem
                        Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida AndAlso I.Ordem_Prod_Serv.HasValue AndAlso
                              M.Data >= De AndAlso M.Data < Ate AndAlso (Ordem_Filial = 0 OrElse M.Ordem_Filial = Ordem_Filial)
                        Group New With {I.Quantidade, I.Preco_Total_Com_Desconto} By I.Ordem_Prod_Serv Into Do_Produto = Group
                        Select New With {.Ordem = Ordem_Prod_Serv.Value,
                                         .Quantidade = Do_Produto.Sum(Function(X) X.Quantidade),
                                         .Total = Do_Produto.Sum(Function(X) X.Preco_Total_Com_Desconto)}).ToList()
        Dim Linhas = Vendidos.Select(Function(V) New Linha_Produto_ABC With {.Ordem_Prod_Serv = V.Ordem, .Nome = CStr(V.Ordem), .Quantidade = V.Quantidade,
                                                                            .Total = If(Por_Quantidade, V.Quantidade, V.Total)})
        Return Classe_Produtos_Vendas_ABC.Classificar(Linhas, Percentual_A, Percentual_B).ToDictionary(Function(L) L.Ordem_Prod_Serv, Function(L) L.Curva)
    End Function

    ''' <summary>How many products the last Gerar classified in A, B or C.</summary>
    Public Property Qtde_Classificados As Integer

    ''' <summary>
    ''' Classifies the products (Classes_Produtos; a product not sold is class C), writes each one's class and keeps this
    ''' classification as the last one of the branch.
    ''' </summary>
    Public Sub Gerar()
        Validar()
        Dim Filial = If(Classificar = 1 OrElse Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Classes = Classes_Produtos(Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking(), Contexto.Set(Of Movimento)().AsNoTracking(),
                                           Data_Inicial.Value, Data_Final.Value, Filial, Tipo = 1, Perc_A, Perc_B)
            Dim Produtos = Contexto.Set(Of Prod_Serv)().Where(Function(P) P.Tipo <> Servico).ToList()
            For Each Produto In Produtos
                Dim Classe As String = Nothing
                Produto.Classificacao_ABC = If(Classes.TryGetValue(Produto.Ordem, Classe), Classe, "C")
            Next
            Contexto.SaveChanges()
            Qtde_Classificados = Produtos.Count
        End Using
        Dim Cultura = Globalization.CultureInfo.InvariantCulture
        _Controlador_Configuracao.Configuracao(Funcao_Ultima) = New Configuracoes With {
            .Valor = String.Join(";", Perc_A.ToString(Cultura), Perc_B.ToString(Cultura), Data_Inicial.Value.ToString("yyyy-MM-dd", Cultura),
                                 Data_Final.Value.ToString("yyyy-MM-dd", Cultura), Tipo.ToString(Cultura), Classificar.ToString(Cultura))}
        _Controlador_Configuracao.Salvar_Configuracoes(False)
        Ultima_Classificacao = _Controlador_Configuracao.Configuracao(Funcao_Ultima)
    End Sub

End Class
