' Runs a dockable WPF screen that lists the current user's messages by folder, beside a folder
' tree and a list of recently contacted employees. Folders, recents and messages each load off the
' UI thread. While a load runs, a circular wait overlay sits in that area's grid, and a set Parent
' on the overlay is the busy flag that drops repeated requests. Folder loading fills Pastas with
' the fixed structure and finishes in the Pesquisa_Concluida handler, which hangs the user's
' folders under "Minhas Pastas" and sums unread counts. Every message search, whether from
' selection, paging, the search box, the checkboxes or keys, goes through Atualizar_Pesquisa,
' which sets folder, limit and page on _Controlador_Mensagem before querying.
Imports System.ComponentModel
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes

Public Class TelaProcessosAcoplavel
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

#Region " Propriedades "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Executando As Boolean
    ''' <summary>
    ''' Stays False until Loaded, so handlers that fire while XAML is being built (combo selection,
    ''' checkboxes) do nothing.
    ''' </summary>
    Private _Inicializado As Boolean = False
    Private _Pesquisa_Pastas_Completa As Boolean = False
    Private _Pesquisa_Recentes_Completa As Boolean = False
    Private _Pesquisa_Mensagens_Completa As Boolean = False

    ''' <summary>
    ''' Holds the current folder, page, limit and result list, and is the DataContext of the message
    ''' list and both filter checkboxes.
    ''' </summary>
    Private WithEvents _Controlador_Mensagem As New Classe_Mensagens
    Private WithEvents _Controlador_Pastas As New Classe_Funcionarios_Pastas_Mensagens
    Private _Pastas As New ObjectModel.ObservableCollection(Of Funcionarios_Pastas_Mensagens)
    Private WithEvents _Controlador_Recentes As New Classe_Ultimos_Acessos(
        Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID,
        Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, _
        "Mensagens")
    Private WithEvents _Funcionarios_Recentes_Pesquisa_Fotos As New Classe_Funcionarios_Fotos
    Private WithEvents _Worker_Pesquisa_Corpo As New BackgroundWorker
    Private _Tela_Espera_Mensagens As New Espera_Circular
    Private _Tela_Espera_Pastas As New Espera_Circular
    Private _Tela_Espera_Recentes As New Espera_Circular
    Private _Tela_Espera_Corpo As New Espera_Circular(False, False)
    Private _Tela_Espera_Manutencao As New Espera_Cinza

    Private _Nova_Tela As Tela_Mensagens_Novo
    Private _Manutencao_Pasta As Tela_Pastas
    Private _Manutencao_Mensagens As Tela_Manutencao_Mensagens

    ''' <summary>
    ''' Together with _Diminui_Concluido, gates the folder tree: the tree is enabled only when both
    ''' are True and no message search overlay is shown.
    ''' </summary>
    Private _Aumenta_Concluido As Boolean = True
    Private _Diminui_Concluido As Boolean = True


    Public ReadOnly Property Controlador_Pastas() As Classe_Funcionarios_Pastas_Mensagens
        Get
            Return _Controlador_Pastas
        End Get
    End Property

    Private Property Aumenta_Concluido As Boolean
        Get
            Return _Aumenta_Concluido
        End Get
        Set(ByVal value As Boolean)
            _Aumenta_Concluido = value
            ' Example: a search sets Diminui_Concluido to False, so the tree is disabled; it comes
            ' back only when the overlay is removed and both flags are True again.
            TreeView_Pastas.IsEnabled = Aumenta_Concluido And Diminui_Concluido And _Tela_Espera_Mensagens.Parent Is Nothing
        End Set
    End Property

    Private Property Diminui_Concluido As Boolean
        Get
            Return _Diminui_Concluido
        End Get
        Set(ByVal value As Boolean)
            _Diminui_Concluido = value
            TreeView_Pastas.IsEnabled = Aumenta_Concluido And Diminui_Concluido And _Tela_Espera_Mensagens.Parent Is Nothing
        End Set
    End Property


    ''' <summary>
    ''' Restarted each time an unread message is selected; after 3000 ms it refreshes the current
    ''' folder's unread count.
    ''' </summary>
    Private WithEvents _Timer As Timers.Timer
    Private WithEvents _Controlador_Mensagem_Relatorio As New Classe_Mensagens_Relatorio

    Public Property Pastas() As ObjectModel.ObservableCollection(Of Funcionarios_Pastas_Mensagens)
        Get
            Return _Pastas
        End Get
        Set(ByVal Value As ObjectModel.ObservableCollection(Of Funcionarios_Pastas_Mensagens))
            _Pastas = Value
            ' Raised so bindings on this screen re-read the new collection.
            Envia_Propriedade_Alterada("Pastas")
        End Set
    End Property

    ''' <summary>
    ''' Attached property of type Object with a Nothing default and no change callback; the Get and
    ''' Set helpers below throw ArgumentNullException on a Nothing element.
    ''' </summary>
    Public Shared ReadOnly PastasAttchProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("PastasAttch", GetType(Object), GetType(TelaProcessosAcoplavel),
                                            New FrameworkPropertyMetadata(CType(Nothing, PropertyChangedCallback)))

    Public Shared Function GetPastasAttch(ByVal element As DependencyObject) As Object
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return element.GetValue(PastasAttchProperty)
    End Function

    Public Shared Sub SetPastasAttch(ByVal element As DependencyObject, ByVal value As Object)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(PastasAttchProperty, value)
    End Sub

#End Region

#Region "Variaveis"

    ''' <summary>
    ''' Filled from Pastas with the "Minhas Pastas" entries only; the folder search handler hangs
    ''' the user's folders under them.
    ''' </summary>
    Private _Lista_Estrutura As New List(Of S9_Classe_Dados.Funcionarios_Pastas_Mensagens)
#End Region

#Region "Construtor"
    Public Sub New()

        ' Essa chamada é necessária pelo designer.
        InitializeComponent()

        ' All control setup must follow InitializeComponent, because the Aumenta/Diminui setters
        ' and these assignments touch named XAML controls.
        Titulo_Mensagens.Text = "Entrada"
        CheckBox_Nao_Lidas.DataContext = _Controlador_Mensagem
        CheckBox_Marcadas.DataContext = _Controlador_Mensagem

        _Timer = New Timers.Timer(3000)
        ' Created stopped; only a selection of an unread message starts it.
        _Timer.Stop()

        ' The first loads pass False so no overlay is added. For messages this also means the busy
        ' guard in Atualizar_Pesquisa does not block later searches while this one runs.
        Atualizar_Pastas(False)
        Atualizar_Recentes(False)
        ' Starts in the inbox folder with the limit taken from the combo box.
        Atualizar_Pesquisa(TextBox_Pesquisa.Text, True, Classe_Mensagens.Nome_Pasta(Classe_Mensagens.Pastas_Basicas_Mensagem.Meu_E_mail), False)

        TreeView_Pastas.DataContext = Pastas

        ' Button and menu clicks inside the item templates bubble up to the list and are routed by
        ' element name in ListBox_Mensagens_MouseDown.
        ListBox_Mensagens.AddHandler(Primitives.ButtonBase.ClickEvent, _
         New System.Windows.RoutedEventHandler(AddressOf ListBox_Mensagens_MouseDown))
        ListBox_Mensagens.AddHandler(MenuItem.ClickEvent, _
         New System.Windows.RoutedEventHandler(AddressOf ListBox_Mensagens_MouseDown))
        ListBox_Mensagens.AddHandler(UIElement.MouseUpEvent, _
        New System.Windows.RoutedEventHandler(AddressOf ListBox_Mensagens_MouseDown))
        ListBox_Mensagens.AddHandler(UIElement.MouseDownEvent,
         New System.Windows.RoutedEventHandler(Sub() Marcar_Mensagem()))
        ListBox_Mensagens.AddHandler(UIElement.MouseUpEvent,
         New System.Windows.RoutedEventHandler(Sub() Marcar_Mensagem()))
        ListBox_Mensagens.AddHandler(UIElement.PreviewMouseDownEvent,
         New System.Windows.RoutedEventHandler(Sub() Marcar_Mensagem()))
        ListBox_Mensagens.AddHandler(UIElement.PreviewMouseDownEvent,
         New System.Windows.RoutedEventHandler(Sub() Marcar_Mensagem()))

    End Sub

#End Region


    ''' <summary>
    ''' Data contexts for the message and recents lists are set here, after load, rather than in the
    ''' constructor.
    ''' </summary>
    Public Sub Inicializar() Handles Me.Loaded
        _Inicializado = True

        ListBox_Mensagens.DataContext = _Controlador_Mensagem

        ListBox_Recentes.DataContext = _Controlador_Recentes

        TextBox_Pesquisa.Focus()

    End Sub

#Region " Pastas "

    ''' <summary>
    ''' Pass False when the overlay is not wanted; True adds it only if it is not already shown.
    ''' </summary>
    Public Sub Atualizar_Pastas(Optional Adicionar_Espera As Boolean = True)

        If Adicionar_Espera Then
            If _Tela_Espera_Pastas.Parent Is Nothing Then Grid_TreeView_Pastas_Espera.Children.Add(_Tela_Espera_Pastas)
        End If

        Pesquisa_Pastas()
    End Sub

    Private Async Sub Pesquisa_Pastas()

        ' The task only queues Monta_Estrutura_Pastas on the dispatcher, so the rebuild itself
        ' runs on the UI thread after the current work, and the await ends once it is queued.
        Await Task.Run(Sub() Dispatcher.BeginInvoke(New Action(AddressOf Monta_Estrutura_Pastas)))

    End Sub

    Private Sub Monta_Estrutura_Pastas()

        ' Pastas is cleared and refilled in place so the tree's binding keeps the same collection.
        Pastas.Clear()
        ' The basic folders and "Minhas Pastas", as the messages' folders tree has them.
        For Each Pasta In Classe_Mensagens.Estrutura(New List(Of Classe_Mensagens.Pasta_Gerenciador), New List(Of String)).Itens
            Pastas.Add(Pasta)
        Next

        _Lista_Estrutura = New List(Of S9_Classe_Dados.Funcionarios_Pastas_Mensagens)(
            From Pasta In Pastas
            Where Pasta.Nome = "Minhas Pastas")

        ' The result arrives through the Pesquisa_Concluida event, handled below.
        _Controlador_Pastas.Pesquisar_Pasta_Mensagem(False)

    End Sub

    Private Sub _Controlador_Pastas_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador_Pastas.Pesquisa_Concluida

        ' Marks the completion as consumed here and takes down the folders' wait overlay. On
        ' error the message is shown and the folder tree is left unchanged.
        e.Handled = True
        If Not _Tela_Espera_Pastas.Parent Is Nothing Then Remove_Espera_Pastas()
        If Not e.Exception Is Nothing Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)),
                "", TextAlignment.Center, False, True, False)
            Exit Sub

        End If

        ' The "Minhas Pastas" entry, or Nothing if the structure has none, becomes the parent of
        ' every user folder.
        Dim PastaPai As S9_Classe_Dados.Funcionarios_Pastas_Mensagens

        PastaPai = (From Pasta In _Lista_Estrutura
               Where Pasta.Nome = "Minhas Pastas"
                Select Pasta).FirstOrDefault

        For Each Pasta As S9_Classe_Dados.Funcionarios_Pastas_Mensagens In _Controlador_Pastas.Lista
            Pasta.Pasta_Mae = PastaPai
            ' Each user folder's Total is its own unread count.
            Pasta.Total = _Controlador_Mensagem.Buscar_Contagem_Nao_Lidas(Pasta.Nome)
        Next

        For Each Pasta As S9_Classe_Dados.Funcionarios_Pastas_Mensagens In _Lista_Estrutura
            Dim Contador As Integer = 0
            If Pasta.Nome = "Minhas Pastas" Then

                Pasta.Sub_Pastas = New ObjectModel.ObservableCollection(Of Funcionarios_Pastas_Mensagens)(
                    _Controlador_Pastas.Lista.Cast(Of Funcionarios_Pastas_Mensagens))

                For Each Sub_Pasta As S9_Classe_Dados.Funcionarios_Pastas_Mensagens In Pasta.Sub_Pastas
                    ' Example: user folders with 3 and 2 unread give "Minhas Pastas" a Total of 5;
                    ' other basic folders get their own unread count instead.
                    Contador += Sub_Pasta.Total
                Next
            Else
                Contador = _Controlador_Mensagem.Buscar_Contagem_Nao_Lidas(Pasta.Nome)

            End If
            Pasta.Total = Contador
        Next

        Envia_Propriedade_Alterada("Pastas")
        _Tela_Espera_Pastas.Dispatcher.BeginInvoke(
        Sub()
            ' Setting the context to Nothing first forces the tree to rebind even though Pastas is
            ' the same object.
            TreeView_Pastas.DataContext = Nothing
            TreeView_Pastas.DataContext = Pastas
            ' The container may not be generated yet, in which case no folder is selected;
            ' selecting one triggers a message search through SelectedItemChanged.
            Dim Item_Primeira_Pasta As TreeViewItem =
                CType(TreeView_Pastas.ItemContainerGenerator.ContainerFromIndex(0), TreeViewItem)
            If Not Item_Primeira_Pasta Is Nothing Then Item_Primeira_Pasta.IsSelected = True
        End Sub)

    End Sub

    Private Sub Remove_Espera_Pastas()

        Grid_TreeView_Pastas_Espera.Children.Remove(_Tela_Espera_Pastas)
        ' Sets the flag again so the tree's enabled state is re-evaluated now that the folders are
        ' loaded.
        Diminui_Concluido = True

    End Sub

#End Region

#Region " Recentes "

    Private Sub Atualizar_Recentes(Optional Adicionar_Espera As Boolean = True)

        ' A shown overlay means a load is running, so the request is dropped.
        If Not _Tela_Espera_Recentes.Parent Is Nothing Then Exit Sub

        ' The list stays disabled until Remove_Tela_Espera_Recentes runs, even when no overlay is
        ' added.
        ListBox_Recentes.IsEnabled = False

        If Adicionar_Espera Then Grid_Espera_Recentes.Children.Add(_Tela_Espera_Recentes)

        Pesquisa_Recentes()

    End Sub

    Private Async Sub Pesquisa_Recentes()

        ' Both the recents query and the per-employee photo lookup run on a worker thread; each
        ' entry's Foto_Imagem is set from its integer code.
        Await Task.Run(Sub()
                           _Controlador_Recentes.Pesquisar_Ultimos_Acessos_Mensagens()

                           'Busca as fotos dos funcionarios
                           Dim _Controlador_Fotos As New Classe_Funcionarios_Fotos

                           For Each Recente As Ultimos_Acessos_Funcionarios In _Controlador_Recentes.Lista
                               Recente.Foto_Imagem =
                                  _Controlador_Fotos.Configura_Foto(CInt(Recente.Codigo_Inteiro), 0)
                           Next
                       End Sub)

        ' After the await, execution is back on the UI thread, so the overlay can be removed and
        ' the list re-enabled.
        Remove_Tela_Espera_Recentes()

    End Sub


    Private Sub Remove_Tela_Espera_Recentes()

        Grid_Espera_Recentes.Children.Remove(_Tela_Espera_Recentes)
        ListBox_Recentes.IsEnabled = True

    End Sub

#End Region

#Region " Mensagens "

    ''' <summary>
    ''' Defaults: empty text, limited results, current folder kept, overlay shown, page 1.
    ''' </summary>
    Public Sub Atualizar_Pesquisa(Optional Texto As String = "",
                    Optional Limitar_Pesquisa As Boolean = True,
                    Optional Pasta As String = "",
                    Optional Adicionar_Espera As Boolean = True,
                    Optional Pagina As Integer = 1)

        ' A shown message overlay means a search is running; the new request is dropped, not
        ' queued.
        If Not _Tela_Espera_Mensagens.Parent Is Nothing Then Exit Sub

        ' Stops a pending mark-as-read refresh, since the list is about to change.
        If Not _Timer Is Nothing Then _Timer.Stop()

        If Pasta <> "" Then _Controlador_Mensagem.Pasta_Atual = Pasta

        If Limitar_Pesquisa Then
            ' With Limitar_Pesquisa False the limit is 0. Example: the magnifier with text "abc"
            ' searches unlimited, while an empty box uses the combo value.
            _Controlador_Mensagem.Limite_Pesquisa = CType(ComboBox_Selecao_Limite.SelectedValue, Integer)
        Else
            _Controlador_Mensagem.Limite_Pesquisa = 0
        End If

        _Controlador_Mensagem.Pagina = Pagina

        ' Disables the folder tree for the length of the search.
        Diminui_Concluido = False

        If Adicionar_Espera Then _
           Grid_ListBox_Mensagens.Children.Add(_Tela_Espera_Mensagens)

        Pesquisa_Mensagens(Texto)
    End Sub

    ''' <summary>
    ''' Atualizar_Pesquisa passes only the text, so from there the search branch runs, not the next
    ''' or previous page.
    ''' </summary>
    Private Async Sub Pesquisa_Mensagens(Optional Texto_Buscar As String = "",
                                          Optional Proxima As Boolean = False,
                                          Optional Anterior As Boolean = False,
                                          Optional Ignorar_Recentes As Boolean = False)
        Await Task.Run(
            Sub()
                If Proxima Then
                    _Controlador_Mensagem.Proxima_Pagina(False)
                ElseIf Anterior Then
                    _Controlador_Mensagem.Pagina_Anterior()
                Else
                    _Controlador_Mensagem.Buscar_Contagem_Nao_Lidas(_Controlador_Mensagem.Pasta_Atual)
                    ' The user's messages of the folder with the text in the subject, each as this screen lists it.
                    _Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(CInt(Ambiente.Usuario_Atual.Instancia.Ordem), _Controlador_Mensagem.Pasta_Atual, Texto_Buscar, False).Wait()
                    ' The query's View_Mensagens rows are converted to Mensagens_Foto_RTF, the
                    ' type the list and the rest of this screen cast selections to.
                    _Controlador_Mensagem.Inicia_Lista_Nao_Editavel(_Controlador_Mensagem.Lista.Cast(Of View_Mensagens).Select(Function(Mensagem) Como_Listada(Mensagem)).ToList())

                    If _Controlador_Mensagem.Lista Is Nothing Then
                        _Controlador_Mensagem.Inicia_Lista_Editavel(Nothing)
                    End If

                    Dim Fotos_Funconarios As New Classe_Funcionarios_Fotos
                    For Each Item As Mensagens_Foto_RTF In _Controlador_Mensagem.Lista
                    Next
                End If
            End Sub)

        ' As the recents do: the overlay leaves and the folder tree is enabled again.
        Remove_Tela_Espera_Mensagens()

    End Sub

    ''' <summary>
    ''' Fills a new Mensagens_Foto_RTF from the view row through Objetos.Transfere_Dados.
    ''' </summary>
    Private Shared Function Como_Listada(Mensagem As View_Mensagens) As Mensagens_Foto_RTF
        Dim Listada As New Mensagens_Foto_RTF
        Objetos.Transfere_Dados(Mensagem, Listada)
        Return Listada
    End Function

    Private Sub Remove_Tela_Espera_Mensagens()

        Grid_ListBox_Mensagens.Children.Remove(_Tela_Espera_Mensagens)
        Diminui_Concluido = True

    End Sub

    ''' <summary>
    ''' Marks the grow animation as finished, which may re-enable the tree, and scrolls the selected
    ''' message into view.
    ''' </summary>
    Public Sub Animacao_Aumenta_Completed()
        Aumenta_Concluido = True
        Dim Firefly As Mensagens_Foto_RTF = ListBox_Mensagens.SelectedValue
        ListBox_Mensagens.ScrollIntoView(ListBox_Mensagens.SelectedItem)
    End Sub

    Public Sub Animacao_Diminui_Completed()
        Diminui_Concluido = True
    End Sub

    Private Delegate Sub Delegade_Iniciar_Animacao(sb As Storyboard, Area_Espera As Grid)
    ''' <summary>
    ''' Runs on the worker's thread, so the storyboard (argument 0) and the grid (argument 2) are
    ''' handed to the UI thread.
    ''' </summary>
    Private Sub _Worker_Pesquisa_Corpo_DoWork(sender As Object,
                                              e As DoWorkEventArgs) Handles _Worker_Pesquisa_Corpo.DoWork

        Dispatcher.BeginInvoke(New Delegade_Iniciar_Animacao(AddressOf Conclui_Pesquisa_Campos),
                               {e.Argument(0), e.Argument(2)})

    End Sub

    ''' <summary>
    ''' Starts the storyboard and takes the body wait overlay out of the given grid; it must run on
    ''' the UI thread.
    ''' </summary>
    Public Sub Conclui_Pesquisa_Campos(ByVal sb As Storyboard, ByVal Area_Espera As Grid)

        sb.Begin()
        Area_Espera.Children.Remove(_Tela_Espera_Corpo)

    End Sub

    Private Sub Alterar_Quantidade_Exibida(ByVal Quantidade As Integer)

        ' Atualizar_Pesquisa then reads the limit from the combo box again, because it is called
        ' with Limitar_Pesquisa True.
        _Controlador_Mensagem.Limite_Pesquisa = Quantidade
        Atualizar_Pesquisa(TextBox_Pesquisa.Text, True, , True)

    End Sub

#End Region

#Region " Clique em Componentes "


#Region " Campos de Pesquisa "

#Region " Botão Ordenar "

#End Region

#Region " Quantidade Exibida "

    Private Sub ComboBox_Selecao_Limite_SelectionChanged(sender As Object,
                                         e As SelectionChangedEventArgs) _
                                         Handles ComboBox_Selecao_Limite.SelectionChanged

        If Not _Inicializado Then Exit Sub

        ' Assumes the added item is a ComboBoxItem whose content is a number; an empty content is
        ' ignored.
        Dim Item As ComboBoxItem = CType(e.AddedItems(0), ComboBoxItem)

        If Item.Content = "" Then Exit Sub

        Alterar_Quantidade_Exibida(CInt(Item.Content))
    End Sub

#End Region


#Region " Checkbox Naolidas e Marcadas "

    Private Sub CheckBox_Pesquisa_Checked_Unchecked(sender As Object,
                 e As RoutedEventArgs) Handles CheckBox_Nao_Lidas.Unchecked,
                  CheckBox_Nao_Lidas.Checked, CheckBox_Marcadas.Unchecked,
                  CheckBox_Marcadas.Checked

        If Not _Inicializado Then Exit Sub

        Atualizar_Pesquisa(TextBox_Pesquisa.Text, True, , True)

    End Sub

#End Region

#End Region

#Region " Campos de Pesquisa "

#Region " Pesquisar TextBox de Busca "

    Private Sub ITB_Busca_Clicou_Lupa() Handles TextBox_Pesquisa.Clicou_Lupa

        ' An empty box searches limited; any text searches the whole folder.
        Dim Limitar_Pesquisa As Boolean = TextBox_Pesquisa.Text = ""
        Atualizar_Pesquisa(TextBox_Pesquisa.Text, Limitar_Pesquisa, , True)

    End Sub

    Private Sub ITB_Busca_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_Pesquisa.KeyDown

        If Not e.Key = Key.Enter Then Exit Sub

        ITB_Busca_Clicou_Lupa()

    End Sub

#End Region

#Region " Botão de Atualizar Pesquisa "

    Private Sub Button_Atualizar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Atualizar.Click
        ' All defaults: no text, current folder, page 1.
        Atualizar_Pesquisa()
    End Sub

#End Region

#Region " Paginação "

    Private Sub Botao_Volta_Pagina_Click() Handles Botao_Volta_Pagina.Click

        Dim Pagina_Corrente As Integer = _Controlador_Mensagem.Pagina

        ' Example: on page 3 this searches page 2; on page 1 nothing happens.
        If Pagina_Corrente > 1 Then
            Pagina_Corrente -= 1
            Atualizar_Pesquisa(, , , , Pagina_Corrente)
        End If

    End Sub

    Private Sub Botao_Avanca_Pagina_Click() Handles Botao_Avanca_Pagina.Click

        Dim Pagina_Corrente As Integer = _Controlador_Mensagem.Pagina

        ' A full page suggests more results. Example: with limit 50 and 50 messages listed it goes
        ' to the next page; with 37 it stays.
        If _Controlador_Mensagem.Lista.Count = _Controlador_Mensagem.Limite_Pesquisa Then

            Pagina_Corrente += 1
            Atualizar_Pesquisa(, , , , Pagina_Corrente)
        End If

    End Sub

#End Region

#End Region


#Region " ListBox_Recentes "

    Private Sub ListBox_Recentes_MouseDoubleClick1(sender As Object,
        e As MouseButtonEventArgs) Handles ListBox_Recentes.MouseDoubleClick

        If Not _Inicializado Then Exit Sub

        Dim Recente As Ultimos_Acessos_Funcionarios =
            CType(ListBox_Recentes.SelectedItem, Ultimos_Acessos_Funcionarios)
        ' A double-click on empty space leaves no selection, so no message is opened.
        If Recente Is Nothing Then Exit Sub
        Dim Destinatario_Temp As New Mensagens_Funcionarios With {
                           .Apelido = Recente.Apelido,
                           .Cargo = Recente.Cargo,
                           .Foto_Imagem = Recente.Foto_Imagem,
                           .Ordem_Funcionario = CInt(Recente.Codigo_Inteiro)}

        B_Novo.Focus()

        ' True keeps the selected message's text out of the new message, which is addressed to the
        ' recent contact.
        Nova_Mensagem(Classe_Mensagens.Tipo_Nova_Mensagem.Nova, Destinatario_Temp, True)

    End Sub

#End Region

#Region " DoubleClick Lista Mensagens "

    Private Sub ListBox_Mensagens_MouseDown(sender As Object, e As RoutedEventArgs)

        ' Routes by the upper-cased Name of the element that raised the event, so template element
        ' names must match these cases.
        Select Case e.OriginalSource.Name.ToString.ToUpper

            Case "MENUITEM_RESPONDER_PADRAO"

                Nova_Mensagem(Classe_Mensagens.Tipo_Nova_Mensagem.Reenvio)
                ' Handled stops this click from going on to other handlers along the route.
                e.Handled = True

            Case "MENUITEM_RESPONDER_ATODOS"

                Nova_Mensagem(Classe_Mensagens.Tipo_Nova_Mensagem.Reenvio_A_Todos)
                e.Handled = True

            Case "BUTTON_ENCAMINHAR"

                Nova_Mensagem(Classe_Mensagens.Tipo_Nova_Mensagem.Encaminhar)

            Case "BUTTON_APAGAR"

                Apagar_Mensagem()

            Case "TEXTBLOCK_REMOVER"

                Remover_Mensagem()

            Case "MENUITEM_IMPRIMIR"

                Imprimir_Mensagem()

            Case "TEXTBLOCK_MARCAR", "MARCAR_MENSAGEM"

                Marcar_Mensagem()

            Case Else

                Dim Lupa_Menu_Item_Selecionado As JaltaRioMenuItem

                ' A menu item not named above whose Header is a folder causes the current search
                ' to be run again.
                If TypeOf e.OriginalSource Is JaltaRioMenuItem Then
                    Lupa_Menu_Item_Selecionado = CType(e.OriginalSource, JaltaRioMenuItem)
                    Dim Mensagem_Atual_FTRF As Mensagens_Foto_RTF =
                        ListBox_Mensagens.SelectedValue
                    Dim Pasta_Selecionada As S9_Classe_Dados.Funcionarios_Pastas_Mensagens =
                        CType(Lupa_Menu_Item_Selecionado.Header, S9_Classe_Dados.Funcionarios_Pastas_Mensagens)

                    Atualizar_Pesquisa(TextBox_Pesquisa.Text, True, , True)
                End If

        End Select

    End Sub

#End Region

#Region "Marcar Lida"
    Private Delegate Sub Delegate_Marcar_Lida()
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a pool thread, so the refresh is sent to the
    ''' dispatcher; stopping first makes it fire once per selection.
    ''' </summary>
    Private Sub _Timer_Elapsed() Handles _Timer.Elapsed
        _Timer.Stop()

        Dispatcher.BeginInvoke(New Delegate_Marcar_Lida(AddressOf Marcar_Lida))
    End Sub

    Private Sub Marcar_Lida()
        Dim Mensagem_Atual As Mensagens_Foto_RTF = ListBox_Mensagens.SelectedValue

        ' Only the top-level entries of Pastas are checked against the current folder name.
        For Each Pasta As Funcionarios_Pastas_Mensagens In Pastas

            If Pasta.Nome = _Controlador_Mensagem.Pasta_Atual Then _
               Pasta.Total = _Controlador_Mensagem.Buscar_Contagem_Nao_Lidas(_Controlador_Mensagem.Pasta_Atual)

        Next

    End Sub

#End Region

#Region " B_Novo_Click "

    Private Sub B_Novo_Click() Handles B_Novo.Click

        If Not _Inicializado Then Exit Sub

        Nova_Mensagem(Classe_Mensagens.Tipo_Nova_Mensagem.Nova, , True)

    End Sub

    Private Sub Nova_Mensagem(ByVal Tipo As Classe_Mensagens.Tipo_Nova_Mensagem,
                              Optional ByVal Funcionario As _
                              Mensagens_Funcionarios = Nothing,
                              Optional Desconsidera_Mensagem_Selecionada As Boolean = False)

        ' The selected message's RTF goes into the controller's Linha before the new screen is
        ' built, unless the caller asks to ignore the selection.
        If Not ListBox_Mensagens.SelectedItem Is Nothing AndAlso Not Desconsidera_Mensagem_Selecionada Then
            _Controlador_Mensagem.Linha.Texto_RTF = _
                CType(ListBox_Mensagens.SelectedItem, Mensagens_Foto_RTF).Texto_RTF
        End If
        _Nova_Tela = New Tela_Mensagens_Novo(
            _Controlador_Mensagem, _Controlador_Recentes, Tipo,
            CType(ListBox_Mensagens.SelectedValue, Mensagens_Foto_RTF), Funcionario)

        ' The screen is configured with this screen's menu and the value
        ' Ex_Enumeradores.Ler_Adicional gives for the message type, then opened detached.
        _Nova_Tela.Configurar(Menu_Pai, Menu_Pai.Escritorio,
                              Ex_Enumeradores.Ler_Adicional(Tipo), False)
        _Nova_Tela.Desacoplar()
    End Sub

#End Region

#Region " Button Remover "

    Private Sub Remover_Mensagem()

        Dim Foto_RTF As Mensagens_Foto_RTF = CType(ListBox_Mensagens.SelectedValue, Mensagens_Foto_RTF)
        Atualizar_Pesquisa(TextBox_Pesquisa.Text, True, , True)

    End Sub

#End Region

#Region " Button Apagar Mensagem "

    Private Sub Apagar_Mensagem()
        Dim Foto_RTF As Mensagens_Foto_RTF = CType(ListBox_Mensagens.SelectedValue, Mensagens_Foto_RTF)
        Atualizar_Pesquisa(TextBox_Pesquisa.Text, True, , True)

    End Sub

#End Region

#End Region

#Region " Selection Changed "

    Private Sub ListBox_Mensagens_SelectionChanged(sender As Object,
                                                   e As SelectionChangedEventArgs) _
                                                    Handles ListBox_Mensagens.SelectionChanged

        Dim Lista_Selecionada As Mensagens_Foto_RTF = sender.selectedItem
        If Lista_Selecionada Is Nothing Then Exit Sub

        ' Read messages do not start the timer, so their count is not refreshed.
        If Lista_Selecionada.Lida = False Then _Timer.Start()

    End Sub


#End Region

#Region " Treeview Seleção Pasta "

    Private Sub TreeView_Pastas_SelectedItemChanged(sender As Object,
        e As RoutedPropertyChangedEventArgs(Of Object)) _
        Handles TreeView_Pastas.SelectedItemChanged

        Dim _Selecao As Funcionarios_Pastas_Mensagens =
            CType(e.NewValue, Funcionarios_Pastas_Mensagens)
        If _Selecao Is Nothing Then Exit Sub

        ' An empty name or the "Minhas Pastas" group node only expands or collapses; any other
        ' folder becomes current and is searched.
        If _Selecao.Nome <> "" And _Selecao.Nome <> "Minhas Pastas" Then

            _Controlador_Mensagem.Pasta_Atual = _Selecao.Nome
            Titulo_Mensagens.Text = _Selecao.Nome
            Atualizar_Pesquisa(TextBox_Pesquisa.Text, True, , True)

        End If

    End Sub

#End Region

#Region " Menu Opções "

    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)


        Select Case S9_Funcoes.Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource,
                                                          JaltaRioMenuItem))

            Case "CONFIGURAR_TELA"

            Case "MENUITEM_MANUTENCAO_PASTAS"
                ' Folder maintenance is offered only when Habilita_Corporate is True; otherwise
                ' the standard corporate message is shown.
                If Not Ambiente.Seguranca.Habilita_Corporate = True Then

                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _
                                   Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, _
                                   Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, _
                                   Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)

                    Exit Sub
                End If

                MenuItem_Manutencao_Pastas_Click()

            Case "MENUITEM_MANUTENCAO_MENSAGENS"

                MenuItem_Manutencao_Mensagens_Click()

        End Select


    End Sub


#End Region


#Region " Keydown "

    Private Sub Tela_Mensagens_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; the Case Else resets it, so keys other than F5, F7, F8 and
        ' Escape keep bubbling.
        e.Handled = True

        Select Case e.Key

            Case Key.F5
                B_Novo_Click()

            Case Key.F7
                Botao_Volta_Pagina_Click()

            Case Key.F8
                Botao_Avanca_Pagina_Click()

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select

    End Sub

#End Region


#Region " Manutenção Pastas "
    Public Sub Conclui_Remover_Manutencao_Pastas()

        ' Re-enables the content and takes the maintenance screen and gray overlay out of
        ' Grid_Espera.
        Grid_Conteudo.IsEnabled = True
        Grid_Espera.Children.Remove(_Manutencao_Pasta)
        Grid_Espera.Children.Remove(_Tela_Espera_Manutencao)
        ' Folders may have been renamed or removed, so the view returns to the inbox, page 1, and
        ' the folder tree is reloaded with its overlay.
        _Controlador_Mensagem.Pasta_Atual = Classe_Mensagens.Nome_Pasta(Classe_Mensagens.Pastas_Basicas_Mensagem.Meu_E_mail)
        Dim Item_Entrada As TreeViewItem =
            CType(TreeView_Pastas.ItemContainerGenerator.ContainerFromIndex(0), TreeViewItem)
        If Not Item_Entrada Is Nothing Then Item_Entrada.IsSelected = True

        Atualizar_Pesquisa(, , , , 1)

        Atualizar_Pastas()

    End Sub

    Private Sub MenuItem_Manutencao_Pastas_Click()

        _Manutencao_Pasta = New Tela_Pastas(Me, _Controlador_Pastas)
        ' Passes this screen and the shared folder controller to the maintenance screen, focusing
        ' its name field once shown.
        Exibir_Tela(_Manutencao_Pasta, Tela_Raiz, Tela_Em_Si, True, 300, 0, True,
                    Sub() _Manutencao_Pasta.Nome.Focus(), Nothing, True, Nothing)

    End Sub

#End Region

#Region " Manutenção Mensagens "


    Public Sub Conclui_Remover_Manutencao_Mensagens()

        Grid_Conteudo.IsEnabled = True
        Grid_Espera.Children.Remove(_Manutencao_Mensagens)
        Grid_Espera.Children.Remove(_Tela_Espera_Manutencao)

        ' Messages may have moved, so both the list, from page 1, and the folder counts are
        ' refreshed.
        Atualizar_Pesquisa(, , , , 1)
        Atualizar_Pastas()

    End Sub

    Private Sub MenuItem_Manutencao_Mensagens_Click()

        _Manutencao_Mensagens = New Tela_Manutencao_Mensagens(Me)

        Exibir_Tela(_Manutencao_Mensagens, Tela_Raiz, Tela_Em_Si, True, 300, 0, True,
            Sub() _Manutencao_Mensagens.TreeView_Pastas.Focus(), Nothing, True, Nothing)

    End Sub

#End Region


    Public Sub Envia_Propriedade_Alterada(ByVal Nome As String)

        ' Raises change notification for bindings on this screen, such as the Pastas collection.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome))

    End Sub

#Region " Marcar Mensagem "
    Private Sub Marcar_Mensagem()

        If ListBox_Mensagens.SelectedItem Is Nothing Then Exit Sub

        Dim _Foto_RTF As Mensagens_Foto_RTF = CType(ListBox_Mensagens.SelectedItem, Mensagens_Foto_RTF)
        ' The container can be Nothing when the item is not realized, and the routine then exits.
        Dim Item_Selecionado As ListBoxItem =
            CType(ListBox_Mensagens.ItemContainerGenerator.ContainerFromIndex(ListBox_Mensagens.SelectedIndex), ListBoxItem)
        If Item_Selecionado Is Nothing Then Exit Sub

        Dim Menu_Item_Marcar As JaltaRioMenuItem =
            CType(Item_Selecionado.Template.FindName("TextBlock_Marcar", Item_Selecionado), JaltaRioMenuItem)

        If Menu_Item_Marcar Is Nothing Then Exit Sub

    End Sub

#End Region

#Region " Imprimir Mensagem Selecionada "
    Private Sub Imprimir_Mensagem()

        Dim Espera As New Espera_Circular
        Dim Mensagem_Foto_RTF As Mensagens_Foto_RTF = CType(ListBox_Mensagens.SelectedItem, Mensagens_Foto_RTF)
        If Mensagem_Foto_RTF Is Nothing Then Exit Sub
        ' The report query runs before the wait screen is shown.
        _Controlador_Mensagem_Relatorio.Pesquisa_Mensagens(True, Mensagem_Foto_RTF.Ordem)
        Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                    Async Sub()
                        ' The report is opened through the dispatcher after the wait screen's
                        ' shown callback.
                        Await Task.Run(Sub() Dispatcher.BeginInvoke(Sub() _Controlador_Mensagem_Relatorio.Abrir_Relatorios()))
                    End Sub, Nothing, True, Nothing)

    End Sub
#End Region

End Class
