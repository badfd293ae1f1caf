' A WPF user control that lists the contacts made for the client or supplier open in Tela_Pai and
' lets the user filter, add, edit and delete them. Tela_Pai must be set before any handler runs,
' because every permission check, dialog owner and data call goes through it and its
' Controlador_Cli_For. Add and edit both hand off to
' Tela_Pai.Chama_Adicionar_Editar_Contato_Efetuado, passing 0 for a new contact or the selected
' row's Ordem. Deletion takes two steps: the delete button collects the selected rows and opens a
' confirmation dialog, and that dialog's Dialogo_Concluido event removes the rows, saves,
' refreshes the list and writes the logs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Telas.Tela_Cli_For
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Windows.Media.Animation
Imports S9_Sync_Classes
Imports System.Data.Entity
Imports S9_Utilitarios_Dados

Public Class UC_Cli_For_Contatos_Efetuados

    'Propriedade Tela_Pai
    '--------------------------------------------------------------------------------
    Property Tela_Pai As Tela_Cli_For

    'Dialogos
    '--------------------------------------------------------------------------------
    WithEvents DLG_Apagar_Contatos As S9_Funcoes.Dialogo

    'Eventos referentes ao filtro
    '--------------------------------------------------------------------------------
    Private Sub Filtro_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filtro.Clicou_Lupa
        ' The list's DataContext must be a Classe_Cli_For_Efetuados or DirectCast throws; that
        ' object does the filtering with the text typed in the filter box.
        Dim Lista_Contatos_Efetuados = DirectCast(Me.Lista_Contatos.DataContext, Classe_Cli_For_Efetuados)

        Lista_Contatos_Efetuados.Filtrar_Lista(Me.Filtro.Text)
    End Sub

    Private Sub B_Adicionar_Contato_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Contato_Efetuado.Click
        ' The permission is checked before anything else; on denial the dialog names the current
        ' user's Apelido and the add button is passed as its last argument.
        If Not Me.Tela_Pai.Controlador_Cli_For.Controlador_Permissoes.INCLUIR_CONTATO_EFETUADO Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", $"O funcionário '{S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido}' não tem permissão para adicionar contato.",, , False, , S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, , Me.B_Adicionar_Contato_Efetuado)
            Exit Sub
        End If

        'Instancia o Contato Efetuado
        Me.Tela_Pai.Chama_Adicionar_Editar_Contato_Efetuado(0)
    End Sub

    ''' <summary>
    ''' Walks up the visual tree from the focused TextBox to its JaltaRioListBoxItem and selects
    ''' that row's data item, so typing inside a row also selects it; any exception, including a
    ''' source that is not a TextBox, is swallowed.
    ''' </summary>
    Private Sub TextBox_TemplateGotFocus(sender As Object, e As RoutedEventArgs)
        Try
            Dim Lista_CTX As JaltaRioControls.JaltaRioListBoxItem = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioControls.JaltaRioListBoxItem)(DirectCast(e.OriginalSource, TextBox), Nothing)
            If Lista_CTX Is Nothing Then Exit Sub
            Me.Lista_Contatos.SelectedItem = Lista_CTX.DataContext
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Lista_Contatos_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Contatos.MouseDoubleClick
        ' The editor opens only when Verifica_Se_Clicou_ListBoxItem returns True for this click.
        If S9_Funcoes.Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then
            Edita_Contato_Efetuado()
        End If
    End Sub

    ''' <summary>
    ''' Shared by the double click and the edit button; it checks the alter permission first, then
    ''' that something is selected, and opens only the one contact read from SelectedValue even when
    ''' several rows are selected.
    ''' </summary>
    Private Sub Edita_Contato_Efetuado()
        If Not Me.Tela_Pai.Controlador_Cli_For.Controlador_Permissoes.ALTERAR_CONTATO_EFETUADO Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", $"O funcionário '{S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido}' não tem permissão para alterar contato.",, , False, , S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, , Me.B_Editar_Contato_Efetuado)
            Exit Sub
        End If

        'Verifica se existe um contato selecionado
        If Me.Lista_Contatos.SelectedItem Is Nothing Then
            Dim DLG As New S9_Funcoes.Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Editar", "Selecione ao menos um contato para editar.",,, False, , S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, , Me.B_Editar_Contato_Efetuado)
            Exit Sub
        End If

        Dim Contato_Efetuado As View_Contatos_Efetuados_Tipo = DirectCast(Me.Lista_Contatos.SelectedValue, View_Contatos_Efetuados_Tipo)
        Me._Tela_Pai.Chama_Adicionar_Editar_Contato_Efetuado(Contato_Efetuado.Ordem)
    End Sub

    Private Sub B_Apagar_Contato_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Contato_Efetuado.Click
        If Not Me.Tela_Pai.Controlador_Cli_For.Controlador_Permissoes.EXCLUIR_CONTATO_EFETUADO Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", $"O funcionário '{S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido}' não tem permissão para excluir contato.",, , False, , S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, , Me.B_Apagar_Contato_Efetuado)
            Exit Sub
        End If

        'Cria a lista que será enviada como parâmetro para o DLG
        Dim Parametros_Envio = New List(Of View_Contatos_Efetuados_Tipo)

        'Pega os itens selecionados no listbox
        Dim Item_Selecionado As View_Contatos_Efetuados_Tipo

        'Verifica se existe um contato selecionado
        If Me.Lista_Contatos.SelectedItems.Count = 0 Then
            Dim DLG As New S9_Funcoes.Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um contato para remover.",,, False, , S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, , Me.B_Apagar_Contato_Efetuado)
            Exit Sub
        End If

        'Cria a lista que será enviada como parâmetro para o DLG
        For contador = 0 To (Me.Lista_Contatos.SelectedItems.Count - 1)
            ' Copies the selected rows into a separate list; the dialog carries it as
            ' Parametros_Adicionais and the completion handler reads it back.
            Parametros_Envio.Add(DirectCast(Me.Lista_Contatos.SelectedItems(contador), View_Contatos_Efetuados_Tipo))
        Next
        Item_Selecionado = DirectCast(Me.Lista_Contatos.SelectedValue, View_Contatos_Efetuados_Tipo)
        ' Stored in the WithEvents field so the dialog's Dialogo_Concluido reaches the handler
        ' below; "Não" is the default button.
        Me.DLG_Apagar_Contatos = New S9_Funcoes.Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados o(s) contato(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Parametros_Envio, Me.B_Apagar_Contato_Efetuado)
    End Sub

    Private Sub DLG_Apagar_Contatos_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles DLG_Apagar_Contatos.Dialogo_Concluido
        Dim Erro_SQL = ""
        'Verifica o botão selecionado
        Dim Contatos_Efetuados_Selecionados_Parametro = DirectCast(e.Parametros_Adicionais, List(Of View_Contatos_Efetuados_Tipo))

        ' Any button other than "Não" goes on to delete.
        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        Else
            ' Removes each selected contact from the controller's Lista; once no records remain,
            ' the dialog's focus return switches to the add button.
            For codigo As Integer = 0 To (Contatos_Efetuados_Selecionados_Parametro.Count - 1)
                Me._Tela_pai.Controlador_Cli_For.Controlador_Efetuados.Lista.Remove(Contatos_Efetuados_Selecionados_Parametro.Item(codigo))

                If Not Me._Tela_pai.Controlador_Cli_For.Controlador_Efetuados.Lista_Tem_Registros Then
                    Dialogo.Retorno_Foco = Me.B_Adicionar_Contato_Efetuado
                End If
            Next

            ' Saving happens once, after every removal, and the empty filter then shows all the
            ' remaining contacts.
            Me._Tela_pai.Controlador_Cli_For.Controlador_Efetuados.Gravar_Lista_Sync()

            Me._Tela_Pai.Controlador_Cli_For.Controlador_Efetuados.Filtrar_Lista("")

            ' The basic log is always written; deleting 3 rows gives "Apagou 3 contato(s)
            ' efetuado(s) do cliente" followed by the parent record's Ordem, Código and Nome.
            Dim Log_Basico As String = $"Apagou {Contatos_Efetuados_Selecionados_Parametro.Count} contato(s) efetuado(s) do cliente" &
                                       $" Ordem:{Me._Tela_Pai.Controlador_Cli_For.Linha.Ordem}" &
                                       $" Código:{Me._Tela_Pai.Controlador_Cli_For.Linha.Codigo}" &
                                       $" Nome:{Me._Tela_Pai.Controlador_Cli_For.Linha.Nome}"

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Sync, S9_Classe_Dados.Util.Log.Enum.Telas.Clientes_Fornecedores, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Deletou, Log_Basico)

            'Grava o log detalhado do que foi excluído
            Try
                If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then
                    ' Written only when the current branch asks for detailed logs; with contacts
                    ' Ordem 5 / Falou_Com "A" and Ordem 7 / "B" the text ends "[5 - A,7 - B]", the
                    ' last comma being cut by Remove; the list is never empty here, so a comma
                    ' always exists.
                    Dim Log_Detalhado As String = $"Removeu {Contatos_Efetuados_Selecionados_Parametro.Count} contatos efetuados. Ordem / Falou com: ["
                    Dim Teste = Contatos_Efetuados_Selecionados_Parametro.Select(Function(i) New With {i.Ordem, i.Falou_Com}).ToList
                    Teste.ForEach(Sub(F) Log_Detalhado += $"{F.Ordem} - {F.Falou_Com},")
                    Log_Detalhado = Log_Detalhado.Remove(Log_Detalhado.Length - 1)
                    Log_Detalhado += "]"

                    Me.Tela_Pai.Grava_Log(Log_Detalhado, Global.S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Detalhe)
                End If

            Catch ex As Exception
                ' Only the detailed log is inside this Try; by now the contacts are already
                ' removed and saved, and the message is shown in an error dialog afterwards.
                Erro_SQL = ex.Message
            End Try

            'Verifica ao final se houve erro
            If Erro_SQL <> "" Then Call S9_Funcoes.Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao apagar o contato efetuado." & vbNewLine & vbNewLine & Erro_SQL)

        End If

    End Sub

    Private Sub B_Editar_Contato_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Contato_Efetuado.Click
        ' Follows the same permission and selection checks as the double click.
        Edita_Contato_Efetuado()
    End Sub

End Class
