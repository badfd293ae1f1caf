' Prints the product and service catalogue. Once the spinner is shown, it runs the controller's
' catalogue search, logs the print with the report type's name and opens the report. Any failure
' in those steps shows an error dialog focused on the print button. The spinner is hidden after
' the Try, on both success and failure.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Fontes
Imports S9_Funcoes

Partial Public Class Tela_Rel_Prod_Serv_Catalogo

    Private Async Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        ' This is preset to the print button because no handler below changes it.
        Dim ctrl_Foco As FrameworkElement = Me.btnImprimir
        Dim erro As String = ""
        Dim Espera_Circular As Espera_Circular = New Espera_Circular()
        Await Exibir_TelaAsync(Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si)
        Try
            Await Me._Controlador.Pesquisar_Catalogo

            ' Reads the name of the report type held by the controller and appends it to the log
            ' text.
            Dim strNome As String = Ex_Enumeradores.Ler_Nome(Me.Controlador.Tipo_Rel)

            Dim txt_Log As String = "Imprimiu relatório - " + strNome
            Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.FINANCEIRO, S9_Classe_Dados.Util.Log.Enum.Telas.Relatorio_Catalogo, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Relatório, txt_Log)
            Relatorio.Retorno_Foco = Me.btnImprimir
            Me.Controlador.Abrir_Relatorio()
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, _
                          "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, ctrl_Foco)
        End Try

        Await Ocultar_TelaAsync(Espera_Circular)
    End Sub
End Class
