Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of the product register, the same for every branch and user: numeric codes, the
''' kinds of item in use (TIPO_*), the fields required on saving (OBRIGA_*), the stock shown, the
''' currency hidden (Detalhe_Moeda) and the three free search fields (USAR_PESQUISAn, with their
''' labels PESQUISA_n, which Gravar also gives to the rest of the program). Pesquisar reads them,
''' Gravar writes them.
''' </summary>
Public Class Classe_ProdServ_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Const Nome_Tela As String = "CONFIGURACOES_PROD_SERV"

    ''' <summary>The currency the screens do not show (OCULTAR_MOEDA).</summary>
    Public ReadOnly Property Detalhe_Moeda As New Detalhes_Sub_Tabela(Of Moedas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, Nome_Tela, "", True)
        Ler_Moeda()
    End Sub

    ''' <summary>The label of the first free search field, as the whole program shows it.</summary>
    Public Shared ReadOnly Property PESQUISA_1_Compartilhada As String
        Get
            Return Ambiente.Configuracao_Produto.PESQUISA_1
        End Get
    End Property

    Public Shared ReadOnly Property PESQUISA_2_Compartilhada As String
        Get
            Return Ambiente.Configuracao_Produto.PESQUISA_2
        End Get
    End Property

    Public Shared ReadOnly Property PESQUISA_3_Compartilhada As String
        Get
            Return Ambiente.Configuracao_Produto.PESQUISA_3
        End Get
    End Property

    ''' <summary>Reads the stored settings again (Campos: only these, comma separated; empty: all).</summary>
    Public Sub Pesquisar(Optional Campos As String = "")
        Cancela_Alteracoes()
        Inicia_Lista_Editavel()
        Carregar_Campos(Campos)
        Ler_Moeda()
        Envia_Propriedade_Alterada("")
    End Sub

    Private Sub Ler_Moeda()
        Dim Ordem = Valor_Campo_Tipado("ORDEM_MOEDA_OCULTAR", 0)
        If Ordem = 0 Then Detalhe_Moeda.Inicializar() Else Detalhe_Moeda.Valor_Salvar = Ordem
    End Sub

    ''' <summary>Writes the settings and gives the search fields' use and labels to the rest of the program.</summary>
    Public Sub Gravar()
        Valor_Campo("ORDEM_MOEDA_OCULTAR") = CInt(If(Detalhe_Moeda.Valor_Salvar, 0))
        Gravar_Lista_Sync()
        Ambiente.Configuracao_Produto.USAR_PESQUISA1 = USAR_PESQUISA1
        Ambiente.Configuracao_Produto.USAR_PESQUISA2 = USAR_PESQUISA2
        Ambiente.Configuracao_Produto.USAR_PESQUISA3 = USAR_PESQUISA3
        Ambiente.Configuracao_Produto.PESQUISA_1 = PESQUISA_1
        Ambiente.Configuracao_Produto.PESQUISA_2 = PESQUISA_2
        Ambiente.Configuracao_Produto.PESQUISA_3 = PESQUISA_3
    End Sub

    ''' <summary>Product codes hold digits only.</summary>
    Public Property CODIGO_NUMERICO As Boolean
        Get
            Return Valor_Campo_Tipado("CODIGO_NUMERICO", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("CODIGO_NUMERICO") = value
        End Set
    End Property

    Public Property TIPO_EDICAO As Boolean
        Get
            Return Valor_Campo_Tipado("TIPO_EDICAO", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TIPO_EDICAO") = value
        End Set
    End Property

    Public Property TIPO_GRADE As Boolean
        Get
            Return Valor_Campo_Tipado("TIPO_GRADE", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TIPO_GRADE") = value
        End Set
    End Property

    Public Property TIPO_LOTE As Boolean
        Get
            Return Valor_Campo_Tipado("TIPO_LOTE", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TIPO_LOTE") = value
        End Set
    End Property

    Public Property TIPO_SERIE As Boolean
        Get
            Return Valor_Campo_Tipado("TIPO_SERIE", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TIPO_SERIE") = value
        End Set
    End Property

    Public Property TIPO_SERVICO As Boolean
        Get
            Return Valor_Campo_Tipado("TIPO_SERVICO", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TIPO_SERVICO") = value
        End Set
    End Property

    Public Property OBRIGA_CLASSE_IMPOSTO_ENTRADA As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_CLASSE_IMPOSTO_ENTRADA", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_CLASSE_IMPOSTO_ENTRADA") = value
        End Set
    End Property

    Public Property OBRIGA_CLASSE_IMPOSTO_SAIDA As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_CLASSE_IMPOSTO_SAIDA", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_CLASSE_IMPOSTO_SAIDA") = value
        End Set
    End Property

    Public Property OBRIGA_NBS As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_NBS", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_NBS") = value
        End Set
    End Property

    Public Property OBRIGA_NCM As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_NCM", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_NCM") = value
        End Set
    End Property

    Public Property OCULTAR_MOEDA As Boolean
        Get
            Return Valor_Campo_Tipado("OCULTAR_MOEDA", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OCULTAR_MOEDA") = value
        End Set
    End Property

    Public Property MOSTRAR_ESTOQUE_FILIAL As Boolean
        Get
            Return Valor_Campo_Tipado("MOSTRAR_ESTOQUE_FILIAL", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("MOSTRAR_ESTOQUE_FILIAL") = value
        End Set
    End Property

    Public Property MOSTRAR_ESTOQUE_TODAS As Boolean
        Get
            Return Valor_Campo_Tipado("MOSTRAR_ESTOQUE_TODAS", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("MOSTRAR_ESTOQUE_TODAS") = value
        End Set
    End Property

    Public Property USAR_PESQUISA1 As Boolean
        Get
            Return Valor_Campo_Tipado("USAR_PESQUISA1", Ambiente.Configuracao_Produto.USAR_PESQUISA1)
        End Get
        Set(value As Boolean)
            Valor_Campo("USAR_PESQUISA1") = value
        End Set
    End Property

    Public Property USAR_PESQUISA2 As Boolean
        Get
            Return Valor_Campo_Tipado("USAR_PESQUISA2", Ambiente.Configuracao_Produto.USAR_PESQUISA2)
        End Get
        Set(value As Boolean)
            Valor_Campo("USAR_PESQUISA2") = value
        End Set
    End Property

    Public Property USAR_PESQUISA3 As Boolean
        Get
            Return Valor_Campo_Tipado("USAR_PESQUISA3", Ambiente.Configuracao_Produto.USAR_PESQUISA3)
        End Get
        Set(value As Boolean)
            Valor_Campo("USAR_PESQUISA3") = value
        End Set
    End Property

    Public Property PESQUISA_1 As String
        Get
            Return Valor_Campo_Tipado("PESQUISA_1", Ambiente.Configuracao_Produto.PESQUISA_1)
        End Get
        Set(value As String)
            Valor_Campo("PESQUISA_1") = value
        End Set
    End Property

    Public Property PESQUISA_2 As String
        Get
            Return Valor_Campo_Tipado("PESQUISA_2", Ambiente.Configuracao_Produto.PESQUISA_2)
        End Get
        Set(value As String)
            Valor_Campo("PESQUISA_2") = value
        End Set
    End Property

    Public Property PESQUISA_3 As String
        Get
            Return Valor_Campo_Tipado("PESQUISA_3", Ambiente.Configuracao_Produto.PESQUISA_3)
        End Get
        Set(value As String)
            Valor_Campo("PESQUISA_3") = value
        End Set
    End Property

End Class
