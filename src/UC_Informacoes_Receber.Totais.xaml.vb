' Refreshes the totals boxes of the Receber view, each through its own call on
' Tela_Pai.Controlador. The three methods share one shape: make a dedicated wait indicator
' visible, await the controller, turn any exception into a medium dialog with its message on the
' parent screen's root, and collapse the indicator. Because the methods return Task rather than
' being Async Sub, callers can await a box until its indicator is hidden again.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes.Dialogo

Partial Public Class UC_Informacoes_Receber

    Private Async Function Atualizar_Total_Geral() As Task
        Espera_Total_Geral.Visibility = Windows.Visibility.Visible
        Try
            Await Tela_Pai.Controlador.Atualizar_Receber_Quadro_Totais()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", Windows.TextAlignment.Center, False, True, False)
        End Try
        ' Runs on both paths because the error is handled in the catch and not rethrown.
        Espera_Total_Geral.Visibility = Windows.Visibility.Collapsed
    End Function

    Private Async Function Atualizar_Totais_Situacoes() As Task
        Espera_Totais_Situacoes.Visibility = Windows.Visibility.Visible
        Try
            Await Tela_Pai.Controlador.Atualizar_Receber_Quadro_Totais_Situacoes()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", Windows.TextAlignment.Center, False, True, False)
        End Try
        Espera_Totais_Situacoes.Visibility = Windows.Visibility.Collapsed
    End Function

    Private Async Function Atualizar_Recebidas_Receber() As Task
        ' Each box owns a separate indicator, so this refresh leaves the other boxes' indicators
        ' untouched.
        Espera_Recebidas_Receber.Visibility = Windows.Visibility.Visible
        Try
            Await Tela_Pai.Controlador.Atualizar_Receber_Quadro_Recebidas_Receber()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", Windows.TextAlignment.Center, False, True, False)
        End Try
        Espera_Recebidas_Receber.Visibility = Windows.Visibility.Collapsed
    End Function

End Class
