' Lets the user build the product list that a parent screen's selection controller keeps, by
' adding and removing products. Adding opens a multi-select product search restricted to
' non-service product types. Its completion callback skips any product whose Ordem is already in
' the list, reports all skipped names in one dialog, and appends the rest. Removing asks for
' confirmation and passes the selected grid rows to the parent controller. Tela_Pai must be
' assigned before either button is clicked, because both handlers dereference it.
Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports System.Data.Linq.SqlClient
Imports System.Data.SqlClient
Imports System.Windows.Markup
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports Xceed.Wpf.DataGrid
Imports JaltaRio_Funcoes
Imports S9_Sync_Classes

Partial Public Class UC_MalaDireta_Email_Selecao_Produtos
    Inherits UserControl

    Private _Tela_Pai As Tela_MalaDireta_Email_Selecao

    Private Tempo As Decimal = 100I
    ''' <summary>
    ''' Set back to False when a product search finishes, whether it was cancelled or not.
    ''' </summary>
    Private _Buscando_Codigo As Boolean
    ''' <summary>
    ''' Each click on the add button creates a new search screen and stores it here, replacing the
    ''' previous reference.
    ''' </summary>
    Private WithEvents _Pesquisa_Produtos As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Public Property Tela_Pai As Tela_MalaDireta_Email_Selecao
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_MalaDireta_Email_Selecao)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub B_Adicionar_Produto_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Produto.Click
        ' The three strings name the simple, medium and complete product search configurations.
        ' The screen sorts by Nome and uses a Classe_ProdServ built with both flags False.
        _Pesquisa_Produtos = New Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Prod_Serv, S9_Classe_Dados.Prod_Serv_Busca, S9_Classes.Classe_ProdServ, Tela_ProdServ)(
            "Produtos - Busca",
              {
                  "Busca_Simples_ProdServ",
                  "Busca_Media_ProdServ",
                  "Busca_Completa_ProdServ"
              }, "", "", "Nome", New Tela_ProdServ_Busca_Filtro(), Nothing, Nothing, True, False, New UC_ProdServ_Filtro_Texto_Adicional(), "", "Últimos Acessados", Nothing, True, Nothing, False,
              S9_Ambiente.Ambiente.Versao_Shop.Normal, New S9_Classes.Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)

        ' The filter is cleared first so that the type flags set next are the only settings in
        ' effect. Services are excluded and paging is set to 3 records.
        With _Pesquisa_Produtos.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Serie = True
            .Tipo_Normal = True
            .Tipo_Lote = True
            .Tipo_Grade = True
            .Tipo_Edicao = True
            .Tipo_Servico = False
            .Registros_Pagina = 3
        End With ' Controlador.Controlador_Filtro

        ' The screen starts fully transparent. Abrir_Selecao attaches it to the parent's root and
        ' current screens with the add button as the related control, and then Exibir displays it.
        _Pesquisa_Produtos.Opacity = 0
        _Pesquisa_Produtos.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, B_Adicionar_Produto, "", Nothing, B_Adicionar_Produto, True, True, True, True, True)
        _Pesquisa_Produtos.Exibir(100, 0, Nothing, True)

        ' A new lambda is attached to each newly created search instance, so it runs once for that
        ' search's result.
        AddHandler _Pesquisa_Produtos.Terminou_Pesquisa_Selecao_Multipla, Sub(Cancelado As Boolean, Entidades_Selecionadas As List(Of Prod_Serv_Busca))
                                                                              _Buscando_Codigo = False
                                                                              ' A cancelled search or a missing result leaves the
                                                                              ' list unchanged.
                                                                              If Cancelado Or Entidades_Selecionadas Is Nothing Then Return

                                                                              Dim lista_aux As New ObservableCollection(Of Prod_Serv_Busca)
                                                                              ' This snapshot of the current list is what each
                                                                              ' selected product is checked against.
                                                                              Dim lista As New List(Of Prod_Serv_Busca)(Tela_Pai.Controlador_MalaDireta_Selecao.Controlador_Selecao.Lista_Produtos)
                                                                              Dim ent_repetidas As String = ""
                                                                              For Each item In Entidades_Selecionadas
                                                                                  ' Products are matched by Ordem, not by name. For
                                                                                  ' example, if the list holds Ordem 5 and the user
                                                                                  ' selects 5 and 7, then 7 is queued and 5 is
                                                                                  ' reported as repeated.
                                                                                  If lista.Where(Function(P) P.Ordem = item.Ordem).ToList.Count = 0 Then
                                                                                      lista_aux.Add(item)
                                                                                  Else
                                                                                      ' CR and LF separate the messages, so each repeated
                                                                                      ' product appears on its own line.
                                                                                      If ent_repetidas <> "" Then ent_repetidas &= Chr(13) & Chr(10)
                                                                                      ent_repetidas &= "O produto '" & item.Nome & "' já está na lista."
                                                                                  End If
                                                                              Next

                                                                              ' The warning appears only when at least one product
                                                                              ' was repeated. The non-repeated products are still
                                                                              ' added after it.
                                                                              If ent_repetidas <> "" Then Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ent_repetidas, Nothing, Nothing, False, "",
                                                                                          Tamanhos_Dialogo_Modal.Padrao_Grande_1, Nothing, B_Adicionar_Produto, Nothing, "", TextAlignment.Center, False, True, False)

                                                                              ' The new products are appended to the controller's
                                                                              ' collection, which the grid displays.
                                                                              Observable.AddRange(Tela_Pai.Controlador_MalaDireta_Selecao.Controlador_Selecao.Lista_Produtos, lista_aux)
                                                                          End Sub

    End Sub

    Private Sub B_Apagar_Produto_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Produto.Click

        ' With no rows selected, only an informational dialog is shown and nothing is removed.
        If Lista_Produtos.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um produto para remover.", Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Padrao_Grande_1, Nothing, B_Apagar_Produto, Nothing, "", TextAlignment.Center, False, True, False)

        Else
            ' Confirmation dialog with Sim and Não buttons, where Não is passed as the default
            ' answer.
            Dim Dialogo = New Dialogo(Tela_Pai.Tela_Raiz,
                                      Tela_Pai.Tela_Em_Si,
                                      "Remover",
                                      "Deseja realmente remover o(s) produto(s) selecionado(s)?",
                                      {"Sim",
                                       "Não"},
                                      {"Estilo_Botao_Apagar",
                                       "Estilo_Botao_Busca"},
                                       False,
                                       "Não",
                                       Tamanhos_Dialogo_Modal.Padrao_Grande_1,
                                       Nothing,
                                       B_Apagar_Produto,
                                       False,
                                       "",
                                       True,
                                       False)

            ' The selection is copied at click time, because the removal runs later in the dialog
            ' callback.
            Dim Lista As New List(Of Prod_Serv_Busca)(Lista_Produtos.SelectedItems.Cast(Of Prod_Serv_Busca))

            AddHandler Dialogo.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)
                                                      ' Any answer other than Não goes on to remove the
                                                      ' products.
                                                      If d.Botao_Selecionado = "Não" Then Exit Sub

                                                      Tela_Pai.Controlador_MalaDireta_Selecao.Remover_Item_Lista_Produtos(Lista)
                                                      ' When the removal empties the grid, focus moves to
                                                      ' the add button.
                                                      If Lista_Produtos.Items.Count = 0 Then B_Adicionar_Produto.Focus()
                                                  End Sub
        End If ' Lista_Produtos.SelectedItems.Count = 0


    End Sub


End Class
