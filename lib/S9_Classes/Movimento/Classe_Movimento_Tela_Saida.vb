''' <summary>
''' The routines the movement screens share on their movement: Desefetivar undoes what the movement effected.
''' </summary>
Public Class Classe_Movimento_Tela_Saida

    ''' <summary>
    ''' Undoes the movement's effect: its items stop counting in the stock and its financial part is marked not
    ''' effected, and the movement is written (nothing when it effected nothing). Tela is the screen that asked (the movement's own screen).
    ''' </summary>
    Public Shared Async Function Desefetivar(Controlador As Classe_Movimento, Tela As Object) As Task
        If Controlador Is Nothing OrElse Controlador.Linha Is Nothing OrElse Controlador.Linha.Ordem = 0 Then Exit Function
        If Not Controlador.Linha.Efetivado_Estoque.GetValueOrDefault() AndAlso Not Controlador.Linha.Efetivado_Financeiro Then Exit Function
        Controlador.Linha.Efetivado_Financeiro = False
        ' A failed write is told to the screen by the movement's Gravacao_Concluida.
        Await Controlador.Efetiva_Estoque(True, False)
    End Function

End Class
