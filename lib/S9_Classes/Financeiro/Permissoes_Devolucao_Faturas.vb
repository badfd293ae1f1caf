''' <summary>
''' How the employee may pay the bank back on the return of discounted or custodied titles and cheques (screen
''' Tela_Financeiro_Minha_Lista_Devolucao_Descontados): in installments, with the company's cheque, the company's
''' credit, a customer's cheque, a debit in a bank account.
''' </summary>
Public Class Permissoes_Devolucao_Faturas
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_Financeiro_Minha_Lista_Devolucao_Descontados", Ordem_Funcionario, "FIN_DEVOLUCAO_FATURAS_PAGAR_PARCELADO",
                   "FIN_DEVOLUCAO_FATURAS_PAGAR_CHEQUE_EMPRESA", "FIN_DEVOLUCAO_FATURAS_PAGAR_CREDITO_EMPRESA",
                   "FIN_DEVOLUCAO_FATURAS_PAGAR_CHEQUE_CLIENTE", "FIN_DEVOLUCAO_FATURAS_PAGAR_DEBITO_CONTA")
    End Sub

    Public ReadOnly Property FIN_DEVOLUCAO_FATURAS_PAGAR_PARCELADO As Boolean
        Get
            Return Valor_Boolean("FIN_DEVOLUCAO_FATURAS_PAGAR_PARCELADO")
        End Get
    End Property

    Public ReadOnly Property FIN_DEVOLUCAO_FATURAS_PAGAR_CHEQUE_EMPRESA As Boolean
        Get
            Return Valor_Boolean("FIN_DEVOLUCAO_FATURAS_PAGAR_CHEQUE_EMPRESA")
        End Get
    End Property

    Public ReadOnly Property FIN_DEVOLUCAO_FATURAS_PAGAR_CREDITO_EMPRESA As Boolean
        Get
            Return Valor_Boolean("FIN_DEVOLUCAO_FATURAS_PAGAR_CREDITO_EMPRESA")
        End Get
    End Property

    Public ReadOnly Property FIN_DEVOLUCAO_FATURAS_PAGAR_CHEQUE_CLIENTE As Boolean
        Get
            Return Valor_Boolean("FIN_DEVOLUCAO_FATURAS_PAGAR_CHEQUE_CLIENTE")
        End Get
    End Property

    Public ReadOnly Property FIN_DEVOLUCAO_FATURAS_PAGAR_DEBITO_CONTA As Boolean
        Get
            Return Valor_Boolean("FIN_DEVOLUCAO_FATURAS_PAGAR_DEBITO_CONTA")
        End Get
    End Property

End Class
