Imports S9_Classe_Dados

''' <summary>
''' An employee lacks a permission of the movement screen (Permissao_Especifica): the release screen
''' lets another employee who has it release it, giving back his permission (Nova_Permissao) and, unless
''' Nao_Substituir_Permissao, his key (Ordem_Funcionario_Substituir_Permissoes).
''' </summary>
Public Class Permissoes_Movimento_Validar_EventArgs
    Inherits Movimento_Validar_EventArgs

    Public Property Permissao_Especifica As String
    ''' <summary>A superuser releases without holding the permission himself.</summary>
    Public Property Permitir_Diretamente_SuperUsuario As Boolean = True
    ''' <summary>The release screen offers releasing the whole sale.</summary>
    Public Property Exibir_Libera_Venda As Boolean
    ''' <summary>The releasing employee's permissions do not replace the current ones.</summary>
    Public Property Nao_Substituir_Permissao As Boolean
    Public Property Ordem_Funcionario_Substituir_Permissoes As Integer
    Public Property Nova_Permissao As Funcionarios_Conf

    ''' <summary>Whether an employee released the permission.</summary>
    Public ReadOnly Property Liberado As Boolean
        Get
            Return Not Cancelar AndAlso (Nova_Permissao IsNot Nothing OrElse Ordem_Funcionario_Substituir_Permissoes <> 0)
        End Get
    End Property

End Class
