''' <summary>
''' What the employee may do on the cash register movement (screen Tela_Caixa_Movimento_v2, permissions of
''' Tela_Mov_Caixa): add (_AD) or take out (_RM) money, vouchers, cheques and card slips.
''' </summary>
Public Class Permissoes_Movimento_Caixa
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_Mov_Caixa", Ordem_Funcionario)
    End Sub

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_DINHEIRO_AD As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_DINHEIRO_AD")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_DINHEIRO_RM As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_DINHEIRO_RM")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_VALE_AD As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_VALE_AD")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_VALE_RM As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_VALE_RM")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_CHEQUE_A_VISTA_AD As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_CHEQUE_A_VISTA_AD")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_CHEQUE_A_VISTA_RM As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_CHEQUE_A_VISTA_RM")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_CHEQUE_PRE_AD As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_CHEQUE_PRE_AD")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_CHEQUE_PRE_RM As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_CHEQUE_PRE_RM")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_CARTAO_DEBITO_AD As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_CARTAO_DEBITO_AD")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_CARTAO_DEBITO_RM As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_CARTAO_DEBITO_RM")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_CARTAO_CREDITO_AD As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_CARTAO_CREDITO_AD")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_CARTAO_CREDITO_RM As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_CARTAO_CREDITO_RM")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_CARTAO_CONVENIO_AD As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_CARTAO_CONVENIO_AD")
        End Get
    End Property

    Public ReadOnly Property FIN_MOVIMENTO_CAIXA_CARTAO_CONVENIO_RM As Boolean
        Get
            Return Valor_Boolean("FIN_MOVIMENTO_CAIXA_CARTAO_CONVENIO_RM")
        End Get
    End Property

End Class
