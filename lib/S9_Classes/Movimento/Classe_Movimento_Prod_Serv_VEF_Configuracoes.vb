Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of the future-delivery screen, kept per branch (ENTREGA_FUTURA): the exit operation of the deliveries
''' (kind EVF) and the entry operation of the cancellations (kind CVE), chosen through Detalhe_Operacao_Saida /
''' Detalhe_Operacao_Entrada, and whether the grid shows the customer's address complement. Salvar_Configuracoes takes
''' the operations chosen and writes them; Cancela_Alteracoes drops the changes.
''' </summary>
Public Class Classe_Movimento_Prod_Serv_VEF_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Operacao_Entrada As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao_Saida As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia), 0, "ENTREGA_FUTURA", "", True)
    End Sub

    ''' <summary>The entry operation of the cancellations (0: none set).</summary>
    Public Property OPERACAO_PADRAO_ENTRADA As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    ''' <summary>The exit operation of the deliveries (0: none set).</summary>
    Public Property OPERACAO_PADRAO_SAIDA As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    ''' <summary>The grid shows the customer's address complement.</summary>
    Public Property MOSTRAR_COLUNA_COMPLEMENTO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Takes the operations chosen into the settings and writes them.</summary>
    Public Sub Salvar_Configuracoes()
        OPERACAO_PADRAO_ENTRADA = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Operacao_Entrada)
        OPERACAO_PADRAO_SAIDA = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Operacao_Saida)
        Gravar_Lista_Sync()
    End Sub

End Class
