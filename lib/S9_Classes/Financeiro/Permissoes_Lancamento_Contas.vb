''' <summary>
''' What the employee may do on the payables/receivables entry (screen Tela_Contas_Pagar_Receber_Lancamento):
''' delete an account, cancel a receivable.
''' </summary>
Public Class Permissoes_Lancamento_Contas
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_Contas_Pagar_Receber_Lancamento", Ordem_Funcionario, "FIN_LANC_PERM_APAGAR_CONTA", "FIN_LANC_PERM_CANCELAR_CONTA_REC")
    End Sub

    Public ReadOnly Property FIN_LANC_PERM_APAGAR_CONTA As Boolean
        Get
            Return Valor_Boolean("FIN_LANC_PERM_APAGAR_CONTA")
        End Get
    End Property

    Public ReadOnly Property FIN_LANC_PERM_CANCELAR_CONTA_REC As Boolean
        Get
            Return Valor_Boolean("FIN_LANC_PERM_CANCELAR_CONTA_REC")
        End Get
    End Property

End Class
