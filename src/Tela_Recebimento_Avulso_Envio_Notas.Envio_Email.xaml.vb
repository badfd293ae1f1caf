' Drives the screen that sends a finished receipt's documents by e-mail or prints the NFCe DANFE.
' Exibir shows the screen and keeps its caller waiting until B_Voltar_Click hides it and completes
' _Task. The e-mail and print routines each show a wait screen or status message and catch errors
' into a message. That message is shown in a dialog only after the wait screen is hidden. Every
' print is logged through Grava_Log_V2, which adds the movement's sequence details.
Imports System.Windows.Controls
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classes
Imports S9_Funcoes
Imports Log_Enum = S9_Classe_Dados.Util.Log.[Enum]

Partial Public Class Tela_Recebimento_Avulso_Envio_Notas
    Inherits UserControl

    Public Async Function Exibir(Tela_Raiz As Grid, Tela_Destino As Grid) As Task
        Await Modulo_Animacoes.Exibir_TelaAsync(Me, Tela_Raiz, Tela_Destino)

        ' The caller stays suspended here until B_Voltar_Click calls SetResult, so Exibir finishes
        ' only when the user leaves the screen.
        Await _Task.Task
    End Function

    Private Async Sub B_Voltar_Click()
        Await Modulo_Animacoes.Ocultar_TelaAsync(Me)

        _Task.SetResult(Nothing)
    End Sub

#Region "Funções"

    Private Async Function Commit() As Task
        Await Controlador_Movimento.Atualiza_Nota_Financeiro()
    End Function

    Private Async Function B_Email_Click_Internal(Tela_Raiz As Grid, Tela_Espera As Espera_Circular) As Task
        Dim _Mensagem As String = ""
        Dim _Tela_Espera As New Espera_Circular

        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            ' When automatic sending is allowed, the e-mail is sent here with progress text;
            ' otherwise the manual B_Email_Click path runs instead.
            If Controlador_Movimento.Controlador_Movimento_NFe.Validar_Envio_Email_Automatico_Apos_Autorizar(Tela_Espera) Then
                _Tela_Espera.Mensagem.Visibility = Windows.Visibility.Visible
                _Tela_Espera.Mensagem.Text = $"Enviando e-mail para {Controlador_Movimento.Controlador_Cli_For.Linha.Nome}"
                Await Controlador_Movimento.Controlador_Movimento_NFe.Enviar_Email_Automaticamente_Apos_Autorizar()
                _Tela_Espera.Mensagem.Text = "E-mail enviado com sucesso."
            Else
                B_Email_Click()
            End If
        Catch ex As Exception
            _Mensagem = ex.Message
        End Try

        ' The wait screen is hidden before any dialog appears; an empty _Mensagem means success
        ' and focus returns to the back button.
        Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)

        If Not String.IsNullOrEmpty(_Mensagem) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Voltar)
        Else
            B_Voltar.Focus()
        End If

    End Function

    Private Async Function Imprimir_Danfe_NFCe() As Task
        Dim _Erro As Exception = Nothing

        Try
            Dim _Danfe As New Classe_Danfe
            _Danfe.Abrir_Danfe(Controlador_Movimento.Controlador_Movimento_NFe, Identificacao_Documento.NFCe, {Controlador_Movimento.Linha.Ordem}, True)
            Controlador_Movimento.Controlador_Movimento_NFe.Mensagem = "Danfe Impresso."
            Await Grava_Log_V2(Log_Enum.Acao_INTERMEDIARIO.Imprimir, "Imprimiu DANFE NFCe ")
        Catch ex As Exception
            Controlador_Movimento.Controlador_Movimento_NFe.Mensagem = "Danfe não Impresso."
            _Erro = ex
        End Try

        ' The error dialog is shown outside the Catch block, after Mensagem already records "não
        ' Impresso".
        If _Erro IsNot Nothing Then
            Await Dialogo.ExibirAsync(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", _Erro.Message)
        End If
    End Function

    Private Async Function Grava_Log_V2(Acao As Log_Enum.Acao_INTERMEDIARIO, Texto As String) As Task
        Dim _Texto As String = Texto

        ' For example, with Sequencia 12 the text becomes "Imprimiu DANFE NFCe  na <Entrada_Saida>
        ' Seq.:12 Tipo Operação: <Tipo_Operacao>". A zero sequence marks the movement as not yet
        ' saved.
        _Texto = _Texto & " na " & Controlador_Movimento.Entrada_Saida

        If Controlador_Movimento.Linha.Sequencia <> 0 Then
            _Texto = _Texto & " Seq.:" & Controlador_Movimento.Linha.Sequencia & " Tipo Operação: " & Controlador_Movimento.Linha.Tipo_Operacao
        Else
            _Texto &= " Seq.: 0 (Não gravado)"
        End If

        Await S9_Classe_Dados.Util.Log.Log.EscreverAsync(Log_Enum.Modulo.Movimento, Log_Enum.Telas.Recebimento_Avulso_Envio_Notas, Acao, _Texto)
    End Function

#End Region

End Class
