' A user control that fills in one label entry and manages the grid of pending labels, which is
' kept by the enclosing Tela_Impressao_Etiquetas_Prod_Serv screen's Controlador. A product code is
' typed or picked through the advanced search. A Codigo change on Detalhe_Prod_Serv rebuilds the
' lot sub-table, filtered to that product's Ordem. A lot picked from the lot search sets the
' sub-table key, and each key change re-reads the lot's validity date into the controller's
' current Linha. The edit, delete and clear-all actions select a grid row on the controller, call
' Acha1 to locate it, and then act on it. Every handler reaches the parent screen through
' Tela_Pai, so they all expect the control to sit inside that screen in the visual tree.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls

Partial Class EmployeeSearchScreen
    Inherits UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised only through Envia_Propriedade_Alterada; bindings to Detalhe_Prod_Serv_Lote depend on
    ''' it because that property has no setter.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged with the given member name; callers pass NameOf(...) so a renamed
    ''' member keeps the notification in step.
    ''' </summary>
    Public Sub Envia_Propriedade_Alterada(ByVal Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that Terminou_Pesquisa is handled below; a fresh search screen is
    ''' assigned to it on every click of the supplier magnifier.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For, S9_Classes.Classe_Cli_For, Tela_Cli_For)

    Private _Tela_Pai As Tela_Impressao_Etiquetas_Prod_Serv

    ''' <summary>
    ''' Walks up the visual tree on first use and caches the screen it finds. A Nothing result is
    ''' not cached, so the lookup runs again on the next access.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Impressao_Etiquetas_Prod_Serv
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Impressao_Etiquetas_Prod_Serv)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property
    Private WithEvents _Detalhe_Prod_Serv As Detalhe_Prod_Serv

    ''' <summary>
    ''' Built on first access and bound to the Busca_Codigo_Prod_Serv box. Assigning it to the
    ''' WithEvents field is what attaches the PropertyChanged handler below.
    ''' </summary>
    Public ReadOnly Property Detalhe_Prod_Serv As Detalhe_Prod_Serv
        Get
            If _Detalhe_Prod_Serv Is Nothing Then
                _Detalhe_Prod_Serv = New Detalhe_Prod_Serv(Busca_Codigo_Prod_Serv, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", True)
            End If
            Return _Detalhe_Prod_Serv
        End Get
    End Property

    ''' <summary>
    ''' Starts without a filter, passing the Lote member name twice and Ordem as the member names.
    ''' It is replaced whenever the product's Codigo changes.
    ''' </summary>
    Private WithEvents _Detalhe_Prod_Serv_Lote As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of S9_Classe_Dados.Prod_Serv_Lote) = New S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of S9_Classe_Dados.Prod_Serv_Lote)(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9,
                                                                                                                                                                                                    NameOf(S9_Classe_Dados.Prod_Serv_Lote.Lote),
                                                                                                                                                                                                    NameOf(S9_Classe_Dados.Prod_Serv_Lote.Lote),
                                                                                                                                                                                                    NameOf(S9_Classe_Dados.Prod_Serv_Lote.Ordem),
                                                                                                                                                                                                    9999999999)

    Public ReadOnly Property Detalhe_Prod_Serv_Lote As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of S9_Classe_Dados.Prod_Serv_Lote)
        Get
            Return _Detalhe_Prod_Serv_Lote
        End Get
    End Property

    ''' <summary>
    ''' Reacts only to Codigo notifications from the product detail; every other property name
    ''' returns at once.
    ''' </summary>
    Private Sub _Detalhe_Prod_Serv_Valor_SalvarChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Detalhe_Prod_Serv.PropertyChanged
        If e.PropertyName <> "Codigo" Then Exit Sub

        ' With no product resolved (for example a cleared code, giving Ordem 0), the table is
        ' rebuilt unfiltered, the same as the initial field value.
        If _Detalhe_Prod_Serv Is Nothing OrElse _Detalhe_Prod_Serv.Linha_Detalhe.Ordem = 0 Then
            _Detalhe_Prod_Serv_Lote = New S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of S9_Classe_Dados.Prod_Serv_Lote)(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9,
                                                                                                                     NameOf(S9_Classe_Dados.Prod_Serv_Lote.Lote),
                                                                                                                     NameOf(S9_Classe_Dados.Prod_Serv_Lote.Lote),
                                                                                                                     NameOf(S9_Classe_Dados.Prod_Serv_Lote.Ordem),
                                                                                                                     9999999999)
        Else
            ' A resolved product limits the lots to those whose Ordem_Prod_Serv equals the
            ' product's Ordem; for example, product Ordem 42 shows only lots with Ordem_Prod_Serv
            ' 42. Because the field is WithEvents, the Valor_ChaveChanged handler moves to the new
            ' instance.
            With _Detalhe_Prod_Serv.Linha_Detalhe
                _Detalhe_Prod_Serv_Lote = New S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of S9_Classe_Dados.Prod_Serv_Lote)(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9,
                                                                                                                         NameOf(S9_Classe_Dados.Prod_Serv_Lote.Lote),
                                                                                                                         NameOf(S9_Classe_Dados.Prod_Serv_Lote.Lote),
                                                                                                                         NameOf(S9_Classe_Dados.Prod_Serv_Lote.Ordem),
                                                                                                                         9999999999,
                                                                                                                         Function(A) A.Ordem_Prod_Serv = .Ordem)
            End With
        End If
        ' The field was replaced directly, so this notification is the only way bound controls
        ' learn about the new instance.
        Envia_Propriedade_Alterada(NameOf(Detalhe_Prod_Serv_Lote))
    End Sub

    ''' <summary>
    ''' Opens the advanced product search for items, with the type selector disabled and the type
    ''' filter fixed to Produto.
    ''' </summary>
    Private Sub Busca_Codigo_Prod_Serv_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Codigo_Prod_Serv.Clicou_Lupa
        Dim _Pesquisa_ProdServ As New Tela_Busca_ProdServ_Avancada(S9_Classes.Tipo_Busca_Avancada_Prod_Serv.Item,
                                                                   True,
                                                                   "Estilo_Borda_Externa_Movimento",
                                                                   "Estilo_Expander_Busca_Movimento",
                                                                   , ,
                                                                   New UC_Texto_Adicional_Busca_Avancada_2)
        ' The cast expects the search's filter panel to be
        ' UC_ProdServ_Busca_Avancada_Filtro_Consulta_2; any other panel type throws
        ' InvalidCastException.
        CType(_Pesquisa_ProdServ.UserControl_Filtro, UC_ProdServ_Busca_Avancada_Filtro_Consulta_2).Tipo_Item.IsEnabled = False
        _Pesquisa_ProdServ.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, Me, Busca_Codigo_Prod_Serv.Text)
        _Pesquisa_ProdServ.Label_Titulo.Text = "Produtos - Consulta 2"
        _Pesquisa_ProdServ.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Prod_Serv = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Classes.Classe_ProdServ_Filtros_Avancados.Tipo_Item.Produto)
        ' Each click creates a new local search object and subscribes to it, so every search
        ' screen reports only to this handler.
        AddHandler _Pesquisa_ProdServ.Terminou_Pesquisa, AddressOf OnProdServSearchFinished
    End Sub

    ''' <summary>
    ''' Focus goes back to the code box first, so a cancelled search leaves the user there.
    ''' Otherwise the chosen code is written into the box and focus moves on to Quantidade.
    ''' </summary>
    Private Sub OnProdServSearchFinished(Cancelado As Boolean, Entidade_Selecionada As S9_Classes.Linha_Pesquisa_Avancada_Prod_Serv)
        Busca_Codigo_Prod_Serv.Focus()
        If Cancelado Then Exit Sub

        Busca_Codigo_Prod_Serv.Text = Entidade_Selecionada.Linha_Banco_Dados.Codigo
        Quantidade.Focus()
        ' If the code box holds an error message once focus has moved, focus is returned to it so
        ' the code can be corrected.
        If Not String.IsNullOrEmpty(Busca_Codigo_Prod_Serv.Mensagem_Erro) Then
            Busca_Codigo_Prod_Serv.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The up-arrow key in the code box opens the product's grid selection, handing it the
    ''' Quantidade box and the code box with the grey module style.
    ''' </summary>
    Private Sub Busca_Codigo_Prod_Serv_Seta_Cima(sender As Object, e As Seta_CimaEventArgs) Handles Busca_Codigo_Prod_Serv.Seta_Cima
        Detalhe_Prod_Serv.Busca_Grade(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, Quantidade, Busca_Codigo_Prod_Serv, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Cinza)
    End Sub

    ''' <summary>
    ''' Each click builds a new supplier search whose minimum size matches this control's current
    ''' rendered size.
    ''' </summary>
    Private Sub Busca_Codigo_Cli_For_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Codigo_Cli_For.Clicou_Lupa
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For, S9_Classes.Classe_Cli_For, Tela_Cli_For)(
                                                                "Fornecedores - Busca",
                                                                {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                "Estilo_Expander_Busca_Movimento",
                                                                "Estilo_Borda_Externa_Movimento",
                                                                NameOf(S9_Classe_Dados.Cli_For.Nome),
                                                                New CustomerSupplierSearchFilterView,
                                                                , ,
                                                                False,
                                                                False,
                                                                Ultimos_Acessados_Titulo:="Últimos Acessados",
                                                                Versao_Shop:=S9_Ambiente.Ambiente.Versao_Shop.S9_Retaguarda)

        With _Pesquisa_Fornecedor_Cliente
            ' Photo search is turned on after any template change. At the start it is on only when
            ' the initial layout is Busca_Completa_CliFor.
            AddHandler .Alterou_Template, Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
            .Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor")
            .MinHeight = Me.ActualHeight
            .MinWidth = Me.ActualWidth
            ' Only the supplier type is left on, so the results are limited to suppliers.
            .Controlador.Controlador_Filtro.Tipo_Fornecedor = True
            .Controlador.Controlador_Filtro.Tipo_Cliente = False
            .Controlador.Controlador_Filtro.Tipo_Funcionario = False
            .Controlador.Controlador_Filtro.Tipo_Comissionado = False
            .Controlador.Controlador_Filtro.Tipo_Revendedor = False
            .Controlador.Controlador_Filtro.Tipo_Outros = False
            ' Opens over the root screen with 30/25 margins, anchored to the Busca_Codigo_Cli_For
            ' box.
            .Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, Busca_Codigo_Cli_For, Busca_Codigo_Cli_For.Text, New Thickness(30, 25, 30, 25), Busca_Codigo_Cli_For, , Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro)
        End With
    End Sub

    ''' <summary>
    ''' Copies the chosen partner into the parent controller's Detalhe_Cli_For: Codigo as the key,
    ''' Ordem as the saved value and Nome as the detail. Desabilita_Buscas is set to True before the
    ''' three writes and back to False after them.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Cli_For) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        If Cancelado Then Exit Sub

        Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
        Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
        Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False
    End Sub


    ''' <summary>
    ''' While a template column is the sort column, its cell template is swapped for a highlighted
    ''' variant; for example, sorting by Prod_Serv_Nome uses Template_ProdServ_Destaque_Nome. Other
    ''' sort paths and non-template columns are left as they are. FindResource throws if a key
    ''' cannot be found.
    ''' </summary>
    Private Sub DataGrid_Etiquetas_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Etiquetas.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim _Colunas_Grid = CType(e.Coluna, JaltaRioDataGridColuna_Template)
            Select Case e.SortMemberPath
                Case NameOf(S9_Classe_Dados.Etiquetas_Pendentes.Filial_Codigo) : _Colunas_Grid.CellTemplate = FindResource("Template_Filial_Destaque_Codigo")
                Case NameOf(S9_Classe_Dados.Etiquetas_Pendentes.Filial_Nome) : _Colunas_Grid.CellTemplate = FindResource("Template_Filial_Destaque_Nome")
                Case NameOf(S9_Classe_Dados.Etiquetas_Pendentes.Prod_Serv_Codigo) : _Colunas_Grid.CellTemplate = FindResource("Template_ProdServ_Destaque_Codigo")
                Case NameOf(S9_Classe_Dados.Etiquetas_Pendentes.Prod_Serv_Nome) : _Colunas_Grid.CellTemplate = FindResource("Template_ProdServ_Destaque_Nome")
                Case NameOf(S9_Classe_Dados.Etiquetas_Pendentes.Tamanho_Codigo) : _Colunas_Grid.CellTemplate = FindResource("Template_Tamanho_Destaque_Codigo")
                Case NameOf(S9_Classe_Dados.Etiquetas_Pendentes.Tamanho_Nome) : _Colunas_Grid.CellTemplate = FindResource("Template_Tamanho_Destaque_Nome")
                Case NameOf(S9_Classe_Dados.Etiquetas_Pendentes.Cor_Codigo) : _Colunas_Grid.CellTemplate = FindResource("Template_Cor_Destaque_Codigo")
                Case NameOf(S9_Classe_Dados.Etiquetas_Pendentes.Cor_Nome) : _Colunas_Grid.CellTemplate = FindResource("Template_Cor_Destaque_Nome")
                Case NameOf(S9_Classe_Dados.Etiquetas_Pendentes.Cli_For_Codigo) : _Colunas_Grid.CellTemplate = FindResource("Template_Cli_For_Destaque_Codigo")
                Case NameOf(S9_Classe_Dados.Etiquetas_Pendentes.Cli_For_Nome) : _Colunas_Grid.CellTemplate = FindResource("Template_Cli_For_Destaque_Nome")
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Loads exactly one selected grid row back into the entry fields; a selection of zero rows or
    ''' more than one shows a dialog and stops.
    ''' </summary>
    Private Sub B_Editar_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar.Click
        Try
            If DataGrid_Etiquetas.SelectedItems.Count = 0 Then
                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                          "Atenção",
                                          "Selecione um item na lista.",
                                          Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,
                                          , B_Editar)
                Exit Sub
            End If

            If DataGrid_Etiquetas.SelectedItems.Count > 1 Then
                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                          "Atenção",
                                          "Selecione apenas um item para editar.",
                                          Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,
                                          , B_Editar)
                Exit Sub
            End If
            ' The row becomes the controller's Item_Selecionado before Acha1. The fields are
            ' filled only if, afterwards, the controller's Linha has a positive Ordem equal to the
            ' row's Ordem.
            Dim _Linha As S9_Classes.Etiquetas_Pendentes_Grid = DataGrid_Etiquetas.SelectedItem
            Tela_Pai.Controlador.Item_Selecionado = _Linha
            Tela_Pai.Controlador.Acha1()

            If Tela_Pai.Controlador.Linha.Ordem > 0 AndAlso Tela_Pai.Controlador.Linha.Ordem = Tela_Pai.Controlador.Item_Selecionado.Ordem Then
                ' Builds the full code from the product code plus three-digit size and colour
                ' codes. For example, "1234" with size 5 and colour 12 gives "1234" & "005" &
                ' "012" = "1234005012". Right keeps only the last three digits, so a value of 1234
                ' would become "234".
                Dim _Codigo As String = Tela_Pai.Controlador.Item_Selecionado.Prod_Serv_Codigo
                If Tela_Pai.Controlador.Item_Selecionado.Cor_Codigo > 0 AndAlso Tela_Pai.Controlador.Item_Selecionado.Tamanho_Codigo Then
                    _Codigo &= Right("000" & Tela_Pai.Controlador.Item_Selecionado.Tamanho_Codigo, 3) & Right("000" & Tela_Pai.Controlador.Item_Selecionado.Cor_Codigo, 3)
                End If
                ' The product code is set before the lot key. If this assignment raises a Codigo
                ' notification, the lot table is rebuilt first, and the key below lands on the new
                ' instance.
                Me.Detalhe_Prod_Serv.Codigo = _Codigo

                ' Setting the lot key fires Valor_ChaveChanged when the key changes, which
                ' refreshes the validity date through Preenche_Data_Validade.
                Me.Detalhe_Prod_Serv_Lote.Valor_Chave = Tela_Pai.Controlador.Item_Selecionado.Lote
            End If


        Catch _Erro As Exception
            ' Any failure in the steps above is shown as its message, anchored on B_Editar.
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", _Erro.Message, , , , , , , B_Editar)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every selected row. The selection is copied into a list first, because deleting
    ''' through the controller may change SelectedItems during the loop.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        Try
            If DataGrid_Etiquetas.SelectedItems.Count = 0 Then
                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Selecione ao menos um item para remover.", , , , , , , B_Apagar)
                Exit Sub
            End If

            Dim _Lista_Excluir As New List(Of S9_Classes.Etiquetas_Pendentes_Grid)(DataGrid_Etiquetas.SelectedItems.Cast(Of S9_Classes.Etiquetas_Pendentes_Grid))

            ' For each row: select it, locate it with Acha1, delete it, then call Nova_Linha
            ' before the next row. An exception stops the loop, so rows already handled stay
            ' deleted and the remaining rows are kept.
            For Each _Linha In _Lista_Excluir
                Tela_Pai.Controlador.Item_Selecionado = _Linha
                Tela_Pai.Controlador.Acha1()
                Tela_Pai.Controlador.Apagar_Linha()
                Tela_Pai.Controlador.Nova_Linha()
            Next
        Catch _Erro As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", _Erro.Message, , , , , , , B_Apagar)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Only asks for confirmation, with "Não" as the default button. The list is cleared later, in
    ''' OnClearAllConfirmed, once the dialog completes.
    ''' </summary>
    Private Sub B_Apagar_Todas_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Todas.Click
        Try

            Dim _Dialogo = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Em_Si,
                                                    "Atenção",
                                                    "Deseja realmente remover todas as etiquetas do grid?",
                                                    {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                    False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio)

            AddHandler _Dialogo.Dialogo_Concluido, AddressOf OnClearAllConfirmed


        Catch _Erro As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", _Erro.Message, , , , , , , B_Apagar_Todas)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Re-reads the validity date from the database for the current product and lot key.
    ''' </summary>
    Private Async Sub B_Atualizar_Click() Handles B_Atualizar.Click
        Preenche_Data_Validade()
    End Sub


    ''' <summary>
    ''' WithEvents so that its Adiciona_Filtro and Selecionou_Entidade events are handled; a new
    ''' screen is assigned on each click of the lot magnifier.
    ''' </summary>
    Private WithEvents _Tela_Pesquisa_Lote As S9_Utilitarios_Dados.Tela_Busca_Basicos(Of S9_Classe_Dados.View_Prod_Serv_Lotes, S9_Classe_Dados.View_Prod_Serv_Lotes)

    ''' <summary>
    ''' Kept in a field so that Adiciona_Filtro can read the panel's stock-only checkbox after the
    ''' search has opened.
    ''' </summary>
    Dim _UC_Filtro_Busca As UC_Detalhe_Prod_Serv_Lote_Filtro_Busca

    ''' <summary>
    ''' Opens the lot search only after a product is resolved. Otherwise it flags the product box
    ''' and shows a dialog that calls FocusProdServCode when it finishes.
    ''' </summary>
    Private Sub Informa_Lote_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Informa_Lote.Clicou_Lupa
        If Detalhe_Prod_Serv.Linha_Detalhe.Ordem = 0 Then
            Busca_Codigo_Prod_Serv.Mensagem_Erro = "O campo 'Produto' deve ser preenchido."
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "O campo 'Produto' deve ser preenchido.", , , , , , , , AddressOf FocusProdServCode)
            Exit Sub
        End If
        ' The lot, manufacture-date and validity-date columns are read-only and sortable by their
        ' own members.
        Dim _Coluna_Lote As New JaltaRioControls.JaltaRioDataGridColuna_Texto With
            {
                .IsReadOnly = True,
                .Header = "Lote",
                .MinWidth = 100,
                .Binding = New System.Windows.Data.Binding(NameOf(S9_Classe_Dados.View_Prod_Serv_Lotes.Lote)),
                .ClipboardContentBinding = New System.Windows.Data.Binding(NameOf(S9_Classe_Dados.View_Prod_Serv_Lotes.Lote)),
                .CanUserSort = True,
                .SortMemberPath = NameOf(S9_Classe_Dados.View_Prod_Serv_Lotes.Lote)}

        Dim _Coluna_Data_Fabricacao As New JaltaRioControls.JaltaRioDataGridColuna_DataHora With
            {
                .IsReadOnly = True,
                .Header = "Fabricação",
                .MinWidth = 80,
                .Binding = New System.Windows.Data.Binding(NameOf(S9_Classe_Dados.View_Prod_Serv_Lotes.Data_Fabricacao)),
                .ClipboardContentBinding = New System.Windows.Data.Binding(NameOf(S9_Classe_Dados.View_Prod_Serv_Lotes.Data_Fabricacao)),
                .CanUserSort = True,
                .SortMemberPath = NameOf(S9_Classe_Dados.View_Prod_Serv_Lotes.Data_Fabricacao)}

        Dim _Coluna_Data_Validade As New JaltaRioControls.JaltaRioDataGridColuna_DataHora With
            {
                .IsReadOnly = True,
                .Header = "Validade",
                .MinWidth = 80,
                .Binding = New System.Windows.Data.Binding(NameOf(S9_Classe_Dados.View_Prod_Serv_Lotes.Data_Validade)),
                .ClipboardContentBinding = New System.Windows.Data.Binding(NameOf(S9_Classe_Dados.View_Prod_Serv_Lotes.Data_Validade)),
                .CanUserSort = True,
                .SortMemberPath = NameOf(S9_Classe_Dados.View_Prod_Serv_Lotes.Data_Validade)}

        ' The Ordem is copied into a local, so the filter lambda keeps the product in force at
        ' open time, even if the product changes later.
        Dim _Ordem_Prod_Serv As Integer = Me.Detalhe_Prod_Serv.Linha_Detalhe.Ordem

        _UC_Filtro_Busca = New UC_Detalhe_Prod_Serv_Lote_Filtro_Busca
        ' The initial filter limits the lots to this product in the current branch (Filial_Atual's
        ' Ordem). The search starts from the text already in Informa_Lote.
        _Tela_Pesquisa_Lote = New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of S9_Classe_Dados.View_Prod_Serv_Lotes, S9_Classe_Dados.View_Prod_Serv_Lotes)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                    "Lotes - Busca",
                    Busca_Codigo_Prod_Serv:=B_Atualizar,
                    Texto_Busca:=Informa_Lote.Text,
                    Filtro_Inicial:=Function(F) F.Ordem_Prod_Serv = _Ordem_Prod_Serv And F.Ordem_Filial = CType(S9_Ambiente.Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem,
                    Detalhe_da_Busca:=NameOf(S9_Classe_Dados.Prod_Serv_Lote.Lote),
                    Valor_Padrao_Filtros:={NameOf(S9_Classe_Dados.Prod_Serv_Lote.Lote),
                                  NameOf(S9_Classe_Dados.Prod_Serv_Lote.Data_Fabricacao),
                                  NameOf(S9_Classe_Dados.Prod_Serv_Lote.Data_Validade),
                                  NameOf(S9_Classe_Dados.Prod_Serv_Lote.Ordem),
                                  NameOf(S9_Classe_Dados.Prod_Serv_Lote.Quantidade)},
                    Detalhe_da_Bsuca_Tam:=New Thickness(60, 40, 360, 40),
                    Controle_Busca:=Informa_Lote,
                    Grid_Colunas:={_Coluna_Lote, _Coluna_Data_Fabricacao, _Coluna_Data_Validade},
                    Versao_Selecionada:=S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Cinza,
                    Tipo_Filtro_Inicial_Padrao:=S9_Classe_Dados.S9DbContext.Modelo_Base.Geral,
                    UC_Filtro_Consulta:=_UC_Filtro_Busca)
        ' Set after construction, once Lista_Cadastrados exists on the new screen.
        _Tela_Pesquisa_Lote.Lista_Cadastrados.Nao_Mostrar_Limpar_Layout_Disponivel = True
    End Sub

    ''' <summary>
    ''' Used as the closing callback of the missing-product dialog, so focus returns to the product
    ''' code box.
    ''' </summary>
    Private Sub FocusProdServCode()
        Busca_Codigo_Prod_Serv.Focus()
    End Sub

    ''' <summary>
    ''' When the stock-only box is checked, only lots with Quantidade above zero are listed.
    ''' Unchecked or indeterminate leaves e.Filtro unchanged.
    ''' </summary>
    Private Sub _Tela_Pesquisa_Adiciona_Filtro(e As S9_Utilitarios_Dados.Tela_Busca_Basica_Adiciona_FiltroEventArgs(Of S9_Classe_Dados.View_Prod_Serv_Lotes)) Handles _Tela_Pesquisa_Lote.Adiciona_Filtro
        If _UC_Filtro_Busca.CheckBox_Somente_Com_Estoque.IsChecked Then
            e.Filtro = Function(L) L.Quantidade > 0
        End If
    End Sub

    ''' <summary>
    ''' Returns on a Nothing or empty list; only the first selected lot is used.
    ''' </summary>
    Private Sub _Tela_Pesquisa_Lote_Selecionou_Entidade(Entidades_Selecionada As List(Of S9_Classe_Dados.View_Prod_Serv_Lotes)) Handles _Tela_Pesquisa_Lote.Selecionou_Entidade
        If Entidades_Selecionada Is Nothing Then Exit Sub
        If Entidades_Selecionada.Count = 0 Then Exit Sub
        Dim _Entidade = Entidades_Selecionada.FirstOrDefault
        If _Entidade Is Nothing Then Exit Sub

        ' The lot goes to the controller's line and then to the sub-table. Valor_Salvar is set
        ' before Valor_Chave, so the save value is already in place when the key change triggers
        ' the database refresh.
        Tela_Pai.Controlador.Linha.Lote = _Entidade.Lote

        Me.Detalhe_Prod_Serv_Lote.Valor_Salvar = _Entidade.Ordem
        Me.Detalhe_Prod_Serv_Lote.Valor_Chave = _Entidade.Lote
        ' The selected row's own validity date is written last, so it is the value that stays
        ' after the refresh triggered by the key.
        Tela_Pai.Controlador.Linha.Data_Validade_Lote = _Entidade.Data_Validade
    End Sub

    ''' <summary>
    ''' Opens a context for each call and reads the first Prod_Serv_Lote validity date matching the
    ''' current product Ordem and lot key. No matching row and a row with no date both give a
    ''' Nullable with no value, and both clear Data_Validade_Lote.
    ''' </summary>
    Private Sub Preenche_Data_Validade()
        Using _Contexto = S9_Classe_Dados.S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            ' The key is copied into a local so the query compares against a plain value rather
            ' than a property chain.
            Dim _Lote As String = Me.Detalhe_Prod_Serv_Lote.Valor_Chave
            Dim Bloco1 = (From P In _Contexto.Set(Of S9_Classe_Dados.Prod_Serv_Lote)()
                          Where P.Ordem_Prod_Serv = Me.Detalhe_Prod_Serv.Linha_Detalhe.Ordem AndAlso P.Lote = _Lote
                          Select P.Data_Validade).FirstOrDefault
            If Not Bloco1.HasValue Then
                Tela_Pai.Controlador.Linha.Data_Validade_Lote = Nothing
            Else
                Tela_Pai.Controlador.Linha.Data_Validade_Lote = Bloco1
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Every key change on the current lot table refreshes the validity date. Because the field is
    ''' WithEvents, the handler follows each replacement instance.
    ''' </summary>
    Private Sub _Detalhe_Prod_Serv_Lote_Valor_ChaveChanged() Handles _Detalhe_Prod_Serv_Lote.Valor_ChaveChanged
        Preenche_Data_Validade()
    End Sub

    ''' <summary>
    ''' Only the "Sim" button clears the controller's whole list and shows a confirmation; any other
    ''' choice leaves the grid unchanged.
    ''' </summary>
    Private Sub OnClearAllConfirmed(D As S9_Funcoes.Dialogo, ev As S9_Funcoes.Dialogo_Concluido_EventArgs)
        If D.Botao_Selecionado = "Sim" Then
            Tela_Pai.Controlador.Apagar_Lista()
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                      "Atenção",
                                      "Todas as etiquetas desse funcionário foram apagadas.")
        End If
    End Sub
End Class
