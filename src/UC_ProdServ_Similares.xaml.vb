' A WPF user control that manages the list of similar products for the product being edited on a
' parent product screen. The add button opens a multi-select product search that leaves out
' services and the current product. Its completion handler passes the chosen items to the parent's
' similar-products controller and shows any error text that comes back. The remove button needs a
' selection and a confirmation, then removes the selected rows through the same controller and
' writes a deletion log entry. Tela_Pai must be set before any button is used, because every
' handler reaches the parent's windows and controllers through it.
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Classes
Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados.Util

Partial Public Class ProdServSimilaresControl

    '========================================================= »» Variáveis da Classe ««=========================================================

#Region " Variáveis "

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on the multi-select completion handler follows
    ''' whichever search instance is currently assigned here, including the one each add click
    ''' creates.
    ''' </summary>
    Dim WithEvents _Pesquisa_Produtos As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
    Dim _Ajuda_Similares As Ajuda_ProdServ_Similares

#End Region

    '========================================================= »» Properties ««=========================================================

#Region " Propriedades "

    '=== Tela Pai ===

    Private _Tela_Pai As Tela_ProdServ

    ''' <summary>
    ''' Parent screen that supplies the root window, the product controller with its similar list,
    ''' and DChecker; no handler checks it for Nothing.
    ''' </summary>
    Public Property Tela_Pai As Tela_ProdServ
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_ProdServ)
            _Tela_Pai = value
        End Set
    End Property


#End Region

    '========================================================= »» Funções / Métodos ««=========================================================

#Region " Funções e Métodos "

#End Region

    '========================================================= »» Pesquisas / Diálogos ««=========================================================

#Region " Pesquisa de Produtos "

    ''' <summary>
    ''' Lazily builds a search with only the simple template and no extra filter. The add button
    ''' assigns its own instance to the same field, so this getter returns whichever search was
    ''' created last.
    ''' </summary>
    Public ReadOnly Property Pesquisa_Produtos As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
        Get
            If _Pesquisa_Produtos Is Nothing Then
                _Pesquisa_Produtos = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca",
                                                                                           New String() {"Busca_Simples_ProdServ"},
                                                                                           "", "", "Nome", Nothing, Nothing, Nothing, False, False,
                                                                                           New UC_ProdServ_Filtro_Texto_Adicional(), "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                           S9_Ambiente.Ambiente.Versao_Shop.Completa, Nothing, Nothing, Nothing, "", Nothing)
            End If
            Return _Pesquisa_Produtos
        End Get
    End Property

#Region " Adição Similares "

    Private Sub Button_Adiciona_Similares_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adiciona_Similares.Click


        Dim Filtro_Adicional As New Tela_ProdServ_Busca_Filtro
        Filtro_Adicional.Tipo_Servico.Visibility = Visibility.Collapsed 'por padrão o tipo è produto e como o produto similar é apenas outro produto não tem pq ter em serviço

        ' A new search is built on every click, offering the simple, medium and complete templates
        ' with the extra filter whose service-type control is hidden. Because the instance is new,
        ' the template handler attached below is never added twice.
        _Pesquisa_Produtos = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca",
                                                                           New String() {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"},
                                                                           "Estilo_Expander_Busca_Cadastro", "Estilo_Borda_Externa_Cadastro", "Nome", Filtro_Adicional,
                                                                           Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional(), "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                           S9_Ambiente.Ambiente.Versao_Shop.Completa, New Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)
        Tela_Pai.DChecker.Forcar_Carregar(True)
        _Pesquisa_Produtos.Controlador.Controlador_Filtro.Tipo_Servico = False 'Desabilitando a filtragem por tipo, pois Servicos similares não são permitidos
        _Pesquisa_Produtos.Controlador.Ordem_Produto_Ignorar = Tela_Pai.Controlador_Produtos.Linha.Ordem 'Ignorando o produto qua  estamos editando no momento, pois ele não pode ser similar de si proprio
        AddHandler _Pesquisa_Produtos.Alterou_Template, AddressOf Muda_Template_Pesquisa

        _Pesquisa_Produtos.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Button_Adiciona_Similares, "", Nothing, Button_Adiciona_Similares, True, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Photos are searched only on the complete template; switching to "Busca_Media_ProdServ", for
    ''' example, sets Pesquisar_Fotos to False.
    ''' </summary>
    Private Sub Muda_Template_Pesquisa(send As Object, Nome_Template As String)

        _Pesquisa_Produtos.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_ProdServ")

    End Sub

    Private Sub _Pesquisa_Produtos_Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean, Entidades_Selecionadas As List(Of Prod_Serv_Busca)) Handles _Pesquisa_Produtos.Terminou_Pesquisa_Selecao_Multipla

        ' A cancelled search leaves the similar list unchanged.
        If Cancelado Then
            Exit Sub
        End If

        Dim Erro As String
        ' Adiciona_Lista reports problems as text; a blank or whitespace-only result means the
        ' selection was accepted and no dialog is shown.
        Erro = Tela_Pai.Controlador_Produtos.Controlador_Similares.Adiciona_Lista(Entidades_Selecionadas)


        If Erro.Trim.Length > 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                   Button_Adiciona_Similares, Nothing, "", TextAlignment.Center, False, True, False)
        End If


    End Sub

    Private Sub Button_Remove_Similares_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remove_Similares.Click

        ' With nothing selected, only an informational dialog appears and neither the change
        ' checker nor the confirmation runs.
        If Lista_Similares.SelectedItems.Count < 1 Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um produto similar para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                   Button_Remove_Similares, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dim Dialogo_Remover As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Deseja realmente remover o(s) produto(s) similare(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Remove_Similares, False, "", True, False)

        ' Removal happens only when the confirmation raises Dialogo_Concluido, so the selection is
        ' read at that moment rather than when the button was clicked.
        AddHandler Dialogo_Remover.Dialogo_Concluido, AddressOf Excluir_Similares

    End Sub

    Private Sub Excluir_Similares(Dialogo As Dialogo, args As Dialogo_Concluido_EventArgs)

        ' Only the "Não" answer cancels; any other selected button value goes on to remove the
        ' rows.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Dim Lista_Enties_Selecionadas As IEnumerable(Of View_Prod_Serv_Similares) = Lista_Similares.SelectedItems.Cast(Of View_Prod_Serv_Similares)()

        Dim Texto_Log As String
        ' The log text is built before Remover_Lista runs, so its count is the number of rows
        ' selected at confirmation time. For example, three selected rows give "Apagou 3
        ' produto(s)…" even after they leave the list.
        Texto_Log = "Apagou " & Lista_Enties_Selecionadas.Count & " produto(s) similar(es) do produto Código:" & Tela_Pai.Controlador_Produtos.Linha.Codigo & " Nome:" & Tela_Pai.Controlador_Produtos.Linha.Nome
        Tela_Pai.Controlador_Produtos.Controlador_Similares.Remover_Lista(Lista_Enties_Selecionadas)
        Util.Log.Log.Escrever(Util.Log.[Enum].Modulo.Shop, Util.Log.[Enum].Telas.Produtos, Util.Log.[Enum].Acao_BASICO.Exclusao, Texto_Log)

        ' Once the list is empty there is nothing left to select for removal, so focus goes back
        ' to the add button when the dialog closes.
        If Tela_Pai.Controlador_Produtos.Controlador_Similares.Lista.Count = 0 Then
            Dialogo.Retorno_Foco = Button_Adiciona_Similares
        End If

    End Sub

    'Adição de MouseUP para exibir menu de ajuda

    Private Sub B_Ajuda_Prod_Similares_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Prod_Similares.MouseUp


        ' A new popup is created only when none exists yet or the previous one is closed, so
        ' repeated clicks while it is open do not stack help popups.
        If _Ajuda_Similares Is Nothing OrElse _Ajuda_Similares.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            _Ajuda_Similares = New Ajuda_ProdServ_Similares

            _Ajuda_Similares.Mostrar(Me, B_Ajuda_Prod_Similares, Nothing)

        End If


    End Sub

#End Region

#End Region

End Class
