' Deletes the selected complementary note and runs the search that advances from the origin
' movement. The delete handler checks in order: the fiscal-module block, then a Sim/Não
' confirmation, then the deletion through the controller cast to Classe_Movimento. The search
' handler shows a circular wait control while the parent screen's controller searches, then hides
' it and moves focus on.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Classes.Extensoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Partial Public Class Tela_NFe_Complementar

    Private Async Sub Ao_Clicar_Apagar()

        ' The block applies only when the note already has a non-blank authorization protocol and
        ' the current branch uses fiscal modules; either condition alone falls through to the
        ' confirmation.
        If Not String.IsNullOrWhiteSpace(DirectCast(Controlador, Classe_Movimento).Controlador_Movimento_NFe.Movimento_NFe.Protocolo_Autorizacao) Then
            If Ambiente.Filial_Atual.Instancia.Utilizo_Modulos_Fiscais Then

                Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", "Por utilizar o sistema para emissão de Documentos Fiscais, esta função está desabilitada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, Me.B_Apagar, "", TextAlignment.Center, False, True, False)
                Exit Sub

            End If

        End If

        Dim _Dialogo_Resultado As Dialogo_Concluido_EventArgs = Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, _
                            "Atenção", "Deseja realemente apagar a nota complementar selecionada?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Padrao, Nothing, Me.B_Apagar, "", TextAlignment.Center, False, True, False)

        ' Only an explicit "Não" cancels; "Não" is also the default button passed above.
        If _Dialogo_Resultado.Botao_Selecionado = "Não" Then Exit Sub

        Try
            Await DirectCast(Controlador, Classe_Movimento).Excluir_Linha_Atual(False)
            ' A new note is started only after the deletion succeeds; if the deletion throws, this
            ' is skipped and the screen stays as it was.
            Call Nova_Nota_Complementar()

        Catch ex As Exception
            ' The exception message is shown in the dialog, anchored to the delete button.
            Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub


End Class

Partial Public Class Tela_NFe_Complementar_Busca

    Private Async Sub B_Avancar_Click()

        Dim _UC_Aguarde As New Espera_Circular()
        Await Modulo_Animacoes.Exibir_TelaAsync(_UC_Aguarde, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)

        ' The search key is the Ordem of the origin movement controller's current line.
        Await _Tela_Pai.Controlador.Pesquisar(_Tela_Pai.Controlador_Movimento_Origem.Linha.Ordem)

        Await Modulo_Animacoes.Ocultar_TelaAsync(_UC_Aguarde, 300, 0, True, False, Nothing)

        _UC_Aguarde = Nothing

        ' Focus moves to the next element only after the wait control has been hidden.
        Call MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub


End Class

Partial Public Class NfeDestinadasScreen

End Class
