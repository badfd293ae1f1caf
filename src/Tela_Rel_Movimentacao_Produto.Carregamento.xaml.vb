' Handles the screen's load event with a task that does no work, so loading finishes without
' fetching anything.
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Classe_Dados.Util.Log
Imports S9_Ambiente

Partial Public Class Tela_Rel_Movimentacao_Produto

    Private Function _Carregar() As Task Handles Me.Carregar_Tela

        Return Task.Run(Sub() Exit Sub)

    End Function

End Class
