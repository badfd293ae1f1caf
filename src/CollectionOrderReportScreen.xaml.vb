' Prints the collection order report from a button handler. A circular wait animation covers the
' screen while the controller prints, and the print is then logged with the selected type before
' the animation is hidden. A blank required field puts its message on the carrier detail box,
' which takes focus when the animation closes. Any other exception is shown through MostrarErro
' after the animation hides.
#Region "Imports"

Imports JaltaRioControls
Imports S9_Classe_Dados.Util.Log
Imports S9_Funcoes


#End Region

Partial Public Class CollectionOrderReportScreen
    Inherits JaltaRioTela_Acoplavel

#Region "Métodos"

#Region "Botões"

#Region "Imprimir"

    ''' <summary>
    ''' A new wait control is created on each click, so every branch hides the same instance this
    ''' call showed.
    ''' </summary>
    Private Async Function _Btn_Imprimir_Click() As Task

        'Animação espera
        Dim ctrlEspera = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(ctrlEspera, Tela_Raiz, Tela_Em_Si)

        Try

            'Imprimir
            Await Controlador.Imprimir

            'Log 
            Dim msg As String = "Imprimiu relatório - " & Controlador.Tipo_Selecionado
            ' The log entry comes after the awaited print, so a failed print leaves no log entry.
            Log.Escrever([Enum].Modulo.Comercial, [Enum].Telas.Relatório_Pedido_Coleta, [Enum].Acao_INTERMEDIARIO.Imprimir_Relatórios, msg)

            'Ocuta espera
            Modulo_Animacoes.Ocultar_Tela(ctrlEspera)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' The carrier is required: its box shows the message and gets the focus back.
            Detalhe_Transporte.Mensagem_Erro = ex.Message
            ' Focus and the error display go through Ocultar_Tela so that they happen only after
            ' the wait animation is gone.
            Modulo_Animacoes.Ocultar_Tela(ctrlEspera, Foco:=Detalhe_Transporte, Call_Back:=Sub() MostrarErro(ex))

        Catch ex As Exception

            Modulo_Animacoes.Ocultar_Tela(ctrlEspera,
                                          Call_Back:=Sub()
                                                         MostrarErro(ex)
                                                     End Sub)
        End Try

    End Function

#End Region

#End Region

#End Region

End Class
