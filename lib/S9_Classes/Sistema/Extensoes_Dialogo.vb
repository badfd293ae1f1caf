Imports System.Runtime.CompilerServices
Imports System.Windows

Namespace Extensoes

    ''' <summary>Extensions the screens call on their containers.</summary>
    Public Module Extensoes_Dialogo

        ''' <summary>
        ''' Shows the dialog over the screen (Tela_Raiz, with Tela_Em_Si disabled meanwhile) and completes with the
        ''' button chosen.
        ''' </summary>
        <Extension>
        Public Async Function Dialogo(Tela_Raiz As Controls.Grid, Tela_Em_Si As UIElement, Titulo As String, Mensagem As String,
                                      Botoes As S9_Com_Dialogo.Botoes_Dialogo) As Task(Of S9_Com_Dialogo.Botao_Dialogo_Escolhido)
            Dim Estilo = If(Botoes = S9_Com_Dialogo.Botoes_Dialogo.Sim_Nao, S9_Funcoes.Dialogo.Botoes.Sim_Nao, S9_Funcoes.Dialogo.Botoes.Ok)
            Dim Resposta = Await S9_Funcoes.Dialogo.ShowAsync(Tela_Em_Si, Tela_Raiz, Titulo, Mensagem, Estilo)
            Select Case If(Resposta Is Nothing, "", Resposta.Botao_Clicado).ToUpperInvariant()
                Case "SIM"
                    Return S9_Com_Dialogo.Botao_Dialogo_Escolhido.Sim
                Case "NÃO", "NAO"
                    Return S9_Com_Dialogo.Botao_Dialogo_Escolhido.Nao
                Case "OK"
                    Return S9_Com_Dialogo.Botao_Dialogo_Escolhido.Ok
                Case Else
                    Return S9_Com_Dialogo.Botao_Dialogo_Escolhido.Nenhum
            End Select
        End Function

    End Module

End Namespace
