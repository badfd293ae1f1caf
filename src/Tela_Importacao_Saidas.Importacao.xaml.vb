Imports System.Threading.Tasks
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class Tela_Importacao_Saidas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Controles"

#End Region

#Region "Métodos"

    Private Async Function Carregar_Tela() As Task

        ' Exibe a tela de espera 
        Dim Tela_Espera As New Espera_Circular

        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)

        ' Finally still runs after Exit Function, so the waiting indicator is hidden on success
        ' and on failure, after any warning dialog has opened.
        Try
            Await _Controlador.Prosseguir()

        Catch Ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message)
            Exit Function

        Finally

            ' Oculta a tela de espera ao terminar de carregar
            Ocultar_Tela(Tela_Espera)

        End Try

    End Function

    ''' <summary>
    ''' Unlike loading, the indicator text here is bound to Mensagem_Processo. Errors go to a
    ''' warning dialog and never reach the caller.
    ''' </summary>
    Private Async Function Importar() As Task

        ' Exibe a tela de espera 
        Dim Tela_Espera As New Espera_Circular

        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)

        ' Associa a mensagem o processamento
        Tela_Espera.Mensagem.SetBinding(TextBlock.TextProperty, "Mensagem_Processo")

        Try
            Await _Controlador.Importar

        Catch Ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message)
            Exit Function

        Finally

            ' Oculta a tela de espera ao terminar de carregar
            Ocultar_Tela(Tela_Espera)

        End Try

    End Function

#End Region

End Class
