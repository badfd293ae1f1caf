' Implements a WPF screen where the user builds the list of grid-type product entries for one
' product, with a Classe_Importacao_Xml_Grades controller holding the lists, counts and
' validation. The constructor creates the controller, binds it as the DataContext and animates the
' screen into its container. Button, key and dialog handlers check screen or controller state,
' show Dialogo messages on the screen's own grids, and hand real changes to the controller.
' Confirmation dialogs report through Dialogo_Concluido handlers, so their effects happen after
' the dialog closes. Both exit paths hide the screen first and raise Fechou_Janela or
' Terminou_Selecao only once the hide animation completes.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Funcoes.Animacoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados


Public Class DesignerHostControl

#Region "Eventos"

    Public Event Selecionou_Grade(ByVal Produto As Prod_Serv)
    Public Event Terminou_Selecao(ByVal Lista_Produtos_Grade As ObservableCollection(Of View_Movimento_Prod_Serv))
    Public Event Fechou_Janela()

#End Region

#Region "Atributos"

    Private _Espera_Circular_Tela As New Espera_Circular

    ''' <summary>
    ''' Declared WithEvents so that Validar_Cor_Tamanho_Produto can be handled with a Handles clause
    ''' further down.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Importacao_Xml_Grades

#End Region

#Region "Propriedades"

    Public ReadOnly Property Controlador As Classe_Importacao_Xml_Grades
        Get
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Construtores"

    Public Sub New(ByVal Container As Grid,
                   ByVal Container_Desabilitar As Grid,
                   ByVal Classe As Classe_View_Movimento_Prod_Serv_Importacao_Xml,
                   ByVal Prod_Serv As Prod_Serv)

        Me.InitializeComponent()

        ' The controller must exist before it becomes the DataContext; otherwise the XAML bindings
        ' would resolve against Nothing.
        Me._Controlador = New Classe_Importacao_Xml_Grades(Classe, Prod_Serv)

        Me.DataContext = Me._Controlador

        ' The screen is shown only after the controller and bindings are in place, so it appears
        ' already populated.
        Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar)

    End Sub

#End Region

#Region "Controles Tela"

#Region "Eventos Controles Tela"

    Private Sub Tela_Varias_Grades_Loaded(sender As Object,
                                          e As RoutedEventArgs) _
                                          Handles Me.Loaded

        ' Static locals in an instance method keep one value per instance, so the focus is set
        ' only on the first Loaded, even if the control is loaded again after being re-added to a
        ' visual tree.
        Static _hasLoaded As Boolean = False

        If _hasLoaded Then Return
        _hasLoaded = True

        Me.Buscar_Cor.Focus()

    End Sub

    Private Sub Buscar_Cor_Clicou_Lupa(sender As Object,
                                       e As RoutedEventArgs) _
                                       Handles Buscar_Cor.Clicou_Lupa

        ' Opens the color search inside this screen's own root grid, seeds it with whatever is
        ' already typed in Buscar_Cor, and returns focus to that box when the search ends.
        Me._Controlador.Detalhes_Cor.Selecionar(Me.Tela_Raiz_Digita_Grade,
                                                Me.Tela_Em_Si_Digita_Grade,
                                                "Cores - Busca",
                                                Me.B_Ok,
                                                Texto_Busca_Inicial:=Me.Buscar_Cor.Text,
                                              margem_form_de_busca:=New Thickness(200, 70, 200, 70),
                                              Controle_Retorno:=Me.Buscar_Cor)

    End Sub

    Private Sub B_Recomecar_Click() _
                                     Handles B_Recomecar.Click

        ' Enter defaults to "Não", so pressing Enter by reflex does not wipe everything the user
        ' has typed.
        Dim dialogo As New Dialogo(Me.Tela_Raiz_Digita_Grade,
                                   Me.Tela_Em_Si_Digita_Grade,
                                   "Atenção",
                                   "Deseja limpar todas as informações digitadas e recomeçar?",
                                   New String() {"Sim", "Não"},
                                   New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                   Padrao_Enter:="Não",
                                   Tamanho:=Tamanhos_Dialogo_Modal.Media,
                                   Controle_Foco_Retorno:=Me.Buscar_Produto_Grade)


        ' The choice arrives later through OnRestartConfirmed, not as a return value of this
        ' method.
        AddHandler dialogo.Dialogo_Concluido, AddressOf OnRestartConfirmed

    End Sub

    Private Sub B_Ok_Click(sender As Object,
                           e As RoutedEventArgs) _
                           Handles B_Ok.Click

        Me.Evento_Botao_Ok()

    End Sub

    Private Sub Evento_Botao_Ok()

        ' A non-empty Mensagem_Erro from the product search blocks loading; the message is shown
        ' and focus returns to that search box.
        If Buscar_Produto_Grade.Mensagem_Erro <> String.Empty Then

            Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade,
                           Me.Tela_Em_Si_Digita_Grade,
                           "Atenção", Buscar_Produto_Grade.Mensagem_Erro,
                           Tamanho:=Tamanhos_Dialogo_Modal.Media, Controle_Foco_Retorno:=Me.Buscar_Produto_Grade)

            Return

        End If

        Me.Carrega_Produtos_Grade()

    End Sub

    ''' <summary>
    ''' Async Sub because it is fired from UI handlers; the controller load runs as a separate
    ''' queued dispatcher operation instead of inside the click or key handler.
    ''' </summary>
    Private Async Sub Carrega_Produtos_Grade()

        Await Me.Dispatcher.InvokeAsync(AddressOf ReloadProductGrid)

    End Sub

    Private Sub ReloadProductGrid()

        Me.Controlador.Carrega_Produtos_Grade()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Ocultar_Tela(Me,
                     Callback_Concluido:=Sub()

                                             RaiseEvent Fechou_Janela()

                                         End Sub)

    End Sub

    Private Sub B_Retorna_Grade_Click() Handles B_Retorna_Grade.Click

        ' The checks run in order: an empty list first, then leftover quantity. For example,
        ' Quantidade_Restante = 3 shows "Ainda falta(m) lançar 3 grade(s)." and the screen stays
        ' open.
        If Me.Controlador.Lista_Produtos_Grade.Count = 0 Then

            Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade,
                           Me.Tela_Em_Si_Digita_Grade,
                           "Atenção", "Não há produtos do tipo grade selecionados.",
                           Tamanho:=Tamanhos_Dialogo_Modal.Media, Controle_Foco_Retorno:=Me.Buscar_Produto_Grade)

            Return
        End If

        If Me.Controlador.Quantidade_Restante > 0 Then

            Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade,
                           Me.Tela_Em_Si_Digita_Grade,
                           "Atenção", "Ainda falta(m) lançar " & CStr(Me.Controlador.Quantidade_Restante) & " grade(s).",
                           Tamanho:=Tamanhos_Dialogo_Modal.Media, Controle_Foco_Retorno:=Me.Buscar_Produto_Grade)
            Return
        End If

        ' Terminou_Selecao is raised inside the hide callback, so listeners receive the list only
        ' after the screen has finished hiding.
        Ocultar_Tela(Me,
                     Callback_Concluido:=Sub()

                                             RaiseEvent Terminou_Selecao(Me.Controlador.Lista_Produtos_Grade)

                                         End Sub)

    End Sub

    Private Sub Buscar_Cor_KeyDown(sender As Object,
                                   e As KeyEventArgs) Handles Buscar_Cor.KeyDown

        ' Handled is set up front and cleared in the Else branch, so only a plain Tab is consumed.
        ' Shift+Tab and other keys keep their default behaviour.
        e.Handled = True

        If e.Key = Key.Tab And e.KeyboardDevice.Modifiers = ModifierKeys.None Then
            ' Keyboard focus goes to Lista_Combinacao first; traversal is then requested relative
            ' to Buscar_Cor.
            Keyboard.Focus(Me.Lista_Combinacao)
            Me.Buscar_Cor.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        Else
            e.Handled = False
        End If

    End Sub

    Private Sub B_Selecionar_KeyDown(sender As Object,
                                     e As KeyEventArgs) Handles B_Ok.KeyDown

        e.Handled = True

        ' Mirrors the color box handler: only Shift+Tab from the OK button is redirected backward
        ' through Lista_Combinacao.
        If e.Key = Key.Tab And e.KeyboardDevice.Modifiers = ModifierKeys.Shift Then
            Keyboard.Focus(Me.Lista_Combinacao)
            Me.B_Ok.MoveFocus(New TraversalRequest(FocusNavigationDirection.Previous))
        Else
            e.Handled = False
        End If

    End Sub

    Private Sub PART_Remover_Click(sender As Object,
                                   e As RoutedEventArgs) Handles PART_Remover.Click

        ' With nothing selected, a warning is shown and focus returns to the remove button.
        If Me.Grid_Produtos_Grade.SelectedItems.Count = 0 Then

            Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade,
                           Me.Tela_Em_Si_Digita_Grade,
                           "Atenção",
                           "Selecione ao menos uma linha para remover.",
                           Tamanho:=Tamanhos_Dialogo_Modal.Media,
                           Controle_Foco_Retorno:=Me.PART_Remover)
            Return
        End If

        ' The selection is copied into a new list first. Removing items from the bound collection
        ' changes SelectedItems, which must not change while Excluir walks it.
        Dim Lista As List(Of View_Movimento_Prod_Serv) = New List(Of View_Movimento_Prod_Serv)(Me.Grid_Produtos_Grade.SelectedItems.Cast(Of View_Movimento_Prod_Serv))

        Me.Controlador.Excluir(Lista)

    End Sub

    Private Sub Part_Remover_Todos_Click(sender As Object,
                                          e As RoutedEventArgs) _
                                          Handles Part_Remover_Todos.Click

        ' Unlike the restart dialog, Padrao_Enter is empty here, so Enter alone selects neither
        ' answer.
        Dim dialogo As New Dialogo(Me.Tela_Raiz_Digita_Grade,
                                   Me.Tela_Em_Si_Digita_Grade,
                                   "Atenção",
                                   "Deseja realmente remover todas as grades lançadas?",
                                   New String() {"Sim", "Não"},
                                   New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                   Padrao_Enter:="",
                                   Tamanho:=Tamanhos_Dialogo_Modal.Media,
                                   Controle_Foco_Retorno:=Me.Part_Remover_Todos)


        AddHandler dialogo.Dialogo_Concluido, AddressOf OnClearAllConfirmed

    End Sub

    Private Sub Tela_Digita_Grade_KeyDown(sender As Object,
                                          e As KeyEventArgs) _
                                          Handles Me.KeyDown

        ' Key events whose original source is not a UIElement are left untouched.
        If TypeOf e.OriginalSource IsNot UIElement Then Return

        ' F2 finishes, F5 restarts and Escape goes back, each only while its button is enabled.
        ' Any other key is set back to unhandled.
        e.Handled = True

        If e.Key = Key.F2 Then

            If B_Retorna_Grade.IsEnabled Then

                B_Retorna_Grade_Click()

            End If

        ElseIf e.Key = Key.F5 Then

            If B_Recomecar.IsEnabled Then

                B_Recomecar_Click()

            End If

        ElseIf e.Key = Key.Escape Then

            If B_Voltar.IsEnabled Then

                B_Voltar_Click()

            End If
        Else

            e.Handled = False

        End If

    End Sub

    ''' <summary>
    ''' Enter in a value field runs the same validation as the OK button.
    ''' </summary>
    Private Sub Valor_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then Evento_Botao_Ok()
    End Sub

#End Region

#Region "Métodos Controles Tela"

    ''' <summary>
    ''' Validation is queued on the dispatcher and awaited, so CheckColorHasGrids reads
    ''' Lista_Combinacao only after Valida_Combinacao has rebuilt it.
    ''' </summary>
    Private Async Sub _Controlador_Validar_Cor_Tamanho_Produto() Handles _Controlador.Validar_Cor_Tamanho_Produto

        Await Me.Dispatcher.InvokeAsync(AddressOf ValidateCombination)

        Me.CheckColorHasGrids()

    End Sub

    Private Sub ValidateCombination()

        Me.Controlador.Valida_Combinacao()

    End Sub

    Private Sub CheckColorHasGrids()

        ' An empty combination list means the chosen color has no grids for this product; the user
        ' is warned and sent back to the color box. Otherwise focus simply moves forward.
        If Me.Controlador.Lista_Combinacao.Count = 0 Then

            Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade,
                           Me.Tela_Em_Si_Digita_Grade,
                           "Atenção",
                           "Não existe nenhuma grade com essa cor para esse produto. Favor verificar.",
                           Tamanho:=Tamanhos_Dialogo_Modal.Media,
                           Controle_Foco_Retorno:=Buscar_Cor)
        Else

            Buscar_Cor.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        End If

    End Sub

    Private Sub OnRestartConfirmed(d As Dialogo, args As Dialogo_Concluido_EventArgs)

        ' Any answer other than "Não" counts as confirmation.
        If d.Botao_Selecionado = "Não" Then Return

        Me.Controlador.Recomecar_Listar_Grade()

    End Sub

    Private Sub OnClearAllConfirmed(D As Dialogo, Args As Dialogo_Concluido_EventArgs)

        If D.Botao_Selecionado = "Não" Then Return

        ' The list is cleared directly on the controller's collection, without going through
        ' Excluir.
        Me.Controlador.Lista_Produtos_Grade.Clear()

        ' Redirects focus to the product search once the dialog closes, instead of the remove-all
        ' button given when the dialog was built.
        D.Retorno_Foco = Me.Buscar_Produto_Grade

    End Sub

    Private Sub Valor_Valor_Changed(sender As Object, e As RoutedEventArgs)

        ' After a value edit, the controller recalculates the values held in its list.
        Me.Controlador.Atualiza_Valor_Lista()

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Bundles an error message, the control that should get focus afterward and the owning screen.
    ''' ShowErrorOrFocus shows a dialog when the message is non-empty and otherwise just focuses the
    ''' owner's Buscar_Cor.
    ''' </summary>
    Friend Class ErrorDialogState

        Public ErrorMessage As String
        Public TargetControl As Control
        Public OwnerScreen As DesignerHostControl

        Public Sub ShowErrorOrFocus()

            If Not String.IsNullOrEmpty(Me.ErrorMessage) Then

                ' The dialog uses the owner's grids, so OwnerScreen must be set before this is
                ' called.
                Dialogo.Exibir(Me.OwnerScreen.Tela_Raiz_Digita_Grade,
                               Me.OwnerScreen.Tela_Em_Si_Digita_Grade,
                               "Atenção", Me.ErrorMessage,
                               Tamanho:=Tamanhos_Dialogo_Modal.Media, Controle_Foco_Retorno:=Me.TargetControl)

            Else

                Me.OwnerScreen.Buscar_Cor.Focus()

            End If

        End Sub

    End Class

End Class
