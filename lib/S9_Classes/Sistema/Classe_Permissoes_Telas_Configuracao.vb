Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Whether the user logged in may open the configuration of each screen (its settings screen, its search's
''' settings) or use its restricted setting action. Each property is the permission of that ID among the user's
''' permissions of the group "Telas_Configuracao" (Permissoes); a superuser may open them all. Read at the moment
''' of asking, so a change of user or of permissions holds at once.
''' </summary>
Public Class Classe_Permissoes_Telas_Configuracao

    Public Const Tela As String = "Telas_Configuracao"

    Private Shared Function Permite(ID As String) As Boolean
        Dim Usuario As Funcionarios = TryCast(Ambiente.Usuario_Atual.Instancia, Funcionarios)
        If Usuario Is Nothing Then Return False
        If Usuario.Superusuario Then Return True
        Return New Permissoes(Tela, Usuario.Ordem, ID).Valor_Boolean(ID)
    End Function

    Public Shared ReadOnly Property BAIXA_DUPLICATAS_CHEQUES_BUSCA As Boolean
        Get
            Return Permite(NameOf(BAIXA_DUPLICATAS_CHEQUES_BUSCA))
        End Get
    End Property

    Public Shared ReadOnly Property BUSCA_PROD_SERV_2 As Boolean
        Get
            Return Permite(NameOf(BUSCA_PROD_SERV_2))
        End Get
    End Property

    Public Shared ReadOnly Property CADASTRO_CAIXAS As Boolean
        Get
            Return Permite(NameOf(CADASTRO_CAIXAS))
        End Get
    End Property

    Public Shared ReadOnly Property CADASTRO_CLI_FOR As Boolean
        Get
            Return Permite(NameOf(CADASTRO_CLI_FOR))
        End Get
    End Property

    Public Shared ReadOnly Property CADASTRO_CONTAS_BANCARIAS As Boolean
        Get
            Return Permite(NameOf(CADASTRO_CONTAS_BANCARIAS))
        End Get
    End Property

    Public Shared ReadOnly Property CADASTRO_PROD_SERV As Boolean
        Get
            Return Permite(NameOf(CADASTRO_PROD_SERV))
        End Get
    End Property

    Public Shared ReadOnly Property CONSULTA_PRODUTOS_1_CONF As Boolean
        Get
            Return Permite(NameOf(CONSULTA_PRODUTOS_1_CONF))
        End Get
    End Property

    Public Shared ReadOnly Property DESCONECTAR_USUARIOS_ATIVOS As Boolean
        Get
            Return Permite(NameOf(DESCONECTAR_USUARIOS_ATIVOS))
        End Get
    End Property

    Public Shared ReadOnly Property DESCONTO_DUPLICATAS_CHEQUES As Boolean
        Get
            Return Permite(NameOf(DESCONTO_DUPLICATAS_CHEQUES))
        End Get
    End Property

    Public Shared ReadOnly Property DEVOLUCAO_CHEQUES As Boolean
        Get
            Return Permite(NameOf(DEVOLUCAO_CHEQUES))
        End Get
    End Property

    Public Shared ReadOnly Property DEVOLUCAO_CHEQUES_BUSCA As Boolean
        Get
            Return Permite(NameOf(DEVOLUCAO_CHEQUES_BUSCA))
        End Get
    End Property

    Public Shared ReadOnly Property DEVOLUCAO_DUPLICATAS_CHEQUES As Boolean
        Get
            Return Permite(NameOf(DEVOLUCAO_DUPLICATAS_CHEQUES))
        End Get
    End Property

    Public Shared ReadOnly Property ENCOMENDAS As Boolean
        Get
            Return Permite(NameOf(ENCOMENDAS))
        End Get
    End Property

    Public Shared ReadOnly Property ENTRADAS As Boolean
        Get
            Return Permite(NameOf(ENTRADAS))
        End Get
    End Property

    Public Shared ReadOnly Property EXPEDICAO As Boolean
        Get
            Return Permite(NameOf(EXPEDICAO))
        End Get
    End Property

    Public Shared ReadOnly Property FECHAMENTO_CONTA_CLIENTE As Boolean
        Get
            Return Permite(NameOf(FECHAMENTO_CONTA_CLIENTE))
        End Get
    End Property

    Public Shared ReadOnly Property FRACIONAMENTO_PRODUTOS As Boolean
        Get
            Return Permite(NameOf(FRACIONAMENTO_PRODUTOS))
        End Get
    End Property

    Public Shared ReadOnly Property LANCAMENTO_CONTAS_RECEBER As Boolean
        Get
            Return Permite(NameOf(LANCAMENTO_CONTAS_RECEBER))
        End Get
    End Property

    Public Shared ReadOnly Property LANCAMENTO_CONTA_A_PAGAR As Boolean
        Get
            Return Permite(NameOf(LANCAMENTO_CONTA_A_PAGAR))
        End Get
    End Property

    Public Shared ReadOnly Property LANCAMENTO_ORDEM_SERVICO As Boolean
        Get
            Return Permite(NameOf(LANCAMENTO_ORDEM_SERVICO))
        End Get
    End Property

    Public Shared ReadOnly Property LANCAMENTO_ORDEM_SERVICO_2 As Boolean
        Get
            Return Permite(NameOf(LANCAMENTO_ORDEM_SERVICO_2))
        End Get
    End Property

    Public Shared ReadOnly Property MANUTENCAO_CONTAS_RECEBER As Boolean
        Get
            Return Permite(NameOf(MANUTENCAO_CONTAS_RECEBER))
        End Get
    End Property

    Public Shared ReadOnly Property MANUTENCAO_CONTA_CLIENTE As Boolean
        Get
            Return Permite(NameOf(MANUTENCAO_CONTA_CLIENTE))
        End Get
    End Property

    Public Shared ReadOnly Property MANUTENCAO_ORDEM_SERVICO As Boolean
        Get
            Return Permite(NameOf(MANUTENCAO_ORDEM_SERVICO))
        End Get
    End Property

    Public Shared ReadOnly Property PEDIDO_COMPRA As Boolean
        Get
            Return Permite(NameOf(PEDIDO_COMPRA))
        End Get
    End Property

    Public Shared ReadOnly Property RECEBIMENTO_AVULSO As Boolean
        Get
            Return Permite(NameOf(RECEBIMENTO_AVULSO))
        End Get
    End Property

    Public Shared ReadOnly Property REMARCACAO_PRECO As Boolean
        Get
            Return Permite(NameOf(REMARCACAO_PRECO))
        End Get
    End Property

    Public Shared ReadOnly Property SAIDAS_NFE As Boolean
        Get
            Return Permite(NameOf(SAIDAS_NFE))
        End Get
    End Property

    Public Shared ReadOnly Property TRANSFERENCIA As Boolean
        Get
            Return Permite(NameOf(TRANSFERENCIA))
        End Get
    End Property

    Public Shared ReadOnly Property VALES_FUNCIONARIOS As Boolean
        Get
            Return Permite(NameOf(VALES_FUNCIONARIOS))
        End Get
    End Property

    Public Shared ReadOnly Property VENDAS_SAIDAS As Boolean
        Get
            Return Permite(NameOf(VENDAS_SAIDAS))
        End Get
    End Property

    Public Shared ReadOnly Property VENDA_ENTREGA_FUTURA As Boolean
        Get
            Return Permite(NameOf(VENDA_ENTREGA_FUTURA))
        End Get
    End Property

End Class
