' Prints the completed and not-completed service order report. It shows a wait animation, awaits
' the controller's service order search, logs the print with the selected type, prints and hides
' the animation. Any exception hides the animation and shows the error through MostrarErro in the
' callback.
#Region "Imports"

Imports S9_Classe_Dados.Util.Log
Imports S9_Funcoes


#End Region

Partial Public Class Tela_Rel_OS_Concluido_N_Concluido

#Region "Métodos"

#Region "Botões"

#Region "Imprimir"

    Private Async Function Btn_Imprimir_Click() As Task Handles btnImprimir.Click

        'Animação espera
        Dim ctrlEspera = New Espera_Circular
        Await Modulo_Animacoes.Exibir_TelaAsync(ctrlEspera, Tela_Raiz, Tela_Em_Si)

        ' The search must finish before printing, and a failure there skips both the log and the
        ' print.
        Try

            'Busca OS
            Await Controlador.Buscar_OSAsync

            'Log 
            Dim msg As String = "Imprimiu relatório - " & Controlador.Tipo_Selecionado
            Log.Escrever([Enum].Modulo.Comercial, [Enum].Telas.Relatório_OS_Concluídos_Não_Concluídos, [Enum].Acao_INTERMEDIARIO.Imprimir_Relatórios, msg)

            'Imprimir
            Controlador.Imprimir()

            'Ocuta espera
            Modulo_Animacoes.Ocultar_TelaAsync(ctrlEspera)

        Catch ex As Exception

            Modulo_Animacoes.Ocultar_TelaAsync(ctrlEspera,
                                               Call_Back:=Sub()
                                                              MostrarErro(ex)
                                                          End Sub)
        End Try

    End Function

#End Region

#End Region

#End Region

End Class
