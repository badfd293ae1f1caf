' Handles the print button of the credit validity analysis report by showing a wait spinner,
' running the controller's search, writing a FINANCEIRO log entry and then opening the report.
' Permission and validation exceptions from the search are turned into a modal dialog, an error
' message on the matching date picker and a focus target, and then the spinner is hidden.
Imports System.Windows
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Fontes
Imports S9_Funcoes

Partial Public Class Tela_Rel_Cli_For_Analise_Validade_Credito

    Private Async Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs)
        Dim ctrl_Foco As FrameworkElement = Nothing
        Dim Espera_Circular As Espera_Circular = New Espera_Circular()
        ' The spinner is shown before the Try, so a failure here is not caught by the handlers
        ' below and no dialog appears.
        Await Exibir_TelaAsync(Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si)
        Try
            ' The search runs first, and any exception it throws skips the log entry and the
            ' report, so a log entry is written only after a successful search.
            Await Me.Controlador.Pesquisar()

            Dim txt_Log As String = "Imprimiu relatório"
            Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.FINANCEIRO, S9_Classe_Dados.Util.Log.Enum.Telas.Analise_Validade_Credito, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Relatório, txt_Log)
            ' This is set before the report opens so that focus goes back to the print button when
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
            ' Only the two date fields are recognised here; for any other field name ctrl_Foco
            ' stays Nothing and no control gets an error message.
            If ex_Validacao.Nome_Campo = "Data Final" Then
                ctrl_Foco = Me.dtp_Ate

                Me.dtp_Ate.Mensagem_Erro = ex_Validacao.Message
            End If
            If ex_Validacao.Nome_Campo = "Data Inicial" Then
                ctrl_Foco = Me.dtp_De

                Me.dtp_De.Mensagem_Erro = ex_Validacao.Message
            End If

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si,
                  "Atenção", ex_Validacao.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, ctrl_Foco)

            Ocultar_Tela(Espera_Circular, , , , , , Me.btnImprimir)
        Catch ex_Validacao As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Only Data Inicial is marked for an incorrect value, and other fields just get the
            ' dialog.
            If ex_Validacao.Nome_Campo = "Data Inicial" Then
                ctrl_Foco = Me.dtp_De

                Me.dtp_De.Mensagem_Erro = ex_Validacao.Message
            End If
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, _
                  "Atenção", ex_Validacao.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, ctrl_Foco)

            Ocultar_Tela(Espera_Circular, , , , , , Me.btnImprimir)
        Catch ex As Exception
            ' ctrl_Foco is never set inside the Try, so at this point it is Nothing and the dialog
            ' gets no focus target.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, _
                  "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, ctrl_Foco)

            Ocultar_Tela(Espera_Circular, , , , , , Me.btnImprimir)
            Exit Sub
        End Try
    End Sub
End Class
