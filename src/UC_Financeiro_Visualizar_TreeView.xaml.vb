' A user control that shows financial accounts as a tree you can navigate. The constructor shows a
' wait overlay and starts a search by account order through a Classe_Financeiro_Contas_v2
' instance. When that instance raises Pesquisa_Concluida, the handler moves to the UI thread,
' passes the results to Controlador (which is also the DataContext) and hides the overlay. Detail
' buttons inside the tree swap the tree's source and push the previous source on a stack, so a
' later "RD" detail click can pop back to it. Escape or the back button hides the control and
' gives focus back to the control passed to the constructor.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Financeiro_Visualizar_TreeView

    Public ReadOnly Property Controlador As New Classe_Financeiro_Visualizar_TreeView

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on the completion handler follows whatever
    ''' instance the property assigns.
    ''' </summary>
    Private WithEvents _Controlador_Financeiro_Busca As Classe_Financeiro_Contas_v2

    Public Property Controlador_Financeiro_Busca As Classe_Financeiro_Contas_v2
        Get
            Return Me._Controlador_Financeiro_Busca
        End Get
        Set(ByVal value As Classe_Financeiro_Contas_v2)
            Me._Controlador_Financeiro_Busca = value
        End Set
    End Property

    Private _Espera_Pesquisa As New Espera_Circular
    Private _Espera_Pesquisa_Relacionamento As New Espera_Circular
    ''' <summary>
    ''' Holds earlier tree sources. Muda_ItemsSource pushes the current one before drilling in and
    ''' pops one when going back.
    ''' </summary>
    Private _Stack_Ultimas_Ordens As New Stack(Of ObservableCollection(Of Classe_Financeiro_TreeView))
    Private _Retorno_Foco As Control = Nothing
    Private _Pesquisa_Ordem_Conta As Integer = 0

    Private _Carregado As Boolean = False

    Sub New(ByVal Ordem_Conta As Integer,
            ByVal Tipo_Rec_Pag As Enumerador.Financeiro.Pagar_Receber,
            ByVal Retorno_Foco As Control,
            Optional ByVal Titulo_Tela As String = "")

        ' This call is required by the designer.

        InitializeComponent()

        ' The overlay is shown before the search starts, so the hide call in the completion
        ' handler always has an overlay to close.
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Pesquisa_Relacionamento,
                                                Tela_Raiz,
                                                Grid_Espera_Circular, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' Assigning through the property fills the WithEvents field, which attaches the completion
        ' handler before the next line starts the search. Reversing the two lines could miss the
        ' event.
        Me.Controlador_Financeiro_Busca = New Classe_Financeiro_Contas_v2(Tipo_Rec_Pag, Enumerador.Financeiro.Tela_De_Origem.Lancamento)

        Me.Controlador_Financeiro_Busca.Pesquisar_Por_Ordem_Conta(Ordem_Conta)

        ' Kept for the completion handler and for finding the matching tree item once the tree
        ' loads.
        _Pesquisa_Ordem_Conta = Ordem_Conta

        _Retorno_Foco = Retorno_Foco

        Me.DataContext = _Controlador

        If Not String.IsNullOrEmpty(Titulo_Tela) Then
            Me.Text_Cabecalho.Text = Titulo_Tela
        End If

        ' The handler is attached to the TreeView so that clicks from buttons in any item template
        ' bubble up to ButtonClick.
        Me.TreeView_Financeiro.AddHandler(Primitives.ButtonBase.ClickEvent,
                                          New RoutedEventHandler(AddressOf ButtonClick))

    End Sub

    Private Sub TreeView_Financeiro_Loaded(sender As Object, e As RoutedEventArgs) Handles TreeView_Financeiro.Loaded
        ' The tree can load before the search finishes, and then there is nothing to locate yet.
        If Me.TreeView_Financeiro.ItemsSource Is Nothing Then Return

        Dim tvi As JaltaRioControls.JaltaRioTreeViewItem = JaltaRioControls.Auxiliar_JaltaRioTreeView.Localiza_TreeViewItem(Me.TreeView_Financeiro, Function(C As TreeViewItem) DirectCast((C.DataContext), Classe_Financeiro_TreeView).Ordem_Conta = _Pesquisa_Ordem_Conta)

        If Not tvi Is Nothing Then
            Me.Controle_Zoom.Aproximar_Item(tvi, 0)
        End If

    End Sub

    Private Sub UC_Contas_Receber_Lancamento_Visualizar_TreeView_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released for every key except Escape, so only
        ' Escape is consumed.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape

                Me.B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub _Controlador_Financeiro_Busca_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador_Financeiro_Busca.Pesquisa_Concluida

        e.Handled = True
        ' The work is posted to the Dispatcher so the tree and overlay are changed on the UI
        ' thread. If the search failed, the data is left as it was and only the overlay is hidden.
        Me.Dispatcher.BeginInvoke(
            Sub()
                ' The accounts read become the tree, with the account asked marked; the wait circle goes.
                If e.Exception Is Nothing Then
                    Me.Controlador.Ordem_Conta = _Pesquisa_Ordem_Conta
                    Me.Controlador.Contas = Me.Controlador_Financeiro_Busca.Lista.Cast(Of S9_Classe_Dados.Financeiro_Contas)().ToList()
                    Me.Pesquisar()
                End If
                Modulo_Animacoes.Ocultar_Tela(_Espera_Pesquisa_Relacionamento, 300, 0, True, Nothing, False, Nothing)
            End Sub)
    End Sub

    Private Sub ButtonClick(sender As Object, e As RoutedEventArgs)

        If Not TypeOf e.OriginalSource Is Button Then Exit Sub

        ' Tag and DataContext are read late-bound. An "RD" item takes the back path, and any other
        ' item drills into its renegotiation.
        If e.OriginalSource.Tag = "Botao_Detalhes" Then
            If e.OriginalSource.DataContext.Tipo_Lista = "RD" Then
                Me.Muda_ItemsSource("Botao_Detalhes", e.OriginalSource.DataContext)
            Else
                Me.Muda_ItemsSource(String.Empty, e.OriginalSource.DataContext)
            End If
        End If
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' The focus target is restored in the callback, after the hide animation has run.
        Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True,
                                      Sub()
                                          If Not _Retorno_Foco Is Nothing Then
                                              _Retorno_Foco.Focus()
                                          End If
                                      End Sub, False, Nothing)

    End Sub

    ''' <summary>
    ''' Supplies the zoom target, which is the selected item's container. For a nested item it comes
    ''' from the parent item's generator, otherwise from the root generator by index. If no
    ''' container has been generated, the target is left unset.
    ''' </summary>
    Private Sub Controle_Zoom_Preparando_Aproximar(ByRef e As JaltaRioControls.JaltaRioControleZoom_Aproximar_EventArgs) Handles Controle_Zoom.Preparando_Aproximar

        If Me.TreeView_Financeiro.SelectedItem Is Nothing Then Return

        Dim TVI As JaltaRioControls.JaltaRioTreeViewItem
        Dim Indice = Me.TreeView_Financeiro.Items.IndexOf(Me.TreeView_Financeiro.SelectedItem)
        Dim item = JaltaRioControls.Auxiliar_JaltaRioTreeView.Localiza_TreeViewItem(Me.TreeView_Financeiro, Function(t As TreeViewItem) t.Items.Contains(Me.TreeView_Financeiro.SelectedItem))

        If item Is Nothing Then
            TVI = Me.TreeView_Financeiro.ItemContainerGenerator.ContainerFromIndex(Indice)
        Else
            TVI = item.ItemContainerGenerator.ContainerFromItem(Me.TreeView_Financeiro.SelectedItem)
        End If

        If TVI Is Nothing Then Return

        e.Objeto_Aproximar = TVI
    End Sub

    Private Async Sub Muda_ItemsSource(ByVal Texto_Botao_Selecionado As String,
                                      Optional ByVal Contexto_Salvar As Classe_Financeiro_TreeView = Nothing)

        Dim Items As ObservableCollection(Of Classe_Financeiro_TreeView)

        If Texto_Botao_Selecionado = "Botao_Detalhes" Then

            ' With an empty stack, an item whose Tela_Origem is Apenas_Boleto or Apenas_Sem_Boleto
            ' gets its grouped-installment origin for Ordem_Pai pushed, so the pop below has
            ' something to show. For example, a first "RD" click with Apenas_Boleto goes from
            ' stack 0 to push, then pop, and the origin is displayed. Any other origin makes the
            ' method return with the tree unchanged.
            If Me._Stack_Ultimas_Ordens.Count = 0 Then
                If {Enumerador.Financeiro.Tela_De_Origem.Apenas_Boleto, Enumerador.Financeiro.Tela_De_Origem.Apenas_Sem_Boleto}.Contains(CType(Contexto_Salvar.Tela_Origem, Enumerador.Financeiro.Tela_De_Origem)) Then
                    Me._Stack_Ultimas_Ordens.Push(Me.Controlador.Pesquisa_Origem_Parcela_Agrupada(Contexto_Salvar.Ordem_Pai))
                End If
            End If

            If Me._Stack_Ultimas_Ordens.Count = 0 Then Exit Sub

            Items = Me._Stack_Ultimas_Ordens.Pop()

        Else

            If Contexto_Salvar Is Nothing Then
                Exit Sub
            End If

            ' The current source is saved before it is replaced, so the back path returns to this
            ' view.
            Me._Stack_Ultimas_Ordens.Push(Me.TreeView_Financeiro.ItemsSource)
            Items = Me.Controlador.Pesquisa_Renegociacao_Selecionada(Contexto_Salvar)

        End If

        ' The new collection becomes the main tree, and the sub-items of its first root are passed
        ' to Seleciona_Parcela.
        Me.Controlador.Arvore_Principal = Items
        Me.Controlador.Seleciona_Parcela(Items(0).Sub_Items)

    End Sub

    Private Sub Pesquisar()

        ' This runs only after the completion handler has set Ordem_Conta and Contas on the
        ' controller.
        Me.Controlador.Pesquisar()

    End Sub

End Class
