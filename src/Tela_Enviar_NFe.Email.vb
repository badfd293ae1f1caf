' Handles the e-mail button of the NF-e sending screen, which mails a fiscal document that has not
' been authorized. A click first checks the Corporate Plus gate, then shows a wait overlay with a
' message and resolves the document kind. It then asks the controller to find the document for the
' current movement line's order, rejecting one that is missing or already carries an authorization
' protocol. Any failure becomes a message shown in a dialog after the overlay is hidden, and
' otherwise a success dialog appears.
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class Tela_Enviar_NFe
    Inherits UserControl
    Implements ITela_Filha_Movimento

    Private Async Sub B_Email_Click(sender As Object, e As RoutedEventArgs)

        ' The gate applies only when the NFe flag is set, and it exits before any overlay is
        ' shown, so nothing needs hiding.
        If Me.NFe AndAlso Not Ambiente.Seguranca.Habilita_Corporate_Plus Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Essa função é exclusiva da versão Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Email, Nothing, "", TextAlignment.Center, False, False, False)
            Exit Sub
        End If

        Dim _Espera As Espera_Circular
        _Espera = New Espera_Circular

        _Espera.Mensagem.Visibility = Visibility.Visible
        _Espera.Mensagem.Text = "Enviando e-mail com erro..."

        Await Modulo_Animacoes.Exibir_TelaAsync(_Espera, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)

        Dim Erro As String = ""

        Try

            Dim Modelo As String = ""
            Dim Documento As String = ""

            ' Only NF-e and NFC-e are handled. Documento holds the label used in the later error
            ' messages, for example "NFC-e ainda não foi emitida." for an NFC-e.
            Select Case Me._Identificacao_Documento
                Case Identificacao_Documento.NFe
                    Modelo = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Modelos_Entrada.NFe))
                    Documento = "NF-e"
                Case Identificacao_Documento.NFCe
                    Modelo = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Modelos_Entrada.NFCe))
                    Documento = "NFC-e"
                Case Else
                    Throw New Exception("Documento não tratado.")
            End Select

            ' The lookup uses the current movement line's Ordem together with the document kind,
            ' and a false result is reported as a document not yet issued.
            If Not Me.Controlador.Acha1(Me.Controlador.Controlador_Movimento.Linha.Ordem, Me._Identificacao_Documento) Then
                Throw New Exception(String.Format("{0} ainda não foi emitida.", Documento))
            End If

            ' A non-empty authorization protocol rejects the document, so only rows without one
            ' reach the send step.
            If Not String.IsNullOrEmpty(Me.Controlador.Linha.Protocolo_Autorizacao) Then
                Throw New Exception(String.Format("{0} já foi autorizada.", Documento))
            End If

            ' Sends the controller's current Linha, the same row whose protocol was just checked.
            Await Me.Controlador.Enviar_Documento_Com_Erro_Por_Email(Me.Controlador.Linha)

        Catch ex As Exception
            Erro = ex.Message
        End Try

        Await Modulo_Animacoes.Ocultar_TelaAsync(_Espera, 300, 0, True, False, Nothing)
        _Espera = Nothing

        ' Every exception raised inside the Try, including the guard checks above, arrives here as
        ' its message, and both dialogs return focus to the e-mail button.
        If Not String.IsNullOrEmpty(Erro) Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Email, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "E-mail enviado com sucesso!", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Email, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

End Class
