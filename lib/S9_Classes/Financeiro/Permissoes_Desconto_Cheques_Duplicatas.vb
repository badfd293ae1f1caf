''' <summary>
''' How the employee may take the discount of invoices and cheques at a bank (screen
''' Tela_Financeiro_Minha_Lista_Desconto_Cheques_Duplicatas): into a bank account.
''' </summary>
Public Class Permissoes_Desconto_Cheques_Duplicatas
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_Financeiro_Minha_Lista_Desconto_Cheques_Duplicatas", Ordem_Funcionario, "PERMITE_CONTA_BANCARIA")
    End Sub

    Public ReadOnly Property PERMITE_CONTA_BANCARIA As Boolean
        Get
            Return Valor_Boolean("PERMITE_CONTA_BANCARIA")
        End Get
    End Property

End Class
