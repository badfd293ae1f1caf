' Code-behind for a WPF user control that lists the CPF/CNPJ entries authorized to download XML
' for the client or supplier shown on the parent screen `Tela_Pai`. Add and edit both open the
' same editor control, `UC_Cli_For_NFe_Novo_Documento_Autorizado`, after preparing the
' controller's row with `Nova_Linha` or `Acha1`. Remove asks for confirmation, deletes from the
' controller's `Lista`, persists with `Gravar_Lista_Sync` and logs, restoring the items if saving
' fails. Add, edit and remove call `DChecker.Forcar_Carregar(True)` before opening the editor or
' the confirmation dialog.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Funcoes


Public Class UC_Cli_For_NFe

    ''' <summary>
    ''' Every handler here dereferences this, so the owner must assign it before the user can
    ''' interact with the control.
    ''' </summary>
    Property Tela_Pai As Tela_Cli_For


    ''' <summary>
    ''' Needs at least one selected item; an empty selection only shows a warning and changes
    ''' nothing.
    ''' </summary>
    Private Sub Button_Remove_Documento_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remove_Documento.Click
        If Me.Lista_Documentos_Autorizados.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos uma pessoa autorizada para remover.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Button_Remove_Documento, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        Tela_Pai.DChecker.Forcar_Carregar(True)
        Dim dg As New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Deseja realmente remover do banco de dados a(s) pessoa(s) autorizada(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Button_Remove_Documento, False, "", True, False)
        ' Runs when the confirmation closes; "Não" leaves everything untouched, and any other
        ' button goes ahead with the removal.
        AddHandler dg.Dialogo_Concluido, Sub(d, o)
                                             If d.Botao_Selecionado = "Não" Then Exit Sub
                                             ' Copies the selection into a new list so the removal
                                             ' loop and the restore in `Catch` both work from a
                                             ' fixed set of items while `Lista` is being changed.
                                             Dim Lista_Para_Remover As List(Of Documentos_Autorizados_XML) = New List(Of Documentos_Autorizados_XML)(From nota As Documentos_Autorizados_XML In Me.Lista_Documentos_Autorizados.SelectedItems)
                                             ' Built before removal from the item count and the
                                             ' client's `Ordem`, `Codigo` and `Nome`; it is
                                             ' written only after saving succeeds.
                                             Dim log As String = "Apagou " & Lista_Para_Remover.Count & " pessoa(s) autorizada(s) a baixar XML do cliente" _
                                             & " Ordem:" & Me.Tela_Pai.Controlador_Cli_For.Linha.Ordem _
                                             & " Código:" & Me.Tela_Pai.Controlador_Cli_For.Linha.Codigo _
                                             & " Nome:" & Me.Tela_Pai.Controlador_Cli_For.Linha.Nome

                                             ' Items are removed in memory first and persisted
                                             ' afterwards in one call.
                                             For Each sp_xml As Documentos_Autorizados_XML In Lista_Para_Remover
                                                 Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Lista.Remove(sp_xml)
                                             Next

                                             Try
                                                 Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Gravar_Lista_Sync()
                                                 Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Cadastros, Util.Log.Enum.Telas.Tela_CLiente_Fornecedor, Util.Log.Enum.Acao_BASICO.Excluiu, log)
                                             Catch ex As Exception
                                                 ' On a failed save, pending changes are cancelled
                                                 ' and the removed items are re-added, so the
                                                 ' in-memory list again holds them before the error
                                                 ' is shown.
                                                 Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Cancela_Alteracoes()
                                                 For Each sp_xml_restaurar As Documentos_Autorizados_XML In Lista_Para_Remover
                                                     Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Lista.Add(sp_xml_restaurar)
                                                 Next
                                                 Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Erro ao remover o(s) pessoa(s) autorizada(s). " & vbCrLf & ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Button_Adiciona_Documento, Nothing, "", TextAlignment.Center, False, True, False)
                                             End Try

                                             ' Once the list is empty there is nothing left to
                                             ' remove, so focus returns to the add button instead
                                             ' of the remove button passed to the dialog.
                                             If Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Lista.Count = 0 Then
                                                 d.Retorno_Foco = Me.Button_Adiciona_Documento
                                                 Exit Sub
                                             End If

                                         End Sub
    End Sub

    ''' <summary>
    ''' Editing requires exactly one selected item; with zero or several selected, a warning is
    ''' shown and focus returns to the remove button.
    ''' </summary>
    Private Sub Button_Edita_Documento_Click(sender As Object, e As RoutedEventArgs) Handles Button_Edita_Documento.Click
        If Me.Lista_Documentos_Autorizados.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos uma pessoa autorizada para editar.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Button_Remove_Documento, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        If Me.Lista_Documentos_Autorizados.SelectedItems.Count > 1 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione apenas uma pessoa autorizada para editar.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Button_Remove_Documento, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        Tela_Pai.DChecker.Forcar_Carregar(True)

        Editar()
    End Sub

    ''' <summary>
    ''' Double-click opens the editor only when exactly one item is selected; otherwise it does
    ''' nothing and shows no message.
    ''' </summary>
    Private Sub Lista_Documentos_Autorizados_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Documentos_Autorizados.MouseDoubleClick

        If Me.Lista_Documentos_Autorizados.SelectedItems.Count = 1 Then
            Tela_Pai.DChecker.Forcar_Carregar(True)
            Editar()
        End If

    End Sub

    ''' <summary>
    ''' Reads `SelectedItem` without checking it, so callers must ensure one item is selected; both
    ''' handlers above check this first.
    ''' </summary>
    Public Sub Editar()
        Dim Item_Selecionado As Documentos_Autorizados_XML = Me.Lista_Documentos_Autorizados.SelectedItem

        Dim uc_conteudo_editar As New UC_Cli_For_NFe_Novo_Documento_Autorizado(Me.Tela_Pai)
        ' Looks up the selected item's `Ordem` in the controller before the editor is shown; the
        ' add path calls `Nova_Linha` at this point instead.
        Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Acha1(Item_Selecionado.Ordem)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(uc_conteudo_editar, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub Button_Adiciona_Documento_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adiciona_Documento.Click
        ' Limits the list to 10 entries: with 9 entries adding is allowed, and at 10 a warning is
        ' shown. The check uses equality, so the count is expected never to go above 10.
        If Me.Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Lista.Count = 10 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O máximo aceito são 10 CPF / CNPJ.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Button_Adiciona_Documento, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dim UC_Conteudo As New UC_Cli_For_NFe_Novo_Documento_Autorizado(Tela_Pai)

        ' Prepares a new row in the controller before the editor opens, so the editor shared with
        ' the edit path starts from an empty entry.
        Me.Tela_Pai.Controlador_Cli_For.Controlador_Documentos_Autorizados_XML.Nova_Linha()
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(UC_Conteudo, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Has no body; nothing runs when the control loads.
    ''' </summary>
    Private Sub UC_Cli_For_NFe_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

    ''' <summary>
    ''' Kept in a field so a click while the popup is open reuses it instead of opening a second
    ''' one.
    ''' </summary>
    Private Ajuda_Popup As Ajuda_Documentos_Autorizados_XML
    Private Sub B_Ajuda_Documentos_Autorizados_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Documentos_Autorizados.MouseUp
        ' Creates and shows a new popup only when none exists yet or the previous one is in the
        ' `Fechado` state.
        If Ajuda_Popup Is Nothing OrElse Ajuda_Popup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Popup = New Ajuda_Documentos_Autorizados_XML
            Ajuda_Popup.Mostrar(Me, B_Ajuda_Documentos_Autorizados, Nothing)
        End If
    End Sub
End Class
