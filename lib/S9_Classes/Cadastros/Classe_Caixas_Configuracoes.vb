Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of the cash-register register kept for the branch (screen Tela_Caixas_Configuracoes): the withdrawal
''' limit and the minimum value left in a register, whether the supervisor is told of withdrawals, the supervisor and the
''' register withdrawals go to. Gravar writes them.
''' </summary>
Public Class Classe_Caixas_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Const Nome_Tela As String = "CONFIGURACOES_CAIXAS"

    Public ReadOnly Property Detalhe_Supervisor As New Detalhes_Sub_Tabela(Of Funcionarios, Caixas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas, Caixas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia), 0, Nome_Tela, "", True)
        If ORDEM_SUPERVISOR <> 0 Then Detalhe_Supervisor.Valor_Salvar = ORDEM_SUPERVISOR
        If ORDEM_CAIXA_SANGRIA <> 0 Then Detalhe_Caixa.Valor_Salvar = ORDEM_CAIXA_SANGRIA
    End Sub

    ''' <summary>The value above which a withdrawal is asked of the register.</summary>
    Public Property VALOR_LIMITE_RETIRADA As Decimal
        Get
            Return Ler(0D)
        End Get
        Set(value As Decimal)
            Gravar(value)
        End Set
    End Property

    ''' <summary>The value a withdrawal leaves in the register.</summary>
    Public Property VALOR_MINIMO As Decimal
        Get
            Return Ler(0D)
        End Get
        Set(value As Decimal)
            Gravar(value)
        End Set
    End Property

    ''' <summary>The supervisor (Detalhe_Supervisor) is told of the withdrawals.</summary>
    Public Property ENVIA_SUPERVISOR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property ORDEM_SUPERVISOR As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    Public Property ORDEM_CAIXA_SANGRIA As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Writes the settings with the supervisor and the register chosen.</summary>
    Public Overloads Sub Gravar()
        ORDEM_SUPERVISOR = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Supervisor)
        ORDEM_CAIXA_SANGRIA = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Caixa)
        Gravar_Lista_Sync()
    End Sub

End Class
