' Handles the print button of the contacts report with the same sequence: spinner, controller
' search, log entry, then the report. Here the spinner is shown inside the Try, so its failures
' also reach the handlers. Each handler shows a modal dialog and hides the spinner, handing it the
' print button as its focus target.
Imports System.Windows
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Fontes
Imports S9_Funcoes

Partial Public Class Tela_Rel_Cli_For_Contatos
    Private Async Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs)
        Dim ctrl_Foco As FrameworkElement = Nothing
        Dim Espera_Circular As Espera_Circular = New Espera_Circular()
        Try
            Await Exibir_TelaAsync(Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si)
            Await Me.Controlador.Pesquisar()

            Dim txt_Log As String = "Imprimiu relatório"
            Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.FINANCEIRO, S9_Classe_Dados.Util.Log.Enum.Telas.Relatorio_Contato, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Relatório, txt_Log)
            ' This is set before the report opens so that focus returns to the print button when
            ' the report closes.
            Relatorio.Retorno_Foco = Me.btnImprimir
            Me.Controlador.Abrir_Relatorio_Contato()

            Await Ocultar_TelaAsync(Espera_Circular)
        Catch ex_Permissao As S9_Excecao.Excecoes.Permissao.Relatorio_Exclusivo_Corporate
            ctrl_Foco = Me.btnImprimir

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, _
                  "Atenção", ex_Permissao.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Me.btnImprimir)

            Ocultar_Tela(Espera_Circular, , , , , , Me.btnImprimir)
        Catch ex_Validacao As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only Tipo de Contato gets the field error, but the dialog below always sends focus
            ' to Tipo_Contato whatever field was blank. The ctrl_Foco set here is not read.
            If ex_Validacao.Nome_Campo = "Tipo de Contato" Then
                ctrl_Foco = Me.Tipo_Contato

                Me.Tipo_Contato.Mensagem_Erro = ex_Validacao.Message
            End If

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si,
                  "Atenção", ex_Validacao.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Me.Tipo_Contato)

            Ocultar_Tela(Espera_Circular, , , , , , Me.btnImprimir)
        Catch ex_Validacao As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            If ex_Validacao.Nome_Campo = "Data Inicial" Then
                ctrl_Foco = Me.dtp_De

                Me.dtp_De.Mensagem_Erro = ex_Validacao.Message
            End If
            ' Focus goes to dtp_De even when the incorrect field is not Data Inicial.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, _
                  "Atenção", ex_Validacao.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Me.dtp_De)

            Ocultar_Tela(Espera_Circular, , , , , , Me.btnImprimir)
        Catch ex As Exception
            ' If showing the dialog or hiding the spinner throws, the original exception ex is
            ' rethrown instead of the new one.
            Try
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, _
                      "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Me.btnImprimir)

                Ocultar_Tela(Espera_Circular, , , , , , Me.btnImprimir)
                Exit Sub
            Catch
                Throw ex
            End Try
        End Try
    End Sub
End Class
