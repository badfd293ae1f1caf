' Shows one message and lets the user reply, reply to all, forward, send, save a draft, delete,
' print, or pop it out into its own window, either docked inside a MessagesPanel or standing
' alone. The control binds to itself, so each setter raises PropertyChanged for every flag derived
' from it. Replying or forwarding swaps Mensagem for a prepared draft, keeps the original's Ordem
' in _Ordem_Mensagem_Original and calls Prepara_Edicao; Enviar and Back later look the original up
' again in the panel's list. Recipients live in Mensagem.NView_Mensagens_Funcionarios, with a
' placeholder item (Ultimo = True) kept last, so every insertion goes at Count - 1. While editing
' a docked message, the panel's list pane is collapsed to 0 star, and it is restored to 1 star
' after a successful send or Back.
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports System.Data.Entity
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports System.Linq.Expressions
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Excecao
Imports JaltaRio_Funcoes
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Classes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class MessageEditorControl
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

#Region "Construtores"

    ''' <summary>
    ''' Change tracker for the editing area. Its container is set on the first Loaded, Start is
    ''' called there or in Prepara_Edicao, and its DirtyChanged event enables Send and Save only
    ''' after something has changed.
    ''' </summary>
    Private WithEvents _DC As New DirtyChecker
    ''' <summary>
    ''' The message on display. It is replaced by the draft from Prepara_Resposta_Encaminhada when
    ''' editing starts, and by the original from the panel's list after a send or Back.
    ''' </summary>
    Private _Mensagem As View_Mensagens
    ''' <summary>
    ''' Ordem of the message being replied to or forwarded, and 0 otherwise. For example, replying
    ''' to message 57 stores 57; after sending, the panel list is searched for Ordem 57 to show it
    ''' again, and the field goes back to 0.
    ''' </summary>
    Private _Ordem_Mensagem_Original As Integer
    Private _Editando_Mensagem As Boolean = False
    ''' <summary>
    ''' Created lazily by Controlador_Mensagem. It is separate from
    ''' _Tela_Mensagens.Controlador_Mensagem, which holds the panel's list and the current folder
    ''' search.
    ''' </summary>
    Private _Controlador_Mensagem As Classe_Mensagens
    ''' <summary>
    ''' Owning panel, passed to the constructor. It supplies the employee and message lists, the
    ''' layout grid and the dialog hosts used while docked.
    ''' </summary>
    Private _Tela_Mensagens As MessagesPanel
    Public Property Mensagem As View_Mensagens
        Get
            Return _Mensagem
        End Get
        Set(value As View_Mensagens)
            _Mensagem = value

            ' There is no equality check, so assigning the same message still raises both
            ' notifications. Visualizando_Mensagem is raised too because it depends on Mensagem
            ' being set.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Mensagem"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Visualizando_Mensagem"))
        End Set
    End Property

    Public Property Editando_Mensagem As Boolean
        Get
            Return _Editando_Mensagem
        End Get
        Set(ByVal value As Boolean)
            ' The work runs only on a real change, so setting the same value again neither adds a
            ' placeholder nor raises events.
            If _Editando_Mensagem <> value Then
                _Editando_Mensagem = value
                ' A message being written ends with the placeholder (Ultimo) the template draws as the recipient
                ' combo box; the recipients chosen are inserted before it (Count - 1).
                If value AndAlso Mensagem IsNot Nothing AndAlso Not Mensagem.NView_Mensagens_Funcionarios.Any(Function(F) F.Ultimo = CStr(True)) Then
                    Mensagem.NView_Mensagens_Funcionarios.Add(New View_Mensagens_Funcionarios() With {.Ultimo = True})
                End If

                ' All four properties are raised because Exibe_Contatos, Visualizando_Mensagem and
                ' Exibe_Marcar_Excluir are computed from Editando_Mensagem.
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Editando_Mensagem"))
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Exibe_Contatos"))
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Visualizando_Mensagem"))
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Exibe_Marcar_Excluir"))
            End If

        End Set
    End Property


    ''' <summary>
    ''' True only in read mode, meaning a message is present and not being edited.
    ''' </summary>
    Public ReadOnly Property Visualizando_Mensagem As Boolean
        Get
            Return Not Me.Editando_Mensagem AndAlso Mensagem IsNot Nothing
        End Get
    End Property

    Private _Lista_Funcionarios As ObservableCollection(Of Funcionarios)
    Public Property Lista_Funcionarios As ObservableCollection(Of Funcionarios)
        Get
            '----------------------------------------------------------------------------------------------
            ' Ao editar, sempre tem de vir com os destinatários corretamente baseados na mensagem original
            ' Para isso, essa verificação é feita em toda consulta no ObservableList
            If Mensagem IsNot Nothing Then
                ' Collects the employee numbers already on the message, placeholder included, so
                ' that those employees can be excluded below.
                Dim Ja_Lista = Mensagem.NView_Mensagens_Funcionarios.Select(Function(Funcionario) Funcionario.Ordem_Funcionario).ToArray()
                ' A new filtered collection is built on every read. For example, if the employees
                ' are 1, 2 and 3 and recipient 2 is already on the message, the result is 1 and 3.
                ' Raising PropertyChanged("Lista_Funcionarios") is therefore enough to refresh the
                ' list after a recipient is added.
                Return New ObservableCollection(Of Funcionarios)(Observable.ToObservableCollection(_Tela_Mensagens.Controlador_Mensagem.Controlador_Funcionarios.Lista).
                     Where(Function(F) Not Ja_Lista.Contains(F.Ordem)))
            Else
                ' The stored field is returned only when there is no message, so the value given
                ' to the setter matters only in that case.
                Return _Lista_Funcionarios
            End If
        End Get
        Set(value As ObservableCollection(Of Funcionarios))
            _Lista_Funcionarios = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Lista_Funcionarios"))
        End Set
    End Property

    Public ReadOnly Property Controlador_Mensagem As Classe_Mensagens
        Get
            If _Controlador_Mensagem Is Nothing Then
                _Controlador_Mensagem = New Classe_Mensagens()
            End If

            Return _Controlador_Mensagem
        End Get
    End Property

    Private _Exibe_Desacoplar As Boolean = True
    ''' <summary>
    ''' True for the docked instance; the popped-out copy sets it to False. The two flags below are
    ''' derived from it, so they are raised as well.
    ''' </summary>
    Public Property Exibe_Desacoplar As Boolean
        Get
            Return _Exibe_Desacoplar
        End Get
        Set(value As Boolean)
            If _Exibe_Desacoplar <> value Then
                _Exibe_Desacoplar = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Exibe_Desacoplar"))
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Exibe_Contatos"))
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Exibe_Marcar_Excluir"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' When the pop-out button is shown, neither the contacts nor the mark/delete area is shown.
    ''' Otherwise contacts appear only while editing, and Exibe_Marcar_Excluir appears only while
    ''' reading.
    ''' </summary>
    Public ReadOnly Property Exibe_Contatos As Boolean
        Get
            If Exibe_Desacoplar Then
                Return False
            Else
                Return Editando_Mensagem
            End If
        End Get
    End Property
    Public ReadOnly Property Exibe_Marcar_Excluir As Boolean
        Get
            If Exibe_Desacoplar Then
                Return False
            Else
                Return Not Editando_Mensagem
            End If
        End Get
    End Property

#End Region
    ''' <summary>
    ''' While docked, dialogs are placed on the panel's root and content grids so that they cover
    ''' the whole panel; otherwise they use this control's own grids.
    ''' </summary>
    Private ReadOnly Property Tela_Raiz_Dialogo As Grid
        Get
            If Acoplado Then
                Return _Tela_Mensagens.Tela_Raiz
            Else
                Return Me.Tela_Raiz
            End If
        End Get
    End Property
    Private ReadOnly Property Tela_Em_Si_Dialogo As Grid
        Get
            If Acoplado Then
                Return _Tela_Mensagens.Tela_Em_Si
            Else
                Return Me.Tela_em_Si
            End If
        End Get
    End Property

    Private _Foto_Carregada As Boolean
    ''' <summary>
    ''' Has no change notification. It is set right after Foto_Cabecalho.Source, to record whether a
    ''' photo came back.
    ''' </summary>
    Public Property Foto_Carregada As Boolean
        Get
            Return _Foto_Carregada
        End Get
        Set(value As Boolean)
            _Foto_Carregada = value
        End Set
    End Property

    ''' <summary>
    ''' Tela_Msg must not be Nothing: the list getters, Back, Send and pop-out all dereference
    ''' _Tela_Mensagens.
    ''' </summary>
    Public Sub New(Tela_Msg As MessagesPanel)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada Me.InitializeComponent().
        Me.DataContext = Me
        _Tela_Mensagens = Tela_Msg

    End Sub
    ''' <summary>
    ''' F2 sends only when Button_Enviar is enabled, which the dirty checker allows after a change.
    ''' Focus moves to the button first, so the field being typed in loses focus before Enviar runs.
    ''' Escape follows the same path as the Back button, including the unsaved-changes prompt.
    ''' </summary>
    Private Sub UC_Mensagens_Edicao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key
            Case Key.F2
                If Button_Enviar.IsEnabled Then
                    Button_Enviar.Focus()

                    Button_Enviar_Click()
                End If

            Case Key.Escape
                Button_Voltar_Click()

        End Select
    End Sub

    Private Sub UC_Mensagens_Edicao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so the setup below runs once
        ' for each control even if Loaded fires again after the control is re-parented.
        Static Ja_Carregado As Boolean

        ListBox_Para.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        If Not Ja_Carregado Then
            Ja_Carregado = True
            _DC.Container = Tela_em_Si

            ' A copy that is already in editing mode when it loads (such as a popped-out draft)
            ' starts tracking at once; otherwise tracking starts in Prepara_Edicao.
            If Me.Editando_Mensagem Then _DC.Start()
        End If
    End Sub
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Imprime a mensagem atual
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles Button_Imprimir.Click

        ' Printing only shows the system's standard not-implemented notice in a small dialog over
        ' the current dialog host.
        Dialogo.Exibir(Tela_Raiz_Dialogo, Tela_Em_Si_Dialogo,
                       "Atenção", Ambiente.Sistema.Mensagem_Padrao_Nao_Implementado_Piloto,
                       Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                       Button_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    Private Sub Menu_Contatos_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Recipients are added by double-click only while editing. Each added employee goes before the
    ''' placeholder, which requires the placeholder that Editando_Mensagem guarantees. For example,
    ''' with [A, placeholder] the Count is 2, so B is inserted at 1, giving [A, B, placeholder].
    ''' </summary>
    Private Sub Lista_Contatos_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Contatos.MouseDoubleClick

        ' Nothing happens without a selection. The members of SelectedItem are read late-bound,
        ' because it is typed Object.
        If Lista_Contatos.SelectedItem Is Nothing Then Exit Sub

        If Editando_Mensagem Then
            If TypeOf Lista_Contatos.SelectedItem Is Funcionarios Then

                ' Já tem na lista, não inclui novamente
                Dim Func_Msg As New View_Mensagens_Funcionarios

                ' A plain employee entry supplies its own Ordem.
                Func_Msg.Ordem_Funcionario = Lista_Contatos.SelectedItem.Ordem
                Func_Msg.Apelido_Funcionario = Lista_Contatos.SelectedItem.Apelido

                ' Employees already on the message are skipped, matched by employee number.
                If Mensagem.NView_Mensagens_Funcionarios.Where(Function(func) func.Ordem_Funcionario = Func_Msg.Ordem_Funcionario).Count = 0 Then
                    CType(Mensagem.NView_Mensagens_Funcionarios, ObservableCollection(Of View_Mensagens_Funcionarios)).Insert(Mensagem.NView_Mensagens_Funcionarios.Count - 1, Func_Msg)
                End If

            ElseIf TypeOf Lista_Contatos.SelectedItem Is Ultimos_Acessos_Funcionarios Then
                Dim Func_Msg As New View_Mensagens_Funcionarios

                ' Recent-access entries carry the employee number in Codigo_Inteiro.
                Func_Msg.Ordem_Funcionario = Lista_Contatos.SelectedItem.Codigo_Inteiro
                Func_Msg.Apelido_Funcionario = Lista_Contatos.SelectedItem.Apelido

                If Mensagem.NView_Mensagens_Funcionarios.Where(Function(func) func.Ordem_Funcionario = Func_Msg.Ordem_Funcionario).Count = 0 Then
                    CType(Mensagem.NView_Mensagens_Funcionarios, ObservableCollection(Of View_Mensagens_Funcionarios)).Insert(Mensagem.NView_Mensagens_Funcionarios.Count - 1, Func_Msg)
                End If
            Else
                '-----------------------------------------------------------------
                ' Inclui toda a lista do grupo de funcionários
                For Each Func_Grupo As View_Funcionarios_Grupos In Lista_Contatos.SelectedItem.View_Funcionarios_Grupos
                    ' Any other item is treated as a group, and each member is added unless
                    ' already present.
                    Dim Func_Msg As New View_Mensagens_Funcionarios

                    Func_Msg.Ordem_Funcionario = Func_Grupo.Ordem_Funcionario
                    Func_Msg.Apelido_Funcionario = Func_Grupo.Apelido

                    If Mensagem.NView_Mensagens_Funcionarios.Where(Function(func) func.Ordem_Funcionario = Func_Msg.Ordem_Funcionario).Count = 0 Then
                        CType(Mensagem.NView_Mensagens_Funcionarios, ObservableCollection(Of View_Mensagens_Funcionarios)).Insert(Mensagem.NView_Mensagens_Funcionarios.Count - 1, Func_Msg)
                    End If

                Next

            End If

            ' Sent once after any of the three branches so that the message's Lista_Sem_Enviadas
            ' binding is refreshed.
            Mensagem.Envia_Propriedade_Alterada("Lista_Sem_Enviadas")
        End If


    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click

        ' Stops here if the dirty checker's prompt is declined.
        If Not DirtyChecker_Confirma_Cancelar() Then Exit Sub

        ' Restores the original message by its stored Ordem. If no item in the panel's list has
        ' that Ordem, FirstOrDefault returns Nothing and the control ends up with no message.
        Mensagem = _Tela_Mensagens.Controlador_Mensagem.Lista.Cast(Of Object).Select(Function(Mensagem_Selecionada) CType(Mensagem_Selecionada, View_Mensagens)).
                    Where(Function(Mensagem_Selecionada) Mensagem_Selecionada.Ordem = _Ordem_Mensagem_Original).FirstOrDefault

        Editando_Mensagem = False
        _Ordem_Mensagem_Original = 0

        ' Docked: undoes the 0-star collapse from Prepara_Edicao on whichever axis the panel's
        ' layout radio button selects. Standalone: closes the window instead.
        If Acoplado Then
            If _Tela_Mensagens.RadioButton_Layout_Vertical.IsChecked Then
                _Tela_Mensagens.Grid_Host.ColumnDefinitions(0).Width = New GridLength(1, GridUnitType.Star)
            Else
                _Tela_Mensagens.Grid_Host.RowDefinitions(0).Height = New GridLength(1, GridUnitType.Star)
            End If
        Else
            Fechar(False)
        End If

    End Sub

    Private Sub Button_Abre_Contatos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Abre_Contatos.Click

        ' Seeds the picker with current recipients that have a nonzero employee number and are not
        ' in the Enviadas or Rascunhos folder. Because And is used, both conditions are always
        ' evaluated.
        Dim Lista_Funcionarios As New ObservableCollection(Of FuncionariosBase)()

        For Each Item In Mensagem.NView_Mensagens_Funcionarios.Where(Function(F) F.Ordem_Funcionario <> 0 And Not {"Enviadas", "Rascunhos"}.Contains(F.Pasta))

            Lista_Funcionarios.Add(New FuncionariosBase() With {.Ordem = Item.Ordem_Funcionario, .Apelido = Item.Apelido_Funcionario})

        Next

        ' The picker is kept only long enough to attach the handler; its Antes_Fechar event sends
        ' the chosen employees to Tela_Selecao_Contatos_Fechada.
        Dim Tela_Select_Contatos = New UC_Adicionar_Funcionarios(Tela_Raiz, Tela_em_Si, Lista_Funcionarios, UC_Adicionar_Funcionarios.Fundo_Tela.VERDE)

        AddHandler Tela_Select_Contatos.Antes_Fechar, AddressOf Tela_Selecao_Contatos_Fechada
    End Sub

    Private Sub Button_Abre_Grupos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Abre_Grupos.Click

        ' Same seeding as for the contact picker, but into an AsyncObservableCollection, as the
        ' group picker requires.
        Dim Lista_Funcionarios As New JaltaRio.Async.AsyncObservableCollection(Of FuncionariosBase)()

        For Each Item In Mensagem.NView_Mensagens_Funcionarios.Where(Function(F) F.Ordem_Funcionario <> 0 And Not {"Enviadas", "Rascunhos"}.Contains(F.Pasta))

            Lista_Funcionarios.Add(New FuncionariosBase() With {.Ordem = Item.Ordem_Funcionario, .Apelido = Item.Apelido_Funcionario})
        Next

        ' Gravavel: the picker's confirm button hands the employees of the groups chosen back (Antes_Fechar).
        Dim Tela_Select_Contatos = New AdicionarGruposFuncionariosControl(Tela_Raiz, Tela_em_Si, Lista_Funcionarios, True)

        AddHandler Tela_Select_Contatos.Antes_Fechar, AddressOf Tela_Selecao_Contatos_Fechada
    End Sub


    ''' <summary>
    ''' Shared by both pickers. Chosen employees that are not yet recipients are inserted before the
    ''' placeholder, along with their photo; an empty selection changes nothing.
    ''' </summary>
    Private Sub Tela_Selecao_Contatos_Fechada(ByRef e As Adicionar_Funcionarios_EventArgs)

        If e.Lista_Funcionarios.Count = 0 Then Exit Sub

        For Each Func As FuncionariosBase In e.Lista_Funcionarios

            If Mensagem.NView_Mensagens_Funcionarios.Where(Function(Item) Item.Ordem_Funcionario = Func.Ordem).Count <= 0 Then
                CType(Mensagem.NView_Mensagens_Funcionarios, ObservableCollection(Of View_Mensagens_Funcionarios)).Insert(
                    Mensagem.NView_Mensagens_Funcionarios.Count - 1,
                    New View_Mensagens_Funcionarios() With {.Ordem_Funcionario = Func.Ordem, .Apelido_Funcionario = Func.Apelido, .Foto_Funcionario = Func.Foto_Imagem})
            End If

        Next
    End Sub

    Private Sub Button_Enviar_Click() Handles Button_Enviar.Click


        ' On failure, Enviar shows a dialog and leaves editing on, so the check below then skips
        ' restoring the layout.
        Enviar()

        ' Restores the docked list pane only after a successful send has ended editing.
        If Acoplado AndAlso Not Editando_Mensagem Then
            If _Tela_Mensagens.RadioButton_Layout_Vertical.IsChecked Then
                _Tela_Mensagens.Grid_Host.ColumnDefinitions(0).Width = New GridLength(1, GridUnitType.Star)
            Else
                _Tela_Mensagens.Grid_Host.RowDefinitions(0).Height = New GridLength(1, GridUnitType.Star)
            End If
        End If
    End Sub

    Private Sub Button_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Gravar_Mensagem.Click
        Try
            ' Uses this control's own controller. Any exception is shown in the error dialog, and
            ' the draft stays open.
            Controlador_Mensagem.Gravar_Rascunho(Mensagem)

            Dialogo.Exibir(Tela_Raiz_Dialogo, Tela_Em_Si_Dialogo, "Rascunho", "A mensagem foi gravada na pasta Rascunhos.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                           RTB, Nothing, "", TextAlignment.Center, False, True, False)

            ' Places the caret at the end of the text so the user can keep writing after the
            ' confirmation.
            RTB.CaretPosition = RTB.Document.ContentEnd

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz_Dialogo, Tela_Em_Si_Dialogo, "Erro", ex.Message,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                           Button_Gravar_Mensagem, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub Button_Responder_Click(sender As Object, e As RoutedEventArgs) Handles Button_Responder.Click

        ' The original's Ordem must be captured before Mensagem is replaced by the prepared reply;
        ' Send and Back use it to find the original again. Reply to all and Forward below follow
        ' the same three steps.
        _Ordem_Mensagem_Original = Mensagem.Ordem
        Mensagem = Controlador_Mensagem.Prepara_Resposta_Encaminhada(Classe_Mensagens.Tipo_Nova_Mensagem.RESPOSTA, Mensagem)
        Prepara_Edicao()
    End Sub

    Private Sub Button_ResponderTodos_Click(sender As Object, e As RoutedEventArgs) Handles Button_ResponderTodos.Click
        _Ordem_Mensagem_Original = Mensagem.Ordem

        Mensagem = Controlador_Mensagem.Prepara_Resposta_Encaminhada(Classe_Mensagens.Tipo_Nova_Mensagem.RESPONDER_TODOS, Mensagem)
        Prepara_Edicao()
    End Sub

    Private Sub Button_Encaminhar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Encaminhar.Click
        _Ordem_Mensagem_Original = Mensagem.Ordem

        Mensagem = Controlador_Mensagem.Prepara_Resposta_Encaminhada(Classe_Mensagens.Tipo_Nova_Mensagem.ENCAMINHAR, Mensagem)
        Prepara_Edicao()
    End Sub

    Private Sub Prepara_Edicao()

        ' This stored value is used only when Mensagem is Nothing; otherwise the getter returns
        ' its own filtered list.
        Lista_Funcionarios = Observable.ToObservableCollection(_Tela_Mensagens.Controlador_Mensagem.Controlador_Funcionarios.Lista)
        ' Setting this adds the recipient placeholder if it is missing, which every Count - 1
        ' insertion depends on.
        Editando_Mensagem = True

        ' The header photo is the current user's, since the user is the author of the draft.
        Foto_Cabecalho.Source = Controlador_Mensagem.Retorna_Foto_Usuario(Ambiente.Usuario_Atual.Instancia.Ordem)
        Foto_Carregada = Foto_Cabecalho.Source IsNot Nothing

        ' When docked, the panel's list pane is collapsed to 0 star so the editor fills the panel.
        ' Back and a successful send restore it to 1 star.
        If Acoplado Then
            If _Tela_Mensagens.RadioButton_Layout_Vertical.IsChecked Then
                _Tela_Mensagens.Grid_Host.ColumnDefinitions(0).Width = New GridLength(0, GridUnitType.Star)
            Else
                _Tela_Mensagens.Grid_Host.RowDefinitions(0).Height = New GridLength(0, GridUnitType.Star)
            End If
        End If

        ' Tracking starts after the draft is in place, so Send and Save stay disabled until the
        ' user changes something.
        _DC.Start()
        RTB.Focus()

    End Sub

    Private Sub ComboBox_Funcionarios_LostFocus_1(sender As Object, e As RoutedEventArgs)

        If TypeOf sender Is ComboBox Then
            With CType(sender, ComboBox)
                ' Index 0 never adds a recipient. Duplicates are not checked here.
                If .SelectedIndex > 0 Then
                    Dim Func As New View_Mensagens_Funcionarios

                    Func.Ordem_Funcionario = .SelectedItem.Ordem
                    Func.Apelido_Funcionario = .SelectedItem.Apelido

                    '---------------------------------------------------------
                    ' Não utiliza o enviar direto para casos especiais onde o funcionário está fora da lista (ou para onde redirecionou a mensagem
                    ' Ver o método Prepara_Edicao e o método de pesquisa de mensagens para ver o qou carrega os funcionários)
                    CType(Mensagem.NView_Mensagens_Funcionarios, ObservableCollection(Of View_Mensagens_Funcionarios)).Insert(Mensagem.NView_Mensagens_Funcionarios.Count - 1, Func)
                    ' Raising this rebuilds the filtered Lista_Funcionarios, so the employee just
                    ' added drops out of it.
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Lista_Funcionarios"))
                End If
            End With
        End If

    End Sub
    ''' <summary>
    ''' Enter does the same as leaving the combo box. It is marked handled so the key goes no
    ''' further.
    ''' </summary>
    Private Sub ComboBox_Funcionarios_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then
            e.Handled = True
            If TypeOf sender Is ComboBox Then
                With CType(sender, ComboBox)
                    If .SelectedIndex > 0 Then
                        Dim Func As New View_Mensagens_Funcionarios

                        Func.Ordem_Funcionario = .SelectedItem.Ordem
                        Func.Apelido_Funcionario = .SelectedItem.Apelido

                        '---------------------------------------------------------
                        ' Não utiliza o enviar direto para casos especiais onde o funcionário está fora da lista (ou para onde redirecionou a mensagem
                        ' Ver o método Prepara_Edicao e o método de pesquisa de mensagens para ver o qou carrega os funcionários)
                        CType(Mensagem.NView_Mensagens_Funcionarios, ObservableCollection(Of View_Mensagens_Funcionarios)).Insert(Mensagem.NView_Mensagens_Funcionarios.Count - 1, Func)
                        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Lista_Funcionarios"))
                    End If
                End With
            End If
        End If

    End Sub
#Region "DirtyChecker"

    ''' <summary>
    ''' Habilita Botão de envio apenas quando as informações deixarem de ser clean
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _DC_DirtyChanged(sender As System.Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DC.DirtyChanged

        ' Only visible buttons are updated, so a hidden button keeps whatever state it already
        ' had.
        If Button_Enviar.IsVisible Then
            Button_Enviar.IsEnabled = e.Dirty
        End If

        If Button_Gravar_Mensagem.IsVisible Then
            Button_Gravar_Mensagem.IsEnabled = e.Dirty
        End If
    End Sub

#End Region

    Private Sub Button_Desacoplar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Desacoplar.Click

        ' Nothing happens without a message.
        If Me.Mensagem Is Nothing Then Exit Sub

        ' Finds the office windows already hosting an editor. These are matched by the name
        ' UC_Mensagens_Edicao and then cast to this type.
        Dim Lista_Telas = _Tela_Mensagens.Menu_Pai.Escritorio.Miniaturas _
            .Where(Function(Miniatura) Miniatura.Tela.Name = "UC_Mensagens_Edicao") _
            .Select(Function(Miniatura) CType(Miniatura.Tela, MessageEditorControl)).ToList

        ' The match is by reference: a window showing this same message object is reused instead
        ' of being opened again.
        Dim Aberta = Lista_Telas.Where(Function(Tela) Tela.Mensagem Is Me.Mensagem).FirstOrDefault

        If Aberta Is Nothing Then
            ' The new window is given the same message object, not a copy, so recipients added in
            ' either window change the same collection.
            Dim Tela As New MessageEditorControl(_Tela_Mensagens)

            ' Mensagem is set before Editando_Mensagem, so the placeholder check in that setter
            ' runs against this message.
            Tela.Mensagem = Me.Mensagem
            Tela.Editando_Mensagem = Me.Editando_Mensagem
            Tela.Exibe_Desacoplar = False
            ' In the popped-out copy, the header photo is the one for the message's
            ' Ordem_Funcionario.
            Tela.Foto_Cabecalho.Source = Controlador_Mensagem.Retorna_Foto_Usuario(Me.Mensagem.Ordem_Funcionario)
            Tela.Foto_Carregada = Tela.Foto_Cabecalho.Source IsNot Nothing

            '-------------------------------------------------------------------
            ' Força os destinatários originais a ficarem visíveis na tela de edição
            Tela.Lista_Funcionarios = Me.Lista_Funcionarios

            ' The office is found by walking up the logical tree to the MessagesPanel, then taking
            ' its Menu_Pai.
            Dim Escritorio = Arvore_Logica.Localiza_Logical_Parent(Of MessagesPanel)(Me, Nothing).Menu_Pai
            Tela.Configurar(Escritorio, Escritorio.Escritorio, "Mensagens", False)

            Escritorio.Desacoplar(Tela, False)

            ' Focus goes to the text when editing, or to Reply when reading. The reused window
            ' below does the same.
            If Tela.Editando_Mensagem Then
                Tela.RTB.Focus()
            Else
                Tela.Button_Responder.Focus()
            End If
        Else
            Aberta.BringIntoView()
            If Aberta.Editando_Mensagem Then
                Aberta.RTB.Focus()
            Else
                Aberta.Button_Responder.Focus()
            End If
        End If


    End Sub

    Private Sub Button_Apagar_Mensagem_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apagar_Mensagem.Click

        If Me.Mensagem Is Nothing Then
            ' With no message, only a warning is shown. The host here is chosen from Acoplado
            ' directly rather than through Tela_Raiz_Dialogo.
            Dialogo.Exibir(If(Acoplado, _Tela_Mensagens.Tela_Raiz, Me.Tela_em_Si), Me.Tela_em_Si, "Atenção", "Selecione ao menos uma mensagem para remover.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                           Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Dialogo_Confirmacao As New Dialogo(Tela_Raiz_Dialogo, Tela_Em_Si_Dialogo, "Atenção", "Deseja realmente remover a mensagem selecionada?",
                                   New String() {"Sim", "Não"},
                                   New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing, Button_Apagar_Mensagem, False, "", True, False)
        ' Runs once the confirmation closes; any answer other than "Não" goes ahead.
        AddHandler Dialogo_Confirmacao.Dialogo_Concluido, Sub(Dlg, de)
                                                              If Dlg.Botao_Selecionado = "Não" Then
                                                                  Exit Sub
                                                              End If

                                                              '----------------------------------------
                                                              ' Se já estiver na lixeira, realmente apaga
                                                              If Controlador_Mensagem.Pasta_Atual = "Lixeira" Then
                                                                  Controlador_Mensagem.Exclui_Mensagem(Mensagem)
                                                              Else
                                                                  '----------------------------------------
                                                                  ' Altera a pasta do registro
                                                                  Controlador_Mensagem.Altera_Pasta_Mensagem(Mensagem, "Lixeira")
                                                              End If

                                                              '----------------------------------------
                                                              ' Se a pasta para a qual a mensagem foi movida permanece visível, faz a nova pesquisa
                                                              If _Tela_Mensagens.Controlador_Mensagem.Pasta_Atual = Controlador_Mensagem.Pasta_Atual Then
                                                                  _Tela_Mensagens.Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, Controlador_Mensagem.Pasta_Atual, False)
                                                              End If

                                                              ' Leaves editing mode and, when standalone, closes
                                                              ' the window.
                                                              Editando_Mensagem = False

                                                              If Not Acoplado Then
                                                                  Fechar(False)
                                                              End If

                                                          End Sub


    End Sub

    Private Sub Button_Excluir_Contato_Lista_Click(sender As Object, e As RoutedEventArgs)

        ' The button's DataContext is the recipient row it belongs to, so only that entry is
        ' removed.
        Mensagem.NView_Mensagens_Funcionarios.Remove(CType(CType(e.Source, Button).DataContext, View_Mensagens_Funcionarios))
        Mensagem.Envia_Propriedade_Alterada("Lista_Destinatarios")
    End Sub

    Private Sub Button_Limpa_Tudo_Click(sender As Object, e As RoutedEventArgs) Handles Button_Limpa_Tudo.Click

        Dim Dialogo_Confirmacao As New Dialogo(Tela_Raiz_Dialogo, Tela_Em_Si_Dialogo, "Atenção", "Deseja limpar a lista de contatos para o envio?",
                                   New String() {"Sim", "Não"},
                                   New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing, ListBox_Para, False, "", True, False)
        AddHandler Dialogo_Confirmacao.Dialogo_Concluido, Sub(Dlg, Dialogo_Events)
                                                              If Dlg.Botao_Selecionado = "Não" Then
                                                                  Exit Sub
                                                              End If

                                                              Dim i As Integer

                                                              ' Removes the last item Count times. For example,
                                                              ' with 3 items, i runs 2, 1, 0 and all three go,
                                                              ' including the placeholder.
                                                              For i = Mensagem.NView_Mensagens_Funcionarios.Count - 1 To 0 Step -1
                                                                  Mensagem.NView_Mensagens_Funcionarios.Remove(Mensagem.NView_Mensagens_Funcionarios.Last())
                                                              Next

                                                              ' A fresh placeholder is added back so that later
                                                              ' Count - 1 insertions still land before it.
                                                              Mensagem.NView_Mensagens_Funcionarios.Add(New View_Mensagens_Funcionarios() With {.Ultimo = True})
                                                              Mensagem.Envia_Propriedade_Alterada("Lista_Destinatarios")
                                                          End Sub
        ' Unlike the delete confirmation, this dialog is shown through Extensoes_Opacidade.Exibir.
        Extensoes_Opacidade.Exibir(Dialogo_Confirmacao, 100, 0, Nothing, True)
    End Sub

    ''' <summary>
    ''' Returns whether leaving is allowed. When there are unsaved changes, the checker asks the
    ''' question given here. Back and Escape stop when it returns False.
    ''' </summary>
    Public Function DirtyChecker_Confirma_Cancelar() As Boolean
        Return _DC.Confirma_Cancelar_Alteracoes(Button_Gravar_Mensagem, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Function

    ''' <summary>
    ''' For callers outside this control. It sets Pausado before Start, unlike the Start calls in
    ''' Loaded and Prepara_Edicao.
    ''' </summary>
    Public Sub Inicia_DirtyChecker()
        _DC.Pausado = True
        _DC.Start()
    End Sub

#Region "Envio da Mensagem"

    Public Sub Enviar()
        ' Default control for the result dialog. A missing Assunto or Mensagem field replaces it
        ' with the matching input.
        Dim Controle As Control = Button_Enviar
        Try
            ' Sent through this control's controller. If this throws, none of the steps below run,
            ' so editing stays on and the window stays open.
            Controlador_Mensagem.Enviar_Mensagem(Mensagem)

            ' Same lookup as in Back. Without a stored original, or with no match in the list, the
            ' control is left with no message.
            Mensagem = _Tela_Mensagens.Controlador_Mensagem.Lista.Cast(Of Object).Select(Function(Mensagem_Selecionada) CType(Mensagem_Selecionada, View_Mensagens)).
                    Where(Function(Mensagem_Selecionada) Mensagem_Selecionada.Ordem = _Ordem_Mensagem_Original).FirstOrDefault

            _Ordem_Mensagem_Original = 0

            ' The recipients box is disabled once the message is sent.
            ListBox_Para.IsEnabled = False
            Editando_Mensagem = False

            If Not Acoplado Then
                Fechar(False)
            End If

            ' When the panel shows the recent-contacts list, it is rebound to the controller's
            ' updated list so that it includes the people just written to.
            If _Tela_Mensagens.Controlador_Mensagem.Tipo_Lista_Contatos_Selecionada = "Contatos - Recentes" Then
                _Tela_Mensagens.Lista_Contatos.ItemsSource = Controlador_Mensagem.Controlador_Recentes.Lista
            End If

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' The failing field decides where the dialog leaves focus. A missing "Para" gives no
            ' control; instead, the callback moves focus from the recipients box to the next
            ' element.
            Select Case ex.Nome_Campo
                Case "Para"
                    Controle = Nothing
                Case "Assunto"
                    Controle = TextBox_Assunto
                Case "Mensagem"
                    Controle = RTB
            End Select
            Dialogo.Exibir(Tela_Raiz_Dialogo, Tela_Em_Si_Dialogo, "Atenção", ex.Message,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle,
                           Sub()
                               If ex.Nome_Campo = "Para" Then ListBox_Para.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                           End Sub,
                           "", TextAlignment.Center, False, True, False)
        Catch ex As Exception

            ' Any other failure shows its message over the Send button, and editing stays on.
            Dialogo.Exibir(Tela_Raiz_Dialogo, Tela_Em_Si_Dialogo, "Erro", ex.Message,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle,
                           Nothing, "", TextAlignment.Center, False, True, False)

        End Try


    End Sub

#End Region

End Class
