' A WPF user control for entering serial numbers for a single stock-count item, bound to itself as
' data context. Pressing Enter or the create button pushes the serial box's binding, then gives
' the product-count controller a summary built from the item to load by keyboard quantity. The
' magnifier opens a search window, and the series picked there becomes the controller's Serie. The
' delete buttons remove series from the controller's context and reset Qtde_Digitada. Leaving
' recounts the quantity, saves the item, hides the control and refocuses the caller's control.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Funcoes
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Linq
Imports System.Collections.ObjectModel

Public Class UC_Contagem_Produtos_Series

#Region "Declaracoes"
    ''' <summary>
    ''' Stops a second search window from opening; it is set when the magnifier opens one and
    ''' cleared when that window closes or reports a selection.
    ''' </summary>
    Private _Pesquisando As Boolean = False
    Public Property Contagem_Item As View_Contagem_Estoque_Itens

    Public Property Controlador As Classe_Contagem_Estoque

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below follow whichever window is assigned; each
    ''' new search replaces the instance and detaches the old one's handlers.
    ''' </summary>
    Private WithEvents _Tela_Pesquisa As Tela_Busca_Basicos(Of View_Prod_Serv_Series, View_Prod_Serv_Series)

    ''' <summary>
    ''' Focused after the hide animation in Button_Voltar_Click; it may be Nothing, which the
    ''' callback checks for.
    ''' </summary>
    Private _Retorno_Foco As Control
#End Region 'Declaracoes

#Region "Construtores"

    Public Sub New(ByVal Controlador As Classe_Contagem_Estoque, ByVal Contagem_Item As S9_Classe_Dados.View_Contagem_Estoque_Itens, ByVal Retorno_Foco As Control)

        ' Esta chamada é necessária para o designer.
        InitializeComponent()

        Me._Retorno_Foco = Retorno_Foco

        Me.Controlador = Controlador

        Me.Contagem_Item = Contagem_Item

        'Datacontext da Tela
        Me.DataContext = Me

        ' Clicou_Lupa is wired here by AddHandler rather than by a Handles clause on the method.
        AddHandler Me.TextBox_Serie.Clicou_Lupa, AddressOf TextBox_Serie_Clicou_Lupa

    End Sub

#End Region 'Construtores

#Region "Metodos"

    Private Sub Carregar_Serie_Selecionada()
        Dim Item_Saida_Tela As New S9_Classe_Dados.View_Prod_Serv_Resumido_Saida

        ' Copies the matching data from the count item into a new summary object; Ordem is then
        ' set explicitly from the item's product order.
        Call Objetos.Transfere_Dados(Of S9_Classe_Dados.View_Contagem_Estoque_Itens, S9_Classe_Dados.View_Prod_Serv_Resumido_Saida)(Me.Contagem_Item, Item_Saida_Tela, Nothing, Nothing, True)

        Item_Saida_Tela.Ordem = Me.Contagem_Item.Ordem_Prod_Serv

        ' Parar_Erro is raised only for the duration of the load, and Finally lowers it even when
        ' the load throws, so the exception still reaches Button_Criar_Serie_Click.
        Me.Controlador.Controlador_Contagem_Produtos.Parar_Erro = True
        Try
            '--- Carrega Quantidade
            Me.Controlador.Controlador_Contagem_Produtos.Carrega_Qtde_Teclado(Item_Saida_Tela, Me.Dispatcher, True)
        Finally
            Me.Controlador.Controlador_Contagem_Produtos.Parar_Erro = False
        End Try
        ' Scrolls the last grid row into view so the newest series shows.
        Me.Grid_Series.ScrollIntoView(Me.Grid_Series.Items(Me.Grid_Series.Items.Count - 1))

        ' Clearing Serie empties the box for the next entry; this is reached only when the load
        ' did not throw.
        Me.Controlador.Controlador_Contagem_Produtos.Serie = ""

    End Sub

    ''' <summary>
    ''' The magnifier of the serial box: the series of this item's product in the current branch, starting from the text
    ''' typed; the one chosen fills the box (Selecionou_Entidade). One search at a time.
    ''' </summary>
    Private Sub TextBox_Serie_Clicou_Lupa(sender As Object, e As RoutedEventArgs)
        If Me._Pesquisando Then Exit Sub
        Me._Pesquisando = True
        ' Product and branch are read into locals, and the filter lambda compares against those
        ' values; a missing product order becomes 0.
        Dim Produto = Me.Contagem_Item.Ordem_Prod_Serv.GetValueOrDefault()
        Dim Filial = CInt(S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)
        Me._Tela_Pesquisa = New Tela_Busca_Basicos(Of View_Prod_Serv_Series, View_Prod_Serv_Series)(
            Me.Tela_Raiz, Me.Tela_Em_Si, "Séries - Busca", Me.Button_Criar_Serie, Nothing, Me.TextBox_Serie.Text, Nothing,
            Function(S) S.Ordem_Prod_Serv = Produto AndAlso S.Ordem_Filial = Filial, {"Serie"}, "Serie", {"Serie"})
    End Sub

    Private Sub _Tela_Pesquisa_Fechou_Janela() Handles _Tela_Pesquisa.Fechou_Janela
        Me._Pesquisando = False
    End Sub

    Private Sub _Tela_Pesquisa_Selecionou_Entidade(Entidades_Selecionada As List(Of View_Prod_Serv_Series)) Handles _Tela_Pesquisa.Selecionou_Entidade
        Me._Pesquisando = False

        ' A Nothing or empty selection leaves Serie untouched; only the first selected series is
        ' used.
        If (Entidades_Selecionada IsNot Nothing) Then

            If (Entidades_Selecionada.Count = 0) Then
                Exit Sub
            End If

            Dim Produto As View_Prod_Serv_Series = Entidades_Selecionada.FirstOrDefault

            If Produto Is Nothing Then
                Exit Sub
            End If

            Me.Controlador.Controlador_Contagem_Produtos.Serie = Produto.Serie

            ' Focusing the create button means the next Enter activates it and loads the chosen
            ' series.
            Me.Button_Criar_Serie.Focus()

        End If
    End Sub

    Private Sub TextBox_Serie_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox_Serie.KeyDown

        If (e.Key = Key.Enter) Then
            ' Enter on blank or whitespace-only text is left unhandled and reaches the control's
            ' own KeyDown.
            If TextBox_Serie.Text.Trim().Length > 0 Then

                ' Marked handled so the control-level KeyDown does not also act on this Enter.
                e.Handled = True

                Me.Button_Criar_Serie.Focus()

                Call Button_Criar_Serie_Click()

            End If

        End If

    End Sub

    Private Sub Button_Criar_Serie_Click() Handles Button_Criar_Serie.Click

        ' Pushes the typed text to its bound source before the load, whatever the binding's update
        ' trigger.
        Call Me.TextBox_Serie.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        Try

            Call S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

            Call Me.Carregar_Serie_Selecionada()

            Call Me.TextBox_Serie.Focus()

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only a blank-field error named "Serie" is shown on the box; the same exception type
            ' with any other field name is caught and dropped silently.
            Select Case ex.Nome_Campo
                Case "Serie"
                    Me.TextBox_Serie.Mensagem_Erro = ex.Message
                    Call S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", ex.Message, Me.TextBox_Serie, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal)

            End Select

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                ' The field name matched here is "Série" with the accent, not the "Serie" of the
                ' blank-field case.
                Case "Série"
                    Me.TextBox_Serie.Mensagem_Erro = ex.Message
                    Call S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", ex.Message, Me.TextBox_Serie, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal)

            End Select
        Catch ex As Exception

            ' Any other error is anchored to the create button, and focus is not returned to the
            ' serial box.
            Call S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", ex.Message, Me.Button_Criar_Serie, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal)

        End Try

    End Sub

    Private Sub Button_Apagar_Tudo_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apagar_Tudo.Click

        ' With no rows there is nothing to confirm, so no dialog is shown.
        If Me.Grid_Series.Items.Count = 0 Then
            Exit Sub
        End If

        If S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Deseja realmente remover todas as séries?", Me.Button_Apagar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal) = "Sim" Then

            Dim Series As ObservableCollection(Of Contagem_Estoque_Itens_Series) = Me.Contagem_Item.NContagem_Estoque_Itens_Series

            ' Removes every series in the item's collection from the context, and the quantity is
            ' then set to zero directly instead of recounted.
            Me.Controlador.Controlador_Contagem_Produtos.Contexto_Lista.Set(Of Contagem_Estoque_Itens_Series).RemoveRange(Series)

            Me.Contagem_Item.Qtde_Digitada = 0

            Call Me.TextBox_Serie.Focus()

        Else
            Me.Button_Apagar_Tudo.Focus()
        End If

    End Sub

    Private Sub Button_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apagar.Click

        ' SelectedIndex below zero means no row is selected.
        If (Me.Grid_Series.SelectedIndex < 0) Then
            Call S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Selecione ao menos uma série para remover.", Me.Button_Apagar, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal)
            Call Me.Button_Apagar.Focus()
            Exit Sub
        End If

        If S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Deseja realmente remover a(s) série(s) selecionada(s)?", Me.Button_Apagar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal) = "Sim" Then

            ' The selection is copied to a list first, so the loop does not walk SelectedItems
            ' while the removals change the grid.
            Dim Series As New List(Of Contagem_Estoque_Itens_Series)(Me.Grid_Series.SelectedItems.Cast(Of Contagem_Estoque_Itens_Series)())

            For Each Registro As Contagem_Estoque_Itens_Series In Series
                Me.Controlador.Controlador_Contagem_Produtos.Contexto_Lista.Set(Of Contagem_Estoque_Itens_Series).Remove(Registro)
            Next

            ' The quantity is recounted after removal; for example, a collection left with 3
            ' series gives Qtde_Digitada 3.
            Me.Contagem_Item.Qtde_Digitada = Me.Contagem_Item.NContagem_Estoque_Itens_Series.Count

            Call Me.TextBox_Serie.Focus()

        End If

    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click
        ' The quantity is synced to the series count before saving, so the saved item matches the
        ' grid.
        Me.Contagem_Item.Qtde_Digitada = Me.Contagem_Item.NContagem_Estoque_Itens_Series.Count

        Me.Controlador.Controlador_Contagem_Produtos.Serie = ""

        Me.Controlador.Controlador_Contagem_Produtos.Gravar_Contagem_Estoque_Item(Me.Contagem_Item)

        ' The control hides over 300 and then, in the callback, focuses the control passed to the
        ' constructor.
        Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                           If Me._Retorno_Foco IsNot Nothing Then
                                                                               Me._Retorno_Foco.Focus()
                                                                           End If
                                                                       End Sub, False, Nothing)

    End Sub

    Private Sub UC_Contagem_Produtos_Series_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Handled is set first and reset in Case Else, so only Escape and F3 are consumed; Escape
        ' is consumed even when Voltar is disabled or hidden.
        e.Handled = True

        Select Case (e.Key)
            Case (Key.Escape)

                If Me.Button_Voltar.IsEnabled AndAlso Me.Button_Voltar.IsVisible Then
                    Me.Button_Voltar.Focus()
                    Call Me.Button_Voltar_Click()
                End If

            Case (Key.F3)
                If Me.TextBox_Serie.IsEnabled Then
                    Me.TextBox_Serie.Focus()
                End If

            Case Else
                e.Handled = False

        End Select

    End Sub

#End Region 'Metodos

    Private Sub UC_Contagem_Produtos_Series_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' On load, focus moves to the next focusable element inside the control.
        MyBase.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

End Class
