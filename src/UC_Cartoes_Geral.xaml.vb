' Code-behind for the general tab of a card screen: it turns clicks, focus changes and key presses
' on its fields into calls on the parent screen (Tela_Pai) and that screen's controller, where
' records are loaded, checked and saved. On leaving the code field it loads the typed record, and
' on leaving the name field it warns about a duplicate name. The rest manages the list of enabled
' branches, with add, edit, copy and remove flows that are checked against the controller's
' permissions. Add, edit and copy each open a new child control over the parent screen, and
' Remove_Tela_Geral_Nova_Info_Complementar later hides it. Tela_Pai must be set before most
' handlers run, because they read the controller and the dirty checker through it.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Cartoes_Geral
    ''' <summary>
    ''' Set by the owning screen; of all the handlers, only the card-type selection handler checks
    ''' it for Nothing before using it.
    ''' </summary>
    Public Property Tela_Pai As Tela_Cartoes
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Cartoes)
            _Tela_Pai = value
        End Set
    End Property
    Private _Tela_Pai As Tela_Cartoes
    ''' <summary>
    ''' Holds the child control most recently built by Insere_Tela_Geral_Nova_Info_Complementar;
    ''' each call replaces it, and Remove_Tela_Geral_Nova_Info_Complementar hides whichever control
    ''' it currently references.
    ''' </summary>
    Private _UC_Contas_Filial_Nova_Conta As UC_Cartoes_Geral_Nova_Filial_Habilitada
    ''' <summary>
    ''' Picks the header text shown on the child control: new, edit or copy.
    ''' </summary>
    Private Enum Tipo_Tela_Adicionar
        Nova
        Edicao
        Copiar
    End Enum

    ''' <summary>
    ''' Read through Tela_Pai on every access, so this control and its parent always share one dirty
    ''' checker.
    ''' </summary>
    Private ReadOnly Property _DChecker As DirtyChecker
        Get
            Return Tela_Pai.DChecker
        End Get
    End Property
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Codigo_Clicou_Proximo_Codigo(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo
        _Tela_Pai.Proximo_Codigo()
    End Sub

    Private Sub Codigo_KeyDown(sender As Object, e As KeyEventArgs) Handles Codigo.KeyDown
        ' Space is swallowed so it never reaches the code field; PreviewTextInput filters the
        ' other characters.
        If e.Key = Key.Space Then e.Handled = True
    End Sub

    Private Sub Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo.LostFocus

        ' A disabled code field means the code cannot change here, so no record is loaded.
        If Codigo.IsEnabled = False Then Exit Sub

        ' Text that is not numeric, or is numeric but below 1, leaves the screen as it is; for
        ' example, "abc" and "0" both exit here.
        If IsNumeric(Codigo.Text) = False Or Val(Codigo.Text) < 1 Then Exit Sub

        ' When focus moved to one of the parent's buttons, Novo and Voltar skip the load, and
        ' Gravar skips it only when Busca_Codigo_Repetido returns an empty string. Any other
        ' button, or no button, falls through to the load.
        If TypeOf (Keyboard.FocusedElement) Is Button Then
            Select Case DirectCast(Keyboard.FocusedElement, Button).Name
                Case Tela_Pai.B_Novo.Name
                    Exit Sub
                Case Tela_Pai.B_Gravar.Name
                    If Tela_Pai.Controlador.Busca_Codigo_Repetido(CLng(Val(Codigo.Text))) = "" Then GoTo Trava
                Case Tela_Pai.B_Voltar.Name
                    Exit Sub
            End Select
        End If

        ' Dirty tracking is paused before Editar fills the screen with the record for the typed
        ' code; this handler does not set it back itself.
        _Tela_Pai.DChecker.Pausado = True
        _Tela_Pai.Editar(CLng(Codigo.Text), True, CLng(Codigo.Text), False)
' Jump target for the Gravar case, ending the handler without loading.
Trava:
    End Sub

    Private Sub Codigo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Codigo.PreviewTextInput
        ' Only the first character of the composition is checked, and it is rejected when
        ' Verifica_Tecla_Integer returns an empty string.
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then e.Handled = True
    End Sub

    Private Sub Combo_Tipo_Cartao_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Tipo_Cartao.SelectionChanged
        If Tela_Pai Is Nothing Then Exit Sub

        ' Both branches adjust the slider menu. For the debit type, this is skipped while the
        ' controller's current line still has Ordem 0.
        If Combo_Tipo_Cartao.SelectedValue = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tipo_Cartao.Débito) Then
            If _Tela_Pai.Controlador.Linha.Ordem = 0 Then Exit Sub
            _Tela_Pai.Ajusta_Menu_Slider()
        Else
            _Tela_Pai.Ajusta_Menu_Slider()
        End If
    End Sub

    Private Sub Bandeira_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Bandeira.Clicou_Lupa
        _DChecker.Forcar_Carregar(True)
        ' Opens the brand search titled "Bandeiras - Busca", pre-filled with the current Bandeira
        ' text and with 200/70 margins, and passes the Bandeira control as the target for the
        ' result.
        _Tela_Pai.Controlador.Detalhe_Bandeira.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, _
                                               "Bandeiras - Busca", Bandeira, Nothing, Bandeira.Text,
                                               Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Bandeira,
                                               False, False, , Nothing, 0, True, True, True, "")

    End Sub

    Public Sub Remove_Tela_Geral_Nova_Info_Complementar()
        ' Hides the current child control and then moves focus back to Nome.
        Modulo_Animacoes.Ocultar_Tela(_UC_Contas_Filial_Nova_Conta, 300, 0, True,
                                      Sub() Nome.Focus(), False, Nothing)
    End Sub

    ''' <summary>
    ''' Builds a new child control on every call instead of reusing the previous one, forces the
    ''' dirty checker to load, sets the header for the given mode and shows the child over the
    ''' parent's root screen.
    ''' </summary>
    Private Sub Insere_Tela_Geral_Nova_Info_Complementar(ByVal Tipo_Tela As Tipo_Tela_Adicionar)
        Tela_Pai.DChecker.Forcar_Carregar(True)
        _UC_Contas_Filial_Nova_Conta = New UC_Cartoes_Geral_Nova_Filial_Habilitada
        Select Case Tipo_Tela
            Case Tipo_Tela_Adicionar.Copiar
                _UC_Contas_Filial_Nova_Conta.Cab_Nome.Text = "Copiar Filial Habilitada"
            Case Tipo_Tela_Adicionar.Edicao
                _UC_Contas_Filial_Nova_Conta.Cab_Nome.Text = "Editar Filial Habilitada"
            Case Tipo_Tela_Adicionar.Nova
                _UC_Contas_Filial_Nova_Conta.Cab_Nome.Text = "Nova Filial Habilitada"
        End Select
        ' The parent is handed over before the control is displayed.
        _UC_Contas_Filial_Nova_Conta.Tela_Pai = Tela_Pai
        Modulo_Animacoes.Exibir_Tela(_UC_Contas_Filial_Nova_Conta, _Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub B_Adicionar_Filial_Habilitada_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Filial_Habilitada.Click
        ' The permission is checked before anything opens; when it is missing, only the warning is
        ' shown.
        If Tela_Pai.Controlador.Controlador_Permissoes.PODE_GRAVAR_FILIAL_HABILITADA_CARTOES = False Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _
                           "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para gravar uma nova Filial.", _
                           Nothing, Nothing, False, "", 1, Nothing, B_Adicionar_Filial_Habilitada, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        ' The child is shown first and the new branch line is created afterwards, built from the
        ' controller's current card line.
        Insere_Tela_Geral_Nova_Info_Complementar(Tipo_Tela_Adicionar.Nova)
        _Tela_Pai.Controlador.Controlador_Cartao_Filial.Nova_Linha(_Tela_Pai.Controlador.Linha)
    End Sub

    Private Sub Lista_Filiais_Habilitadas_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) _
    Handles Lista_Filiais_Habilitadas.MouseDoubleClick
        ' A double click counts only when it lands on an item; clicks on empty list space are
        ' ignored.
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) = False Then Exit Sub
        B_Editar_Filial_Habilitada_Click()
    End Sub

    Private Sub B_Editar_Filial_Habilitada_Click() Handles B_Editar_Filial_Habilitada.Click
        Dim Linha As View_Administradoras_Cartao_Conta_Filial
        ' Editing needs exactly one selected branch; zero and several selections each get their
        ' own message, and permission is checked only after that.
        If Lista_Filiais_Habilitadas.SelectedItems.Count > 1 Then
            Dim Dialogo_Mensagem = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Editar",
                                               "Selecione apenas uma filial para editar.", Nothing, Nothing, False, "", 1, Nothing, B_Editar_Filial_Habilitada, False, "", True, False)
            Exit Sub
        ElseIf Lista_Filiais_Habilitadas.SelectedItems.Count = 0 Then
            Dim Dialogo_Mensagem = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Editar",
                                               "Selecione ao menos uma filial para editar.", Nothing, Nothing, False, "", 1, Nothing, B_Editar_Filial_Habilitada, False, "", True, False)
            Exit Sub
        Else
            If Tela_Pai.Controlador.Controlador_Permissoes.PODE_EDITAR_FILIAL_HABILITADA_CARTOES = False Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _
                               "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para editar uma Filial.", _
                               Nothing, Nothing, False, "", 1, Nothing, B_Editar_Filial_Habilitada, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If
            Linha = DirectCast(Lista_Filiais_Habilitadas.SelectedValue, View_Administradoras_Cartao_Conta_Filial)
            ' Positions the branch controller on the record whose Ordem matches the selected row
            ' before the child opens.
            _Tela_Pai.Controlador.Controlador_Cartao_Filial.Acha1(Function(A) A.Ordem = Linha.Ordem, Nothing, True)
            Insere_Tela_Geral_Nova_Info_Complementar(Tipo_Tela_Adicionar.Edicao)
            ' Set after Insere because that call creates the child; it keeps the branch itself
            ' fixed while the other fields are edited.
            _UC_Contas_Filial_Nova_Conta.Filial.IsEnabled = False
        End If
    End Sub

    Private Sub B_Copiar_Filial_Habilitada_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Copiar_Filial_Habilitada.Click
        Dim Linha As View_Administradoras_Cartao_Conta_Filial
        ' Same single-selection and permission rules as editing, but here a new line is created
        ' instead of an existing one being positioned.
        If Lista_Filiais_Habilitadas.SelectedItems.Count > 1 Then
            Dim Dialogo_Mensagem = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Copiar",
                                               "Selecione apenas uma filial para copiar.", Nothing, Nothing, False, "", 1, Nothing, B_Copiar_Filial_Habilitada, False, "", True, False)
            Exit Sub
        ElseIf Lista_Filiais_Habilitadas.SelectedItems.Count = 0 Then
            Dim Dialogo_Mensagem = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Copiar",
                                               "Selecione uma filial para copiar.", Nothing, Nothing, False, "", 1, Nothing, B_Copiar_Filial_Habilitada, False, "", True, False)
            Exit Sub
        Else
            If Tela_Pai.Controlador.Controlador_Permissoes.PODE_COPIAR_FILIAL_HABILITADA_CARTOES = False Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _
                               "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para copiar uma Filial.", _
                               Nothing, Nothing, False, "", 1, Nothing, B_Copiar_Filial_Habilitada, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If
            Linha = DirectCast(Lista_Filiais_Habilitadas.SelectedValue, View_Administradoras_Cartao_Conta_Filial)
            _Tela_Pai.Controlador.Controlador_Cartao_Filial.Nova_Linha(_Tela_Pai.Controlador.Linha)
            ' Copies the selected view row's values onto the new branch entity, passing the three
            ' listed property names to the transfer.
            JaltaRio_Funcoes.Objetos.Transfere_Dados(Of View_Administradoras_Cartao_Conta_Filial, Administradoras_Cartao_Filial_Conta)(Linha, _Tela_Pai.Controlador.Controlador_Cartao_Filial.Linha, _
                                                                       {"Ordem", "Ordem_Fornecedor", "Ordem_Conta_Bancaria"}, Nothing, False)
            ' The supplier and bank-account keys are written both on the line and on the matching
            ' detail's Valor_Salvar, so each pair stays in step.
            _Tela_Pai.Controlador.Controlador_Cartao_Filial.Linha.Ordem_Fornecedor = Linha.Ordem_Fornecedor
            _Tela_Pai.Controlador.Controlador_Cartao_Filial.Detalhe_Fornecedor.Valor_Salvar = Linha.Ordem_Fornecedor

            _Tela_Pai.Controlador.Controlador_Cartao_Filial.Linha.Ordem_Conta_Bancaria = Linha.Ordem_Conta_Bancaria
            _Tela_Pai.Controlador.Controlador_Cartao_Filial.Detalhe_Conta_Banc.Valor_Salvar = Linha.Ordem_Conta_Bancaria
            Insere_Tela_Geral_Nova_Info_Complementar(Tipo_Tela_Adicionar.Copiar)
        End If
    End Sub

    Private Sub B_Apagar_Filial_Habilitada_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar_Filial_Habilitada.Click
        ' Removal accepts several selected branches at once; only an empty selection is refused.
        If Lista_Filiais_Habilitadas.SelectedItems.Count = 0 Then
            Dim Dialogo_Mensagem = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover",
                                               "Selecione ao menos uma filial para remover.", Nothing, Nothing, False, "", 1, Nothing, B_Apagar_Filial_Habilitada, False, "", True, False)
            Exit Sub
        Else
            If Tela_Pai.Controlador.Controlador_Permissoes.PODE_REMOVER_FILIAL_HABILITADA_CARTOES = False Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _
                               "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para remover uma Filial.", _
                               Nothing, Nothing, False, "", 1, Nothing, B_Apagar_Filial_Habilitada, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If
            Tela_Pai.DChecker.Forcar_Carregar(True)
            Dim Lista_Itens_Selecionados = New List(Of View_Administradoras_Cartao_Conta_Filial)
            ' Takes a snapshot of the selection into a list that travels with the dialog, so the
            ' callback works on the rows chosen when the dialog opened.
            Lista_Itens_Selecionados.AddRange((From A In Lista_Filiais_Habilitadas.SelectedItems Select DirectCast(A, View_Administradoras_Cartao_Conta_Filial)))

            ' The confirmation defaults to "Não"; the two styles go with the "Sim" and "Não"
            ' buttons in that order.
            Dim Dialogo_Remover = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", _
                                               "Deseja realmente remover do banco de dados a(s) filial(ais) habilitada(s) selecionada(s)?", _
                                               {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", 1, Lista_Itens_Selecionados _
                                               , B_Apagar_Filial_Habilitada, False, "", True, False)

            AddHandler Dialogo_Remover.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)
                                                              ' Only an answer other than "Não" goes on to delete
                                                              ' anything.
                                                              If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub
                                                              Dim P_Itens As List(Of View_Administradoras_Cartao_Conta_Filial) = Parametros.Parametros_Adicionais
                                                              Dim Item As Integer
                                                              Try
                                                                  For Item = 0 To P_Itens.Count - 1
                                                                      ' Each branch is removed by its Ordem, and the
                                                                      ' button states are refreshed after each removal.
                                                                      _Tela_Pai.Controlador.Controlador_Cartao_Filial.Remove_Filial(P_Itens(Item).Ordem)
                                                                      _Tela_Pai.Controlador.Atualiza_Propriedades_Botoes()
                                                                  Next
                                                                  ' Once the list is empty there is nothing left to
                                                                  ' select, so focus goes back to the add button.
                                                                  If _Tela_Pai.Controlador.Controlador_Cartao_Filial.Lista.Count = 0 Then Dialogo_Mensagem.Retorno_Foco = B_Adicionar_Filial_Habilitada

                                                                  ' Saved once, after all removals; any exception in
                                                                  ' the loop or the save is shown as a message instead
                                                                  ' of being raised.
                                                                  _Tela_Pai.Controlador.Controlador_Cartao_Filial.Gravar_Lista()
                                                              Catch ex As Exception
                                                                  Dim D = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", 1, Nothing, Nothing, False, "", True, False)
                                                              End Try
                                                          End Sub
        End If


    End Sub

    Private Sub B_Ajuda_Filiais_Habilitadas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Filiais_Habilitadas.MouseUp

        ' The Static local keeps the popup between clicks, so a new one opens only if none exists
        ' yet or the last one was closed; repeated clicks while it is open do nothing.
        Static Dialogo_Ajuda As Ajuda_Filiais_Habilitadas_Cartoes
        If Dialogo_Ajuda Is Nothing OrElse Dialogo_Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Dialogo_Ajuda = New Ajuda_Filiais_Habilitadas_Cartoes
            Dialogo_Ajuda.Mostrar(Me, B_Ajuda_Filiais_Habilitadas, Nothing)
        End If

    End Sub

    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus
        ' The duplicate-name check runs only while the current record's Ordem is 0.
        If Tela_Pai.Controlador.Linha.Ordem <> 0 Then Exit Sub
        Dim Codigo_Repetido = Tela_Pai.Controlador.Busca_Nome_Repetido(Nome.Text)
        ' Busca_Nome_Repetido returns 0 when the name is free, which clears the warning; for a
        ' clash it returns the other record's code, for example 15, which gives "...pelo código
        ' 15.".
        If Codigo_Repetido = 0 Then
            Me.Nome.Mensagem_Atencao = ""
        Else
            Me.Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & Codigo_Repetido & "."
        End If
    End Sub

    Private Sub Bandeira_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles Bandeira_Adicionar.Click
        ' Opens the basic brand registration using UC_Cadastro_Basico_Inativo, with Bandeira as
        ' the control that receives the result.
        Tela_Pai.Controlador.Detalhe_Bandeira.Cadastro_Basico(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                       New UC_Cadastro_Basico_Inativo, "Bandeiras",
                                                       Bandeira, 25, False, , 0)
    End Sub
End Class
