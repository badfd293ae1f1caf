Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The launching of promotions: the products of the chosen class, subclass, group, family, manufacturer and NCM (none:
''' any) that have a price in the price table of the filter get, for the period of the filter, that price less the
''' discount (%). Calcular_Promocoes lists them in Lista_Promocao (Terminou_Calcular_Promocoes); Lancar_Promocoes writes
''' them as promotional prices of the current branch (Prod_Serv_Promocao) and raises Terminou_Lancar_Promocoes.
''' </summary>
Public Class Classe_ProdServ_Lancar_Promocoes
    Inherits S9Classe_Dados(Of Prod_Serv_Promocao)

    Public Event Terminou_Calcular_Promocoes(Mensagem_Erro As String)
    Public Event Terminou_Lancar_Promocoes(Qtde As Integer, Mensagem_Exception As String)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Detalhe_Classe = New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Subclasse = New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Grupo = New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Familia = New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Fabricante = New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_NCM = New Detalhes_Sub_Tabela(Of NCM)(Conexao, "Codigo", "Nome", "Ordem")
    End Sub

    ''' <summary>The price table, period and discount of the promotion.</summary>
    Public ReadOnly Property Controlador_Filtro As New Filtro_Promocao

    ''' <summary>The price tables to choose from (read on first use).</summary>
    Public ReadOnly Property Lista_Tabelas As List(Of Tabelas_Preco)
        Get
            If _Lista_Tabelas Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                    _Lista_Tabelas = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Ordem).ToList()
                End Using
            End If
            Return _Lista_Tabelas
        End Get
    End Property

    Private _Lista_Tabelas As List(Of Tabelas_Preco)

    ''' <summary>The products the promotion reaches, with their prices (Calcular_Promocoes).</summary>
    Public ReadOnly Property Lista_Promocao As New ObservableCollection(Of Produtos_Promo)

    Public ReadOnly Property Detalhe_Classe As Detalhes_Sub_Tabela(Of Classes)
    Public ReadOnly Property Detalhe_Subclasse As Detalhes_Sub_Tabela(Of Subclasses)
    Public ReadOnly Property Detalhe_Grupo As Detalhes_Sub_Tabela(Of Grupos)
    Public ReadOnly Property Detalhe_Familia As Detalhes_Sub_Tabela(Of Familias)
    Public ReadOnly Property Detalhe_Fabricante As Detalhes_Sub_Tabela(Of Fabricantes)
    Public ReadOnly Property Detalhe_NCM As Detalhes_Sub_Tabela(Of NCM)

    ''' <summary>Starts a new promotion: no table, period, discount, selections or products.</summary>
    Public Sub Nova_Promocao()
        Controlador_Filtro.Ordem_Tabela = 0
        Controlador_Filtro.Data_Inicial = Nothing
        Controlador_Filtro.Data_Final = Nothing
        Controlador_Filtro.Percentual_Desconto = 0
        For Each Detalhe As Detalhes_Sub_Tabela In {Detalhe_Classe, Detalhe_Subclasse, Detalhe_Grupo, Detalhe_Familia, Detalhe_Fabricante, Detalhe_NCM}
            Detalhe.Inicializar()
        Next
        Lista_Promocao.Clear()
    End Sub

    ''' <summary>Refuses a promotion without price table, first or last day, or ending before it starts.</summary>
    Public Sub Validar_Campos_Filtros()
        Validar(Controlador_Filtro)
    End Sub

    Public Shared Sub Validar(Filtro As Filtro_Promocao)
        If Filtro.Ordem_Tabela = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela de Preços")
        If Not Filtro.Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Not Filtro.Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Filtro.Data_Final.Value.Date < Filtro.Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Datas Inválidas", "A data final não pode ser anterior à data inicial.")
    End Sub

    ''' <summary>The Ordem of the row chosen in a code field (0: none); a code typed that found no row is refused.</summary>
    Private Shared Function Ordem_Informada(Detalhe As Detalhes_Sub_Tabela, Nome_Campo As String) As Integer
        Dim Ordem = If(IsNumeric(Detalhe.Valor_Salvar), CInt(Detalhe.Valor_Salvar), 0)
        If Ordem = 0 AndAlso Convert.ToString(Detalhe.Valor_Chave).Trim() <> "" Then
            Throw New Campo_Obrigatorio_Branco(Nome_Campo, Nome_Campo & " não encontrado(a).")
        End If
        Return Ordem
    End Function

    ''' <summary>Lists in Lista_Promocao the products of the selections with a price in the table, and their promotional price.</summary>
    Public Sub Calcular_Promocoes()
        Dim Mensagem = ""
        Try
            Validar_Campos_Filtros()
            Dim Classe = Ordem_Informada(Detalhe_Classe, "Classe")
            Dim Subclasse = Ordem_Informada(Detalhe_Subclasse, "Subclasse")
            Dim Grupo = Ordem_Informada(Detalhe_Grupo, "Grupo")
            Dim Familia = Ordem_Informada(Detalhe_Familia, "Família")
            Dim Fabricante = Ordem_Informada(Detalhe_Fabricante, "Fabricante")
            Dim Ncm = Ordem_Informada(Detalhe_NCM, "NCM")
            Dim Tabela = Controlador_Filtro.Ordem_Tabela
            Dim Itens As List(Of Produtos_Promo)
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Not P.Inativo)
                If Classe <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Classe = Classe)
                If Subclasse <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Subclasse = Subclasse)
                If Grupo <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Grupo = Grupo)
                If Familia <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Familia = Familia)
                If Fabricante <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Fabricante = Fabricante)
                If Ncm <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_NCM = Ncm)
                Itens = (From P In Produtos
                         Join Pr In Contexto.Set(Of Prod_Serv_Precos)() On Pr.Ordem_Prod_Serv Equals P.Ordem
                         Where Pr.Ordem_Tabela_Preco = Tabela AndAlso Pr.Preco > 0
                         Order By P.Nome
                         Select P.Ordem, P.Codigo, P.Nome, P.Tipo, Pr.Preco).ToList().
                         Select(Function(L) New Produtos_Promo With {.Produtos = New Dados_Produto With {.Ordem = L.Ordem, .Codigo_Produto = L.Codigo, .Nome_Produto = L.Nome},
                                                                     .Tipo = L.Tipo, .Preco_Original = L.Preco}).ToList()
            End Using
            Lista_Promocao.Clear()
            For Each Item In Itens
                Item.Percentual_Desconto = Controlador_Filtro.Percentual_Desconto
                Item.Preco_Com_Desconto = Preco_Promocional(Item.Preco_Original, Controlador_Filtro.Percentual_Desconto)
                Lista_Promocao.Add(Item)
            Next
        Catch ex As Exception
            Mensagem = ex.Message
            Throw
        Finally
            RaiseEvent Terminou_Calcular_Promocoes(Mensagem)
        End Try
    End Sub

    ''' <summary>The price less the discount (%), in cents; a negative discount raises it.</summary>
    Public Shared Function Preco_Promocional(Preco As Decimal, Percentual_Desconto As Decimal) As Decimal
        Return Math.Round(Preco * (1D - Percentual_Desconto / 100D), 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>Takes the products given out of the promotion.</summary>
    Public Sub Remove_Produtos(Produtos As IEnumerable(Of Produtos_Promo))
        For Each Item In Produtos.ToList()
            Lista_Promocao.Remove(Item)
        Next
    End Sub

    ''' <summary>
    ''' Writes the products of Lista_Promocao as promotional prices of the current branch, in the table and period of the
    ''' filter, and empties the list; raises Terminou_Lancar_Promocoes with how many were written.
    ''' </summary>
    Public Sub Lancar_Promocoes()
        Dim Qtde = 0
        Dim Mensagem = ""
        Try
            Validar_Campos_Filtros()
            Dim Filial = Ambiente.Filial_Atual.Instancia.Ordem
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                For Each Item In Lista_Promocao
                    Contexto.Set(Of Prod_Serv_Promocao)().Add(New Prod_Serv_Promocao With {
                        .Ordem_Prod_Serv = Item.Produtos.Ordem, .Ordem_Filial = Filial, .Ordem_Tabela_Preco = Controlador_Filtro.Ordem_Tabela,
                        .Data_Inicial = Controlador_Filtro.Data_Inicial.Value.Date, .Data_Final = Controlador_Filtro.Data_Final.Value.Date,
                        .Preco = Item.Preco_Com_Desconto})
                Next
                If Lista_Promocao.Count > 0 Then Salvar(Contexto, False)
            End Using
            Qtde = Lista_Promocao.Count
            Lista_Promocao.Clear()
        Catch ex As Exception
            Mensagem = ex.Message
            Throw
        Finally
            RaiseEvent Terminou_Lancar_Promocoes(Qtde, Mensagem)
        End Try
    End Sub

    ''' <summary>The price table, period and discount (%) of a promotion.</summary>
    Public Class Filtro_Promocao
        Inherits JaltaRio_Classe_Dados.BindableBase

        Private _Ordem_Tabela As Integer
        Private _Data_Inicial As Date?
        Private _Data_Final As Date?
        Private _Percentual_Desconto As Decimal

        Public Property Ordem_Tabela As Integer
            Get
                Return _Ordem_Tabela
            End Get
            Set(value As Integer)
                SetProperty(_Ordem_Tabela, value)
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

        Public Property Percentual_Desconto As Decimal
            Get
                Return _Percentual_Desconto
            End Get
            Set(value As Decimal)
                SetProperty(_Percentual_Desconto, value)
            End Set
        End Property
    End Class

    ''' <summary>The code and name of a product of the promotion.</summary>
    Public Class Dados_Produto
        Public Property Ordem As Integer
        Public Property Codigo_Produto As String
        Public Property Nome_Produto As String
    End Class

    ''' <summary>A product of the promotion: its kind, its price in the table, the discount and the promotional price.</summary>
    Public Class Produtos_Promo
        Public Property Produtos As Dados_Produto
        Public Property Tipo As String
        Public Property Preco_Original As Decimal
        Public Property Percentual_Desconto As Decimal
        Public Property Preco_Com_Desconto As Decimal
    End Class

End Class
