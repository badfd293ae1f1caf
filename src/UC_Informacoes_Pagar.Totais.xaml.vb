' Refreshes the totals boxes of the Pagar view, handing each box to its own controller method on
' the parent screen. Each of the three methods follows the same pattern: show its own wait
' indicator, await the controller, report any exception message in a medium dialog on the parent's
' root, then collapse the indicator. Because each box has a separate indicator, one refresh does
' not hide another's progress.
#Region "Imports"
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Funcoes.Dialogo

#End Region

Partial Public Class UC_Informacoes_Pagar

    ''' <summary>
    ''' Returning Task lets a caller await until this box's indicator is hidden again.
    ''' </summary>
    Private Async Function Atualizar_Total_Geral() As Task
        Espera_Total_Geral.Visibility = Windows.Visibility.Visible
        Try
            Await Tela_Pai.Controlador.Atualizar_Pagar_Quadro_Totais()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", Windows.TextAlignment.Center, False, True, False)
        End Try
        ' Reached after either success or a shown error, since the catch does not rethrow.
        Espera_Total_Geral.Visibility = Windows.Visibility.Collapsed
    End Function

    Private Async Function Atualizar_Totais_Situacoes() As Task
        Espera_Totais_Situacoes.Visibility = Windows.Visibility.Visible
        Try
            Await Tela_Pai.Controlador.Atualizar_Pagar_Quadro_Totais_Situacoes()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", Windows.TextAlignment.Center, False, True, False)
        End Try
        Espera_Totais_Situacoes.Visibility = Windows.Visibility.Collapsed
    End Function

    Private Async Function Atualizar_Pagas_Pagar() As Task
        Espera_Totais_Pagas_Pagar.Visibility = Windows.Visibility.Visible
        Try
            Await Tela_Pai.Controlador.Atualizar_Pagar_Quadro_Pagar_Pagas()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", Windows.TextAlignment.Center, False, True, False)
        End Try
        Espera_Totais_Pagas_Pagar.Visibility = Windows.Visibility.Collapsed
    End Function

End Class
