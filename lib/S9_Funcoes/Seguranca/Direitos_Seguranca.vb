Namespace Seguranca
    ''' <summary>
    ''' The rights an employee's security entry gives on one screen: include (Gravar), change (Alterar) and delete
    ''' (Apagar). A screen without an entry is not restricted for the employee; a screen with one allows each action
    ''' only when its right is marked, and allows opening it (and its other functions) when any right is marked.
    ''' </summary>
    Public Class Direitos_Seguranca

        Public Property Gravar As Boolean
        Public Property Alterar As Boolean
        Public Property Apagar As Boolean

        ''' <summary>Whether the function is allowed; Direitos is Nothing when the screen has no entry for the employee.</summary>
        Public Shared Function Permite(Direitos As Direitos_Seguranca, Funcao As Classe_Segurancas.Tipo_Funcao) As Boolean
            If Direitos Is Nothing Then Return True
            Select Case Acao_Da_Funcao(Funcao)
                Case Classe_Segurancas.Tipo_Funcao.Incluir
                    Return Direitos.Gravar
                Case Classe_Segurancas.Tipo_Funcao.Alterar
                    Return Direitos.Alterar
                Case Classe_Segurancas.Tipo_Funcao.Excluir
                    Return Direitos.Apagar
                Case Else
                    Return Direitos.Gravar OrElse Direitos.Alterar OrElse Direitos.Apagar
            End Select
        End Function

        ''' <summary>The basic action of a function: Acessar, Incluir, Alterar or Excluir (the others are their synonyms).</summary>
        Public Shared Function Acao_Da_Funcao(Funcao As Classe_Segurancas.Tipo_Funcao) As Classe_Segurancas.Tipo_Funcao
            Dim Valor As Integer = CInt(Funcao)
            If Valor < 0 OrElse Valor > 3 Then Return Classe_Segurancas.Tipo_Funcao.Acessar
            Return CType(Valor, Classe_Segurancas.Tipo_Funcao)
        End Function

    End Class
End Namespace
