' Code-behind for a WPF screen that lists, searches and manages internal messages. Nearly every
' data operation is handed to one lazily created Classe_Mensagens controller, which is also the
' DataContext, so the XAML bindings and these handlers share its state. Buttons, shortcuts, the
' "Escrever" combo and context menu entries all funnel into a few helpers, and composing, replying
' and forwarding all pass through Combo_Escrever's selection handler. A 3-second timer marks the
' selected unread message as read once the selection has stayed on it for that long. The search,
' folder tree, pagination and configuration sub-screens trigger a re-query or a rebuild of the
' folder tree through the controller when they change or close.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Ambiente

Public Class EscritorioMensagensView

    ''' <summary>
    ''' Fixed screen identifier, passed to Arquivos_Ajuda.Abrir_Ajuda when F1 is pressed.
    ''' </summary>
    Private _Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tela_Escritorio_Mensagens

#Region "Propriedades"

    Public ReadOnly Property Tela_Enum() As Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    ''' <summary>
    ''' Configuration sub-screens are kept in WithEvents fields so their Fechou_Tela /
    ''' Concluiu_Apagar_Mensagens events reach the handlers further down; each menu click replaces
    ''' the field with a new instance.
    ''' </summary>
    Private WithEvents _Tela_Visualizacao As UC_Escritorio_Mensagem_Configuracao_Geral

    Private WithEvents _Tela_Pastas As UC_Escritorio_Mensagem_Configuracao_Pastas

    Private WithEvents _Tela_Mensagens As UC_Escritorio_Mensagem_Configuracao_Mensagens

    Private WithEvents _Timer As Timers.Timer
    ''' <summary>
    ''' Message that started the current read countdown; _Timer_Elapsed acts only if the selection
    ''' is still this exact object.
    ''' </summary>
    Private _Mensagem_Timer As S9_Classe_Dados.View_Mensagens
    Private WithEvents _Controlador As Classe_Mensagens
    Public ReadOnly Property Controlador() As Classe_Mensagens
        Get
            ' Created on first access; the constructor reads this property, so the controller
            ' exists before any handler can run.
            If _Controlador Is Nothing Then _Controlador = New Classe_Mensagens()
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Construtor"

    Public Sub New()
        InitializeComponent()
        ' 3000 ms interval, stopped right away; only Lista_Mensagens_SelectionChanged starts it,
        ' and only for an unread message.
        _Timer = New Timers.Timer(3000)
        _Timer.Stop()
        ' The whole screen binds to the controller, so the lists, filters and pagination reflect
        ' its properties.
        Me.DataContext = Controlador
    End Sub

#End Region

    Private Sub Tela_Escritorio_Mensagens_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Assume the key is consumed and set Handled back to False for every key or combination
        ' this screen does not use, so other keys keep their default behaviour.
        e.Handled = True
        Dim ctrl = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F3
                If TextBox_Busca.IsEnabled Then TextBox_Busca.Focus()
            Case Key.F7
                If Botao_Volta_Pagina.IsEnabled Then Pagina_Anterior()
            Case Key.F8
                If Botao_Avanca_Pagina.IsEnabled Then Proxima_Pagina()
            ' Ctrl+N/R/E/T set Combo_Escrever to indexes 0 to 3; the combo's SelectionChanged
            ' handler then runs the Corporate check and opens the composer, so shortcuts and the
            ' combo share one path.
            Case Key.N
                If ctrl Then
                    Combo_Escrever.SelectedIndex = 0
                Else : e.Handled = False
                End If
            Case Key.R
                If ctrl Then
                    Combo_Escrever.SelectedIndex = 1
                Else : e.Handled = False
                End If
            Case Key.E
                If ctrl Then
                    Combo_Escrever.SelectedIndex = 2
                Else : e.Handled = False
                End If
            Case Key.T
                If ctrl Then
                    Combo_Escrever.SelectedIndex = 3
                Else : e.Handled = False
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

#Region "Eventos Tela"

    Private _telaExibida As Boolean
    Public Sub Exibe_Tela() Handles Me.Loaded
        ' Loaded can fire again when the control is re-added to the visual tree; the flag makes
        ' the initial queries run only on the first load.
        If _telaExibida Then Exit Sub
        _telaExibida = True
        Controlador.Executa_Consultas_Iniciais()
    End Sub

#End Region

#Region "Eventos Menu"

    Private Sub Prepara_Mensagem(ByVal Tipo_Mensagem As Classe_Mensagens.Tipo_Nova_Mensagem)
        Dim mensagem_atual As UC_Escritorio_Mensagem_Nova_Mensagem
        ' Index 0 of Tipo_Nova_Mensagem opens a blank composer; every other type needs a selected
        ' message to reply to or forward, and silently does nothing without one.
        If Tipo_Mensagem = 0 Then
            mensagem_atual = New UC_Escritorio_Mensagem_Nova_Mensagem(Controlador)
        Else
            If Me.Lista_Mensagens.SelectedItem Is Nothing Then Exit Sub
            mensagem_atual = New UC_Escritorio_Mensagem_Nova_Mensagem(Controlador, DirectCast(Me.Lista_Mensagens.SelectedItem, S9_Classe_Dados.View_Mensagens), Tipo_Mensagem)
        End If
        ' When the composer closes, focus returns to the search box.
        AddHandler mensagem_atual.Fechou_Tela, Sub() TextBox_Busca.Focus()
        ' The composer is opened as a detached window attached to Menu_Pai.Escritorio rather than
        ' inside this screen.
        mensagem_atual.Desacoplar(Menu_Pai, Menu_Pai.Escritorio, "Mensagem")
    End Sub

    Private Async Sub Alterar_Pasta(ByVal Pasta_Destino As String)
        ' Moves every selected row, not just the focused one, to the named folder.
        Dim resultado = Await Controlador.Alterar_Pasta(Pasta_Destino, Lista_Mensagens.SelectedItems.Cast(Of S9_Classe_Dados.View_Mensagens))
    End Sub

    Private Async Sub Alterar_Pasta_Mensagens(ByVal Pasta_Enviar As String)
        Dim resultado = Await Controlador.Alterar_Pasta(Pasta_Enviar, Lista_Mensagens.SelectedItems.Cast(Of S9_Classe_Dados.View_Mensagens))
    End Sub

    Private Async Sub Pesquisar_Conteudo_Pasta(ByVal Pasta As S9_Classe_Dados.Funcionarios_Pastas_Mensagens)
        ' Loads the list for the folder chosen in the tree; called from
        ' TreeView_Pastas_SelectedItemChanged.
        Dim resultado = Await Controlador.Pesquisar_Conteudo_Pasta(Pasta)
    End Sub

    'seletiva
    Private Async Sub Excluir()
        ' With zero or one row selected the message is deleted without confirmation; with several
        ' a Sim/Não dialog shows the count first, e.g. 5 selected rows gives "Deseja realmente
        ' excluir '5' mensagens?".
        If Lista_Mensagens.SelectedItems.Count <= 1 Then
            If Me.Lista_Mensagens.SelectedItem Is Nothing Then Exit Sub
            Dim resultado = Await Controlador.Excluir_Mensagem(DirectCast(Me.Lista_Mensagens.SelectedItem, S9_Classe_Dados.View_Mensagens))
        Else
            Dim lista_mensagens_selecionadas = Lista_Mensagens.SelectedItems.Cast(Of S9_Classe_Dados.View_Mensagens)
            Dim dialogo_exclusao As Dialogo
            dialogo_exclusao = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Deseja realmente excluir '" & lista_mensagens_selecionadas.Count.ToString & "' mensagens?",
                                  New String() {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Maior, Nothing, B_Excluir, False, "", True, False)

            ' Any answer other than "Não" (the default button) proceeds to the bulk delete
            ' overload.
            AddHandler dialogo_exclusao.Dialogo_Concluido, Sub(Dlg, de)
                                                               If Dlg.Botao_Selecionado = "Não" Then Exit Sub
                                                               Excluir(lista_mensagens_selecionadas)
                                                           End Sub
        End If
    End Sub

    'coletiva
    Private Async Sub Excluir(ByVal Lista_Itens As IEnumerable(Of S9_Classe_Dados.View_Mensagens))
        ' Bulk overload: the whole list is handed to the controller in one call.
        Dim resultado = Await Controlador.Excluir_Mensagem(Lista_Itens)
    End Sub

    Private Async Sub Imprimir_Mensagem()
        If Lista_Mensagens.SelectedItem Is Nothing Then Exit Sub
        Dim resultado = Await Controlador.Imprimir_Mensagem(DirectCast(Lista_Mensagens.SelectedItem, S9_Classe_Dados.View_Mensagens))
    End Sub

    Private Sub B_Atualizar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Atualizar.Click
        Pesquisar()
    End Sub

    Private Sub Menu_Opcoes_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Options are available only when Corporate is enabled; otherwise the standard notice is
        ' shown and nothing opens.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Atualizar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The clicked menu's name is compared in upper case; each of the three checks is
        ' independent and opens a different configuration sub-screen as a modal panel.
        If Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioMenuItem)).ToUpper = "MENU_FOTOS_VISUALIZACAO" Then
            ' The general configuration screen gets the controller's configuration object; its
            ' Fechou_Tela triggers a fresh search below.
            _Tela_Visualizacao = New UC_Escritorio_Mensagem_Configuracao_Geral(Controlador.Controlador_Configuracoes)
            Exibir_Tela(_Tela_Visualizacao, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, _Tela_Visualizacao.Quantidade)
        End If
        If Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioMenuItem)).ToUpper = "MENU_PASTAS" Then
            _Tela_Pastas = New UC_Escritorio_Mensagem_Configuracao_Pastas()
            Exibir_Tela(_Tela_Pastas, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, _Tela_Pastas.Button_Adicionar)
        End If
        If Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioMenuItem)).ToUpper = "MENU_MENSAGENS" Then
            _Tela_Mensagens = New UC_Escritorio_Mensagem_Configuracao_Mensagens()
            Exibir_Tela(_Tela_Mensagens, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        End If
    End Sub

    Private Sub Mover_Pasta_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Mover_Pasta.SelectionChanged
        ' The combo acts as a one-shot action: a chosen folder moves the selected rows, then the
        ' index is reset to -1 so the same folder can be picked again. The reset raises this
        ' handler again with no item, which the outer check skips.
        If Me.Mover_Pasta.SelectedItem IsNot Nothing Then
            If Me.Lista_Mensagens.SelectedItems.Count = 0 Then Exit Sub
            Dim pasta_selecionada = CStr(Me.Mover_Pasta.SelectedItem)
            Alterar_Pasta(pasta_selecionada)
            Me.Mover_Pasta.SelectedIndex = -1
        End If
    End Sub

    Private Sub B_Esvaziar_Lixeira_Click() Handles B_Esvaziar_Lixeira.Click
        Dim Dlg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Deseja realmente esvaziar a lixeira?",
                              New String() {"Sim", "Não"},
                              {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False,
                              "Não", Tamanhos_Dialogo_Modal.Padrao, Nothing, Me.B_Esvaziar_Lixeira, False, "", True, False)

        AddHandler Dlg.Dialogo_Concluido, Sub(Dlg1, de)
                                              If Dlg1.Botao_Selecionado = "Não" Then Exit Sub
                                              Limpa_Lixeira()
                                          End Sub
    End Sub

    Private Async Sub Limpa_Lixeira()
        ' The list is refreshed only when the controller reports success.
        Dim resultado = Await Controlador.Limpa_Lixeira()
        If resultado Then Pesquisar()
    End Sub

#Region "TreeView"

    Private Sub TreeView_Pastas_Drop(ByVal sender As Object, ByVal e As DragEventArgs) Handles TreeView_Pastas.Drop

        'se caso não houver itens selecionados nada deve acontecer
        If Me.Lista_Mensagens.SelectedItems.Count = 0 Or e.OriginalSource.GetType IsNot GetType(TextBlock) Then Exit Sub
        Dim pasta_selecionada = CType(e.OriginalSource, TextBlock).Text
        Alterar_Pasta_Mensagens(pasta_selecionada)

    End Sub

    Private Sub TreeView_Pastas_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TreeView_Pastas.SelectedItemChanged
        ' NewValue is Nothing when the tree loses its selection, and the cast then passes Nothing
        ' on to the controller.
        Pesquisar_Conteudo_Pasta(CType(e.NewValue, S9_Classe_Dados.Funcionarios_Pastas_Mensagens))
    End Sub

#End Region

#Region "Mensagens"

    Private Sub Lista_Mensagens_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If Me.Lista_Mensagens.SelectedItem Is Nothing Then Exit Sub
        Dim mensagem_atual As UC_Escritorio_Mensagem_Nova_Mensagem
        ' Messages in the Rascunhos folder reopen as editable new messages; any other folder opens
        ' the message with the constructor that takes no message type.
        If DirectCast(Me.Lista_Mensagens.SelectedItem, S9_Classe_Dados.View_Mensagens).Pasta_Atual = Ex_Enumeradores.Ler_Nome(Classe_Mensagens.Pastas_Basicas_Mensagem.Rascunhos) Then
            mensagem_atual = New UC_Escritorio_Mensagem_Nova_Mensagem(Controlador, DirectCast(Me.Lista_Mensagens.SelectedItem, S9_Classe_Dados.View_Mensagens), Classe_Mensagens.Tipo_Nova_Mensagem.Nova)
        Else
            mensagem_atual = New UC_Escritorio_Mensagem_Nova_Mensagem(Controlador, DirectCast(Me.Lista_Mensagens.SelectedItem, S9_Classe_Dados.View_Mensagens))
        End If
        AddHandler mensagem_atual.Fechou_Tela, Sub() TextBox_Busca.Focus()
        mensagem_atual.Desacoplar(Menu_Pai, Menu_Pai.Escritorio, "Mensagem")
    End Sub

#End Region

#Region "Recentes"

    Private Sub Lista_Recentes_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Lista_Recentes.MouseDoubleClick
        If Me.Lista_Recentes.SelectedItem IsNot Nothing Then
            ' Ignores double-clicks that do not land on a list item, so clicking empty space or
            ' the scrollbar does not reopen the last selected entry.
            If Not Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then Exit Sub
            Dim mensagem_atual As UC_Escritorio_Mensagem_Nova_Mensagem = New UC_Escritorio_Mensagem_Nova_Mensagem(Controlador, DirectCast(Me.Lista_Recentes.SelectedItem, S9_Classe_Dados.Ultimos_Acessos_Funcionarios))
            AddHandler mensagem_atual.Fechou_Tela, Sub() TextBox_Busca.Focus()
            ' Unlike the main list, recent items open as a modal panel inside this screen instead
            ' of a detached window.
            Exibir_Tela(mensagem_atual, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        End If
    End Sub

#End Region

#End Region

#Region "Popup Itens"

    Private Sub MenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If sender.GetType IsNot GetType(Border) Then Exit Sub
        ' Each context-menu entry is a Border whose Tag holds both the action name and the text
        ' used in the "select a message" warning.
        Dim _Detalhe = CStr(DirectCast(sender, Border).Tag)
        If Me.Lista_Mensagens.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos uma mensagem para " & _Detalhe, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Padrao, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        ' Order matters: "Mover para Lixeira" is matched here and goes to delete, so it never
        ' reaches the generic "Mover para" branch below.
        Select Case _Detalhe
            Case "Responder" : B_Responder_Bottom_Click()
            Case "Encaminhar" : B_Encaminhar_Bottom_Click()
            Case "Marcar/Desmarcar" : Alterar_Marcadas()
            Case "Alternar Lida/Não Lida" : Alterar_Lidas()
            Case "Mover para Lixeira" : B_Excluir_Click()
            Case Else
                If _Detalhe.Contains("Mover para") = True Then
                    ' Everything after the prefix is taken as the destination folder, e.g. Tag
                    ' "Mover para Arquivo" moves the selection to "Arquivo".
                    Dim _Pasta_Destino = _Detalhe.Replace("Mover para ", "")
                    Alterar_Pasta(_Pasta_Destino)
                End If
        End Select
    End Sub

#Region "Ações Itens"

    Private Async Sub Alterar_Marcadas()
        If Me.Lista_Mensagens.SelectedItem Is Nothing Then Exit Sub
        ' Marking and read/unread toggling act only on the focused row, even when several rows are
        ' selected.
        Dim resultado = Await Controlador.Alterar_Marcadas(DirectCast(Me.Lista_Mensagens.SelectedItem, S9_Classe_Dados.View_Mensagens))
    End Sub

    Private Async Sub Alterar_Lidas()
        If Me.Lista_Mensagens.SelectedItem Is Nothing Then Exit Sub
        Dim resultado = Await Controlador.Alterar_Lidas(DirectCast(Me.Lista_Mensagens.SelectedItem, S9_Classe_Dados.View_Mensagens))
    End Sub

#End Region

#End Region

#Region "Mensagens"

    Private Sub Lista_Mensagens_Alterou_Ordenacao(ByVal sender As Object, ByVal e As Alterou_OrdenacaoEventArgs) Handles Lista_Mensagens.Alterou_Ordenacao

        Dim Col = TryCast(e.Coluna, JaltaRioDataGridColuna_Template)

        ' The Status column shows different highlighting depending on sort key: sorting by Urgente
        ' uses Template_Destaque_U, any other Status sort uses Template_Destaque_A_R.
        If Col IsNot Nothing AndAlso e.Coluna.Header = "Status" Then
            If e.SortMemberPath = "Urgente" Then
                Col.CellTemplate = DirectCast(Me.FindResource("Template_Destaque_U"), DataTemplate)
            Else
                Col.CellTemplate = DirectCast(Me.FindResource("Template_Destaque_A_R"), DataTemplate)
            End If
        End If

    End Sub

    Private Sub Lista_Mensagens_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Lista_Mensagens.PreviewKeyDown
        ' Delete is intercepted in the preview phase so the grid's own Delete handling never runs;
        ' other keys pass through unchanged.
        e.Handled = True
        Select Case e.Key
            Case Key.Delete
                B_Excluir_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Lista_Mensagens_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Lista_Mensagens.SelectionChanged
        ' Any selection change cancels a pending read countdown; clearing _Mensagem_Timer also
        ' makes an Elapsed callback already queued on the dispatcher exit without acting.
        _Timer.Stop()
        _Mensagem_Timer = Nothing
        If Me.Lista_Mensagens.SelectedItem Is Nothing Then
            Exit Sub
        End If

        Dim _Mensagem_View = DirectCast(Me.Lista_Mensagens.SelectedItem, S9_Classe_Dados.View_Mensagens)

        ' The sender's photo is fetched lazily on first selection and stored on the row, so later
        ' selections of the same row skip the lookup.
        If String.IsNullOrWhiteSpace(_Mensagem_View.Foto_Funcionario) Then
            _Mensagem_View.Foto_Funcionario = Controlador.Retorna_Foto(_Mensagem_View.Ordem_Funcionario)
        End If

        ' Countdown example: selecting unread message A starts the 3 s timer; moving to B after 2
        ' s stops it and, if B is also unread, restarts it from zero for B, so A stays unread.
        If _Mensagem_View.Informacoes_Mensagem_Usuario_Logado IsNot Nothing Then
            If _Mensagem_View.Informacoes_Mensagem_Usuario_Logado.Lida = False Then
                _Mensagem_Timer = _Mensagem_View
                _Timer.Start()
            End If
        End If

    End Sub

#End Region

#Region "Barra Inferior"

    Private Sub Combo_Escrever_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Combo_Escrever.SelectionChanged
        ' Resetting SelectedIndex to -1 below raises this handler again; this check stops that
        ' second call from opening anything.
        If Me.Combo_Escrever.SelectedIndex < 0 Then Exit Sub
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Atualizar, Nothing, "", TextAlignment.Center, False, True, False)
            Me.Combo_Escrever.SelectedIndex = -1
            Exit Sub
        End If
        ' The item's text content is passed to Ex_Enumeradores.Ler_Item and the resulting
        ' Tipo_Nova_Mensagem goes to Prepara_Mensagem.
        Prepara_Mensagem(Ex_Enumeradores.Ler_Item(Of Classe_Mensagens.Tipo_Nova_Mensagem, String)(DirectCast(DirectCast(Me.Combo_Escrever.SelectedItem, ComboBoxItem).Content, String), True))
        ' Reset so picking the same entry again, or setting the same index from a shortcut or
        ' button, raises SelectionChanged again.
        Me.Combo_Escrever.SelectedIndex = -1
    End Sub

    Private Sub B_Excluir_Click() Handles B_Excluir.Click
        Excluir()
    End Sub

    Private Sub B_Imprimir_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Imprimir.Click
        Imprimir_Mensagem()
    End Sub

#End Region

#Region "Eventos Mensagens"

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so the work is marshalled to the
    ''' UI thread with Dispatcher.BeginInvoke. Stopping first makes each countdown fire only once.
    ''' Inside the lambda the selection is compared with the message that started the countdown,
    ''' because it may have changed while the call was queued.
    ''' </summary>
    Private Sub _Timer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles _Timer.Elapsed
        _Timer.Stop()
        Try
            Me.Dispatcher.BeginInvoke(Sub()
                                          ' Reference comparison: a different row showing the same
                                          ' message does not count as a match.
                                          If Me.Lista_Mensagens.SelectedItem Is Nothing OrElse Me.Lista_Mensagens.SelectedItem IsNot _Mensagem_Timer Then Exit Sub
                                          Controlador.Alternar_Mensagem_Lida(DirectCast(Me.Lista_Mensagens.SelectedItem, S9_Classe_Dados.View_Mensagens))
                                      End Sub)
        Catch ex As Exception
            ' Reports the failure on the UI thread, because this handler itself runs on a
            ' thread-pool thread.
            Application.Current.Dispatcher.Invoke(Sub()
                                                      Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "",
                                                                     Tamanhos_Dialogo_Modal.Padrao, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                                                  End Sub)
        End Try
    End Sub

#Region "Pesquisar Histórico"

    Public Async Sub Pesquisar(Optional ByVal Validar_Filtros As Boolean = False, Optional ByVal Texto As String = "")
        Dim view = DirectCast(CollectionViewSource.GetDefaultView(Me.Lista_Mensagens.ItemsSource), JaltaRioCollectionView)

        ' Moves the view's current item to the first row before querying; when a row is selected,
        ' that item is written to the list's Selected_Item_Propriedade option.
        view.CurrentItem = Nothing
        view.MoveCurrentToFirst()
        If (Me.Lista_Mensagens.SelectedItem IsNot Nothing) Then
            Me.Lista_Mensagens.Options.Selected_Item_Propriedade = view.CurrentItem
        End If

        Dim resultado = Await Controlador.Pesquisa_Mensagens(Validar_Filtros)
        ' After a successful search the first row is selected and focused; an empty result moves
        ' focus to the next control instead.
        If resultado Then Seta_Foco_Mensagens()
    End Sub

    Private Sub Seta_Foco_Mensagens()
        If Me.Lista_Mensagens.Items.Count > 0 Then
            ' Selecting row 0 also starts the read countdown through
            ' Lista_Mensagens_SelectionChanged when that message is unread.
            Me.Lista_Mensagens.SelectedIndex = 0
            Me.Lista_Mensagens.Focus()
        Else
            Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
        End If
    End Sub

    ''' <summary>
    ''' Any change to the "Marcadas" or "Não lidas" filters re-runs the search immediately, without
    ''' filter validation.
    ''' </summary>
    Private Sub Checks_Filtros(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Check_Marcadas.Checked, Check_Marcadas.Unchecked, Check_Nao_Lidas.Unchecked, Check_Nao_Lidas.Checked
        Pesquisar()
    End Sub

    Private Sub TextBox_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles TextBox_Busca.Clicou_Lupa
        ' The magnifier click is the only caller that asks the controller to validate filters.
        Pesquisar(True, CType(TextBox_Busca, TextBox).Text)
    End Sub

#End Region

#End Region

#Region "Mensagem Marcada"

    Private Async Sub Marcar_Desmaracar_Mensagem(ByVal Mensagem As S9_Classe_Dados.View_Mensagens, ByVal Valor As Boolean)
        Dim resultado = Await Controlador.Marcar_Desmarcar_Mensagem(Mensagem, Valor)
    End Sub

    ''' <summary>
    ''' The checkbox binds Marcada OneWay, so the new state is read from the clicked CheckBox and
    ''' applied through the controller rather than by the binding. It acts on the row bound to
    ''' the clicked CheckBox.
    ''' </summary>
    Private Sub B_Mensagem_Marcada_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' DataContext of the clicked CheckBox is its grid row; a CheckBox not bound to a message
        ' is ignored.
        Dim mensagem_clicada = TryCast(DirectCast(e.OriginalSource, CheckBox).DataContext, S9_Classe_Dados.View_Mensagens)
        If mensagem_clicada Is Nothing Then
            Exit Sub
        End If
        Marcar_Desmaracar_Mensagem(mensagem_clicada, CBool(DirectCast(e.OriginalSource, CheckBox).IsChecked))
    End Sub

#End Region

#Region "Interface Mensagens"

    Private Sub _Tela_Mensagens_Concluiu_Apagar_Mensagens() Handles _Tela_Mensagens.Concluiu_Apagar_Mensagens
        ' After messages are deleted from the configuration screen, the list is re-queried so
        ' removed messages disappear.
        Pesquisar()
        TextBox_Busca.Focus()
    End Sub

    Private Sub _Tela_Visualizacao_Fechou_Tela() Handles _Tela_Visualizacao.Fechou_Tela
        Pesquisar()
        TextBox_Busca.Focus()
    End Sub

    Private Sub _Tela_Pastas_Fechou_Tela() Handles _Tela_Pastas.Fechou_Tela
        ' Folder changes rebuild the folder tree only; the message list is not re-queried here.
        Controlador.Monta_Estrutura_Pastas()
        TextBox_Busca.Focus()
    End Sub

#Region "Paginação"

    Private Sub Botao_Avanca_Pagina_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Botao_Avanca_Pagina.Click
        Proxima_Pagina()
    End Sub

    Private Sub Proxima_Pagina()
        ' Paging is delegated entirely to the controller; the F7/F8 shortcuts call these same
        ' helpers only when the matching button is enabled.
        Controlador.Proxima_Pagina(False)
    End Sub

    Private Sub Botao_Volta_Pagina_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Botao_Volta_Pagina.Click
        Pagina_Anterior()
    End Sub

    Private Sub Pagina_Anterior()
        Controlador.Pagina_Anterior()
    End Sub

#End Region

#End Region

#Region "Eventos Busca"

    Private Sub Text_Busca_Func_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Busca_Func.Clicou_Lupa
        ' Opens the shared employee search using the typed text as the starting filter, showing
        ' Apelido and Código; Codigo and Ordem are also passed as field names, and the result
        ' belongs to the controller's "sent by" filter.
        Controlador.Detalhe_Funcionario_Envio_Filtro.Selecionar(Tela_Raiz, Tela_Em_Si, "Funcionários - Busca", Text_Busca_Func, Nothing, Text_Busca_Func.Text, Nothing, Nothing,
                                              New String() {"Apelido", "Codigo", "Ordem"}, "", {"Apelido", "Código"}, Nothing, Nothing, Text_Busca_Func, False, False,
                                              Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Busca_Func_Rec_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Busca_Func_Rec.Clicou_Lupa
        ' Same search, but for the "received from" filter.
        Controlador.Detalhe_Funcionario_Recebimento_Filtro.Selecionar(Tela_Raiz, Tela_Em_Si, "Funcionários - Busca", Text_Busca_Func_Rec, Nothing, Text_Busca_Func_Rec.Text, Nothing, Nothing,
                                              New String() {"Apelido", "Codigo", "Ordem"}, "", {"Apelido", "Código"}, Nothing, Nothing, Text_Busca_Func_Rec, False, False,
                                              Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Busca_Func_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Text_Busca_Func.PreviewKeyDown

        ' Tab leaves the search box through the expander's focus order and unchecks the submenu,
        ' closing it, which commits the text via the SubmenuClosed handler.
        If e.Key = Key.Tab Then
            e.Handled = True
            Dim requisicao_foco As New TraversalRequest(FocusNavigationDirection.Next)
            Me.Expander_Buscar.MoveFocus(requisicao_foco)
            Me.M_Enviado_Por.IsChecked = False
        End If
    End Sub
    Private Sub Text_Busca_Func_Rec_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Text_Busca_Func_Rec.PreviewKeyDown
        If e.Key = Key.Tab Then
            e.Handled = True
            Dim requisicao_foco As New TraversalRequest(FocusNavigationDirection.Next)
            Me.Expander_Buscar.MoveFocus(requisicao_foco)
            Me.M_Recebida_De.IsChecked = False
        End If
    End Sub

    Private Sub M_Enviado_Por_SubmenuClosed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles M_Enviado_Por.SubmenuClosed
        ' The typed text is pushed to the bound source only when the submenu closes, so the filter
        ' changes once per edit instead of on each keystroke.
        Text_Busca_Func.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub M_Recebido_De_SubmenuClosed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles M_Recebida_De.SubmenuClosed
        Text_Busca_Func_Rec.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub M_Enviado_Por_SubmenuOpened(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles M_Enviado_Por.SubmenuOpened
        ' Opening the submenu puts the cursor straight into its search box.
        Me.Text_Busca_Func.Focus()
    End Sub

    Private Sub M_Recebida_De_SubmenuOpened(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles M_Recebida_De.SubmenuOpened
        Me.Text_Busca_Func_Rec.Focus()
    End Sub

#End Region

#Region "Responder Encaminhar"

    Private Sub B_Responder_Bottom_Click() Handles B_Responder_Bottom.Click
        If Me.Lista_Mensagens.SelectedItem Is Nothing Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Selecione uma mensagem para Responder.", Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Padrao, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            ' Index 1 is the same entry Ctrl+R selects; the combo handler performs the Corporate
            ' check and opens the composer.
            Me.Combo_Escrever.SelectedIndex = 1
        End If
    End Sub

    Private Sub B_Encaminhar_Bottom_Click() Handles B_Encaminhar_Bottom.Click
        If Me.Lista_Mensagens.SelectedItem Is Nothing Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Selecione uma mensagem para Encaminhar.", Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Padrao, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            ' Index 2 matches Ctrl+E.
            Me.Combo_Escrever.SelectedIndex = 2
        End If
    End Sub

    Private Sub B_Responder_Todos_Bottom_Click() Handles B_Responder_Todos_Bottom.Click
        If Me.Lista_Mensagens.SelectedItem Is Nothing Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Selecione uma mensagem para Responder a Todos.", Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Padrao, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            ' Index 3 matches Ctrl+T.
            Me.Combo_Escrever.SelectedIndex = 3
        End If
    End Sub

    Private Sub B_Nova_MSG_Click() Handles B_Nova_MSG.Click
        ' Needs no selected message, because index 0 maps to the path in Prepara_Mensagem that
        ' opens a blank composer.
        Me.Combo_Escrever.SelectedIndex = 0
    End Sub

    Private Sub B_Limpar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Limpar.Click
        ' Clears the search fields held by the controller; the list is not re-queried here.
        Controlador.Limpa_Propriedades()
    End Sub

#End Region

End Class
