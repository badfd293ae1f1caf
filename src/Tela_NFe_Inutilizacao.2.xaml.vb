Imports S9_Classes
Imports S9_Classes.Extensoes
Imports S9_Classe_Dados.Util

Partial Public Class Tela_NFe_Inutilizacao


    Private Async Sub B_Inutilizar_Click(sender As Object, e As RoutedEventArgs)
        ' Element the error dialog points to. It stays Numero_Inicial unless a recognised message
        ' picks another field.
        Dim Parar As UIElement = Numero_Inicial

        Try
            Dim Texto = "Solicitação de Inutilização. Número Inicial: " & Controlador.Linha.Numero_Inicio & ".Número Final: " & Controlador.Linha.Numero_Fim
            ' The log code depends on the document type: NFE uses the NFe code, anything else the
            ' NFCe code.
            Log.Log.Escrever(Log.Enum.Modulo.Telas, If(_Identificacao_Documento = S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFE, Log.Enum.Telas.NFe_Solicitar_Inutilizacao, Log.Enum.Telas.NFCe_Solicitar_Inutilizacao), Log.Enum.Acao_INTERMEDIARIO.Nenhuma, Texto)

            Await Enviar_Dados()
            Grava_Log("NFe inutilização envidada", S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Movimento)
            ' Disabled only after a successful send. Any exception turns the button back on.
            B_Inutilizar.IsEnabled = False
        Catch ex As Exception
            B_Inutilizar.IsEnabled = True

            ' Validation errors are matched by exact message text. Any wording change makes them
            ' fall through to the generic dialog without a field error.
            If ex.Message = "O campo 'Número Inicial' não pode ser superior ao campo 'Número Final'. Favor corrigir." Then
                Numero_Inicial.Mensagem_Erro = ex.Message

            ElseIf ex.Message = "O campo 'Justificativa' deve ter pelo menos 15 caracteres. Favor corrigir." Then
                Parar = Justificativa
                Justificativa.Mensagem_Erro = ex.Message

            ElseIf ex.Message = "O campo 'Número Inicial' não pode ser zero." Then
                Parar = Numero_Inicial
                Numero_Inicial.Mensagem_Erro = ex.Message

            ElseIf ex.Message = "O campo 'Número Final' não pode ser zero." Then
                Parar = Numero_Fim
                Numero_Fim.Mensagem_Erro = ex.Message

            End If

            Exibir_Dialogo("Atenção", ex.Message, Parar, False)
        End Try

    End Sub

End Class
