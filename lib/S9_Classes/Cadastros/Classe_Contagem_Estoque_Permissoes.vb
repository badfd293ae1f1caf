''' <summary>What the employee may do in the stock count (screen Tela_Contagem_Estoque).</summary>
Public Class Classe_Contagem_Estoque_Permissoes
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_Contagem_Estoque", Ordem_Funcionario)
    End Sub

    ''' <summary>Whether the employee may put 0 in the items not typed.</summary>
    Public ReadOnly Property CONTAGEM_ESTOQUE_PODE_COLOCAR_ZERO As Boolean
        Get
            Return Valor_Boolean("CONTAGEM_ESTOQUE_PODE_COLOCAR_ZERO")
        End Get
    End Property

    ''' <summary>Whether the employee may print the count's reports.</summary>
    Public ReadOnly Property CONTAGEM_ESTOQUE_PODE_EMITIR_RELATORIOS As Boolean
        Get
            Return Valor_Boolean("CONTAGEM_ESTOQUE_PODE_EMITIR_RELATORIOS")
        End Get
    End Property

End Class
