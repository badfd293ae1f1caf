' Backs an employee permissions panel: a folder tree filters the permission list, a button checks
' or clears every visible permission as a group, and an options menu copies the current employee's
' permissions to all other employees or to ones picked in a multi-select search. All work goes
' through the parent screen in Tela_Pai, whose Controlador holds the current employee (Linha), the
' permission list and the employee list. The copy paths start at a menu click and go through a
' confirmation dialog or a search result. Those are kept in WithEvents fields so their completion
' events reach this class, and each path ends in one of the two copy loops. Tree and list handlers
' are attached once on Loaded, and help for one specific permission opens from its help button.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Funcoes

Public Class UC_Funcionarios_Permissoes_Nova_Versao

    ''' <summary>
    ''' Parent screen; it has to be set before any handler runs, since every method reads its
    ''' Controlador and uses its Tela_Raiz and Tela_Em_Si to host dialogs and cursors.
    ''' </summary>
    Public Property Tela_Pai As Tela_Funcionarios

    ''' <summary>
    ''' Declared WithEvents so each new confirmation dialog assigned in Menu_Opcoes_Click is hooked
    ''' to _Dialogo_Copiar_Todos_Dialogo_Concluido; assigning a new one unhooks the previous dialog.
    ''' </summary>
    Private WithEvents _Dialogo_Copiar_Todos As Dialogo
    ''' <summary>
    ''' Same WithEvents pattern for the multi-select employee search, whose result arrives in
    ''' _Pesquisa_Funcionarios_Terminou_Pesquisa_Selecao_Multipla.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' Shows the help popup for the external-program XML export permission, anchored to the
    ''' permission list.
    ''' </summary>
    Private Sub Exibir_Ajuda_NFe_Exportar_Programa_Externo()

        ' Static keeps the popup between calls, so a second click while it is still open does
        ' nothing instead of stacking another popup; once its state is Fechado a fresh one is
        ' built.
        Static _helpPopup As Ajuda_Permissoes_NFe

        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _helpPopup = New Ajuda_Permissoes_NFe
            _helpPopup.Mostrar(Tela_Pai, ListBox_Permissoes, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Toggles the visible permissions as a group: if any counted item is unchecked, everything
    ''' gets checked, otherwise everything gets cleared.
    ''' </summary>
    Private Sub Marcar_Desmarcar_Permissoes()
        Dim Permissoes As IEnumerable(Of Funcionarios_Conf)

        ' With Corporate enabled every filtered item counts; without it, Corporate and
        ' Corporate_Plus items are left out, matching the loop below that also skips them.
        ' Example: three items with empty Template, two checked and one unchecked, give Habilitado
        ' = True, so all three become checked; the next click finds none unchecked and clears them
        ' all.
        Dim Habilitado = False
        If Ambiente.Seguranca.Habilita_Corporate Then
            Habilitado = (From Item In Tela_Pai.Controlador.Controlador_Permissoes.Lista_Filtrada
                          Where Item.Valor_Boolean = False).Any
        Else
            Permissoes = From F In Tela_Pai.Controlador.Controlador_Permissoes.Lista_Filtrada
                         Where F.Corporate = False AndAlso F.Corporate_Plus = False

            Habilitado = (From Item In Permissoes
                          Where Item.Valor_Boolean = False).Any
        End If

        ' Only items with an empty Template are changed, and corporate items stay untouched when
        ' Corporate is not enabled.
        For Each Item In Tela_Pai.Controlador.Controlador_Permissoes.Lista_Filtrada
            If Item.Template = "" Then
                If (Item.Corporate OrElse Item.Corporate_Plus) AndAlso Not Ambiente.Seguranca.Habilita_Corporate Then
                    Continue For
                Else
                    Item.Valor_Boolean = Habilitado
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Copies the current employee's permissions onto every other entry of the employee list, then
    ''' reports success.
    ''' </summary>
    Private Async Sub Copiar_Permissoes_Para_Todos()

        For I As Integer = -1 To Tela_Pai.Controlador.Controlador_Lista_Funcionarios.Lista.Count - 1
            Tela_Pai.Tela_Em_Si.Cursor = Cursors.Wait

            If I <> Tela_Pai.Controlador.Linha.Ordem Then
                ' Entry -1 only receives permissions; unlike the other entries it gets no empty
                ' Funcionarios row created first.
                If I = -1 Then
                    ' When the source has no permissions, the target's existing permissions are
                    ' left as they were, not cleared.
                    If Tela_Pai.Controlador.Linha.Permissoes IsNot Nothing AndAlso Tela_Pai.Controlador.Linha.Permissoes.Count > 0 Then
                        ' The list is rebuilt for each target, so no two targets share one list
                        ' object.
                        Dim Permissoes_Novo = (From Item In Tela_Pai.Controlador.Linha.Permissoes
                                               Select Item.Conversao_Classe).ToList

                        For Each Item In Permissoes_Novo

                            ' Each copy is marked for insertion and stripped of its employee,
                            ' employee code and parent permission, so it is saved as a new row for
                            ' the target instead of pointing back at the source.
                            Item.Acao = Acao_Crud.Inclusao
                            Item.Funcionario = Nothing
                            Item.Codigo_Funcionario = Nothing
                            Item.Permissao_Pai = Nothing

                        Next

                        Tela_Pai.Controlador.Controlador_Lista_Funcionarios.Lista_Filtrada(I).Permissoes = Permissoes_Novo

                    End If
                Else
                    ' Targets with no loaded row get an empty Funcionarios before receiving
                    ' permissions.
                    If Tela_Pai.Controlador.Controlador_Lista_Funcionarios.Lista_Filtrada(I).Linha Is Nothing Then
                        Tela_Pai.Controlador.Controlador_Lista_Funcionarios.Lista_Filtrada(I).Linha = Activator.CreateInstance(Of Funcionarios)()
                    End If

                    If Tela_Pai.Controlador.Linha.Permissoes IsNot Nothing AndAlso Tela_Pai.Controlador.Linha.Permissoes.Count > 0 Then
                        Dim Permissoes_Novo = (From Item In Tela_Pai.Controlador.Linha.Permissoes
                                               Select Item.Conversao_Classe).ToList

                        For Each Item In Permissoes_Novo

                            Item.Acao = Acao_Crud.Inclusao
                            Item.Funcionario = Nothing
                            Item.Codigo_Funcionario = Nothing
                            Item.Permissao_Pai = Nothing

                        Next

                        Tela_Pai.Controlador.Controlador_Lista_Funcionarios.Lista_Filtrada(I).Permissoes = Permissoes_Novo
                    End If
                End If
            End If

        Next

        ' The cursor is restored and success is reported no matter how many targets changed,
        ' including when the source had no permissions.
        Tela_Pai.Tela_Em_Si.Cursor = Cursors.Arrow

        Dim TituloResultado = "Atenção"
        Dim MensagemResultado = "Processo concluído com sucesso."
        Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, TituloResultado, MensagemResultado, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Marcar_Desmarcar_Todos, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    ''' <summary>
    ''' Same copy as Copiar_Permissoes_Para_Todos, limited to the Ordem values chosen in the search;
    ''' this one sets the wait cursor on Tela_Raiz instead of Tela_Em_Si.
    ''' </summary>
    Private Async Sub Copiar_Permissoes_Para_Alguns(Ordens As IEnumerable(Of Integer))

        For I As Integer = -1 To Tela_Pai.Controlador.Controlador_Lista_Funcionarios.Lista.Count - 1
            Tela_Pai.Tela_Raiz.Cursor = Cursors.Wait

            If I <> Tela_Pai.Controlador.Linha.Ordem Then
                ' Ordens.Contains scans the selection on every pass, so the work grows with list
                ' size times selection size.
                If Ordens.Contains(I) Then
                    If I = -1 Then
                        If Tela_Pai.Controlador.Linha.Permissoes IsNot Nothing AndAlso Tela_Pai.Controlador.Linha.Permissoes.Count > 0 Then
                            Dim Permissoes_Novo = (From Item In Tela_Pai.Controlador.Linha.Permissoes
                                                   Select Item.Conversao_Classe).ToList

                            For Each Item In Permissoes_Novo

                                Item.Acao = Acao_Crud.Inclusao
                                Item.Funcionario = Nothing
                                Item.Codigo_Funcionario = Nothing
                                Item.Permissao_Pai = Nothing

                            Next

                            Tela_Pai.Controlador.Controlador_Lista_Funcionarios.Lista_Filtrada(I).Permissoes = Permissoes_Novo
                        End If
                    Else
                        If Tela_Pai.Controlador.Controlador_Lista_Funcionarios.Lista_Filtrada(I).Linha Is Nothing Then
                            Tela_Pai.Controlador.Controlador_Lista_Funcionarios.Lista_Filtrada(I).Linha = Activator.CreateInstance(Of Funcionarios)()
                        End If

                        If Tela_Pai.Controlador.Linha.Permissoes IsNot Nothing AndAlso Tela_Pai.Controlador.Linha.Permissoes.Count > 0 Then
                            Dim Permissoes_Novo = (From Item In Tela_Pai.Controlador.Linha.Permissoes
                                                   Select Item.Conversao_Classe).ToList

                            For Each Item In Permissoes_Novo

                                Item.Acao = Acao_Crud.Inclusao
                                Item.Funcionario = Nothing
                                Item.Codigo_Funcionario = Nothing
                                Item.Permissao_Pai = Nothing

                            Next

                            Tela_Pai.Controlador.Controlador_Lista_Funcionarios.Lista_Filtrada(I).Permissoes = Permissoes_Novo
                        End If
                    End If
                End If
            End If
        Next

        Tela_Pai.Tela_Raiz.Cursor = Cursors.Arrow

        Dim TituloResultado = "Atenção"
        Dim MensagemResultado = "Processo concluído com sucesso."
        Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, TituloResultado, MensagemResultado, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Marcar_Desmarcar_Todos, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    ''' <summary>
    ''' Any answer other than Não, which with this dialog's buttons means Sim, starts the copy to
    ''' everyone.
    ''' </summary>
    Private Sub _Dialogo_Copiar_Todos_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Copiar_Todos.Dialogo_Concluido

        If Dialogo.Botao_Selecionado = "Não" Then Return
        Copiar_Permissoes_Para_Todos()

    End Sub

    ''' <summary>
    ''' A cancelled or missing result does nothing. Otherwise the chosen employees are reduced to
    ''' their Ordem values, which the copy loop matches against its index. An empty selection still
    ''' runs the loop, which then changes nothing but still reports success.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean, Entidades_Selecionadas As System.Collections.Generic.List(Of Funcionarios)) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa_Selecao_Multipla

        If Cancelado Then Return
        If Entidades_Selecionadas Is Nothing Then Return

        Dim Ordens = (From Item In Entidades_Selecionadas
                      Select Item.Ordem).ToList

        Copiar_Permissoes_Para_Alguns(Ordens)

    End Sub

    ''' <summary>
    ''' Routes option-menu clicks by the clicked item's name, compared in upper case.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)

        Dim Button = Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioMenuItem))
        Select Case Button.ToUpper
            Case "COPIAR_PARA_TODOS"
                ' Only builds the Sim/Não confirmation; the copy runs later, from the
                ' Dialogo_Concluido handler, once the user answers.
                _Dialogo_Copiar_Todos = New Dialogo(Tela_Pai.Tela_Raiz,
                                                    Tela_Pai.Tela_Em_Si,
                                                    "Atenção",
                                                    "Deseja realmente copiar as permissões do usuário atual para todos os demais funcionários?",
                                                    New String() {"Sim", "Não"},
                                                    New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                    False,
                                                    "",
                                                    Tamanhos_Dialogo_Modal.Pequeno,
                                                    Nothing,
                                                    B_Copiar_Permissoes_Opcoes, False, "", True, False)

            Case "COPIAR_PARA_ALGUNS"
                _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                                                                     {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios"},
                                                                                                                                                     "Estilo_Expander_Busca_Cadastro",
                                                                                                                                                     "Estilo_Borda_Externa_Cadastro",
                                                                                                                                                     "Nome",
                                                                                                                                                     New Tela_Funcionarios_Busca_Filtro(),
                                                                                                                                                     Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                                                                     Ambiente.Versao_Shop.Todas,
                                                                                                                                                     New Classe_Funcionarios(True, False),
                                                                                                                                                     Nothing, Nothing, "", Nothing)

                ' The current employee's Ordem is excluded from the search results, so the source
                ' cannot be picked as a target.
                _Pesquisa_Funcionarios.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Funcionarios(True)
                _Pesquisa_Funcionarios.Controlador.Controlador_Filtro.Ordens_Desconsiderar.Add(Tela_Pai.Controlador.Linha.Ordem)

                ' With the LanreTor limitation on, only employees whose Codigo lies between Minima
                ' and Maxima inclusive are listed; with a range of 100 to 199, codes 100 and 199
                ' appear but 200 does not.
                If Ambiente.Sistema.Habilita_Limitacao_Funcionario_LanreTor Then
                    _Pesquisa_Funcionarios.Controlador.Pesquisa_Filtro_Obrigatorio = Function(F) F.Codigo >= Ambiente.LanreTor_Funciomarios_Faixa.Minima AndAlso F.Codigo <= Ambiente.LanreTor_Funciomarios_Faixa.Maxima
                End If

                _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, B_Marcar_Desmarcar_Todos, "", New Thickness(), B_Marcar_Desmarcar_Todos, True, True, True, True, True)
        End Select

    End Sub

    ''' <summary>
    ''' Receives MouseUp bubbling up from the permission list and acts only when the click came from
    ''' inside the B_Ajuda content control of a list item bound to a Funcionarios_Conf.
    ''' </summary>
    Private Sub ContentControl_Ajuda_MouseUp(sender As Object, e As RoutedEventArgs)

        If Not (TypeOf e.OriginalSource Is DependencyObject) Then Return

        Dim ContentControl = Arvore_Visual.Localiza_Visual_Parent(Of ContentControl)(e.OriginalSource, Nothing)
        If ContentControl Is Nothing Then Return

        If Not ContentControl.Name = "B_Ajuda" Then Return

        Dim Item = Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioListBoxItem)(e.OriginalSource, Nothing)
        If Item Is Nothing Then Return

        If Not TypeOf CType(Item, FrameworkElement).DataContext Is Funcionarios_Conf Then Return

        Dim Permissao As Funcionarios_Conf
        Permissao = CType(Item, FrameworkElement).DataContext

        ' Only this one permission has help; clicks on the help buttons of other permissions are
        ' ignored.
        If Permissao.ID = "OUTROS_NFE_PERMITE_EXPORTAR_XML_PROGRAMA_EXTERNO" Then
            Exibir_Ajuda_NFe_Exportar_Programa_Externo()
        End If

    End Sub

    ''' <summary>
    ''' Clicks bubble up from every button in the folder tree, but only radio buttons count. Their
    ''' enclosing TreeViewItem is selected, so the click drives the same folder filtering and
    ''' expansion as selecting the row directly.
    ''' </summary>
    Private Sub JaltaRioRadioButton_Click(sender As Object, e As RoutedEventArgs)

        If Not TypeOf e.OriginalSource Is RadioButton Then Exit Sub
        Dim Botao = CType(e.OriginalSource, RadioButton)

        If Botao Is Nothing Then Exit Sub

        Dim Treeview_Item = Arvore_Visual.Localiza_Visual_Parent(Of TreeViewItem)(Botao, Nothing)

        If Treeview_Item Is Nothing Then Return

        Treeview_Item.IsSelected = True

    End Sub

    ''' <summary>
    ''' Loaded can fire again when the control re-enters the visual tree. The Static flag limits
    ''' handler attachment and the menu removal to the first load; without it, each click would run
    ''' its handler once per load.
    ''' </summary>
    Private Sub UC_Funcionarios_Permissoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static _handlersAttached As Boolean = False
        If _handlersAttached Then
            Return
        End If
        _handlersAttached = True

        ' AddHandler on the containers lets routed events raised by child elements reach these
        ' handlers.
        ListBox_Permissoes.AddHandler(Control.MouseUpEvent, New System.Windows.RoutedEventHandler(AddressOf ContentControl_Ajuda_MouseUp))
        TreeView_Pastas.AddHandler(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf JaltaRioRadioButton_Click))
        ' For LanreTor_S clients the copy-to-all entry is removed from the first top-level menu
        ' item, leaving only the selective copy.
        If Ambiente.Clientes.LanreTor_S Then
            DirectCast(Menu_Opcoes.Items(0), JaltaRioMenuItem).Items.Remove(Copiar_Para_Todos)
        End If

    End Sub

    ''' <summary>
    ''' Selection of static TreeViewItem containers is ignored; only bound Permissao items filter
    ''' the list, and header entries are skipped. A selected item of any other type makes the
    ''' DirectCast throw.
    ''' </summary>
    Private Sub TreeView_Pastas_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles TreeView_Pastas.SelectedItemChanged

        If TreeView_Pastas.SelectedItem Is Nothing Then Exit Sub

        Dim TreeView_Item = TryCast(TreeView_Pastas.SelectedItem, TreeViewItem)
        If TreeView_Item IsNot Nothing Then Exit Sub

        ' -----> Cast
        Dim Permissao = DirectCast(TreeView_Pastas.SelectedItem, Permissao)

        If Permissao.Cabecalho Then Exit Sub
        Tela_Pai.Controlador.Controlador_Permissoes.Filtrar_Pasta(Permissao.ID)

    End Sub

    ''' <summary>
    ''' Each click recomputes the toggle direction from the currently filtered permissions, so the
    ''' button's effect depends on the folder being shown.
    ''' </summary>
    Private Sub B_Marcar_Desmarcar_Todos_Click1(sender As Object, e As RoutedEventArgs) Handles B_Marcar_Desmarcar_Todos.Click

        Marcar_Desmarcar_Permissoes()

    End Sub

    ''' <summary>
    ''' Walks up the visual tree until it reaches an element whose exact runtime type is T, so
    ''' derived types do not match. It returns Nothing when it passes the root without a match.
    ''' </summary>
    Private Function VisualUpwardSearch(Of T)(ByVal source As DependencyObject) As DependencyObject

        While source IsNot Nothing AndAlso source.[GetType]() IsNot GetType(T)
            source = System.Windows.Media.VisualTreeHelper.GetParent(source)
        End While

        Return source

    End Function

    Private Sub TreeView_Pastas_Selected(sender As Object, e As RoutedEventArgs)

        ' Expands the folder that became selected, so choosing a folder by click or through its
        ' radio button also opens it.
        Dim TreeView_Item = CType(VisualUpwardSearch(Of TreeViewItem)(CType(e.OriginalSource, DependencyObject)), TreeViewItem)

        If TreeView_Item IsNot Nothing Then

            TreeView_Item.IsExpanded = True

        End If

    End Sub

    ''' <summary>
    ''' Nothing happens on deselection; the folder's expansion and the current filter stay as they
    ''' were.
    ''' </summary>
    Private Sub TreeView_Pastas_Unselected(sender As Object, e As RoutedEventArgs)

    End Sub

End Class
