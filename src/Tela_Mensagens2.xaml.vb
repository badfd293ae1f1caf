' Implements the messages panel, a dockable screen that ties a message controller, a message list,
' a docked message editor and a contacts list together. Loading shows a wait screen, places the
' list and editor in Grid_Host and starts the initial queries. The controller's Pesquisa_Concluida
' event later removes the wait screen and selects the first message. Choosing a folder or changing
' the search limit triggers new searches through the same controller. Double-clicking contacts
' adds recipients to the docked editor or opens a new undocked editor, which is created,
' configured and then handed to Menu_Pai.Desacoplar, in that order.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Utilitarios_Dados
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports JaltaRio_Boletos.Data
Imports S9_Excecao
Imports System.Data.Entity
Imports JaltaRioControls

''' <summary>
''' The panel owns one controller for its list and folder tree, while each MessageEditorControl it
''' creates also has a Controlador_Mensagem of its own, used for drafts and new messages.
''' </summary>
Public Class MessagesPanel
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Created anew each time the manager option is chosen in the options menu.
    ''' </summary>
    Private _Tela_Gerenciador As UC_Mensagens2_Gerenciador
    ''' <summary>
    ''' The docked editor, created once on the first Loaded and reused for every message selected in
    ''' the list.
    ''' </summary>
    Private _Tela_Edicao As MessageEditorControl
    ''' <summary>
    ''' WithEvents and created with the panel, so it already exists when the keyboard handler calls
    ''' its paging buttons.
    ''' </summary>
    Private WithEvents _Tela_Lista As New UC_Mensagens_Lista
    ''' <summary>
    ''' WithEvents, so its PropertyChanged, Pesquisa_Concluida and Gravacao_Recentes_Concluida
    ''' handlers attach only when the Controlador_Mensagem property first assigns it.
    ''' </summary>
    Private WithEvents _Controlador_Mensagem As Classe_Mensagens
    ''' <summary>
    ''' Holds the wait screen while a search is running; the completion handler sets it to Nothing,
    ''' and a folder change creates a new one only when it is Nothing, so at most one is shown.
    ''' </summary>
    Private _Tela_Espera As Espera_Circular

    ''' <summary>
    ''' Creates the controller on first read, so every caller, including XAML bindings through
    ''' DataContext, shares the same instance.
    ''' </summary>
    Public ReadOnly Property Controlador_Mensagem() As Classe_Mensagens
        Get
            If _Controlador_Mensagem Is Nothing Then
                _Controlador_Mensagem = New Classe_Mensagens()
            End If
            Return _Controlador_Mensagem
        End Get
    End Property

#Region "Tela"

    ''' <summary>
    ''' Runs the one-time setup: focus, DataContext, the docked editor, the wait screen, the default
    ''' layout, the page size and the initial queries.
    ''' </summary>
    Private Sub Tela_Mensagens2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Button_Nova_Mensagem.Focus()

        ' A Static local keeps its value across calls for this instance, so setup below runs once
        ' even if Loaded fires again when the panel is re-attached; focusing the button above
        ' still happens every time.
        Static Carga As Boolean = False

        If Carga Then Exit Sub

        Carga = True

        ' The folder tree and the limit list bind to Controlador_Mensagem, a property of this panel.
        DataContext = Me

        ' The editor must exist before the layout radio button is checked below, because the
        ' Checked handler hides and re-shows _Tela_Edicao.
        _Tela_Edicao = New MessageEditorControl(Me)
        _Tela_Edicao.Acoplado = True

        _Tela_Espera = New Espera_Circular()

        ' The wait screen stays until the controller raises Pesquisa_Concluida after the initial
        ' queries.
        Modulo_Animacoes.Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' Monta opcao de layout default
        CType(RadioButton_Layout_Vertical, JaltaRioRadioButton).IsChecked = True

        ' Runs before the queries start, so the first page can use a size based on the list's
        ' current height.
        Calcula_Tamanho_Lista()

        ' Inicia carga da tela
        Controlador_Mensagem.Executa_Consultas_Iniciais()

    End Sub

    ''' <summary>
    ''' Marks the key handled up front and clears that only for unmapped keys, so the F-keys and
    ''' Escape stop here and every other key keeps routing.
    ''' </summary>
    Private Sub Tela_Mensagens2_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key

            Case Key.F7

                ' F7 and F8 only act when the list's paging buttons are enabled, so they never
                ' page past the first or last page.
                If _Tela_Lista.Botao_Volta_Pagina.IsEnabled Then _Tela_Lista.Botao_Volta_Pagina_Click()

            Case Key.F8

                If _Tela_Lista.Botao_Avanca_Pagina.IsEnabled Then _Tela_Lista.Botao_Avanca_Pagina_Click()

            Case Key.F5

                Button_Nova_Mensagem_Click(sender, e)

            Case Key.Escape

                Me.Botoes_Controle_Tela.Fechar()

            Case Key.F11

                Buscar.Focus()

            Case Else

                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Switches the contact list between all employees, recent contacts and groups, swapping both
    ''' the template and the source; the groups case changes only the template and keeps the current
    ''' ItemsSource.
    ''' </summary>
    Private Sub Menu_Contatos_Click(sender As Object, e As RoutedEventArgs)

        Dim NomeDoMenu As String = Menus.Retorna_Menu_Clicado(e.OriginalSource).ToUpper

        Select Case NomeDoMenu
            Case "MENU_CONTATOS_TODOS"

                Controlador_Mensagem.Tipo_Lista_Contatos_Selecionada = "Contatos - Todos"
                Lista_Contatos.ItemTemplate = FindResource("Template_Lista_Todos")
                Lista_Contatos.ItemsSource = Controlador_Mensagem.Controlador_Funcionarios.Lista

            Case "MENU_CONTATOS_RECENTES"

                Controlador_Mensagem.Tipo_Lista_Contatos_Selecionada = "Contatos - Recentes"
                Lista_Contatos.ItemTemplate = FindResource("Template_Lista_Recentes")
                Lista_Contatos.ItemsSource = Controlador_Mensagem.Controlador_Recentes.Lista

            Case "MENU_CONTATOS_GRUPOS"

                Controlador_Mensagem.Tipo_Lista_Contatos_Selecionada = "Contatos - Grupos"
                Lista_Contatos.ItemTemplate = FindResource("Template_Lista_Grupos")

        End Select

    End Sub

    ''' <summary>
    ''' Also reached from F5. Builds a new editor with an empty message from its own controller, a
    ''' copy of the employee list and the current user's photo, then undocks it.
    ''' </summary>
    Public Sub Button_Nova_Mensagem_Click(sender As Object, e As RoutedEventArgs) Handles Button_Nova_Mensagem.Click

        Dim Tela_Nova_Mensagem As MessageEditorControl = New MessageEditorControl(Me)

        Tela_Nova_Mensagem.Mensagem = Tela_Nova_Mensagem.Controlador_Mensagem.Prepara_Nova_Mensagem
        Tela_Nova_Mensagem.Lista_Funcionarios = Controlador_Mensagem.Controlador_Funcionarios.Lista.ToObservableCollection
        Tela_Nova_Mensagem.Editando_Mensagem = True
        Tela_Nova_Mensagem.Exibe_Desacoplar = False

        Tela_Nova_Mensagem.Foto_Cabecalho.Source = Controlador_Mensagem.Retorna_Foto_Usuario(Ambiente.Usuario_Atual.Instancia.Ordem)
        ' Foto_Carregada records whether Retorna_Foto_Usuario returned an image.
        Tela_Nova_Mensagem.Foto_Carregada = Tela_Nova_Mensagem.Foto_Cabecalho.Source IsNot Nothing

        Tela_Nova_Mensagem.Configurar(Menu_Pai, Menu_Pai.Escritorio, "Mensagens", False)

        Menu_Pai.Desacoplar(Tela_Nova_Mensagem, False)

    End Sub

    ''' <summary>
    ''' Acts only while all contacts are shown; it selects the first employee whose nickname starts
    ''' with the pressed key's name and scrolls to it.
    ''' </summary>
    Private Sub Lista_Contatos_KeyDown(sender As Object, e As KeyEventArgs) Handles Lista_Contatos.KeyDown

        If Controlador_Mensagem.Tipo_Lista_Contatos_Selecionada <> "Contatos - Todos" Then Exit Sub

        ' The key name is compared with the first letter, so pressing M (Key.M, "M") selects
        ' "Marcos"; a key whose name has more than one character, such as D1, matches nothing and
        ' the selection becomes Nothing.
        CType(Lista_Contatos, ListBox).SelectedItem = (From Item As Funcionarios In CType(Lista_Contatos, ListBox).Items
                                                       Where CType(Item.Apelido.ToUpper.First, String) = e.Key.ToString.ToUpper).FirstOrDefault

        Lista_Contatos.ScrollIntoView(Lista_Contatos.SelectedItem)

    End Sub

    ''' <summary>
    ''' Only double-clicks on a list item count. If the docked editor is editing, the contact is
    ''' added to its message; otherwise a new undocked editor opens with the contact already filled
    ''' in.
    ''' </summary>
    Private Sub Lista_Contatos_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Contatos.MouseDoubleClick

        If Verifica_Se_Clicou_ListBoxItem(e) Then

            If CType(Lista_Contatos, ListBox).SelectedItem Is Nothing Then Exit Sub

            ' Each docked-editor branch checks the message's recipients for the same
            ' Ordem_Funcionario before adding, so adding the same person twice, directly or
            ' through a group, leaves one entry.
            If _Tela_Edicao.Editando_Mensagem Then

                If TypeOf CType(Lista_Contatos, ListBox).SelectedItem Is Funcionarios Then

                    Dim Func_Adicionado As New View_Mensagens_Funcionarios
                    Func_Adicionado.Ordem_Funcionario = CType(CType(Lista_Contatos, ListBox).SelectedItem, Funcionarios).Ordem
                    Func_Adicionado.Apelido_Funcionario = CType(CType(Lista_Contatos, ListBox).SelectedItem, Funcionarios).Apelido

                    If _Tela_Edicao.Mensagem.View_Mensagens_Funcionarios.Where(Function(func) func.Ordem_Funcionario = Func_Adicionado.Ordem_Funcionario).Count = 0 Then
                        _Tela_Edicao.Mensagem.NView_Mensagens_Funcionarios.Add(Func_Adicionado)
                    End If

                ElseIf TypeOf CType(Lista_Contatos, ListBox).SelectedItem Is Ultimos_Acessos_Funcionarios Then

                    Dim Func_Adicionado As New View_Mensagens_Funcionarios
                    ' Recent-contact entries carry the employee number in Codigo_Inteiro rather
                    ' than Ordem.
                    Func_Adicionado.Ordem_Funcionario = CType(CType(Lista_Contatos, ListBox).SelectedItem, Ultimos_Acessos_Funcionarios).Codigo_Inteiro
                    Func_Adicionado.Apelido_Funcionario = CType(CType(Lista_Contatos, ListBox).SelectedItem, Ultimos_Acessos_Funcionarios).Apelido

                    If _Tela_Edicao.Mensagem.View_Mensagens_Funcionarios.Where(Function(func) func.Ordem_Funcionario = Func_Adicionado.Ordem_Funcionario).Count = 0 Then
                        _Tela_Edicao.Mensagem.NView_Mensagens_Funcionarios.Add(Func_Adicionado)
                    End If

                Else

                    ' A group is expanded into one recipient per member.
                    For Each Func As View_Funcionarios_Grupos In CType(CType(Lista_Contatos, ListBox).SelectedItem, Grupos).View_Funcionarios_Grupos

                        Dim Func_Adicionado As New View_Mensagens_Funcionarios()
                        Func_Adicionado.Ordem_Funcionario = Func.Ordem_Funcionario
                        Func_Adicionado.Apelido_Funcionario = Func.Apelido

                        If _Tela_Edicao.Mensagem.View_Mensagens_Funcionarios.Where(Function(func1) func1.Ordem_Funcionario = Func_Adicionado.Ordem_Funcionario).Count = 0 Then
                            _Tela_Edicao.Mensagem.NView_Mensagens_Funcionarios.Add(Func_Adicionado)
                        End If

                    Next

                End If

                _Tela_Edicao.Foto_Cabecalho.Source = Controlador_Mensagem.Retorna_Foto_Usuario(Ambiente.Usuario_Atual.Instancia.Ordem)
                _Tela_Edicao.Foto_Carregada = _Tela_Edicao.Foto_Cabecalho.Source IsNot Nothing

                ' Raises a change notification so bindings on Lista_Sem_Enviadas refresh after
                ' recipients were added.
                _Tela_Edicao.Mensagem.Envia_Propriedade_Alterada("Lista_Sem_Enviadas")

            Else

                ' The fresh message's recipient collection ends with a trailing entry, so contacts
                ' are inserted at Count - 1 to keep that entry last; for example, with one
                ' trailing entry the first contact goes to index 0 and the entry moves to index 1.
                Dim Tela_Nova_Mensagem As MessageEditorControl = New MessageEditorControl(Me)

                Tela_Nova_Mensagem.Mensagem = Tela_Nova_Mensagem.Controlador_Mensagem.Prepara_Nova_Mensagem
                Tela_Nova_Mensagem.Lista_Funcionarios = Controlador_Mensagem.Controlador_Funcionarios.Lista.ToObservableCollection
                Tela_Nova_Mensagem.Editando_Mensagem = True
                Tela_Nova_Mensagem.Exibe_Desacoplar = False

                If TypeOf CType(Lista_Contatos, ListBox).SelectedItem Is Funcionarios Then

                    Dim Func_Adicionado As New View_Mensagens_Funcionarios
                    Func_Adicionado.Ordem_Funcionario = CType(CType(Lista_Contatos, ListBox).SelectedItem, Funcionarios).Ordem
                    Func_Adicionado.Apelido_Funcionario = CType(CType(Lista_Contatos, ListBox).SelectedItem, Funcionarios).Apelido

                    ' The cast to Collection(Of View_Mensagens_Funcionarios) gives access to
                    ' Insert with an index.
                    CType(Tela_Nova_Mensagem.Mensagem.NView_Mensagens_Funcionarios, Collections.ObjectModel.Collection(Of View_Mensagens_Funcionarios)).Insert(Tela_Nova_Mensagem.Mensagem.NView_Mensagens_Funcionarios.Count - 1, Func_Adicionado)

                ElseIf TypeOf CType(Lista_Contatos, ListBox).SelectedItem Is Ultimos_Acessos_Funcionarios Then

                    Dim Func_Adicionado As New View_Mensagens_Funcionarios
                    Func_Adicionado.Ordem_Funcionario = CType(CType(Lista_Contatos, ListBox).SelectedItem, Ultimos_Acessos_Funcionarios).Codigo_Inteiro
                    Func_Adicionado.Apelido_Funcionario = CType(CType(Lista_Contatos, ListBox).SelectedItem, Ultimos_Acessos_Funcionarios).Apelido

                    CType(Tela_Nova_Mensagem.Mensagem.NView_Mensagens_Funcionarios, Collections.ObjectModel.Collection(Of View_Mensagens_Funcionarios)).Insert(Tela_Nova_Mensagem.Mensagem.NView_Mensagens_Funcionarios.Count - 1, Func_Adicionado)

                Else

                    For Each Func As View_Funcionarios_Grupos In CType(CType(Lista_Contatos, ListBox).SelectedItem, Grupos).View_Funcionarios_Grupos

                        Dim Func_Adicionado As New View_Mensagens_Funcionarios
                        Func_Adicionado.Ordem_Funcionario = Func.Ordem_Funcionario
                        Func_Adicionado.Apelido_Funcionario = Func.Apelido

                        CType(Tela_Nova_Mensagem.Mensagem.NView_Mensagens_Funcionarios, Collections.ObjectModel.Collection(Of View_Mensagens_Funcionarios)).Insert(Tela_Nova_Mensagem.Mensagem.NView_Mensagens_Funcionarios.Count - 1, Func_Adicionado)

                    Next

                End If

                Tela_Nova_Mensagem.Foto_Cabecalho.Source = Controlador_Mensagem.Retorna_Foto_Usuario(Ambiente.Usuario_Atual.Instancia.Ordem)
                Tela_Nova_Mensagem.Foto_Carregada = Tela_Nova_Mensagem.Foto_Cabecalho.Source IsNot Nothing

                Tela_Nova_Mensagem.Configurar(Menu_Pai, Menu_Pai.Escritorio, "Mensagens", False)

                Menu_Pai.Desacoplar(Tela_Nova_Mensagem, False)
                ' Focus moves to the subject box after undocking, since recipients are already
                ' set.
                Tela_Nova_Mensagem.TextBox_Assunto.Focus()

            End If

            ' Runs in both branches and only touches the docked editor; the null-conditional
            ' operator skips it when that editor has no message.
            _Tela_Edicao.Mensagem?.Envia_Propriedade_Alterada("Lista_Destinatarios")

        End If

    End Sub

    ''' <summary>
    ''' Repeats the search for the folder the controller already has in Pasta_Atual, for the current
    ''' user.
    ''' </summary>
    Private Sub Button_Atualizar_Click() Handles Button_Atualizar.Click
        Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, Controlador_Mensagem.Pasta_Atual, False)
    End Sub

    ''' <summary>
    ''' Hides both panels, moves them in Grid_Host and shows them again: the list spans row 0 across
    ''' three columns and the editor row 2 across three columns.
    ''' </summary>
    Private Sub RadioButton_Layout_Horizontal_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Layout_Horizontal.Checked

        Modulo_Animacoes.Ocultar_Tela(_Tela_Edicao, 300, 0, True, Nothing, False, Nothing)
        Modulo_Animacoes.Ocultar_Tela(_Tela_Lista, 300, 0, True, Nothing, False, Nothing)

        Grid.SetRow(_Tela_Lista, 0)
        Grid.SetColumn(_Tela_Lista, 0)
        Grid.SetRowSpan(_Tela_Lista, 1)
        Grid.SetColumnSpan(_Tela_Lista, 3)

        Grid.SetRow(_Tela_Edicao, 2)
        Grid.SetColumn(_Tela_Edicao, 0)
        Grid.SetRowSpan(_Tela_Edicao, 1)
        Grid.SetColumnSpan(_Tela_Edicao, 3)

        Modulo_Animacoes.Exibir_Tela(_Tela_Edicao, Grid_Host, Nothing, False, 300, 0, True, Nothing, Nothing, True, Nothing)
        Modulo_Animacoes.Exibir_Tela(_Tela_Lista, Grid_Host, Nothing, False, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' Same steps as the horizontal layout, but the list spans column 0 across three rows and the
    ''' editor column 2 across three rows; this is the default checked on Loaded.
    ''' </summary>
    Private Sub RadioButton_Layout_Vertical_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Layout_Vertical.Checked

        Modulo_Animacoes.Ocultar_Tela(_Tela_Edicao, 300, 0, True, Nothing, False, Nothing)
        Modulo_Animacoes.Ocultar_Tela(_Tela_Lista, 300, 0, True, Nothing, False, Nothing)

        Grid.SetRow(_Tela_Lista, 0)
        Grid.SetColumn(_Tela_Lista, 0)
        Grid.SetRowSpan(_Tela_Lista, 3)
        Grid.SetColumnSpan(_Tela_Lista, 1)

        Grid.SetRow(_Tela_Edicao, 0)
        Grid.SetColumn(_Tela_Edicao, 2)
        Grid.SetRowSpan(_Tela_Edicao, 3)
        Grid.SetColumnSpan(_Tela_Edicao, 1)

        Modulo_Animacoes.Exibir_Tela(_Tela_Edicao, Grid_Host, Nothing, False, 300, 0, True, Nothing, Nothing, True, Nothing)
        Modulo_Animacoes.Exibir_Tela(_Tela_Lista, Grid_Host, Nothing, False, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' Simulates a left click on Menu_Templates by raising a MouseDown followed by a MouseUp routed
    ''' event, in that order.
    ''' </summary>
    Private Sub Menu_Click()
        Menu_Templates.RaiseEvent(New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, MouseButton.Left) With {.RoutedEvent = MouseDownEvent})
        Menu_Templates.RaiseEvent(New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, MouseButton.Left) With {.RoutedEvent = MouseUpEvent})
    End Sub

    ''' <summary>
    ''' Changing folders while the docked editor is editing first asks the dirty checker; if the
    ''' user declines, the selection change is ignored and nothing is reset.
    ''' </summary>
    Private Sub TreeView_Pastas_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles TreeView_Pastas.SelectedItemChanged

        Dim PastaMensagem As Funcionarios_Pastas_Mensagens = CType(e.NewValue, Funcionarios_Pastas_Mensagens)

        If PastaMensagem Is Nothing Then
            Exit Sub
        End If

        If _Tela_Edicao.Editando_Mensagem Then
            If Not _Tela_Edicao.DirtyChecker_Confirma_Cancelar Then
                Exit Sub
            End If
            _Tela_Edicao.Mensagem = Nothing
            _Tela_Edicao.Editando_Mensagem = False

            ' With editing closed, the first column (vertical layout) or first row (horizontal
            ' layout) of Grid_Host is set back to star sizing.
            If CType(RadioButton_Layout_Vertical, JaltaRioRadioButton).IsChecked Then
                Grid_Host.ColumnDefinitions(0).Width = New GridLength(1, GridUnitType.Star)
            Else
                Grid_Host.RowDefinitions(0).Height = New GridLength(1, GridUnitType.Star)
            End If

        End If

        ' Entries named "" or "Minhas Pastas" never start a search; any other folder name does.
        If PastaMensagem.Nome <> "" And
           PastaMensagem.Nome <> "Minhas Pastas" Then

            ' Shows a wait screen only when none is on screen; the completion handler removes it
            ' and sets the field back to Nothing.
            If _Tela_Espera Is Nothing Then
                _Tela_Espera = New Espera_Circular()
                Modulo_Animacoes.Exibir_Tela(_Tela_Espera, Grid_Host_Externo, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            End If

            ' Nova_Linha runs before Pasta_Atual is set and the search is started with the same
            ' folder name.
            Controlador_Mensagem.Nova_Linha()

            Controlador_Mensagem.Pasta_Atual = PastaMensagem.Nome

            Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, PastaMensagem.Nome, False)

        End If

    End Sub

    ''' <summary>
    ''' Animates TreeView_Pastas to the given width over 200 ms with a storyboard started at once.
    ''' </summary>
    Private Sub Aumenta_Diminui_Pastas(Tamanho As Integer)

        Dim TimeLine As New Media.Animation.Storyboard
        Dim Animacao As New Media.Animation.DoubleAnimation

        Animacao.To = Tamanho
        Animacao.Duration = TimeSpan.FromMilliseconds(200)
        Media.Animation.Storyboard.SetTarget(Animacao, TreeView_Pastas)
        Media.Animation.Storyboard.SetTargetProperty(Animacao, New PropertyPath(FrameworkElement.WidthProperty))
        TimeLine.Children.Add(Animacao)
        TimeLine.Begin()

    End Sub

#End Region

#Region "Busca"

    Private Sub Buscar_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Buscar.Clicou_Lupa
    End Sub

#End Region

#Region "Menu"

    ''' <summary>
    ''' Only the message manager option is handled; it creates a new manager screen each time and
    ''' shows it over the panel.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        Dim Botao As String = Menus.Retorna_Menu_Clicado(e.OriginalSource).ToUpper

        Select Case Botao

            Case "MENU_GERENCIADOR_MENSAGENS"

                _Tela_Gerenciador = New UC_Mensagens2_Gerenciador

                Modulo_Animacoes.Exibir_Tela(_Tela_Gerenciador, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End Select

    End Sub

#End Region

#Region "CheckBox"

    ''' <summary>
    ''' Compares the property name without regard to case. A change of Limite_Pesquisa always
    ''' refreshes the current folder, and when the limit is 0 the page size is first recalculated
    ''' from the list height.
    ''' </summary>
    Private Sub _Controlador_Mensagem_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _Controlador_Mensagem.PropertyChanged
        If e.PropertyName.ToLower = "Limite_Pesquisa".ToLower Then
            If _Controlador_Mensagem.Limite_Pesquisa = 0 Then
                Calcula_Tamanho_Lista()
            End If
            Button_Atualizar_Click()
        End If
    End Sub

    ''' <summary>
    ''' All eight Checked and Unchecked events of the four filter boxes route here and only call
    ''' Reseta_7_Segundos on the search control; no query is started from this handler.
    ''' </summary>
    Private Sub CheckBox_Filtro_Checked() Handles CheckBox_Nao_Lidas.Unchecked, CheckBox_Nao_Lidas.Checked,
                                                  CheckBox_Marcadas.Unchecked, CheckBox_Marcadas.Checked,
                                                  CheckBox_Urgentes.Unchecked, CheckBox_Urgentes.Checked,
                                                  CheckBox_Aguardando_Resposta.Unchecked, CheckBox_Aguardando_Resposta.Checked

        Buscar.Reseta_7_Segundos()

    End Sub

#End Region

#Region "Metodos Controlados"

    ''' <summary>
    ''' Handles Pesquisa_Concluida, as does the handler below. The work is queued with
    ''' Dispatcher.BeginInvoke so the screen is updated on the panel's thread.
    ''' </summary>
    Private Sub _Controlador_Mensagem_Consultas_Iniciais_Concluidas() Handles _Controlador_Mensagem.Pesquisa_Concluida

        Me.Dispatcher.BeginInvoke(Sub()

                                      ' Remove a tela de espera
                                      If Not _Tela_Espera Is Nothing Then
                                          Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, 300, 0, True, Nothing, False, Nothing)
                                          _Tela_Espera = Nothing
                                      End If

                                      ' Exibe a lista de contatos recentes
                                      Controlador_Mensagem.Tipo_Lista_Contatos_Selecionada = "Contatos - Recentes"
                                      ' After each completed search the contact list is switched
                                      ' to recent contacts.
                                      Lista_Contatos.ItemTemplate = FindResource("Template_Lista_Recentes")
                                      Lista_Contatos.ItemsSource = Controlador_Mensagem.Controlador_Recentes.Lista

                                      ' Seleciona a primeira mensagem
                                      If Controlador_Mensagem.Lista_Tem_Registros Then
                                          ' Selecting index 0 lets the list's selection handling
                                          ' load the first message; with no results the docked
                                          ' editor is cleared and leaves editing mode instead.
                                          CType(_Tela_Lista.ListBox_Lista_Mensagens, DataGrid).SelectedIndex = 0
                                      Else
                                          _Tela_Edicao.Mensagem = Nothing
                                          _Tela_Edicao.Editando_Mensagem = False
                                      End If

                                  End Sub)

    End Sub

    ''' <summary>
    ''' Refreshes the contact list only when recent contacts are the list being shown, so a saved
    ''' recent contact does not replace another view.
    ''' </summary>
    Private Sub Atualiza_Recentes() Handles _Controlador_Mensagem.Gravacao_Recentes_Concluida

        If Controlador_Mensagem.Tipo_Lista_Contatos_Selecionada = "Contatos - Recentes" Then
            Lista_Contatos.ItemsSource = Controlador_Mensagem.Controlador_Recentes.Lista
        End If

    End Sub

    ''' <summary>
    ''' Marks the completion event as handled; the queued UI action is empty.
    ''' </summary>
    Private Sub _Controlador_Mensagem_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador_Mensagem.Pesquisa_Concluida

        e.Handled = True
        Me.Dispatcher.BeginInvoke(Sub()

                                  End Sub)

    End Sub

    Private Sub Tela_Mensagens2_SizeChanged() Handles Me.SizeChanged

    End Sub

#End Region

#Region "Outras Telas"

    ''' <summary>
    ''' Shows the selected message in the docked editor. Drafts ("Rascunhos") are loaded again with
    ''' their recipients and opened for editing.
    ''' </summary>
    Public Sub Carrega_Item_Edicao(Item_Selecionado As View_Mensagens)

        _Tela_Edicao.Mensagem = Item_Selecionado
        _Tela_Edicao.Exibe_Desacoplar = True

        If Item_Selecionado.Informacoes_Mensagem_Usuario_Logado.Pasta = "Rascunhos" Then

            ' Faz o pré carregamento da entidade, evitando o comportamento estranho ao sair do modo de Edição do DirtyChecker
            _Tela_Edicao.Controlador_Mensagem.Acha1(Function(M As View_Mensagens) M.Ordem = Item_Selecionado.Ordem, {"View_Mensagens_Funcionarios"}, True)
            ' The editor then works on the entity the editor's controller loaded into Linha, not
            ' on the list item passed in.
            _Tela_Edicao.Mensagem = _Tela_Edicao.Controlador_Mensagem.Linha
            _Tela_Edicao.Lista_Funcionarios = _Tela_Edicao.Controlador_Mensagem.Controlador_Funcionarios.Lista.ToObservableCollection

            ' Adds the trailing entry marked Ultimo that the recipient list keeps last, before the
            ' dirty checker starts so that entry is part of the starting state.
            _Tela_Edicao.Mensagem.NView_Mensagens_Funcionarios.Add(New View_Mensagens_Funcionarios With {.Ultimo = True})

            _Tela_Edicao.Editando_Mensagem = True
            _Tela_Edicao.Inicia_DirtyChecker()
            _Tela_Edicao.Mensagem.Envia_Propriedade_Alterada("Lista_Destinatarios")

        End If

    End Sub

    ''' <summary>
    ''' Opens the message in a new undocked editor. A draft is loaded again through the panel's
    ''' controller, made editable and shows the current user's photo; any other message is shown as
    ''' it is, with its sender's photo from Ordem_Funcionario.
    ''' </summary>
    Public Sub Carrega_Item_Edicao_Desacoplado(Item_Selecionado As View_Mensagens)

        Dim Tela_Mensagem As New MessageEditorControl(Me)

        Tela_Mensagem.Lista_Funcionarios = Controlador_Mensagem.Controlador_Funcionarios.Lista.ToObservableCollection
        Tela_Mensagem.Exibe_Desacoplar = False

        If Item_Selecionado.Informacoes_Mensagem_Usuario_Logado.Pasta = "Rascunhos" Then

            Controlador_Mensagem.Acha1(Function(M As View_Mensagens) M.Ordem = Item_Selecionado.Ordem, {"View_Mensagens_Funcionarios"}, True)
            Tela_Mensagem.Mensagem = Controlador_Mensagem.Linha
            Tela_Mensagem.Editando_Mensagem = True
            Tela_Mensagem.Foto_Cabecalho.Source = Controlador_Mensagem.Retorna_Foto_Usuario(Ambiente.Usuario_Atual.Instancia.Ordem)

        Else
            Tela_Mensagem.Mensagem = Item_Selecionado
            Tela_Mensagem.Foto_Cabecalho.Source = Controlador_Mensagem.Retorna_Foto_Usuario(Item_Selecionado.Ordem_Funcionario)
        End If

        Tela_Mensagem.Foto_Carregada = Tela_Mensagem.Foto_Cabecalho.Source IsNot Nothing
        Tela_Mensagem.Configurar(Menu_Pai, Menu_Pai.Escritorio, "Mensagens", False)

        Menu_Pai.Desacoplar(Tela_Mensagem, False)
        ' Focus goes to the reply button, since the message opens for reading.
        Tela_Mensagem.Button_Responder.Focus()

    End Sub

#End Region

#Region "Funções"

    ''' <summary>
    ''' Sets the controller's page size to how many message rows fit in the list's current height.
    ''' </summary>
    Public Sub Calcula_Tamanho_Lista()

        Try

            Dim item As Object = _Tela_Lista.ListBox_Lista_Mensagens.ItemTemplate.LoadContent()
            ' The row height is the template root's Height plus its own top and bottom margins,
            ' then the Margin and Padding setters of the Configuracao_Item style are added.
            Dim Tamanho_Total_Item As Object = item.Height + item.Margin.Top + item.Margin.Bottom
            Dim Style As Style = CType(_Tela_Lista.ListBox_Lista_Mensagens.ItemTemplate.Resources("Configuracao_Item"), Style)

            Dim Setter_Margin As SetterBase = Style.Setters.FirstOrDefault(Function(S As Setter) S.Property.Name = "Margin")
            Dim setterPadding As SetterBase = Style.Setters.FirstOrDefault(Function(S As Setter) S.Property.Name = "Padding")

            If Setter_Margin IsNot Nothing Then
                ' The setter's Value is read through reflection; a Nothing value counts as a zero
                ' Thickness.
                Dim SetterValue = Setter_Margin.GetType().GetProperty("Value").GetValue(Setter_Margin, Nothing)
                Dim margin = If(SetterValue Is Nothing, New Thickness(), CType(SetterValue, Thickness))
                Tamanho_Total_Item += margin.Top + margin.Bottom
            End If
            If setterPadding IsNot Nothing Then

                Dim SetterValue = setterPadding.GetType().GetProperty("Value").GetValue(setterPadding, Nothing)
                Dim padding = If(SetterValue Is Nothing, New Thickness(), CType(SetterValue, Thickness))
                Tamanho_Total_Item += padding.Top + padding.Bottom
            End If

            If Tamanho_Total_Item > 0 Then

                Dim Tamanho_Total_Lista As Double = _Tela_Lista.ListBox_Lista_Mensagens.ActualHeight - 2

                ' Integer division gives whole rows. Example: Height 60 plus margins 5 and 5,
                ' style margin 2 and 2 and padding 3 and 3 gives 80; an ActualHeight of 802 minus
                ' 2 gives 800, and 800 \ 80 = 10 rows per page.
                Dim Itens_na_Pagina As Integer = Tamanho_Total_Lista \ Tamanho_Total_Item

                ' When the list has not been measured yet, ActualHeight is 0 and the result is 0,
                ' so the previous Qtde_Por_Pagina is kept.
                If Itens_na_Pagina > 0 Then
                    Controlador_Mensagem.Qtde_Por_Pagina = Itens_na_Pagina
                End If

            End If

        Catch
        End Try

    End Sub

#End Region

End Class
