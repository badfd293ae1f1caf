Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The settings of the transfers between branches, kept per branch: the exit operation of the
''' transfer, the entry operation the receiving branch uses, and whether a product may stand twice
''' in a transfer (and then be joined into one line). Salvar_Configuracoes checks and writes them;
''' Cancela_Alteracoes drops the changes.
''' </summary>
Public Class Classe_Saida_Tela_Transferencia_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Operacao_Saida As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao_Entrada As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem)), 0, "TRANSFERENCIA_ENTRE_FILIAIS", "", True)
        Carregar_Detalhes()
    End Sub

    Private Sub Carregar_Detalhes()
        For Each D In {New KeyValuePair(Of String, Detalhes_Sub_Tabela)("ORDEM_OPERACAO_SAIDA", Detalhe_Operacao_Saida), New KeyValuePair(Of String, Detalhes_Sub_Tabela)("ORDEM_OPERACAO_ENTRADA", Detalhe_Operacao_Entrada)}
            Dim Ordem = Valor_Campo_Tipado(D.Key, 0)
            If Ordem = 0 Then D.Value.Inicializar() Else D.Value.Valor_Salvar = Ordem
        Next
    End Sub

    ''' <summary>The exit operation of the transfers (0: none set).</summary>
    Public ReadOnly Property ORDEM_OPERACAO_SAIDA As Integer
        Get
            Return Valor_Campo_Tipado("ORDEM_OPERACAO_SAIDA", 0)
        End Get
    End Property

    ''' <summary>The entry operation of the receiving branch (0: none set).</summary>
    Public ReadOnly Property ORDEM_OPERACAO_ENTRADA As Integer
        Get
            Return Valor_Campo_Tipado("ORDEM_OPERACAO_ENTRADA", 0)
        End Get
    End Property

    ''' <summary>A product may be entered more than once in a transfer.</summary>
    Public Property PERMITIR_REPETIDOS As Boolean
        Get
            Return Valor_Campo_Tipado("PERMITIR_REPETIDOS", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("PERMITIR_REPETIDOS") = value
        End Set
    End Property

    ''' <summary>Repeated products are joined into one line (only with PERMITIR_REPETIDOS).</summary>
    Public Property UNIR_PRODUTOS As Boolean
        Get
            Return PERMITIR_REPETIDOS AndAlso Valor_Campo_Tipado("UNIR_PRODUTOS", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("UNIR_PRODUTOS") = value
        End Set
    End Property

    ''' <summary>Both operations are required; writes the settings.</summary>
    Public Sub Salvar_Configuracoes()
        Dim Saida = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Operacao_Saida)
        Dim Entrada = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Operacao_Entrada)
        If Saida = 0 Then Throw New Campo_Obrigatorio_Branco("Operação de Saída", "Informe a operação de saída da transferência.")
        If Entrada = 0 Then Throw New Campo_Obrigatorio_Branco("Operação de Entrada", "Informe a operação de entrada da transferência.")
        Valor_Campo("ORDEM_OPERACAO_SAIDA") = Saida
        Valor_Campo("ORDEM_OPERACAO_ENTRADA") = Entrada
        Gravar_Lista_Sync()
    End Sub

    ''' <summary>Drops the unsaved changes, the operations chosen included.</summary>
    Public Overrides Sub Cancela_Alteracoes()
        MyBase.Cancela_Alteracoes()
        Carregar_Detalhes()
    End Sub

End Class
