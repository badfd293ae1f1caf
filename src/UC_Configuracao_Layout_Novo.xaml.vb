' A WPF control edits one e-mail layout configuration for a parent screen (Tela_Pai), whose
' Controlador holds the record being edited (Linha) and the list behind the parent's
' configurations combo. A dirty checker, created on the first Loaded, keeps the save button
' enabled only while there are unsaved changes. It is started again after a save or a new record.
' Saving runs inside B_Gravar's Valida_Gravacao event: a permission check, an optional
' default-layout confirmation, the controller save, and then copying the saved row into the list
' and combo. F2, F5 and Escape act as save, new and back, but only while those buttons are
' enabled.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Objetos
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Configuracao_Layout_Novo
    ''' <summary>
    ''' Must be assigned before the control loads, because almost every handler dereferences it
    ''' without a null check.
    ''' </summary>
    Public Property Tela_Pai As Tela_Configuracao_Layout_Email
    ''' <summary>
    ''' Declared WithEvents so the DirtyChanged handler attaches when Loaded assigns an instance; it
    ''' stays Nothing until then.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

#Region "Formulário"

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub UC_Configuracao_Layout_Novo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Every key is marked handled first, and Case Else clears it, so only F2, Escape and F5
        ' are consumed even when their button is disabled.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If Me.B_Gravar.IsEnabled Then
                    ' Moving focus to the button first makes the previously focused field lose
                    ' focus, so its LostFocus handling, such as the name check, runs before the
                    ' action.
                    Me.B_Gravar.Focus()
                    Me.B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                If Me.B_Voltar.IsEnabled Then
                    Me.B_Voltar.Focus()
                    Me.B_Voltar_Click()
                End If
            Case Key.F5
                If Me.B_Novo.IsEnabled Then
                    Me.B_Novo.Focus()
                    Me.B_Novo_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region "Eventos"

    Private Sub Nome_Config_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus

        ' The duplicate check is skipped when no screen type is selected or the name is empty.
        If Me.Tela_Pai.Combo_Tela Is Nothing Then Return

        If Me.Tela_Pai.Combo_Tela.SelectedValue Is Nothing Then Return
        If Me.Tela_Pai.Combo_Tela.SelectedValue = "" Then Return

        If Me.Nome Is Nothing Then Return
        If Me.Nome.Text Is Nothing Then Return
        If Me.Nome.Text = "" Then Return

        ' Uniqueness is checked per pair of screen-type value and name.
        Dim Ja_Existe = Me.Tela_Pai.Controlador.Verifica_Se_Ja_Existe(Me.Tela_Pai.Combo_Tela.SelectedValue.ToString(), Me.Nome.Text)

        If Ja_Existe Then
            ' Only sets a warning on the field; this handler does not stop a save.
            Me.Nome.Mensagem_Atencao = "O nome digitado já está em uso por outra configuração."
        End If

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Creating a record (Ordem = 0) checks Funcao_1, and editing checks Funcao_2; on denial
        ' Ocorreu_Erro tells the button the save failed.
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Configuracoes_Layout_Email", If(Me.Tela_Pai.Controlador.Linha.Ordem = 0, Seguranca.Classe_Segurancas.Tipo_Funcao.Funcao_1, Seguranca.Classe_Segurancas.Tipo_Funcao.Funcao_2), Me.B_Gravar, "", True) Then
            e.Ocorreu_Erro = True
            Return
        End If

        ' Focus goes back to this control after an error dialog; it stays the save button unless
        ' the exception names the Nome field.
        Dim Controle As Control = B_Gravar

        Try

            ' Captured before Gravar_Linha so the new-versus-existing branch below reflects the
            ' state before saving.
            Dim Gravando_Novo_Registro = Me.Tela_Pai.Controlador.Linha.Ordem = 0

            Dim Confirmou_Gravar_Padrao As Boolean = False

            ' If another default exists, Yes passes True to Gravar_Linha, and No clears this row's
            ' default flag so it saves as non-default. With no other default, the flag passes
            ' False and the row keeps its own value.
            If Me.Tela_Pai.Controlador.Verifica_Se_Ja_Existe_Layout_Padrao Then
                If Dialogo_Modal.Mostrar("Atenção", "Já existe um outro layout configurado como padrão e só é permitido um layout marcado por tipo. Deseja tornar este layout como padrão?", Me.B_Voltar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "OK", Tamanhos_Dialogo_Modal.Normal) = "Sim" Then
                    Confirmou_Gravar_Padrao = True
                Else
                    Me.Tela_Pai.Controlador.Linha.Configuracao_Padrao = False
                End If
            End If

            Me.Tela_Pai.Controlador.Gravar_Linha(Me.Tela_Pai.Pode_Gravar_Layout, Confirmou_Gravar_Padrao)

            If Me.Tela_Pai.Abriu_Sem_Tela_Busca Then
                Me.Tela_Pai.Dispara_Gravou_Layout(True)
            End If

            ' A new record is copied into a fresh list item, creating the list if needed, and
            ' selected in the combo. An existing one updates the list item with the same Ordem in
            ' place, and nothing is updated if none matches.
            If Gravando_Novo_Registro Then
                Dim Layout_Empresarial As New Configuracoes_Email_Layout

                Transfere_Dados(Me.Tela_Pai.Controlador.Linha, Layout_Empresarial, Nothing, Nothing, True)
                If Me.Tela_Pai.Controlador.Lista Is Nothing Then
                    Me.Tela_Pai.Controlador.Inicia_Lista_Nao_Editavel(Of Configuracoes_Email_Layout)(Nothing, False, False)
                End If

                Me.Tela_Pai.Controlador.Lista.Add(Layout_Empresarial)

                Me.Tela_Pai.Combo_Configuracoes.SelectedItem = Layout_Empresarial
            Else

                Dim Item_Atual = Me.Tela_Pai.Controlador.Lista.Cast(Of Configuracoes_Email_Layout).Where(Function(Layout) Layout.Ordem = Me.Tela_Pai.Controlador.Linha.Ordem).FirstOrDefault()

                If Item_Atual IsNot Nothing Then
                    Transfere_Dados(Me.Tela_Pai.Controlador.Linha, Item_Atual, Nothing, Nothing, True)
                End If

            End If

            ' Restarted only after a successful save, so the saved values become the state the
            ' checker compares against.
            Me._DChecker.Start()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            ' Only a blank Nome gets a field error message and focus; other blank fields just show
            ' the dialog with focus on the save button.
            Select Case ex.Nome_Campo
                Case "Nome"
                    Controle = Me.Nome
                    Me.Nome.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True
            ' An incorrect Nome moves the dialog's focus target but sets no field error message.
            Select Case ex.Nome_Campo
                Case "Nome"
                    Controle = Me.Nome
            End Select
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As S9_Excecao.Excecoes.Classe_Dados_JaltaRio_LINQ.Falha_Gravacao
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click

        ' Nothing happens if the user declines to discard unsaved changes.
        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Return
        End If

        Limpa_Mensagens_Erro(Me)

        Me._DChecker.Pausado = True ' Parar o Dirty Checker para ele não checar toda a tela ao criar novo registro

        ' The checker stays paused while the parent resets the record, then Start takes the fresh
        ' form as its starting state.
        Me.Tela_Pai.Novo(False, 0, False, False)

        Me._DChecker.Start()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Return
        End If

        ' Copies the layout still selected in the combo back into Linha, so abandoned edits do not
        ' remain in the controller's record when the parent removes this control.
        If Me.Tela_Pai.Combo_Configuracoes.SelectedItem IsNot Nothing Then
            Dim Layout_Empresarial = CType(Me.Tela_Pai.Combo_Configuracoes.SelectedItem, Configuracoes_Email_Layout)

            Transfere_Dados(Layout_Empresarial, Me.Tela_Pai.Controlador.Linha, {"Texto_cabecalho", "Texto_cabecalho2", "Texto_rodape"}, Nothing, True)
        End If

        Me.Tela_Pai.Remover_Tela_Novo_Layout()

    End Sub

    Private Sub CheckBox_Valor_Click(sender As Object, e As RoutedEventArgs)

        ' Refreshes the dirty checker before the controller recalculates its values from the
        ' clicked check box.
        Me._DChecker.Forcar_Carregar(True)

        Me.Tela_Pai.Controlador.Atualiza_Valores()

    End Sub

#End Region

    Private Sub B_Ajuda_Mostrar_Campos_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Mostrar_Campos.MouseUp
        ' Static keeps the popup across clicks, so a new one opens only when none exists or the
        ' previous one is closed.
        Static Ajuda As Ajuda_Mostrar_Campos
        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda = New Ajuda_Mostrar_Campos
            Ajuda.Mostrar(Me, Me.B_Ajuda_Mostrar_Campos, Nothing)
        End If
    End Sub

    Private Sub UC_Configuracao_Layout_Novo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method is per instance, so repeated Loaded events (for
        ' example on re-adding to the tree) run this setup once per control.
        Static Ja_Carregou As Boolean = False

        If Ja_Carregou Then
            Return
        End If

        Ja_Carregou = True

        Me.Nome.Focus()

        ' The default-layout option follows the NFe or NFCe send-after-authorization setting for
        ' those two screen types; any other type passes False.
        Select Case Ex_Enumeradores.Ler_Item(Of Enumerador.Tipo_Tela_Email, String)(Me.Tela_Pai.Controlador.Linha.Codigo_Configuracao, False)
            Case Enumerador.Tipo_Tela_Email.NFE_Email_DANFE_DANFCE_AutorizadaEnviar
                Modulo_Visibilidade.SetVisibilidade_Atual(Me.Configuracao_Padrao, Ambiente.NFe.NFe_Enviar_Email_Apos_Autorizar, Visibility.Collapsed, Nothing)
            Case Enumerador.Tipo_Tela_Email.NFCE_Email_DANFE_DANFCE_AutorizadaEnviar
                Modulo_Visibilidade.SetVisibilidade_Atual(Me.Configuracao_Padrao, Ambiente.NFCe.NFCe_Enviar_Email_Apos_Autorizar, Visibility.Collapsed, Nothing)
            Case Else
                Modulo_Visibilidade.SetVisibilidade_Atual(Me.Configuracao_Padrao, False, Visibility.Collapsed, Nothing)
        End Select

        ' Created after focus and visibility are set; Container is assigned before Start, and
        ' PreviewEventos is called after it.
        Me._DChecker = New S9_DirtyChecker.DirtyChecker
        Me._DChecker.Container = Me.Tela_Raiz
        Me._DChecker.Start()
        Me._DChecker.PreviewEventos()

    End Sub

End Class
