Imports System.Windows

Namespace Processos

    ''' <summary>A job of a screen run on another thread behind a wait overlay over the screen.</summary>
    Public Class Processo

        ''' <summary>
        ''' Runs Acao on another thread behind a wait overlay over Dono with the message (and the second line
        ''' Mensagem_Auxiliar); a failure is shown in a dialog over Dono, or thrown to the caller when Relancar_Erro.
        ''' </summary>
        Public Shared Async Function Fazer_Processo_Com_Prossecor_Window(Acao As Action, Mensagem As String, Mensagem_Auxiliar As String, Dono As UIElement,
                                                                        Optional Relancar_Erro As Boolean = False) As Task
            Dim Espera = Espera_Circular.Mostrar(Dono, True, Mensagem, Mensagem_Auxiliar)
            Dim Erro As Exception = Nothing
            Try
                Await Task.Run(Acao)
            Catch ex As Exception
                Erro = ex
            Finally
                Espera.Ocultar(200)
            End Try
            If Erro Is Nothing Then Exit Function
            If Relancar_Erro Then Throw Erro
            Dialogo.Exibir(Dono, Nothing, "Atenção", Erro.Message)
        End Function

    End Class

End Namespace
