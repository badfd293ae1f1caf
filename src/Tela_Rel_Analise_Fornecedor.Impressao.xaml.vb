' Shows a waiting screen and awaits Controlador.Pesquisar. It then points the report's focus
' return at the print button, opens the report and hides the waiting screen.
Imports System.Windows
Imports System.Windows.Controls

Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.WPF
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports JaltaRio_Funcoes
Imports S9_Classes


Partial Public Class Tela_Rel_Analise_Fornecedor
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Dim Espera As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si)

        Await Controlador.Pesquisar()
        ' Set before Abrir_Relatorio so focus returns to the print button after the report.
        Relatorio.Retorno_Foco = btnImprimir
        Controlador.Abrir_Relatorio()
        Modulo_Animacoes.Ocultar_Tela(Espera)
    End Sub

End Class
