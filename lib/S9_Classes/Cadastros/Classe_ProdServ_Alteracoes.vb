Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The bulk change of product data: the products of the chosen class, subclass, group,
''' family, manufacturer and NCM (none: any) get one new value, chosen in Alteracao: their tax
''' classes of sale and purchase, their NCM or their markup (%). Selecionar_Produtos counts those
''' not yet at the new value (Selecionou_Produtos); Alterar_Produtos writes it to them.
''' </summary>
Public Class Classe_ProdServ_Alteracoes
    Inherits S9Classe_Dados(Of Prod_Serv)

    Public Const Alteracao_Classe_Imposto As String = "Classe de Impostos"
    Public Const Alteracao_NCM As String = "NCM"
    Public Const Alteracao_Lucro As String = "% Markup"

    ''' <summary>Raised by Selecionar_Produtos with the number of products the change would reach.</summary>
    Public Event Selecionou_Produtos(Qtde As Long)

    Private _Alteracao As String = Alteracao_Classe_Imposto
    Private _Perc_Lucro As Decimal

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Detalhe_Classe = New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Subclasse = New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Grupo = New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Familia = New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Fabricante = New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_NCM = New Detalhes_Sub_Tabela(Of NCM)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Novo_NCM = New Detalhes_Sub_Tabela(Of NCM)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Classe_Imposto_Saida = New Detalhes_Sub_Tabela(Of Classe_Imposto)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(C) C.Tipo_Operacao = "S" And C.Inativo = False)
        Detalhe_Classe_Imposto_Entrada = New Detalhes_Sub_Tabela(Of Classe_Imposto)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(C) C.Tipo_Operacao = "E" And C.Inativo = False)
    End Sub

#Region "Filtros"
    Public ReadOnly Property Detalhe_Classe As Detalhes_Sub_Tabela(Of Classes)
    Public ReadOnly Property Detalhe_Subclasse As Detalhes_Sub_Tabela(Of Subclasses)
    Public ReadOnly Property Detalhe_Grupo As Detalhes_Sub_Tabela(Of Grupos)
    Public ReadOnly Property Detalhe_Familia As Detalhes_Sub_Tabela(Of Familias)
    Public ReadOnly Property Detalhe_Fabricante As Detalhes_Sub_Tabela(Of Fabricantes)
    Public ReadOnly Property Detalhe_NCM As Detalhes_Sub_Tabela(Of NCM)
#End Region

#Region "Alteração"
    ''' <summary>The kinds of change offered.</summary>
    Public ReadOnly Property Tipos_Alteracao As String() = {Alteracao_Classe_Imposto, Alteracao_NCM, Alteracao_Lucro}

    ''' <summary>The change chosen (one of Tipos_Alteracao).</summary>
    Public Property Alteracao As String
        Get
            Return _Alteracao
        End Get
        Set(value As String)
            SetProperty(_Alteracao, value)
            Envia_Propriedade_Alterada("Alterar_Classe_Imposto")
            Envia_Propriedade_Alterada("Alterar_NCM")
            Envia_Propriedade_Alterada("Alterar_Lucro")
        End Set
    End Property

    Public ReadOnly Property Alterar_Classe_Imposto As Boolean
        Get
            Return Alteracao = Alteracao_Classe_Imposto
        End Get
    End Property

    Public ReadOnly Property Alterar_NCM As Boolean
        Get
            Return Alteracao = Alteracao_NCM
        End Get
    End Property

    Public ReadOnly Property Alterar_Lucro As Boolean
        Get
            Return Alteracao = Alteracao_Lucro
        End Get
    End Property

    ''' <summary>The new tax classes (a blank one is left as it is).</summary>
    Public ReadOnly Property Detalhe_Classe_Imposto_Saida As Detalhes_Sub_Tabela(Of Classe_Imposto)
    Public ReadOnly Property Detalhe_Classe_Imposto_Entrada As Detalhes_Sub_Tabela(Of Classe_Imposto)
    ''' <summary>The new NCM.</summary>
    Public ReadOnly Property Detalhe_Novo_NCM As Detalhes_Sub_Tabela(Of NCM)

    ''' <summary>The new markup (%); zero is a blank field.</summary>
    Public Property Perc_Lucro As Decimal
        Get
            Return _Perc_Lucro
        End Get
        Set(value As Decimal)
            SetProperty(_Perc_Lucro, value)
        End Set
    End Property
#End Region

    ''' <summary>The Ordem of the row chosen in a code field (0: none); a code typed that found no row is refused.</summary>
    Private Shared Function Ordem_Informada(Detalhe As Detalhes_Sub_Tabela, Nome_Campo As String) As Integer
        Dim Ordem = If(IsNumeric(Detalhe.Valor_Salvar), CInt(Detalhe.Valor_Salvar), 0)
        If Ordem = 0 AndAlso Convert.ToString(Detalhe.Valor_Chave).Trim() <> "" Then
            Throw New Campo_Obrigatorio_Branco(Nome_Campo, Nome_Campo & " não encontrado(a).")
        End If
        Return Ordem
    End Function

    ''' <summary>What the change and its filters are, checked: the new value the change needs must be given.</summary>
    Private Function Montar_Alteracao() As Alteracao_Prod_Serv
        Dim A As New Alteracao_Prod_Serv With {
            .Ordem_Classe = Ordem_Informada(Detalhe_Classe, "Classe"),
            .Ordem_Subclasse = Ordem_Informada(Detalhe_Subclasse, "Subclasse"),
            .Ordem_Grupo = Ordem_Informada(Detalhe_Grupo, "Grupo"),
            .Ordem_Familia = Ordem_Informada(Detalhe_Familia, "Família"),
            .Ordem_Fabricante = Ordem_Informada(Detalhe_Fabricante, "Fabricante"),
            .Ordem_NCM = Ordem_Informada(Detalhe_NCM, "NCM"),
            .Alteracao = Alteracao}

        If Alterar_Lucro Then
            If Perc_Lucro <= 0 Then Throw New Campo_Obrigatorio_Branco("Lucro (%)")
            A.Novo_Perc_Lucro = Perc_Lucro
        ElseIf Alterar_NCM Then
            A.Novo_NCM = Ordem_Informada(Detalhe_Novo_NCM, "NCM")
            If A.Novo_NCM = 0 Then Throw New Campo_Obrigatorio_Branco("NCM")
        ElseIf Alterar_Classe_Imposto Then
            A.Nova_Classe_Imposto_Saida = Ordem_Informada(Detalhe_Classe_Imposto_Saida, "Classe de Imposto de Saída")
            A.Nova_Classe_Imposto_Entrada = Ordem_Informada(Detalhe_Classe_Imposto_Entrada, "Classe de Imposto de Entrada")
            If A.Nova_Classe_Imposto_Saida = 0 AndAlso A.Nova_Classe_Imposto_Entrada = 0 Then Throw New Campo_Obrigatorio_Branco("Classe de Imposto")
        Else
            Throw New InvalidOperationException("Escolha a alteração a fazer.")
        End If
        Return A
    End Function

    ''' <summary>Counts the products the change would reach and raises Selecionou_Produtos with the number.</summary>
    Public Sub Selecionar_Produtos()
        Dim A = Montar_Alteracao()
        Dim Qtde As Long
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Qtde = A.Filtrar(Contexto.Set(Of Prod_Serv)()).LongCount()
        End Using
        RaiseEvent Selecionou_Produtos(Qtde)
    End Sub

    ''' <summary>Writes the new value to the products the filters find that do not have it yet; returns how many.</summary>
    Public Function Alterar_Produtos() As Integer
        Dim A = Montar_Alteracao()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Produtos = A.Filtrar(Contexto.Set(Of Prod_Serv)()).ToList()
            For Each Produto In Produtos
                A.Aplicar(Produto)
            Next
            If Produtos.Count > 0 Then Salvar(Contexto, False)
            Return Produtos.Count
        End Using
    End Function

End Class
