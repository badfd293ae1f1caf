Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of an advanced product search (consulta 1 or 2, and the screen that opens it): one Configuracoes row
''' per setting (Funcao: its name, Tela: the search, Valor: its value), read when created, written by
''' Salvar_Configuracoes and read again by Cancela_Alteracoes. USAR_MODO_LEITOR: the search works with a barcode reader
''' (focus stays on the search box); HABILITA_ATALHO_CUSTO / HABILITA_ATALHO_MOEDA_ORIGINAL: the shortcuts that show the
''' cost and the prices in their own currency; Detalhe_Filial_Estoque: the branch whose stock the search shows.
''' </summary>
Public Class Classe_ProdServ_Configuracoes_Busca_Avancada
    Inherits S9Classe_Dados(Of Configuracoes)

    Public Sub New(Tipo As Tipo_Busca_Avancada_Prod_Serv, Nome_Tela As String)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Tipo = Tipo
        Me.Nome_Tela = If(Nome_Tela, "")
        Ler()
    End Sub

    Public ReadOnly Property Tipo As Tipo_Busca_Avancada_Prod_Serv

    ''' <summary>The screen that opens the search ("" when opened on its own).</summary>
    Public ReadOnly Property Nome_Tela As String

    ''' <summary>The name the rows of this search are kept under.</summary>
    Private ReadOnly Property Tela As String
        Get
            Return "BUSCA_AVANCADA_" & CInt(Tipo) & If(Nome_Tela = "", "", "_" & Nome_Tela)
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial_Estoque As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Private Sub Ler()
        Contexto_Lista = Nothing
        Inicia_Lista_Editavel()
        Dim Nome = Tela
        For Each Linha_Config In Contexto_Lista.Set(Of Configuracoes)().Where(Function(C) C.Tela = Nome).ToList()
            Lista.Add(Linha_Config)
        Next
        Dim Filial = CInt(Valor("ORDEM_FILIAL_ESTOQUE", 0))
        If Filial = 0 Then Detalhe_Filial_Estoque.Inicializar() Else Detalhe_Filial_Estoque.Valor_Salvar = Filial
        Envia_Propriedade_Alterada("")
    End Sub

    Private Function Valor(Funcao As String, Padrao As Object) As Object
        Dim Linha_Config = Lista.Cast(Of Configuracoes)().FirstOrDefault(Function(C) C.Funcao = Funcao)
        If Linha_Config Is Nothing OrElse Linha_Config.Valor Is Nothing Then Return Padrao
        Return Convert.ChangeType(Linha_Config.Valor, Padrao.GetType(), Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub Alterar(Funcao As String, Novo As Object)
        Dim Linha_Config = Lista.Cast(Of Configuracoes)().FirstOrDefault(Function(C) C.Funcao = Funcao)
        If Linha_Config Is Nothing Then
            Linha_Config = New Configuracoes With {.Funcao = Funcao, .Tela = Tela}
            Lista.Add(Linha_Config)
        End If
        Linha_Config.Valor = Convert.ToString(Novo, Globalization.CultureInfo.InvariantCulture)
        Envia_Propriedade_Alterada(Funcao)
    End Sub

    Public Property USAR_MODO_LEITOR As Boolean
        Get
            Return CBool(Valor("USAR_MODO_LEITOR", False))
        End Get
        Set(value As Boolean)
            Alterar("USAR_MODO_LEITOR", value)
        End Set
    End Property

    Public Property HABILITA_ATALHO_CUSTO As Boolean
        Get
            Return CBool(Valor("HABILITA_ATALHO_CUSTO", False))
        End Get
        Set(value As Boolean)
            Alterar("HABILITA_ATALHO_CUSTO", value)
        End Set
    End Property

    Public Property HABILITA_ATALHO_MOEDA_ORIGINAL As Boolean
        Get
            Return CBool(Valor("HABILITA_ATALHO_MOEDA_ORIGINAL", False))
        End Get
        Set(value As Boolean)
            Alterar("HABILITA_ATALHO_MOEDA_ORIGINAL", value)
        End Set
    End Property

    ''' <summary>Whether the search opens again on the text and page of the last search of the product field.</summary>
    Public Property MANTEM_BUSCA_CONSULTA_PRODUTO As Boolean
        Get
            Return CBool(Valor("MANTEM_BUSCA_CONSULTA_PRODUTO", False))
        End Get
        Set(value As Boolean)
            Alterar("MANTEM_BUSCA_CONSULTA_PRODUTO", value)
        End Set
    End Property

    ''' <summary>The title of the first price column (the name of its price table).</summary>
    Public Property PRECO1_TITULO As String
        Get
            Return CStr(Valor("PRECO1_TITULO", ""))
        End Get
        Set(value As String)
            Alterar("PRECO1_TITULO", If(value, ""))
        End Set
    End Property

    ''' <summary>The title of the featured price (the name of its price table).</summary>
    Public Property PRECO_DESTAQUE_TITULO As String
        Get
            Return CStr(Valor("PRECO_DESTAQUE_TITULO", ""))
        End Get
        Set(value As String)
            Alterar("PRECO_DESTAQUE_TITULO", If(value, ""))
        End Set
    End Property

    ''' <summary>The branch whose stock the search shows (0: the current one).</summary>
    Public ReadOnly Property Ordem_Filial_Estoque As Integer
        Get
            Return If(IsNumeric(Detalhe_Filial_Estoque.Valor_Salvar), CInt(Detalhe_Filial_Estoque.Valor_Salvar), 0)
        End Get
    End Property

    ''' <summary>Writes the settings of the search.</summary>
    Public Sub Salvar_Configuracoes()
        If Ordem_Filial_Estoque <> CInt(Valor("ORDEM_FILIAL_ESTOQUE", 0)) Then Alterar("ORDEM_FILIAL_ESTOQUE", Ordem_Filial_Estoque)
        Gravar_Lista_Sync()
    End Sub

    ''' <summary>Drops the unsaved changes: the stored settings are read again.</summary>
    Public Overrides Sub Cancela_Alteracoes()
        Ler()
    End Sub

End Class
