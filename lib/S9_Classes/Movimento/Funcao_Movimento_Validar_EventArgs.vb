''' <summary>
''' A function of the movement screen that asks for an employee's password: Funcao_Especifica tells
''' whether the employee of the key may release it; the release screen gives back his key.
''' </summary>
Public Class Funcao_Movimento_Validar_EventArgs
    Inherits Movimento_Validar_EventArgs

    Public Property Funcao_Especifica As Func(Of Integer, Boolean)
    Public Property Ordem_Funcionario_Substituir As Integer
    Public Property Ordem_Funcionario_Substituir_Permissoes As Integer

    ''' <summary>Whether an employee released the function.</summary>
    Public ReadOnly Property Liberado As Boolean
        Get
            Return Not Cancelar AndAlso (Ordem_Funcionario_Substituir <> 0 OrElse Ordem_Funcionario_Substituir_Permissoes <> 0)
        End Get
    End Property

End Class
