' Shows the export details of the item picked in Datagrid_Itens and lets the user add, edit and
' remove them. Selecting a row stores it in _Item_Selecionado, makes sure it has an export-detail
' controller, loads that controller's details and binds Grid_Host_Registros to the item. Every
' later action goes through that item's Controlador_Prod_Serv_Exportacao, so adding, removing and
' Editar do nothing until a row has been selected. The add and edit dialogs reuse the grid's
' DataContext and open over the screens exposed by Tela_Pai. Removal asks for confirmation and
' hands the chosen details through the dialog to its completion handler.
Imports S9_Classe_Dados
Imports S9_Classes

Imports S9_Funcoes

Imports JaltaRioControls
Imports JaltaRio_Funcoes

Imports System.Windows.Controls
Imports System.Windows
Imports System.ComponentModel
Imports System.Windows.Input

Partial Public Class ExportItemInfoControl
    Inherits UserControl

    ''' <summary>
    ''' Set only by the grid's selection handler; it keeps the last item when the selection becomes
    ''' empty.
    ''' </summary>
    Private _Item_Selecionado As Movimento_Item

#Region "Aux"

#Region "Variaveis das Telas"
    Public ReadOnly Property Tela_Pai As Tela_Informacoes_Exportacao
        Get
            ' Searches the visual ancestors on every access instead of caching, so it reflects
            ' where the control currently sits in the tree.
            Return Arvore_Visual.Localiza_Visual_Parent(Of Tela_Informacoes_Exportacao)(Me, Nothing)
        End Get
    End Property
#End Region

#End Region

    Public ReadOnly Property Item_Selecionado() As Movimento_Item
        Get
            Return _Item_Selecionado
        End Get
    End Property

#Region "Inicializacao"

    Private Sub Datagrid_Itens_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Datagrid_Itens.SelectionChanged
        ' A cleared selection leaves the previous item and binding in place rather than resetting
        ' them.
        If Datagrid_Itens.SelectedItem Is Nothing Then Exit Sub

        _Item_Selecionado = Datagrid_Itens.SelectedItem

        ' The controller is created once per item, keyed by the Ordem of its database row, and
        ' reused when the same item is selected again.
        If _Item_Selecionado.Controlador_Prod_Serv_Exportacao Is Nothing Then
            _Item_Selecionado.Controlador_Prod_Serv_Exportacao = New Classe_Movimento_Prod_Serv_Exportacao(Me.Item_Selecionado.Linha_Banco_Dados.Ordem)
        End If

        ' Runs on every selection, not only when the controller is new, so the details are
        ' reloaded each time the user returns to an item.
        _Item_Selecionado.Controlador_Prod_Serv_Exportacao.Pesquisar()

        ' Binding comes after the search so the registers grid shows the freshly loaded details.
        Me.Grid_Host_Registros.DataContext = Me.Item_Selecionado
    End Sub

#End Region

#Region "Operacoes"

#Region "Botoes de Acoes"

    Private Sub B_Adicionar_Item_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Item.Click
        If Me.Item_Selecionado Is Nothing Then Exit Sub

        ' The same dialog type serves add and edit; here it gets the item as DataContext, so it
        ' works against the item's controller.
        Dim AddDetailDialog As New UC_Informacoes_Exportacao_Adicionar_Detalhe()
        AddDetailDialog.DataContext = Me.Grid_Host_Registros.DataContext

        ' The controller is asked for a new line before the dialog opens, so the dialog appears
        ' with that line already prepared.
        Item_Selecionado.Controlador_Prod_Serv_Exportacao.Nova_Linha()

        Modulo_Animacoes.Exibir_Tela(AddDetailDialog, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, True, 300, 0, True, Sub() AddDetailDialog.Text_Drawback.Focus(), Nothing, True, Nothing)

        ' Focus goes back to the add button once the dialog closes.
        AddHandler AddDetailDialog.Fechou_Tela, Sub() B_Adicionar_Item.Focus()
    End Sub

    ''' <summary>
    ''' Public so the double-click shortcut and the edit button share it; it stops quietly when
    ''' there is no item or no selected detail.
    ''' </summary>
    Public Sub Editar()
        If Me.Item_Selecionado Is Nothing Then Exit Sub
        If ListBox_Detalhes.SelectedItems.Count = 0 Then Exit Sub

        Dim Detalhe_Selecionado As Movimento_Prod_Serv_Exportacao = ListBox_Detalhes.SelectedItem

        Dim EditDetailDialog As New UC_Informacoes_Exportacao_Adicionar_Detalhe()
        ' Prefixes the dialog's own title, so the add dialog's text becomes the edit title.
        EditDetailDialog.Titulo.Text = "Editar " + EditDetailDialog.Titulo.Text
        EditDetailDialog.DataContext = Me.Grid_Host_Registros.DataContext

        ' Acha1 is called with the selected detail's Ordem before the dialog is shown, so the
        ' controller is pointed at that detail while the dialog is open.
        Me.Item_Selecionado.Controlador_Prod_Serv_Exportacao.Acha1(Detalhe_Selecionado.Ordem)

        Modulo_Animacoes.Exibir_Tela(EditDetailDialog, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, True, 300, 0, True, Sub() EditDetailDialog.Text_Drawback.Focus(), Nothing, True, Nothing)

        ' After closing, focus returns to the edit button.
        AddHandler EditDetailDialog.Fechou_Tela, Sub() B_Editar_item.Focus()
    End Sub

    Private Sub B_Editar_item_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Editar_item.Click
        ' An empty selection only shows a message and stops.
        If ListBox_Detalhes.SelectedItems.Count = 0 Then
            Dim Dialogo_Mensagem As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                                "Remover",
                                                "Selecione ao menos um registro de exportação para editar. Favor Corrigir.",
                                                Nothing,
                                                Nothing,
                                                False,
                                                "",
                                                Tamanhos_Dialogo_Modal.Media,
                                                Nothing,
                                                B_Editar_item,
                                                False,
                                                "",
                                                True,
                                                False)
            Exit Sub
        End If

        ' Editing works on one detail at a time; a multi-selection is turned away with a message
        ' before Editar runs.
        If ListBox_Detalhes.SelectedItems.Count <> 1 Then
            Dim Dialogo_Mensagem As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                                "Remover",
                                                "Selecione apenas um registro de exportação para remover. Favor Corrigir.",
                                                Nothing,
                                                Nothing,
                                                False,
                                                "",
                                                Tamanhos_Dialogo_Modal.Media,
                                                Nothing,
                                                B_Apagar_Item,
                                                False,
                                                "",
                                                True,
                                                False)
            Exit Sub
        End If

        Editar()
    End Sub

    ''' <summary>
    ''' Unlike editing, removal accepts any number of selected details.
    ''' </summary>
    Private Sub B_Apagar_Item_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar_Item.Click
        If Me.Item_Selecionado Is Nothing Then Exit Sub

        If ListBox_Detalhes.SelectedItems.Count = 0 Then
            Dim Dialogo_Mensagem As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                                "Remover",
                                                "Selecione ao menos um registro de exportação para remover. Favor Corrigir.",
                                                Nothing,
                                                Nothing,
                                                False,
                                                "",
                                                Tamanhos_Dialogo_Modal.Media,
                                                Nothing,
                                                B_Apagar_Item,
                                                False,
                                                "",
                                                True,
                                                False)
            Exit Sub
        End If


        ' Adiciona os itens selecionados a uma lista
        Dim Movimentos_Prod_Serv_Remover As New List(Of Movimento_Prod_Serv_Exportacao)()
        ' Copies the selection into a typed list at click time, so later selection changes do not
        ' affect what the confirmation removes.
        Movimentos_Prod_Serv_Remover.AddRange((From Movimento_PS_Exportacao In ListBox_Detalhes.SelectedItems Select MPS = CType(Movimento_PS_Exportacao, Movimento_Prod_Serv_Exportacao) Select MPS))

        ' The list travels as the dialog's extra parameter and comes back in
        ' Parametros_Adicionais; "Não" is the default button.
        Dim Dialogo_Confirmacao = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                           "Remover",
                                           "Deseja realmente remover do banco de dados o(s) um registro(s) de exportação selecionado(s)?",
                                           {"Sim", "Não"},
                                           {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                           False,
                                           "Não",
                                           Tamanhos_Dialogo_Modal.Media,
                                           Movimentos_Prod_Serv_Remover,
                                           B_Apagar_Item,
                                           False,
                                           "",
                                           True,
                                           False)

        ' Runs when the dialog finishes; any answer other than "Não" goes on to remove the
        ' details.
        AddHandler Dialogo_Confirmacao.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)
                                                              If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub

                                                              Dim Detalhes_Para_Remover As List(Of Movimento_Prod_Serv_Exportacao) = Parametros.Parametros_Adicionais
                                                              Try

                                                                  Item_Selecionado.Controlador_Prod_Serv_Exportacao.Remover_Detalhe(Detalhes_Para_Remover)

                                                                  ' When the last detail is gone, focus moves to the
                                                                  ' add button, the only useful action left.
                                                                  If (Item_Selecionado.Controlador_Prod_Serv_Exportacao.Lista.Count = 0) Then
                                                                      B_Adicionar_Item.Focus()
                                                                  End If

                                                              Catch ex As Exception
                                                                  ' Errors from the removal are shown as a message
                                                                  ' instead of propagating out of the dialog callback.
                                                                  Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", ex.Message)
                                                              End Try
                                                          End Sub

    End Sub

#End Region

#End Region

#Region "Ordenacao"

    ''' <summary>
    ''' Double-click opens the editor only for exactly one selected detail.
    ''' </summary>
    Private Sub ListBox_DI_Valores_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles ListBox_Detalhes.MouseDoubleClick
        If ListBox_Detalhes.SelectedItems.Count <> 1 Then
            Exit Sub
        End If

        ' Only a click that the helper recognises as landing on a grid cell opens the editor.
        If Not Funcoes.Verifica_Se_Clicou_Celula_Grid(e) Then
            Exit Sub
        End If

        '-- Atalho para Editar por dupli click na celula
        Editar()
    End Sub

    ''' <summary>
    ''' Swaps a column's cell template to match the sort field, so the part of the value used for
    ''' sorting is the one highlighted.
    ''' </summary>
    Private Sub DataGrid_Lancamentos_Alterou_Ordenacao(ByVal coluna As Object, ByVal e As Alterou_OrdenacaoEventArgs) Handles Datagrid_Itens.Alterou_Ordenacao
        ' Non-template columns keep their cell template unchanged.
        If TypeOf (e.Coluna) Is JaltaRioDataGridColuna_Template Then
            Dim Coluna_Template As JaltaRioDataGridColuna_Template = CType(e.Coluna, JaltaRioDataGridColuna_Template)

            ' For the "Unidade" column, sorting by Linha_Banco_Dados.Codigo_Unidade_Venda
            ' highlights the code and any other sort path highlights the name.
            If Coluna_Template.Header = "Unidade" Then
                If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Unidade_Venda" Then
                    Coluna_Template.CellTemplate = Me.FindResource("Template_Unidade_Destaque_Codigo")
                Else
                    Coluna_Template.CellTemplate = Me.FindResource("Template_Unidade_Destaque_Nome")
                End If
            Else
                ' Every other template column is treated as the product column: sorting by
                ' Linha_Banco_Dados.Codigo highlights the code, otherwise the name.
                If e.SortMemberPath = "Linha_Banco_Dados.Codigo" Then
                    Coluna_Template.CellTemplate = Me.FindResource("Template_Produto_Destaque_Codigo")
                Else
                    Coluna_Template.CellTemplate = Me.FindResource("Template_Produto_Destaque_Nome")
                End If
            End If
        End If
    End Sub

#End Region

End Class
