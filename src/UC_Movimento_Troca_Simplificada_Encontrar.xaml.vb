' Provides the panel of the simplified exchange screen that finds earlier outgoing movements,
' shows their items and adds chosen items to the parent screen's movement. It owns a search
' controller, created on first use and set as DataContext, so the bound grids show whatever that
' controller holds. The search button opens a search screen that shares this controller and forces
' filters to effected movements only. Picking a result in the grid loads that movement's items
' into the controller. When the host's controller or the parent's Linha changes, the item list is
' reset to an empty editable list with one new line.
Imports System.ComponentModel
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports System.Windows.Controls
Imports System.Windows
Imports System.Reflection
Imports System.Windows.Media.Animation
Imports JaltaRioControls

Public Class UC_Movimento_Troca_Simplificada_Encontrar

    ''' <summary>
    ''' Backing field for Controlador_Movimento_Busca; the handlers below read it directly and rely
    ''' on the constructor having created it.
    ''' </summary>
    Dim _Controlador_Movimento_Busca As Classe_Movimento_Saida_Tela_Saida ' controlador das vendas

    Public ReadOnly Property Tela_Pai As Tela_Troca_Simplificada
        Get
            ' Walks the logical tree on every access instead of caching the result.
            Return Localiza_Logical_Parent(Of Tela_Troca_Simplificada)(Me, Nothing)
        End Get
    End Property

    Public ReadOnly Property Controlador_Movimento_Busca As Classe_Movimento_Saida_Tela_Saida
        Get
            If _Controlador_Movimento_Busca Is Nothing Then _Controlador_Movimento_Busca = New Classe_Movimento_Saida_Tela_Saida(True)
            Return _Controlador_Movimento_Busca
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ' Reading the property here creates the controller, so _Controlador_Movimento_Busca is
        ' already set before any event handler uses the field.
        Me.DataContext = Controlador_Movimento_Busca
    End Sub

    ' END PROPRIEDADES ' 

    ' BEGIN PROCEDIMENTOS '

    Private Sub UC_Movimento_Troca_Simplificada_Encontrar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Tela_Pai is found through the logical tree, so it can only be resolved once the control
        ' is loaded. Remove-then-add keeps a repeated Loaded from subscribing twice.
        If TypeOf (Tela_Pai.Tela_Pai) Is MovementScreenBase Then
            ' The outer host is only listened to when it is a MovementScreenBase; other hosts get
            ' no controller-change reset.
            RemoveHandler CType(Tela_Pai.Tela_Pai, MovementScreenBase).PropertyChanged, AddressOf tl_PropertyChanged
            AddHandler CType(Tela_Pai.Tela_Pai, MovementScreenBase).PropertyChanged, AddressOf tl_PropertyChanged
        End If
        RemoveHandler Tela_Pai.Controlador_Movimento.PropertyChanged, AddressOf Controlador_Movimento_Property_Changed
        AddHandler Tela_Pai.Controlador_Movimento.PropertyChanged, AddressOf Controlador_Movimento_Property_Changed
    End Sub

    Private Sub tl_PropertyChanged(s As Object, O As System.ComponentModel.PropertyChangedEventArgs)
        ' The match is a case-insensitive substring, so any property name containing
        ' "controlador", such as "Controlador_Movimento", triggers the reset and re-subscribes to
        ' whatever Tela_Pai.Controlador_Movimento now returns.
        If O.PropertyName.ToLower.Contains("controlador") Then
            _Controlador_Movimento_Busca.Limpa_Lista()
            _Controlador_Movimento_Busca.Controlador_Itens.Inicia_Lista_Editavel()
            _Controlador_Movimento_Busca.Controlador_Itens.Nova_Linha()
            RemoveHandler Tela_Pai.Controlador_Movimento.PropertyChanged, AddressOf Controlador_Movimento_Property_Changed
            AddHandler Tela_Pai.Controlador_Movimento.PropertyChanged, AddressOf Controlador_Movimento_Property_Changed
        End If
    End Sub

    Private Sub Controlador_Movimento_Property_Changed(sender As Object, e As PropertyChangedEventArgs)
        ' Invoke runs the reset on the UI thread whichever thread raised the event, and blocks the
        ' caller until it finishes.
        Dispatcher.Invoke(
        Sub()
            ' Exact, case-sensitive name match, unlike the substring test in tl_PropertyChanged.
            If e.PropertyName = "Linha" Then
                _Controlador_Movimento_Busca.Limpa_Lista()
                _Controlador_Movimento_Busca.Controlador_Itens.Inicia_Lista_Editavel()
                _Controlador_Movimento_Busca.Controlador_Itens.Nova_Linha()
            End If
        End Sub)
    End Sub

    Private Sub B_Buscar_Vendas_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar_Vendas.Click
        ' A movement already effected in stock or finance cannot be changed, so a dialog is shown
        ' and no search screen opens.
        If Tela_Pai.Controlador_Movimento.Linha.Efetivado_Estoque OrElse Tela_Pai.Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Dialogo.Exibir(Tela_Pai.Tela_Pai.Grid_Raiz, Tela_Pai.Tela_Pai.Grid_Em_Si, "Atenção", "Esta troca simplificada já foi efetivada, não será possível alterar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Buscar_Vendas, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The search screen receives this control's own controller, so the results it loads end up
        ' in the controller bound here.
        Dim tl As New UC_Movimento_Busca_Troca_Simplificada(Controlador_Movimento_Busca,
                                                           Tela_Pai.Tela_Pai.Grid_Raiz,
                                                           Tela_Pai.Tela_Pai.Grid_Em_Si)
        ' Clearing first keeps the settings below from being wiped. The filters are then limited
        ' to the current branch, with de-effected outgoing movements left out.
        tl.Controlador_Movimento.Controlador_Filtros.Limpar_Propriedades()
        tl.Controlador_Movimento.Controlador_Filtros.Ordem_Filial = Ambiente.Filial_Atual.Instancia.Ordem
        tl.Controlador_Movimento.Controlador_Filtros.Desconsiderar_Saidas_Desefetivadas = True

        ' Reflection turns on every Boolean Tipo_Operacao* filter, so new operation-type flags are
        ' included automatically. Future-delivery sale is then switched off and its control
        ' hidden.
        For Each P As PropertyInfo In tl.Controlador_Movimento.Controlador_Filtros.
                          GetType.GetProperties.Where(Function(X) X.Name.StartsWith("Tipo_Operacao") AndAlso
                          X.PropertyType Is GetType(Boolean))
            P.SetValue(tl.Controlador_Movimento.Controlador_Filtros, True)
        Next

        tl.Controlador_Movimento.Controlador_Filtros.Tipo_Operacao_Venda_Entrega_Futura = False
        tl.Tipo_Operacao_Venda_Entrega_Futura.Visibility = Visibility.Collapsed

        ' When the search screen finishes hiding, focus goes back to the search button.
        AddHandler tl.Ocultar_Concluido, Sub() Me.B_Buscar_Vendas.Focus()

        ' Sets the filters to effected-only in both finance and stock. It is hooked to
        ' Limpou_Propriedades so a clear inside the search screen applies it again, and it also
        ' runs once now.
        Dim Delegate_Dobrado As New UiCallback(
            Sub()
                Controlador_Movimento_Busca.Controlador_Filtros.Financeiro_Efetivado = True
                Controlador_Movimento_Busca.Controlador_Filtros.Financeiro_Nao_Efetivado = False
                Controlador_Movimento_Busca.Controlador_Filtros.Estoque_Efetivado = True
                Controlador_Movimento_Busca.Controlador_Filtros.Estoque_Nao_Efetivado = False
            End Sub)
        AddHandler tl.Limpou_Propriedades, AddressOf Delegate_Dobrado.Invoke
        Delegate_Dobrado.Invoke()

        ' Writes these list items' current IsSelected values back to their bound source
        ' properties.
        tl.Somente_Efetivadas.GetBindingExpression(ListBoxItem.IsSelectedProperty).UpdateSource()
        tl.Somente_Efetivadas_Financ.GetBindingExpression(ListBoxItem.IsSelectedProperty).UpdateSource()

        ' Disabling the combos stops the user from loosening the effected-only filters.
        tl.ComboBox_Estoque_Efetivado.IsEnabled = False
        tl.ComboBox_Financeiro_Efetivado.IsEnabled = False

        Modulo_Animacoes.Exibir_Tela(tl, Tela_Pai.Tela_Pai.Grid_Raiz, Tela_Pai.Tela_Pai.Grid_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimentos, S9_Classe_Dados.Util.Log.Enum.Telas.Troca_Simplificada, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Busca_Filtros_Aplicados,
               "Buscou Saídas para Troca Simplificada")
    End Sub

    Protected Sub Grid_Encontrar_Vendas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Grid_Encontrar_Vendas.SelectionChanged

        ' Only the first added item is used; pure deselection, with no added items, is ignored.
        If e.AddedItems.Count > 0 Then
            Dim Movimento_Selecionado = CType(e.AddedItems(0), View_Movimento_Pesquisa)
            ' Loads the selected movement's items by its Ordem, then copies the search row's data
            ' onto the items controller's movement line.
            _Controlador_Movimento_Busca.Controlador_Itens.Pesquisar(Movimento_Selecionado.Ordem)
            Transfere_Dados(Movimento_Selecionado, _Controlador_Movimento_Busca.Controlador_Itens.Controlador_Movimento.Linha, Nothing, Nothing, True)
        End If

    End Sub

    ' END PROCEDIMENTOS ' 

    Private Sub Button_Incluir_Produto_Click(sender As Object, e As RoutedEventArgs) Handles Button_Incluir_Produto.Click

        If Me.DataGrid_Produtos.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Pai.Grid_Raiz, Tela_Pai.Tela_Pai.Grid_Em_Si, "Atenção", "Selecione ao menos um produto para devolver.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Button_Incluir_Produto, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Msg_Exibir As String

        ' Each selected row is cast to Movimento_Item_Saida. A non-empty returned string is a
        ' message to show the user.
        Msg_Exibir = Tela_Pai.Controlador_Movimento.Adicionar_Prod_Serv_Troca_Simplificada(Me.DataGrid_Produtos.SelectedItems.Cast(Of Movimento_Item_Saida)())

        If Not String.IsNullOrEmpty(Msg_Exibir) Then
            Dialogo.Exibir(Tela_Pai.Tela_Pai.Grid_Raiz, Tela_Pai.Tela_Pai.Grid_Em_Si, "Atenção", Msg_Exibir, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Button_Incluir_Produto, Nothing, "", TextAlignment.Center, False, True, False)
        End If

    End Sub

    Private Sub Button_Incluir_Todos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Incluir_Todos.Click
        Dim Msg_Exibir As String

        ' Adds every loaded item that is not marked as deleted.
        Msg_Exibir = Tela_Pai.Controlador_Movimento.Adicionar_Prod_Serv_Troca_Simplificada(Controlador_Movimento_Busca.Controlador_Itens.Lista_Sem_Excluidos)

        If Not String.IsNullOrEmpty(Msg_Exibir) Then
            Dialogo.Exibir(Tela_Pai.Tela_Pai.Grid_Raiz, Tela_Pai.Tela_Pai.Grid_Em_Si, "Atenção", Msg_Exibir, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Button_Incluir_Produto, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub
End Class
