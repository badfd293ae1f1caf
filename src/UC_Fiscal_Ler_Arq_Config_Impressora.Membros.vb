Imports System.Windows
Imports S9_Classes

Partial Public Class UC_Fiscal_Ler_Arq_Config_Impressora

    ''' <summary>
    ''' Hands on the printer data of the configuration file read, with the fiscal printer of this computer, to the
    ''' step that writes the branch's settings (Configuracao_Obtida). Nothing happens until a file has been read.
    ''' </summary>
    Private Sub B_Ok_Click(sender As Object, e As RoutedEventArgs) Handles B_Ok.Click
        If _Controlador.Dados_ECF Is Nothing Then
            Mostrar_Dialog("Selecione o arquivo de configuração da impressora.")
            B_Selecionar_Arquivo.Focus()
            Return
        End If

        RaiseEvent Configuracao_Obtida(_Controlador.Dados_ECF, Impressora_Fiscal.Instancia)
    End Sub

End Class
