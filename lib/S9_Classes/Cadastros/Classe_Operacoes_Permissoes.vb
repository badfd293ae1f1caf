''' <summary>
''' What the employee may do in the operations register (screen Tela_Operacoes): change the code
''' of an entry or exit operation, and open the settings of the entry operations.
''' </summary>
Public Class Classe_Operacoes_Permissoes
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Tela_Operacoes", Ordem_Funcionario)
    End Sub

    Public ReadOnly Property OPERACOES_ENTRADA_PODE_ALTERAR_CODIGO As Boolean
        Get
            Return Valor_Boolean("OPERACOES_ENTRADA_PODE_ALTERAR_CODIGO")
        End Get
    End Property

    Public ReadOnly Property OPERACOES_SAIDA_PODE_ALTERAR_CODIGO As Boolean
        Get
            Return Valor_Boolean("OPERACOES_SAIDA_PODE_ALTERAR_CODIGO")
        End Get
    End Property

    Public ReadOnly Property OPERACOES_ENTRADA_ABRIR_CONFIGURACOES As Boolean
        Get
            Return Valor_Boolean("OPERACOES_ENTRADA_ABRIR_CONFIGURACOES")
        End Get
    End Property

End Class
