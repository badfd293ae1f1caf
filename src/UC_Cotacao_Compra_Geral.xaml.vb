' Implements the general tab of a purchase quote screen, where products are found and placed into
' the quote held by the parent screen's controller. A product can be found by typing its code,
' through an advanced search window, or through a grid window that picks a color and size
' variation. Each path ends in Controlador_Cotacao.Adiciona_Produto. The products grid lets the
' user pull one line back for editing or remove lines after confirming. Shared flags stop
' overlapping lookups and skip a lost-focus lookup right after a dialog or window takes focus.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports S9_Ambiente
Imports JaltaRioControls
Public Class PurchaseQuoteControl
    ''' <summary>
    ''' Every handler reaches the controller, the dialog host windows, the dirty checker and the
    ''' save button through this parent, so it must be assigned before the control receives any
    ''' event.
    ''' </summary>
    Public Property Tela_Pai As Tela_Cotacao_Compra

    ''' <summary>
    ''' Declared WithEvents so Terminou_Pesquisa stays bound to whichever search window
    ''' Produto_Clicou_Lupa created most recently.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_ProdServ_Avancada
    ''' <summary>
    ''' One-shot flag that is set when a dialog or window is about to take focus from Produto_Busca.
    ''' The next LostFocus clears it and skips the lookup, so the same incomplete code is not
    ''' searched again.
    ''' </summary>
    Private _Desabilitar_Lost_Focus As Boolean

#Region "Variáveis"
    ''' <summary>
    ''' Re-entrancy guard for Buscar_Produto. It is cleared at the end of Buscar_Produto and also by
    ''' the grid window callbacks.
    ''' </summary>
    Private _Buscando_Prod_Serv As Boolean = False
    Public Property Prod_Serv As Funcoes_Util_Dados.Retorno_Encontra_Produto
    ''' <summary>
    ''' Set True when a lookup reports an incomplete grid code. It is reset to False at the start of
    ''' each lookup and after a successful add.
    ''' </summary>
    Private _Controle_Produto_Grade As Boolean = False
#End Region

    Private Sub UC_Cotacao_Compra_Geral_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Both branches set the quantity to 0, so every Loaded resets it, whether or not it is the
        ' first. The static flag only records that a first load happened.
        Static carregado As Boolean = False
        If carregado Then
            Text_Qtde.Text = 0
            Exit Sub
        End If
        carregado = True
        Text_Qtde.Text = 0
    End Sub

#Region "Adicionar Item"
    ''' <summary>
    ''' Moving focus to the button raises LostFocus on Produto_Busca, which runs Buscar_Produto on
    ''' the typed text before the add is attempted.
    ''' </summary>
    Private Sub Button_Adicionar_Item_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adicionar_Item.Click
        'Para perder o foco do controle
        Button_Adicionar_Item.Focus()

        ' Clears earlier field errors so that only the result of this attempt is shown.
        Funcoes.Limpa_Mensagens_Erro(Me)

        Try
            ' A duplicate product is refused, and the warning dialog returns focus to the product
            ' field.
            If Tela_Pai.Controlador_Cotacao.Ja_Adicionou_Produto Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Este produto já está na lista.",,,,, Tamanhos_Dialogo_Modal.Pequeno,, Produto_Busca)
            Else
                Tela_Pai.Controlador_Cotacao.Adiciona_Prod_Serv()
                Tela_Pai.Seta_Foco_Produto()
                ' Resets the grid flag after a successful add.
                _Controle_Produto_Grade = False
            End If
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' The validation exception names the empty field. That name decides which field shows
            ' the message and receives focus once the dialog closes. Unknown names fall back to
            ' the button.
            Dim controle As Control
            Select Case ex.Nome_Campo
                Case "Produto"
                    controle = Produto_Busca
                    Produto_Busca.Mensagem_Erro = ex.Message
                Case "Quantidade"
                    controle = Text_Qtde
                    Text_Qtde.Mensagem_Erro = ex.Message
                Case Else
                    controle = Button_Adicionar_Item
            End Select
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message,,,,, Tamanhos_Dialogo_Modal.Pequeno,, controle)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message,,,,, Tamanhos_Dialogo_Modal.Pequeno,, Button_Adicionar_Item)
        End Try
    End Sub
#End Region

#Region "Editar"
    Private Sub Produto_Clicou_Lupa() Handles Produto_Busca.Clicou_Lupa
        ' A new search window is built on every click, so filter settings from an earlier search
        ' never carry over.
        _Pesquisa_Prod_Serv = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Prod_Modal, True, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", "Cotação de Compra", True, New UC_Texto_Adicional_Busca_Avancada_2, False)
        'Este controle estará disponível apenas depois que migrar a classe pesquisa 
        _Pesquisa_Prod_Serv.UC_Botoes_Adicionais.Visibility = Visibility.Collapsed

        'ALTERAÇÃO DO FILTRO
        '-------------------
        'Limpar filtro antes de usá-lo
        _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro.Limpar_Propriedades()

        'Apenas Produto
        _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Prod_Serv = Ex_Enumeradores.Ler_Codigo(Classe_ProdServ_Filtros_Avancados.Tipo_Item.Somente_Produto)
        ' Locks the item-type choice so the user cannot widen the search beyond products.
        ' DirectCast throws if the filter control is of another type.
        DirectCast(_Pesquisa_Prod_Serv.UserControl_Filtro, UC_ProdServ_Busca_Avancada_Filtro_Consulta_2).Tipo_Item.IsEnabled = False
        'Altera o tamanho da tela de busca
        _Pesquisa_Prod_Serv.MinHeight = 432
        _Pesquisa_Prod_Serv.MinWidth = 800

        'Ajusta os tipos de produtos filtrados
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada
            'Tipos de Produto
            .Tipo_Edicao = False
            .Tipo_Normal = True
            .Tipo_Lote = True
            .Tipo_Serie = True
            .Tipo_Servico = False
            .Tipo_Grade = True

            'Quantidade de itens
            .Quantidade_Exibicao = Classe_ProdServ_Filtros_Avancados.Quantidades_Exibicao.item_20
        End With
        ' The typed text seeds the search, and the window opens with a 60-unit margin on every
        ' side.
        _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Qtde, Produto_Busca.Text, New Thickness(60, 60, 60, 60), Produto_Busca,,,, 0)
    End Sub

    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa
        ' Cancel and an empty selection both leave the quote unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        Try
            ' The product is looked up again by the selected row's code to get the full record,
            ' including color, size and the decimal places for quantity and price, before it is
            ' added.
            Prod_Serv = Tela_Pai.Controlador_Cotacao.Controlador_Cotacao_Prod_Serv.Pesquisa_Produto(Entidade_Selecionada.Linha_Banco_Dados.Codigo)
            Tela_Pai.Controlador_Cotacao.Adiciona_Produto(Prod_Serv.Ordem,
                                                          Prod_Serv.Codigo,
                                                          Prod_Serv.Nome,
                                                          Prod_Serv.Ordem_Cor,
                                                          Prod_Serv.Cor,
                                                          Prod_Serv.Nome_Cor,
                                                          Prod_Serv.Ordem_Tamanho,
                                                          Prod_Serv.Tamanho,
                                                          Prod_Serv.Nome_Tamanho,, Prod_Serv.Qtde_Fracionada_Casas_Decimais, Prod_Serv.Preco_Fracionado_Casas_Decimais)
        Catch ex As Excecoes.Movimento.Codigo_Incompleto_Grade
            Produto_Busca.Mensagem_Atencao = ex.Message
            ' The warning dialog will take focus from Produto_Busca, so the next lost-focus lookup
            ' is skipped. Unlike the up-arrow path, this path does not open the grid window.
            _Desabilitar_Lost_Focus = True
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message,,,,, Tamanhos_Dialogo_Modal.Pequeno,, Produto_Busca)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message,,,,, Tamanhos_Dialogo_Modal.Pequeno,, Produto_Busca)
        End Try
    End Sub
#End Region

#Region "Button de Remoção"
    Private Sub B_Editar_Produtos_Click() Handles B_Editar_Produtos.Click

        ' Editing needs exactly one selected row. Zero rows and several rows each get their own
        ' warning.
        If DataGrid_Produtos.SelectedItems.Count <= 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos um produto para editar.",,,,, Tamanhos_Dialogo_Modal.Pequeno,, B_Editar_Produtos)
        ElseIf DataGrid_Produtos.SelectedItems.Count > 1 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione apenas um produto para editar.",,,,, Tamanhos_Dialogo_Modal.Pequeno,, B_Editar_Produtos)
        Else
            ' Each selected item is cast to the view type. A row of another type throws here.
            Dim Lista = New List(Of View_Movimento_Cotacao_Compra_Prod_Serv)(From Linha As View_Movimento_Cotacao_Compra_Prod_Serv In DataGrid_Produtos.SelectedItems)

            ' Opens a fresh editing line, copies the selected row into it and removes the row from
            ' the list. The item then sits in the edit area and has to be added again to return to
            ' the grid.
            Tela_Pai.Controlador_Cotacao.Controlador_Cotacao_Prod_Serv.Nova_Linha()
            Objetos.Transfere_Dados(Lista.Item(0), Tela_Pai.Controlador_Cotacao.Controlador_Cotacao_Prod_Serv.Linha)
            Tela_Pai.Controlador_Cotacao.Controlador_Cotacao_Prod_Serv.Lista.Remove(Lista.Item(0))
        End If
    End Sub

    Private Sub B_Remover_Linha_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Linha.Click
        'Inicio do dirty
        Tela_Pai.DChecker.Start()
        If DataGrid_Produtos.SelectedItems.Count <= 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos um produto para remover.",,,,, Tamanhos_Dialogo_Modal.Pequeno,, B_Remover_Linha)
        Else
            ' The default button is "Não". Inside the handler, any selected button other than
            ' "Não" goes ahead with the removal.
            Dim dialogoRemover As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover o(s) produto(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não", Tamanhos_Dialogo_Modal.Pequeno, , B_Remover_Linha)
            AddHandler dialogoRemover.Dialogo_Concluido,
                Sub(d, args)
                    If d.Botao_Selecionado <> "Não" Then
                        ' The selection is read again when the dialog completes, not when it
                        ' opened, so rows selected in between are also removed.
                        Dim lista = New List(Of View_Movimento_Cotacao_Compra_Prod_Serv)(From Linha As View_Movimento_Cotacao_Compra_Prod_Serv In DataGrid_Produtos.SelectedItems)
                        Tela_Pai.Controlador_Cotacao.Remover_Prododuto(lista)
                        Tela_Pai.DChecker.IsDirty = True
                        Tela_Pai.B_Gravar.IsEnabled = True
                    End If
                End Sub
        End If

    End Sub
#End Region

#Region "Buscar Produto"
    ''' <summary>
    ''' Enter in either the product or the quantity field acts as the add button. Handled stops the
    ''' key from being processed further.
    ''' </summary>
    Private Sub Produto_Busca_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Produto_Busca.KeyDown, Text_Qtde.KeyDown
        If e.Key = Input.Key.Return Then
            e.Handled = True
            Button_Adicionar_Item_Click(sender, e)
        End If
    End Sub

    Private Sub Produto_Busca_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Produto_Busca.LostFocus
        ' Skips exactly one lookup after a dialog or window has taken focus, then re-arms.
        If _Desabilitar_Lost_Focus Then
            _Desabilitar_Lost_Focus = False
            Exit Sub
        End If

        Buscar_Produto()
    End Sub

    ''' <summary>
    ''' Esperando_Grade is True only on the up-arrow path. In that case an incomplete grid code
    ''' opens the grid picker instead of a warning dialog.
    ''' </summary>
    Private Sub Buscar_Produto(Optional Esperando_Grade As Boolean = False)
        'Se já estiver buscando, para de verificar
        If _Buscando_Prod_Serv Then
            Exit Sub
        End If
        _Buscando_Prod_Serv = True


        Try
            _Controle_Produto_Grade = False
            Prod_Serv = Tela_Pai.Controlador_Cotacao.Controlador_Cotacao_Prod_Serv.Pesquisa_Produto(Produto_Busca.Text)
            ' A Tipo of "V" clears the field without adding anything.
            If Prod_Serv.Tipo = "V" Then
                _Buscando_Prod_Serv = False
                Produto_Busca.Text = ""
            Else
                Tela_Pai.Controlador_Cotacao.Adiciona_Produto(Prod_Serv.Ordem,
                                                              Prod_Serv.Codigo,
                                                              Prod_Serv.Nome,
                                                              Prod_Serv.Ordem_Cor,
                                                              Prod_Serv.Cor,
                                                              Prod_Serv.Nome_Cor,
                                                              Prod_Serv.Ordem_Tamanho,
                                                              Prod_Serv.Tamanho,
                                                              Prod_Serv.Nome_Tamanho,, Prod_Serv.Qtde_Fracionada_Casas_Decimais, Prod_Serv.Preco_Fracionado_Casas_Decimais)

            End If

        Catch ex As Excecoes.Movimento.Codigo_Incompleto_Grade
            Produto_Busca.Mensagem_Atencao = ex.Message
            ' Records that the typed code names a grid product that lacks its color or size part.
            _Controle_Produto_Grade = True
            If Esperando_Grade Then
                ' The grid window is about to take focus, so its LostFocus must not start another
                ' lookup.
                _Desabilitar_Lost_Focus = True
                Tela_Grade()
            Else
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message,,,,, Tamanhos_Dialogo_Modal.Pequeno,, Produto_Busca)
            End If
        Catch ex As Excecoes.Movimento.Codigo_Incompleto_Edicao
            ' Edition products are refused with a fixed message instead of the exception text.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Cotação de compra não permite produtos do tipo edição.",,,,, Tamanhos_Dialogo_Modal.Pequeno,, Produto_Busca)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message,,,,, Tamanhos_Dialogo_Modal.Pequeno,, Produto_Busca)
        End Try

        ' The guard is released on every path, including after a caught exception.
        _Buscando_Prod_Serv = False
    End Sub

#Region "Tela Grade"
    Private Sub Tela_Grade()
        ' Opens the color and size picker for the typed code. Selection and closing are both
        ' handled through events.
        Dim _Tela_Busca_Grade As New Tela_Busca_Produtos_Grade(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Qtde, Produto_Busca.Text, Produto_Busca, Ambiente.Estilo_Borda_Fundo_Modulos.Movimentos)
        AddHandler _Tela_Busca_Grade.Selecionou_Grade,
        Sub(View As View_Prod_Serv_Grade)
            If View IsNot Nothing Then
                ' The description comes from the parent product, because the picked view holds
                ' only the variation data.
                Dim _Descricao As String = _Tela_Busca_Grade._Controlador.Produto_Pai.Nome
                ' Passes fixed values 0 and 2 in the positions where the other add calls pass the
                ' quantity and price decimal places.
                Tela_Pai.Controlador_Cotacao.Adiciona_Produto(View.Ordem_Prod_Serv, View.Codigo, _Descricao, View.Ordem_Cor, View.Codigo_Cor, View.Nome_Cor, View.Ordem_Tamanho, View.Codigo_Tamanho, View.Nome_Tamanho,, 0, 2)
            End If
            _Buscando_Prod_Serv = False
        End Sub

        ' Closing the window shows a "nothing added" notice and releases the lookup guard.
        AddHandler _Tela_Busca_Grade.Fechou_Janela,
        Sub()
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Nenhum produto adicionado",,,,, Tamanhos_Dialogo_Modal.Pequeno,, Produto_Busca)
            _Buscando_Prod_Serv = False
        End Sub
    End Sub
#End Region
#End Region

#Region "Seta pra cima(Remover um item)"

    Private Sub Produto_Busca_Seta_Cima1(ByVal sender As Object, e As Seta_CimaEventArgs) Handles Produto_Busca.Seta_Cima
        'Tenho que impedir a propagação desse evento, para não adicionar item na lista
        e.Handled = True
        Buscar_Produto(True)
    End Sub

#End Region

    Private Sub DataGrid_Produtos_Alterou_Ordenacao(coluna As Object, ByVal e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Produtos.Alterou_Ordenacao
        ' Only template columns are adjusted. Other column kinds keep their cell template.
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            'Se colocar em ordem crescente/decrescente, então tenho que extender a cédula do DataGrid
            Dim colDatagrid = CType(e.Coluna, JaltaRioDataGridColuna_Template)

            ' Each of the Produto, Tamanho and Cor columns switches to a template that highlights
            ' the field being sorted. For example, sorting Produto by "Prod_Serv_Codigo" selects
            ' Template_Produto_Destaque_Codigo, and any other sort path selects the Nome template.
            ' FindResource throws if a key is missing.
            If e.Coluna.Header = "Produto" Then
                If e.SortMemberPath = "Prod_Serv_Codigo" Then
                    colDatagrid.CellTemplate = FindResource("Template_Produto_Destaque_Codigo")
                Else
                    colDatagrid.CellTemplate = FindResource("Template_Produto_Destaque_Nome")
                End If
            ElseIf e.Coluna.Header = "Tamanho" Then
                If e.SortMemberPath = "Tamanhos_Codigo" Then
                    colDatagrid.CellTemplate = FindResource("Template_Tamanho_Destaque_Codigo")
                Else
                    colDatagrid.CellTemplate = FindResource("Template_Tamanho_Destaque_Nome")
                End If
            ElseIf e.Coluna.Header = "Cor" Then
                If e.SortMemberPath = "Cores_Codigo" Then
                    colDatagrid.CellTemplate = FindResource("Template_Cor_Destaque_Codigo")
                Else
                    colDatagrid.CellTemplate = FindResource("Template_Cor_Destaque_Nome")
                End If
            End If

        End If
    End Sub
End Class
