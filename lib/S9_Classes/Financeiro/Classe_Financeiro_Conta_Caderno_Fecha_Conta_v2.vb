Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The close of the customers' tab accounts (screen Tela_Conta_Caderno_Fecha_Conta): the branch, seller and customer
''' (Filtro, with the price table), the purchase period, the closing day (the screen's when no customer is chosen,
''' Data_Type_Fechamento 2; the customer's own otherwise, 1), and what the close makes: the receivables (Gerar_Receber,
''' due on Vencimento), their description, chart of accounts and kind, the exit of the bank account (Gerar_Saida) and
''' the exit operation. The chart of accounts, operation and bank account start from the settings (Configuracoes).
''' </summary>
Public Class Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public ReadOnly Property Filtro As New Classe_Financeiro_Conta_Caderno_Filtro_v2
    Public ReadOnly Property Configuracoes As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_Configuracoes

    Public ReadOnly Property Detalhe_Plano_Contas3 As New Detalhes_Sub_Tabela(Of Plano_Contas3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacoes As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        AddHandler Filtro.Detalhe_Cli_For.Valor_SalvarChanged, Sub() Envia_Propriedade_Alterada("Cliente_ID")
        Carregar_Configuracoes()
    End Sub

    Private _ComboBoxItens_Tabela_Preco As List(Of Tabelas_Preco)
    ''' <summary>The price tables to choose from, by name.</summary>
    Public ReadOnly Property ComboBoxItens_Tabela_Preco As List(Of Tabelas_Preco)
        Get
            If _ComboBoxItens_Tabela_Preco Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    _ComboBoxItens_Tabela_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
                End Using
            End If
            Return _ComboBoxItens_Tabela_Preco
        End Get
    End Property

    ''' <summary>The kinds of receivable the close may make.</summary>
    Public ReadOnly Property ComboBoxItensTipo_Parcelamento As Tipos_Conta() = {Tipos_Conta.Carteira, Tipos_Conta.Boleto, Tipos_Conta.Carne, Tipos_Conta.Cheque, Tipos_Conta.Duplicata}

    ''' <summary>The customer chosen (his Ordem), Nothing when none.</summary>
    Public ReadOnly Property Cliente_ID As Integer?
        Get
            Dim Ordem = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Filtro.Detalhe_Cli_For)
            Return If(Ordem = 0, Nothing, CType(Ordem, Integer?))
        End Get
    End Property

    Private _Data_Compras_De As Date?
    Public Property Data_Compras_De As Date?
        Get
            Return _Data_Compras_De
        End Get
        Set(value As Date?)
            SetProperty(_Data_Compras_De, value)
        End Set
    End Property

    Private _Data_Compras_Ate As Date?
    Public Property Data_Compras_Ate As Date?
        Get
            Return _Data_Compras_Ate
        End Get
        Set(value As Date?)
            SetProperty(_Data_Compras_Ate, value)
        End Set
    End Property

    Private _Dia_Fechamento_Conta As Integer?
    Public Property Dia_Fechamento_Conta As Integer?
        Get
            Return _Dia_Fechamento_Conta
        End Get
        Set(value As Integer?)
            SetProperty(_Dia_Fechamento_Conta, value)
        End Set
    End Property

    ''' <summary>1: the customer's own closing day; 2: the day chosen on the screen.</summary>
    Public Property Data_Type_Fechamento As Integer

    Private _Gerar_Receber As Boolean
    Public Property Gerar_Receber As Boolean
        Get
            Return _Gerar_Receber
        End Get
        Set(value As Boolean)
            SetProperty(_Gerar_Receber, value)
        End Set
    End Property

    Private _Vencimento As Date?
    Public Property Vencimento As Date?
        Get
            Return _Vencimento
        End Get
        Set(value As Date?)
            SetProperty(_Vencimento, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Tipo_Parcelamento As Tipos_Conta?
    Public Property Tipo_Parcelamento As Tipos_Conta?
        Get
            Return _Tipo_Parcelamento
        End Get
        Set(value As Tipos_Conta?)
            SetProperty(_Tipo_Parcelamento, value)
        End Set
    End Property

    Public Property Gerar_Saida As Boolean

    Public ReadOnly Property Plano3_Codigo As Object
        Get
            Return Detalhe_Plano_Contas3.Valor_Chave
        End Get
    End Property

    Public ReadOnly Property Conta_Bancaria As Object
        Get
            Return Detalhe_Conta_Bancaria.Valor_Chave
        End Get
    End Property

    Public ReadOnly Property Operacao_Codigo As Object
        Get
            Return Detalhe_Operacoes.Valor_Chave
        End Get
    End Property

    ''' <summary>Puts the chart of accounts, operation and bank account of the settings into the close.</summary>
    Public Sub Carregar_Configuracoes()
        Copiar(Configuracoes.Detalhe_Plano_Contas3, Detalhe_Plano_Contas3)
        Copiar(Configuracoes.Detalhe_Operacao_Saida, Detalhe_Operacoes)
        Copiar(Configuracoes.Detalhe_Conta_Bancaria, Detalhe_Conta_Bancaria)
    End Sub

    Private Shared Sub Copiar(De As Detalhes_Sub_Tabela, Para As Detalhes_Sub_Tabela)
        Para.Desabilita_Buscas = True
        Para.Valor_Salvar = De.Valor_Salvar
        Para.Valor_Chave = De.Valor_Chave
        Para.Valor_Detalhe = De.Valor_Detalhe
        Para.Desabilita_Buscas = False
    End Sub

    ''' <summary>Clears the filters and fields; the chart of accounts, operation and bank account go back to the settings'.</summary>
    Public Sub Limpar_Campos()
        Filtro.Limpar_Propriedades()
        Envia_Propriedade_Alterada("Cliente_ID")
        Data_Compras_De = Nothing
        Data_Compras_Ate = Nothing
        Dia_Fechamento_Conta = Nothing
        Gerar_Receber = False
        Vencimento = Nothing
        Descricao = Nothing
        Tipo_Parcelamento = Nothing
        Gerar_Saida = False
        Carregar_Configuracoes()
    End Sub

End Class
