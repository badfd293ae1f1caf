Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settings of the service order screens, kept as those of the sale screens under the service
''' screen's name, with the order's own: the price tables of services and parts, which details are
''' searched, zero-priced services, scheduling, debts of the customer, the exit made on closing.
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico_Configuracoes
    Inherits Classe_Configuracoes_Tela_Saida

    Public Sub New()
        MyBase.New(Enumerador.Movimento.Telas.Telas_Movimento.Saida_Servico)
    End Sub

    ''' <summary>Writes the changed settings (at once, whether or not the caller waits: Aguardar).</summary>
    Public Overridable Sub Salvar_Configuracoes(Optional Aguardar As Boolean = True)
        Gravar()
    End Sub

    Public Property DETALHE_1_FAZER_BUSCA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property DETALHE_2_FAZER_BUSCA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property DETALHE_3_FAZER_BUSCA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property DETALHE_4_FAZER_BUSCA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property DETALHE_5_FAZER_BUSCA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property DETALHE_6_FAZER_BUSCA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property DETALHE_7_FAZER_BUSCA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property DETALHE_8_FAZER_BUSCA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITE_PRECO_ZERO_SERVICO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITE_ALTERAR_PRECO_UNITARIO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property EXIBIR_INFORMACAO_CLIENTE_COM_DEBITO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VERIFICAR_ESTOQUE_ANTES_LANCAR_BAIXAR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITE_ALTERAR_TABELA_PRECO_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITE_AGENDAMENTO_OS As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_PERMITE_EMISSAO_OS_CLIENTE_COM_DEBITO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CRIAR_SAIDA_AO_FECHAR_OS As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TABELA_PRECO_PADRAO_SERVICO_OS As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TABELA_PRECO_PADRAO_PRODUTO_OS As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ORDEM_GRUPO_FUNCIONARIO_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property
    Private _Lista_Tabelas_Preco As List(Of Tabelas_Preco)

    ''' <summary>The price tables (by name) the default tables of the order's products and services are chosen from.</summary>
    Public ReadOnly Property Lista_Tabelas_Preco As List(Of Tabelas_Preco)
        Get
            If _Lista_Tabelas_Preco Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Lista_Tabelas_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
                End Using
            End If
            Return _Lista_Tabelas_Preco
        End Get
    End Property

End Class
