Imports System.Windows
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Funcoes

Partial Public Class Tela_SAT_Configuracao_Rede
    Inherits JaltaRioTela_Acoplavel

    Private Async Sub Tela_SAT_Configuracao_Rede_Loaded(sender As Object, e As RoutedEventArgs)
        Dim _Tela_Espera As New Espera_Circular

        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            ' Without the SAT module, the user is warned and the form is disabled.
            If Ambiente.SAT.Tem_SAT Then
                If _Controlador.Controlador_Dispositivo.Controlador_Parametros_SAT Is Nothing Then
                    Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si,
                             "Atenção",
                             "Não existe nenhum aparelho configurado no Parâmetro do S@T.")
                    Borda_Conteudo.IsEnabled = False
                    ' This skips reading the configuration but still runs Finally, so the wait
                    ' overlay is hidden.
                    Exit Try
                End If
                Await _Controlador.Ler_Informacoes_Configuradas()

            Else
                Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si,
                             "Atenção",
                             "As funções de CF-e-SAT são vendidas separadamente." & vbNewLine &
                             "Consulte o site www.fornecedor.example para obter maiores informações.")
                Borda_Conteudo.IsEnabled = False
            End If

        Catch ex As Exception
            ' VB does not allow Await in Catch, so the dialog is not awaited here.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                             "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Carregar_Config)
        Finally
            ' This runs on every path, including errors, so the overlay is always removed. Focus
            ' then goes to B_Carregar_Config.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, 300, 0, True, Nothing, False, B_Carregar_Config)
        End Try

    End Sub


End Class

Public Class Tela_SAT_Configuracoes
    Inherits JaltaRioTela_Acoplavel

End Class
