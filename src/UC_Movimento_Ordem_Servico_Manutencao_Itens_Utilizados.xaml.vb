' A WPF user control that lists the products used in a maintenance service order and lets the user
' edit, remove or inspect them. On its first load it builds a product header control limited to
' products. That header gets the parent screen's controller, configuration flags and a callback
' into Editar_Produto, and is then placed in the header grid. The buttons and grid selection work
' through the parent controller. Editing and removal are refused when permission is missing, the
' order is closed or stock was already posted. Tela_Pai must be assigned before Loaded fires,
' since the load handler and most button handlers read it.
Imports S9_Funcoes
Imports S9_Classes


Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Imports System.ComponentModel

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Imports S9_Ambiente
Imports S9_Ambiente.Ambiente

Public Class UC_Movimento_Ordem_Servico_Manutencao_Itens_Utilizados
    Inherits UserControl

    Dim _Espera_Circular_Estoque As Espera_Circular

    ''' <summary>
    ''' Parent screen that supplies the controller, the root and current screens for dialogs, and
    ''' the New and Save buttons used here.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao

    ''' <summary>
    ''' Assigned through its backing field only in the Loaded handler, so it stays Nothing until
    ''' this control has loaded once.
    ''' </summary>
    Public ReadOnly Property UC_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho_OS

    Dim _Localizando As Boolean
    Sub New()
        InitializeComponent()
    End Sub

    Private Sub UC_Movimento_Ordem_Servico_Manutencao_Itens_Utilizados_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static locals in an instance method live per instance. Loaded can fire again when the
        ' control re-enters the visual tree, and this flag keeps the header from being created and
        ' added a second time.
        Static Executado As Boolean = False

        If Executado Then
            Return
        End If

        Executado = True

        AddHandler Tela_Pai.Controlador.Controlador_Itens.PropertyChanged,
           Sub(obj As Object, args As PropertyChangedEventArgs)

               If args.PropertyName.ToLower = "lista_produtos" Then

               End If

           End Sub

        ' The header shows the price table, total and discount columns. It hides the salesperson,
        ' commission, tag, ICMS, IPI and final price columns.
        Dim Configuracoes As New UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes

        Configuracoes.VISUALIZAR_CHECK_SERVICO_CONCLUIDO = False

        Configuracoes.VISUALIZAR_PROD_SERV_TABELA_PRECO = True
        Configuracoes.VISUALIZAR_PROD_SERV_VENDEDOR1 = False
        Configuracoes.VISUALIZAR_PROD_SERV_VENDEDOR2 = False
        Configuracoes.VISUALIZAR_PROD_SERV_COMISSIONADO = False
        Configuracoes.VISUALIZAR_PROD_SERV_PRECO_TOTAL = True
        Configuracoes.VISUALIZAR_PROD_SERV_DESCONTO_PERC = True
        Configuracoes.VISUALIZAR_PROD_SERV_DESCONTO_VALOR = True
        Configuracoes.VISUALIZAR_PROD_SERV_ETIQUETA = False
        ' Whether the unit price and price table can be changed comes from the parent's
        ' configuration, not from this control.
        Configuracoes.ALTERA_PROD_SERV_PRECO_UNITARIO = Tela_Pai.Controlador.Controlador_Configuracao.PERMITE_ALTERAR_PRECO_UNITARIO
        Configuracoes.HABILITA_TABELA_PRECO = Tela_Pai.Controlador.Controlador_Configuracao.PERMITE_ALTERAR_TABELA_PRECO_PADRAO

        ' Each serial number and each lot takes its own grid line, which is what lets the detail
        ' button open a single serial or lot view per row.
        Configuracoes.PRODUTO_SERIE_UM_POR_LINHA = True
        Configuracoes.PRODUTO_LOTE_UM_POR_LINHA = True

        Configuracoes.VISUALIZAR_PROD_SERV_PERC_ICMS = False
        Configuracoes.VISUALIZAR_PROD_SERV_PERC_IPI = False
        Configuracoes.VISUALIZAR_PROD_SERV_PRECO_FINAL = False

        Configuracoes.TEXTO_LABEL_PROD_SERV = "Produtos"

        ' The configuration is cast to the service order configuration type to read the technician
        ' and zero-price flags. The cast throws if the controller holds another configuration
        ' type. Edits requested inside the header go to Editar_Produto, the same path as the Edit
        ' button.
        _UC_Prod_Serv_Cabecalho = New UC_Movimento_Prod_Serv_Cabecalho_OS(Tela_Pai.Controlador _
                                                                        , Configuracoes _
                                                                        , Tela_Pai.Tela_Raiz _
                                                                        , Tela_Pai.Tela_Em_Si _
                                                                        , UC_Movimento_Prod_Serv_Cabecalho_OS.Somente_Tipo_Especifico.Somente_Produto _
                                                                        , Tela_Pai.Controlador.Controlador_Configuracao.TABELA_PRECO_PADRAO_PRODUTO_OS _
                                                                        , CType(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).MANTER_TECNICO1 _
                                                                        , CType(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).MANTER_TECNICO2 _
                                                                        , Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PRODUTOS _
                                                                        , Sub(Linha As Movimento_Item)
                                                                              Editar_Produto(Linha)
                                                                          End Sub _
                                                                        , CType(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).PERMITE_PRECO_ZERO_SERVICO _
                                                                        , Tela_Pai.Controlador.Controlador_Configuracao.VERIFICAR_ESTOQUE_ANTES_LANCAR_BAIXAR)

        ' The relative binding path resolves against whatever data context the per-line price
        ' table control has.
        _UC_Prod_Serv_Cabecalho.Tabela_Por_Linha.SetBinding(ItemsControl.ItemsSourceProperty,
                                                            New Binding("Controlador_Movimento.Tabelas_Preco_Disponiveis_Produto"))

        ' Until this line runs, the header is built but not visible.
        Grid_Container_Cabecalho.Children.Add(_UC_Prod_Serv_Cabecalho)

    End Sub

#Region "Auxiliares"

#Region "Manutenção"

    Private Sub Button_Editar_Item_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Item.Click

        ' SelectedItem is Nothing when no row is selected. Editar_Produto answers that case with a
        ' message instead of failing.
        Editar_Produto(DataGrid_Itens_Utilizados.SelectedItem)

    End Sub

    Private Sub B_Remover_Linha_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Linha.Click

        ' Checks run in order: selection, permission, closed order, then posted stock. The first
        ' failing check shows its message and stops.
        Dim Pode_Remover_Itens As Boolean = True

        If DataGrid_Itens_Utilizados.SelectedItems.Count = 0 Then
            Exibir_Dialogo("Atenção", "Selecione ao menos um produto para remover.", B_Remover_Linha)
            Return
        End If

        If Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PRODUTOS = False Then
            Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para remover produtos.", B_Editar_Item)
            Return
        End If

        If Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Fechada Then
            Exibir_Dialogo("Atenção", "Essa OS já está fechada e não pode ser alterada.", Tela_Pai.B_Novo)
            Return
        End If

        ' The selection is copied to a list so the loop works on a fixed snapshot of the chosen
        ' rows.
        Dim Lista_Itens As New List(Of Movimento_Item_Saida)(DataGrid_Itens_Utilizados.SelectedItems.Cast(Of Movimento_Item_Saida))

        For Each Item As Movimento_Item_Saida In Lista_Itens

            If Item.Linha_Banco_Dados.Estoque_Efetivado Then
                Pode_Remover_Itens = False
            End If

        Next

        ' A single selected item with posted stock blocks the removal of all selected items.
        If Pode_Remover_Itens = False Then
            Exibir_Dialogo("Atenção", "Não é possível remover essa linha pois o item já teve o estoque baixado." &
                                        vbNewLine & "Será necessário voltar o estoque, antes de remover.", B_Remover_Linha)
            Return
        End If

        Dim Dialogo_Confirmacao As Dialogo

        ' Confirmation dialog whose default button is "Não", so removal needs an explicit "Sim".
        Dialogo_Confirmacao = New Dialogo(Tela_Pai.Tela_Raiz,
                                          Tela_Pai.Tela_Em_Si,
                                          "Atenção",
                                          "Deseja realmente remover o(s) produto(s) selecionado(s)?",
                                          New String() {"Sim", "Não"},
                                          New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                          False,
                                          "Não",
                                          Tamanhos_Dialogo_Modal.Maior,,
                                          B_Remover_Linha)


        AddHandler Dialogo_Confirmacao.Dialogo_Concluido,
            Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)

                ' Any answer other than "Não" goes on to remove the items.
                If d.Botao_Selecionado = "Não" Then Exit Sub

                ' The selection is read again here, so the removed items are those selected when
                ' the user answers, which may differ from the list checked above.
                Dim Itens_Remover As New List(Of Movimento_Item_Saida)(DataGrid_Itens_Utilizados.SelectedItems.Cast(Of Movimento_Item_Saida))

                Tela_Pai.Controlador.Remover_Produtos_Servicos_OS(Itens_Remover)

                ' Enabling Save lets the user persist the removal.
                Tela_Pai.B_Gravar.IsEnabled = True

            End Sub

    End Sub

    Private Async Sub B_Baixar_Retornar_Estoque_Click(sender As Object, e As RoutedEventArgs) Handles B_Baixar_Retornar_Estoque.Click

    End Sub

    ''' <summary>
    ''' Opens a read-only detail view. A serial number takes precedence over a lot, and a row with
    ''' neither opens nothing.
    ''' </summary>
    Private Sub B_Detalhe_Item_Click(sender As Object, e As RoutedEventArgs) Handles B_Detalhe_Item.Click

        ' SelectedItem is converted implicitly, and an empty selection gives Nothing.
        Dim Linha As Movimento_Item_Saida = DataGrid_Itens_Utilizados.SelectedItem

        If Linha Is Nothing Then
            Return
        End If

        If Linha.Serie <> "" Then

            Dim Detalhe_Serie_Saida As UC_Detalhe_Prod_Serv_Serie

            Detalhe_Serie_Saida = New UC_Detalhe_Prod_Serv_Serie_Saida(Linha, B_Detalhe_Item)

            Detalhe_Serie_Saida.Somente_Leitura = True

            Modulo_Animacoes.Exibir_Tela(Detalhe_Serie_Saida, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True)

        ElseIf Linha.Lote <> "" Then

            Dim Detalhe_Lote_Saida As ProdServLoteDetail
            Detalhe_Lote_Saida = New ProdServLoteDetail(B_Detalhe_Item)
            Detalhe_Lote_Saida.Item_Atual = Linha

            Detalhe_Lote_Saida.Somente_Leitura = True


            Modulo_Animacoes.Exibir_Tela(Detalhe_Lote_Saida, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True)

        End If

    End Sub

    ''' <summary>
    ''' Enables the detail button only for rows with a lot or serial. A closed order or an empty
    ''' selection leaves the button in its previous state.
    ''' </summary>
    Public Sub DataGrid_Itens_Utilizados_SelectionChanged() Handles DataGrid_Itens_Utilizados.SelectionChanged

        If Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Fechada Then
            Exit Sub
        End If

        If DataGrid_Itens_Utilizados.SelectedItem Is Nothing Then
            Exit Sub
        End If

        Dim Linha As Movimento_Item_Saida = Nothing

        Linha = CType(DataGrid_Itens_Utilizados.SelectedItem, Movimento_Item_Saida)

        If Linha.Lote <> "" Or Linha.Serie <> "" Then

            B_Detalhe_Item.IsEnabled = True

        Else

            B_Detalhe_Item.IsEnabled = False

        End If

    End Sub

    ''' <summary>
    ''' Shared by the Edit button and the header callback. It refuses when the whole exit already
    ''' posted stock or finance, when no item is given, when permission is missing, when this item's
    ''' stock is posted, or when the order is closed, in that order. Otherwise the items controller
    ''' takes the row and focus moves to the quantity box.
    ''' </summary>
    Public Sub Editar_Produto(ByVal Linha As Movimento_Item)

        Dim Item As Movimento_Item_Saida = Nothing

        If Tela_Pai.Controlador.Linha.Efetivado_Estoque Or Tela_Pai.Controlador.Linha.Efetivado_Financeiro Then

            Exibir_Dialogo("Atenção", "Esta saida ja foi efetivada e não pode ser editada.", UC_Prod_Serv_Cabecalho.Busca_ProdServ)

            Item = Nothing

            Exit Sub

        End If

        ' Nothing stays Nothing through CType, and the next check handles it.
        Item = CType(Linha, Movimento_Item_Saida)

        If Item Is Nothing Then

            Exibir_Dialogo("Atenção", "Selecione um produto para editar.", UC_Prod_Serv_Cabecalho.Busca_ProdServ)

            Exit Sub

        End If

        If Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PRODUTOS = False Then
            Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para editar produtos.", B_Editar_Item)
            Return
        End If

        If Item.Linha_Banco_Dados.Estoque_Efetivado Then

            Exibir_Dialogo("Atenção", "Este item já teve seu estoque efetivado.", UC_Prod_Serv_Cabecalho.Busca_ProdServ)

            Exit Sub

        End If

        If Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Fechada Then
            Exibir_Dialogo("Atenção", "Essa OS já está fechada e não pode ser alterada.", Tela_Pai.B_Novo)
            Return
        End If

        ' The items controller loads the row for editing, presumably into the header fields.
        Tela_Pai.Controlador.Controlador_Itens.Edita_Linha(Item)

        ' Focus goes to the header's quantity box so the user can change the amount right away.
        _UC_Prod_Serv_Cabecalho.Qtde.Focus()

        Item = Nothing

    End Sub
#End Region

#Region "Dialogos"
    ''' <summary>
    ''' Shows a small modal dialog on the parent's screens. Focus returns to Retorno_Foco when the
    ''' dialog closes, if one is given.
    ''' </summary>
    Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As UIElement = Nothing)
        Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Titulo, Mensagem,, Tamanho_Dialogo:=Tamanhos_Dialogo_Modal.Menor, Retorno_Foco:=Retorno_Foco)
    End Sub
#End Region

    ''' <summary>
    ''' Swaps the cell template of the "Produto" column so the highlighted part follows the sort
    ''' key. Sorting by Linha_Banco_Dados.Codigo_Completo highlights the code, and any other sort on
    ''' that column highlights the name. FindResource throws if the named template is missing.
    ''' </summary>
    Private Sub DataGrid_Completo_Alterou_Ordenacao(coluna As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Itens_Utilizados.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template Then

            Dim Coluna_Template As JaltaRioControls.JaltaRioDataGridColuna_Template = CType(e.Coluna, JaltaRioControls.JaltaRioDataGridColuna_Template)

            If e.Coluna.Header = "Produto" Then

                If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Completo" Then

                    Coluna_Template.CellTemplate = CType(FindResource("Template_Produto_Destaque_Codigo"), DataTemplate)

                Else

                    Coluna_Template.CellTemplate = CType(FindResource("Template_Produto_Destaque_Nome"), DataTemplate)

                End If

            End If

        End If

    End Sub

#End Region
End Class
