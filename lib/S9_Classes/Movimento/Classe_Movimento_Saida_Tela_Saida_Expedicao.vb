Imports System.Threading.Tasks

''' <summary>
''' The sales search of the expedition screen: a controller of exit movements used to search and
''' read them (the screen sets its filters: stock effected, undone ones left out); it also holds the
''' sale being checked out (Carregar_Movimento_Completo) and gives up its stock (Desefetiva_Estoque).
''' </summary>
Public Class Classe_Movimento_Saida_Tela_Saida_Expedicao
    Inherits Classe_Movimento_Saida_Tela_Saida

    Public Sub New()
        MyBase.New(True)
    End Sub

    ''' <summary>Reads the sale of number Sequencia of the current branch with its items (a new blank sale when none is found).</summary>
    Public Function Carregar_Movimento_Completo(Sequencia As Integer) As Task
        Return Task.Run(Sub()
                            If Not Acha1(Sequencia, True, True) Then Nova_Linha()
                        End Sub)
    End Function

    ''' <summary>Undoes the sale's effect on stock (the expedition is given up; the sale must be confirmed again on the exit screen).</summary>
    Public Sub Desefetiva_Estoque()
        ' Run apart from the screen's thread, so the writing's continuations do not wait for it.
        Task.Run(Function() Desefetivar_Movimento(False)).GetAwaiter().GetResult()
    End Sub

End Class
