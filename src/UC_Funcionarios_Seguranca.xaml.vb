' Provides the security tab of the employee screen, where access items are added to, removed from
' and ticked on the current employee's security list. Items are picked from a tree bound to the
' catalogue of existing securities, then checked against the list held by the parent screen's
' controller so no duplicate option or group is added. Every edit ends in Seta_Dirty, which marks
' the parent screen as changed and enables its save action. Two menu paths copy the current
' employee's securities to every other employee or to employees chosen in a multi-selection
' search; each runs in the parent controller under a wait cursor.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classes.Extensoes
Imports JaltaRio_Classe_Dados
Imports S9_Recursos
Imports S9_Ambiente
Imports S9_Funcoes
Imports System.Data.Entity
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls

Public Class UC_Funcionarios_Seguranca
#Region "DECLARAÇÕES"
    Public ReadOnly Property Tela_Pai As Tela_Funcionarios
        Get
            ' A Static local in an instance property is kept per instance, so the visual tree is
            ' walked up to the enclosing Tela_Funcionarios only on the first read and the found
            ' value is reused afterwards.
            Static _telaPaiCache As Tela_Funcionarios = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Funcionarios)(Me, Nothing)
            Return _telaPaiCache
        End Get
    End Property

    Private ReadOnly Property Controlador_Seguranca As S9_Funcoes.Seguranca.Classe_Segurancas
        Get
            ' Read through the parent on every access, so the list edited here is the one owned by
            ' the parent screen's controller rather than a copy held by this control.
            Return Tela_Pai.Controlador.Controlador_Segurancas
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so that assigning a new dialog to this field connects its
    ''' Dialogo_Concluido event to the handler below.
    ''' </summary>
    Private WithEvents _Dialogo_Copiar_Todos As S9_Funcoes.Dialogo

    ''' <summary>
    ''' Declared WithEvents so that a search created in Menu_Opcoes_Click delivers its
    ''' multi-selection result to _Pesquisa_Funcionarios_Terminou_Pesquisa_Selecao_Multipla.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region 'DECLARAÇÕES

#Region "EVENTOS"
    Private Sub _Dialogo_Copiar_Todos_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Copiar_Todos.Dialogo_Concluido

        ' Any answer other than "Não" goes on to the copy.
        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        Copiar_Segurancas_Para_Todos()

    End Sub

    ''' <summary>
    ''' Receives the employees chosen in the "copy to some" search and passes only their Ordem
    ''' values on.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean, Entidades_Selecionadas As List(Of Funcionarios)) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa_Selecao_Multipla
        Dim Ordens As IEnumerable(Of Integer)

        ' A cancelled search or a null selection copies nothing.
        If Cancelado = True Then
            Exit Sub
        End If

        If Entidades_Selecionadas Is Nothing Then
            Exit Sub
        End If

        ' ToList takes the Ordem values once, so the copy works on a fixed set of keys.
        Ordens = (From Ent In Entidades_Selecionadas Select Ent.Ordem).ToList

        Copiar_Segurancas_Para_Alguns(Ordens)

    End Sub

    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)
        ' The clicked menu ID is upper-cased before it is compared with the uppercase cases below.
        Dim ID As String = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource).ToUpper

        Select Case ID

            Case "COPIAR_PARA_TODOS"

                ' The dialog is not shown here and now; the copy starts only when it completes
                ' with "Sim", through the WithEvents handler on this field.
                Me._Dialogo_Copiar_Todos = New Dialogo(Tela_Pai.Tela_Raiz,
                                                     Tela_Pai.Tela_Em_Si,
                                                     Titulo:="Atenção",
                                                     Botoes:={"Sim", "Não"},
                                                     Botao_Cancelar:=False,
                                                     Texto_Principal:="Deseja realmente copiar as seguranças do usuário atual para todos os demais funcionários?",
                                                     Estilos_Botoes:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                     Objeto_Foco_Retorno:=B_Copiar_Permissoes_Opcoes)

            Case "COPIAR_PARA_ALGUNS"

                ' A new search is built on each click, so the filters below apply only to this run
                ' of the search.
                Me._Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(Titulo:="Funcionários - Busca",
                                                                                                                                                         Nomes_Templates:={"Busca_Simples_Funcionarios",
                                                                                                                                                                           "Busca_Media_Funcionarios"},
                                                                                                                                                         Nome_Estilo_Expander_Busca:="Estilo_Expander_Busca_Movimento",
                                                                                                                                                         Nome_Estilo_Borda_Externa:="Estilo_Borda_Externa_Movimento",
                                                                                                                                                         UserControl_Filtro:=New Tela_Funcionarios_Busca_Filtro,
                                                                                                                                                         Ultimos_Acessados_Titulo:="Últimos Acessados",
                                                                                                                                                         Controlador:=New Classe_Funcionarios(Filtrar:=True),
                                                                                                                                                         Versao_Shop:=Ambiente.Versao_Shop.B,
                                                                                                                                                         Nome_Campo_Relevante:="Nome_Pesquisa")

                Me._Pesquisa_Funcionarios.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Funcionarios(Filtrar:=True)

                ' Excludes the employee being edited from the results, so securities are never
                ' copied onto their own source.
                Me._Pesquisa_Funcionarios.Controlador.Controlador_Filtro.Ordens_Desconsiderar.Add(Me.Tela_Pai.Controlador.Linha.Ordem)

                If Ambiente.Sistema.Habilita_Limitacao_Funcionario_LanreTor Then

                    ' Under this setting only employees whose Codigo falls within the configured
                    ' Minima to Maxima range, both ends included, can be returned.
                    Me._Pesquisa_Funcionarios.Controlador.Pesquisa_Filtro_Obrigatorio = Function(F) F.Codigo >= Ambiente.LanreTor_Funciomarios_Faixa.Minima AndAlso F.Codigo <= Ambiente.LanreTor_Funciomarios_Faixa.Maxima

                End If

                ' The chosen employees arrive later through Terminou_Pesquisa_Selecao_Multipla,
                ' not as a return value of this call.
                Me._Pesquisa_Funcionarios.Abrir_Selecao(Tela_Pai.Tela_Raiz,
                                                        Tela_Pai.Tela_Em_Si,
                                                        Retorno_Foco:=Me.B_Marcar_Desmarcar_Todos)

        End Select

    End Sub

    ''' <summary>
    ''' Guards the one-time setup in the Loaded handler.
    ''' </summary>
    Private _jaCarregado As Boolean

    Private Sub UC_Funcionarios_Seguranca_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' WPF can raise Loaded more than once, for example when the control re-enters the visual
        ' tree; without this guard the menu items would be removed again and a second MouseUp
        ' handler would be added.
        If _jaCarregado Then
            Exit Sub
        End If

        _jaCarregado = True

        ' The tree shows the shared catalogue of all existing security items, not the employee's
        ' own list.
        Me.Arvore.ItemsSource = S9_Funcoes.Seguranca.Segurancas_Existentes.Instancia.Lista

        ' In fiscal mode the "mark delete" menu item is removed and the delete column hidden, so
        ' Apagar can be neither seen nor bulk-toggled.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then

            CType(Menu_Marcar_Todos.Items(0), JaltaRioControls.JaltaRioMenuItem).Items.Remove(Marcar_Apagar)

            Coluna_Apagar.Visibility = Visibility.Collapsed

        End If

        If Ambiente.Clientes.LanreTor_S Then

            CType(Me.Menu_Opcoes.Items(0), JaltaRioControls.JaltaRioMenuItem).Items.Remove(Me.Copiar_Para_Todos)

        End If

        ' Checkbox clicks inside the grid are noticed through MouseUp; Seta_Dirty then decides
        ' whether the click landed on an enabled checkbox.
        Me.DataGrid_Segurancas.AddHandler(UIElement.MouseUpEvent, New RoutedEventHandler(AddressOf Seta_Dirty))

    End Sub

    Private Sub B_Incluir_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Incluir_Lista.Click

        If Me.Arvore.SelectedItem Is Nothing Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                           Tela_Pai.Tela_Em_Si,
                           Titulo:="Atenção",
                           Texto_Principal:="Selecione um item para incluir na lista.",
                           Objeto_Foco_Retorno:=B_Incluir_Lista)

            Exit Sub

        End If

        ' The new item is always attached to the employee currently loaded in the parent screen.
        Adicionar_Seguranca(DirectCast(Me.Arvore.SelectedItem, S9_Funcoes.Seguranca.Item_Seguranca), Me.Tela_Pai.Controlador.Linha.Ordem, B_Incluir_Lista)

    End Sub

    ''' <summary>
    ''' Adds one catalogue item to the employee's list unless an equal entry already exists. Options
    ''' match an entry with no group by Descricao, or failing that by Codigo; groups match on both
    ''' Grupo and Codigo. Only entries with the same Funcionario count, so the same item may exist
    ''' for other employees.
    ''' </summary>
    Private Async Sub Adicionar_Seguranca(Item As S9_Funcoes.Seguranca.Item_Seguranca, Funcionario As Integer, Retorno_Foco As UIElement)
        Dim Codigo_Existe As Boolean = False
        Dim Opção_Existe As Boolean = False

        If Item.Opcao Then

            ' The first search compares option descriptions; the code search below runs only if
            ' this one finds nothing.
            Dim Op = From O In Controlador_Seguranca.Lista
                     Where O.Opcao_Sistema IsNot Nothing AndAlso
                           O.Opcao_Sistema.Descricao = Item.Descricao AndAlso
                           O.Grupo_Sistema Is Nothing AndAlso
                           O.Funcionario = Funcionario

            If Op.Count > 0 Then

                Opção_Existe = True

            End If

            If Opção_Existe = False Then

                Dim Opc = From O In Controlador_Seguranca.Lista
                          Where O.Opcao_Sistema IsNot Nothing AndAlso
                                O.Opcao_Sistema.Codigo = Item.Codigo AndAlso
                                O.Grupo_Sistema Is Nothing AndAlso
                                O.Funcionario = Funcionario

                If Opc.Count > 0 Then

                    Opção_Existe = True

                End If

            End If

        Else

            Dim Cod = From O In Controlador_Seguranca.Lista
                      Where O.Grupo_Sistema IsNot Nothing AndAlso
                          O.Grupo_Sistema.Grupo = Item.Grupo AndAlso
                          O.Grupo_Sistema.Codigo = Item.Codigo AndAlso
                          O.Funcionario = Funcionario

            If Cod.Count > 0 Then

                Codigo_Existe = True

            End If

        End If

        Dim Ambiente_Oticas As Boolean
        ' Under this flag items of screens 701 and 703 are always refused, and with WelvaZo every
        ' item is. Either way the user sees the "already added" message.
        Ambiente_Oticas = (Ambiente.Sistema.Habilita_Ambientes_Oticas_Diferenciados AndAlso (Item.Tela = "701" Or Item.Tela = "703")) OrElse Ambiente.Clientes.WelvaZo

        Dim S As Segurancas

        ' Any one of the three flags sends the user to the message below; only when all three are
        ' False is a new entry built.
        Select Case Codigo_Existe Or Opção_Existe Or Ambiente_Oticas

            Case False

                ' The new entry is given the employee first and then set up either as an option or
                ' as a group, matching the kind of the catalogue item.
                S = New Segurancas

                S.Seta_Funcionario(Funcionario)

                If Item.Opcao Then

                    S.Initialize_Opcao(Item)

                Else

                    S.Initialize_Grupo(Item.Codigo, Item.Grupo)

                End If

                Controlador_Seguranca.Lista.Add(S)

                Seta_Dirty()

                Controlador_Seguranca.Envia_Propriedade_Alterada("Lista_Ordenada")

                ' Focus is sent back to the caller's button, so several items can be added in a
                ' row.
                Tela_Busca_Simples.Seta_Objeto_Foco(Retorno_Foco)

            Case True

                Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                       Tela_Pai.Tela_Em_Si,
                                       Titulo:="Atenção",
                                       Texto_Principal:="Este item já foi adicionado a lista e/ou não possui permissoões para ser " &
                                       "acessado por este opção no formato que Sr. está adicionando.",
                                       Objeto_Foco_Retorno:=Retorno_Foco)

        End Select

    End Sub

    ''' <summary>
    ''' The confirmation dialog is not modal: removal happens only in RemoverSelecionadosConcluido
    ''' once the user answers.
    ''' </summary>
    Private Sub B_Remover_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Lista.Click

        If Me.DataGrid_Segurancas.SelectedItems Is Nothing OrElse Me.DataGrid_Segurancas.SelectedItems.Count = 0 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                           Tela_Pai.Tela_Em_Si,
                           Titulo:="Atenção",
                           Texto_Principal:="Selecione ao menos um item para remover.")

            Exit Sub

        End If

        Dim Dlg As New Dialogo(Tela_Pai.Tela_Raiz,
                         Tela_Pai.Tela_Em_Si,
                         Titulo:="Atenção",
                         Texto_Principal:="Deseja realmente remover os itens selecionados?",
                         Botoes:={"Sim", "Não"},
                         Estilos_Botoes:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                         Objeto_Foco_Retorno:=Me.B_Remover_Lista)

        AddHandler Dlg.Dialogo_Concluido, AddressOf RemoverSelecionadosConcluido

    End Sub

    Private Sub RemoverSelecionadosConcluido(D As Dialogo, Ev As Dialogo_Concluido_EventArgs)

        ' An answer of "Sim" removes the items that are selected in the grid at the moment the
        ' dialog is answered.
        If D.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        Dim Obj As Object

        For Each Obj In Me.DataGrid_Segurancas.SelectedItems

            Controlador_Seguranca.Lista.Remove(Obj)

        Next

        ' The ordered list is signalled as changed only after all removals, so a single
        ' notification covers every removed row.
        Controlador_Seguranca.Envia_Propriedade_Alterada("Lista_Ordenada")

        Seta_Dirty()

    End Sub

    ''' <summary>
    ''' Asks for confirmation, then LimparListaConcluido empties the whole list whatever is
    ''' selected.
    ''' </summary>
    Private Sub B_Remover_Todos_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Todos_Lista.Click

        Dim Dlg As New Dialogo(Tela_Pai.Tela_Raiz,
                         Tela_Pai.Tela_Em_Si,
                         Titulo:="Atenção",
                         Texto_Principal:="Deseja realmente remover os itens da lista?",
                         Botoes:={"Sim", "Não"},
                         Estilos_Botoes:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                         Objeto_Foco_Retorno:=Me.B_Remover_Lista)

        AddHandler Dlg.Dialogo_Concluido, AddressOf LimparListaConcluido

    End Sub

    Private Sub LimparListaConcluido(D As Dialogo, Ev As Dialogo_Concluido_EventArgs)

        If D.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        ' Clears every entry in the list, whichever employee it belongs to.
        Controlador_Seguranca.Lista.Clear()

        Controlador_Seguranca.Envia_Propriedade_Alterada("Lista_Ordenada")

        Seta_Dirty()

    End Sub

    ''' <summary>
    ''' Each menu ID toggles one permission across the list. If fewer entries are ticked than are
    ''' enabled, every enabled entry is ticked; otherwise every enabled entry is unticked. For
    ''' example 2 ticked out of 3 enabled gives 2 &lt; 3, so all 3 become ticked, and a second click
    ''' gives 3 &lt; 3 False, so all are unticked. Disabled entries are never changed.
    ''' </summary>
    Private Sub Menu_Marcar_Todos_Click(sender As Object, e As RoutedEventArgs)
        Dim ID As String = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        Select Case ID

            Case "MARCAR_GRAVAR"

                Dim Qtd_Segs_Marcadas As Integer
                Dim Segs_Marcadas As List(Of Segurancas)
                Dim Marcar_Desmarcar_Todas As Boolean

                ' The ticked count runs over the whole list, while the enabled count runs only
                ' over entries that allow Gravar.
                Qtd_Segs_Marcadas = (From Seg In (From Item_Interno In Controlador_Seguranca.Lista Select CType(Item_Interno, Segurancas)) Where Seg.Gravar = True).Count
                Segs_Marcadas = (From Seg In (From Item_Interno In Controlador_Seguranca.Lista Select CType(Item_Interno, Segurancas)) Where Seg.Habilita_Gravar = True).ToList

                Marcar_Desmarcar_Todas = Qtd_Segs_Marcadas < Segs_Marcadas.Count

                For Each Seg As Segurancas In Me.Controlador_Seguranca.Lista

                    If Seg.Habilita_Gravar Then

                        Seg.Gravar = Marcar_Desmarcar_Todas

                    End If

                Next

            Case "MARCAR_ALTERAR"

                Dim Qtd_Segs_Marcadas As Integer
                Dim Segs_Marcadas As List(Of Segurancas)
                Dim Marcar_Desmarcar_Todas As Boolean

                Qtd_Segs_Marcadas = (From Seg In (From Item_Interno In Controlador_Seguranca.Lista Select CType(Item_Interno, Segurancas)) Where Seg.Alterar = True).Count
                Segs_Marcadas = (From Seg In (From Item_Interno In Controlador_Seguranca.Lista Select CType(Item_Interno, Segurancas)) Where Seg.Habilita_Alterar = True).ToList

                Marcar_Desmarcar_Todas = Qtd_Segs_Marcadas < Segs_Marcadas.Count

                For Each Seg As Segurancas In Me.Controlador_Seguranca.Lista

                    If Seg.Habilita_Alterar Then

                        Seg.Alterar = Marcar_Desmarcar_Todas

                    End If

                Next

            Case "MARCAR_APAGAR"

                Dim Qtd_Segs_Marcadas As Integer
                Dim Segs_Marcadas As List(Of Segurancas)
                Dim Marcar_Desmarcar_Todas As Boolean

                Qtd_Segs_Marcadas = (From Seg In (From Item_Interno In Controlador_Seguranca.Lista Select CType(Item_Interno, Segurancas)) Where Seg.Apagar = True).Count
                Segs_Marcadas = (From Seg In (From Item_Interno In Controlador_Seguranca.Lista Select CType(Item_Interno, Segurancas)) Where Seg.Habilita_Apagar = True).ToList

                Marcar_Desmarcar_Todas = Qtd_Segs_Marcadas < Segs_Marcadas.Count

                For Each Seg As Segurancas In Me.Controlador_Seguranca.Lista

                    If Seg.Habilita_Apagar Then

                        Seg.Apagar = Marcar_Desmarcar_Todas

                    End If

                Next

        End Select

        ' Runs for any menu ID, even one that matched no case.
        Seta_Dirty()

    End Sub

    ''' <summary>
    ''' Marks the parent screen as changed and enables saving. A direct call with no event arguments
    ''' does so at once; a MouseUp event does so only when it came from a Border holding an enabled
    ''' CheckBox, so clicks on empty cells or read-only checkboxes leave the screen unchanged.
    ''' </summary>
    Private Sub Seta_Dirty(Optional sender As Object = Nothing, Optional e As RoutedEventArgs = Nothing)

        ' Once the screen is marked as changed there is nothing left to do, so repeated clicks
        ' cost only this check.
        If Tela_Pai.Existem_Alteracoes Then
            Exit Sub
        End If

        If e Is Nothing Then

            Tela_Pai.Existem_Alteracoes = True
            Tela_Pai.Habilita_Gravar()

            Exit Sub

        End If

        If Not (TypeOf (e.OriginalSource) Is Controls.Border) Then
            Exit Sub
        End If

        Dim B As Border = DirectCast(e.OriginalSource, Border)

        If B Is Nothing Then
            Exit Sub
        End If

        ' Looks for a CheckBox below the clicked Border in the visual tree and uses the first one
        ' found.
        Dim D As IEnumerable(Of DependencyObject) = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Child(B, GetType(CheckBox))

        If D Is Nothing Then
            Exit Sub
        End If

        Dim Check As CheckBox = DirectCast(D.FirstOrDefault, CheckBox)

        If Check Is Nothing Then
            Exit Sub
        End If

        ' A disabled checkbox cannot change its value, so clicking it does not count as a change.
        If Check.IsEnabled Then

            Tela_Pai.Existem_Alteracoes = True
            Tela_Pai.Habilita_Gravar()

        End If

    End Sub
#End Region 'EVENTOS

#Region "ROTINAS"
    ''' <summary>
    ''' The copy runs synchronously under a wait cursor. The Finally block disposes the cursor on
    ''' both success and failure, and Exit Sub after the error dialog keeps the success message from
    ''' also appearing.
    ''' </summary>
    Private Async Sub Copiar_Segurancas_Para_Todos()
        Dim Wc As New Classe_WaitCursor

        Try
            Tela_Pai.Controlador.Copiar_Permissoes_Para_Todos()
        Catch ex As Exception
            Dialogo.Exibir_Erro(ex, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Retorno_Foco:=B_Marcar_Desmarcar_Todos)
            Exit Sub
        Finally
            Wc.Dispose()
        End Try

        Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                       Tela_Pai.Tela_Em_Si,
                       Titulo:="Atenção",
                       Texto_Principal:="Processo concluído com sucesso.",
                       Objeto_Foco_Retorno:=B_Marcar_Desmarcar_Todos)

    End Sub

    ''' <summary>
    ''' Same flow as the copy to everyone, limited to the employees whose Ordem values came from the
    ''' search selection.
    ''' </summary>
    Private Async Sub Copiar_Segurancas_Para_Alguns(Ordens As IEnumerable(Of Integer))
        Dim Wc As New Classe_WaitCursor

        Try
            Tela_Pai.Controlador.Copiar_Permissoes_Para_Alguns(Ordens)
        Catch ex As Exception
            Dialogo.Exibir_Erro(ex, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Retorno_Foco:=Me.B_Marcar_Desmarcar_Todos)
            Exit Sub
        Finally
            Wc.Dispose()
        End Try

        Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                       Tela_Pai.Tela_Em_Si,
                       Titulo:="Atenção",
                       Texto_Principal:="Processo concluído com sucesso.",
                       Objeto_Foco_Retorno:=Me.B_Marcar_Desmarcar_Todos)

    End Sub
#End Region 'ROTINAS

End Class
