''' <summary>
''' What the employee may do in the customer/supplier register (screen Tela_Cli_For): the tabs it sees
''' (ABA_*), changing a code or a seller, and the contacts made.
''' </summary>
Public Class Classe_Cli_For_Permissoes
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_Cli_For", Ordem_Funcionario)
    End Sub

    Public ReadOnly Property ABA_ADICIONAIS As Boolean
        Get
            Return Valor_Boolean("ABA_ADICIONAIS")
        End Get
    End Property

    Public ReadOnly Property ABA_COBRANCA As Boolean
        Get
            Return Valor_Boolean("ABA_COBRANCA")
        End Get
    End Property

    Public ReadOnly Property ABA_CREDITO As Boolean
        Get
            Return Valor_Boolean("ABA_CREDITO")
        End Get
    End Property

    Public ReadOnly Property ABA_EFETUADOS As Boolean
        Get
            Return Valor_Boolean("ABA_EFETUADOS")
        End Get
    End Property

    Public ReadOnly Property ABA_EMPRESARIAL As Boolean
        Get
            Return Valor_Boolean("ABA_EMPRESARIAL")
        End Get
    End Property

    Public ReadOnly Property ABA_ENTREGA As Boolean
        Get
            Return Valor_Boolean("ABA_ENTREGA")
        End Get
    End Property

    Public ReadOnly Property ABA_MALA_DIRETA As Boolean
        Get
            Return Valor_Boolean("ABA_MALA_DIRETA")
        End Get
    End Property

    Public ReadOnly Property ABA_NFE_CAD_CLI_FOR As Boolean
        Get
            Return Valor_Boolean("ABA_NFE_CAD_CLI_FOR")
        End Get
    End Property

    Public ReadOnly Property ABA_SAIDA As Boolean
        Get
            Return Valor_Boolean("ABA_SAIDA")
        End Get
    End Property

    Public ReadOnly Property ABA_VENDEDORES As Boolean
        Get
            Return Valor_Boolean("ABA_VENDEDORES")
        End Get
    End Property

    Public ReadOnly Property PODE_ALTERAR_CODIGO As Boolean
        Get
            Return Valor_Boolean("PODE_ALTERAR_CODIGO")
        End Get
    End Property

    Public ReadOnly Property ALTERAR_VENDEDOR As Boolean
        Get
            Return Valor_Boolean("ALTERAR_VENDEDOR")
        End Get
    End Property

    Public ReadOnly Property INCLUIR_CONTATO_EFETUADO As Boolean
        Get
            Return Valor_Boolean("INCLUIR_CONTATO_EFETUADO")
        End Get
    End Property

    Public ReadOnly Property ALTERAR_CONTATO_EFETUADO As Boolean
        Get
            Return Valor_Boolean("ALTERAR_CONTATO_EFETUADO")
        End Get
    End Property

    Public ReadOnly Property EXCLUIR_CONTATO_EFETUADO As Boolean
        Get
            Return Valor_Boolean("EXCLUIR_CONTATO_EFETUADO")
        End Get
    End Property

    ''' <summary>The sections of the information screen (Tela_Informacoes) the employee may see.</summary>
    Public ReadOnly Property CLI_FOR_INFO_VER_CONTA_CLIENTE As Boolean
        Get
            Return Valor_Boolean("CLI_FOR_INFO_VER_CONTA_CLIENTE")
        End Get
    End Property

    Public ReadOnly Property CLI_FOR_INFO_VER_CONTATOS As Boolean
        Get
            Return Valor_Boolean("CLI_FOR_INFO_VER_CONTATOS")
        End Get
    End Property

    Public ReadOnly Property CLI_FOR_INFO_VER_CONTAS_PAGAR As Boolean
        Get
            Return Valor_Boolean("CLI_FOR_INFO_VER_CONTAS_PAGAR")
        End Get
    End Property

    Public ReadOnly Property CLI_FOR_INFO_VER_CONTAS_RECEBER As Boolean
        Get
            Return Valor_Boolean("CLI_FOR_INFO_VER_CONTAS_RECEBER")
        End Get
    End Property

    Public ReadOnly Property CLI_FOR_INFO_VER_CREDITO As Boolean
        Get
            Return Valor_Boolean("CLI_FOR_INFO_VER_CREDITO")
        End Get
    End Property

    Public ReadOnly Property CLI_FOR_INFO_VER_OS As Boolean
        Get
            Return Valor_Boolean("CLI_FOR_INFO_VER_OS")
        End Get
    End Property

    Public ReadOnly Property CLI_FOR_INFO_VER_VENDAS As Boolean
        Get
            Return Valor_Boolean("CLI_FOR_INFO_VER_VENDAS")
        End Get
    End Property

End Class
