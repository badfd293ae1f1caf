''' <summary>What the employee may do on the collection steps configuration (screen Tela_Passos_De_Cobranca).</summary>
Public Class Permissoes_Passos_Cobranca
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_Passos_De_Cobranca", Ordem_Funcionario, "PODE_ALTERAR_PASSO_EM_ANDAMENTO")
    End Sub

    ''' <summary>May change the steps of a group (accounts may be in collection on them).</summary>
    Public ReadOnly Property PODE_ALTERAR_PASSO_EM_ANDAMENTO As Boolean
        Get
            Return Valor_Boolean("PODE_ALTERAR_PASSO_EM_ANDAMENTO")
        End Get
    End Property

End Class
