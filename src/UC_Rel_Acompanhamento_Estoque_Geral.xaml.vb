' A user control holding the report's general filters, where each lookup button opens a selection
' screen that writes its choice back into the text box that raised it. Product and branch lookups
' go through the parent screen's controller. The customer/supplier lookup builds its own search
' window with preset filters. The parent screen is found lazily and cached, and it supplies the
' root and owner windows for every lookup, so the lookups work only once the control sits inside
' that screen.
Imports System.Windows
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente

Public Class UC_Rel_Acompanhamento_Estoque_Geral

#Region "Variaveis Globais"

    ''' <summary>
    ''' Holds the customer/supplier search that was opened last; each lookup click replaces it with
    ''' a new instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private _Tela_Pai As Tela_Rel_Acompanhamento_Estoque

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Returns the parent screen set from outside, or else the nearest ancestor of that type in the
    ''' visual tree. A found value is cached, while a Nothing result makes the tree lookup run again
    ''' on the next access.
    ''' </summary>
    Public Property Tela_Pai As Tela_Rel_Acompanhamento_Estoque
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Acompanhamento_Estoque)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Acompanhamento_Estoque)
            _Tela_Pai = value
        End Set
    End Property

#End Region

#Region "Eventos Lupas"

    Private Sub Text_Produtos_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Produtos.Clicou_Lupa

        ' Text_Produtos is both the target of the selection and the source of the initial search
        ' text.
        Tela_Pai.Controlador.Detalhe_Produto.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Produtos - Busca", Text_Produtos, Nothing, Text_Produtos.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, , Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Handles Text_Fornecedor's lookup, building a fresh search window each time, with the filter
    ''' view's save and clear buttons hidden.
    ''' </summary>
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        Dim _Tela As New CustomerSupplierSearchFilterView

        _Tela.B_Gravar.Visibility = Windows.Visibility.Hidden
        _Tela.B_Limpar.Visibility = Windows.Visibility.Hidden

        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes e Fornecedores - Busca",
                                                                                                           {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                           "Estilo_Expander_Busca_Movimento",
                                                                                                           "Estilo_Borda_Externa_Movimento",
                                                                                                              "Nome", _Tela, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Loja,
                                                                                                              New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photo search is on only while the full template is shown, and it is updated on each
        ' template switch.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

        ' The handler reacts only to later switches, so the flag is set here for the starting
        ' layout.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro

            ' The filter is reset first, so only the flags set below are in effect when the search
            ' opens.
            .Limpar_Propriedades()

            .Tipo_Cliente = True
            .Tipo_Comissionado = True
            .Tipo_Outros = True
            .Tipo_Revendedor = True
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = True
            .Todos_Ativo_Inativo = True
            .Ativo = True

        End With

        ' The search window is made at least as large as this control's current rendered size.
        _Pesquisa_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Cliente.MinWidth = Me.ActualWidth

        ' Text_Fornecedor receives the chosen record, and the window is opened with 30/25 margins
        ' inside the parent screen.
        _Pesquisa_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Fornecedor, "", _
                                        New System.Windows.Thickness(30, 25, 30, 25), Text_Fornecedor, False, True, True, True, True)

    End Sub

    Private Sub Text_Filiais_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filiais.Clicou_Lupa

        ' Works like the product lookup, but the target and initial search text come from
        ' Text_Filiais.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Text_Filiais, Nothing, Text_Filiais.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, , Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region "Eventos Data"

    Private Sub Data_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Fim.Data_Selecionada_Changed

        ' When the end date changes, Data_De's error and warning are cleared, but only if it has
        ' an error message; a warning on its own stays.
        If Not (String.IsNullOrEmpty(Data_De.Mensagem_Erro)) Then
            Data_De.Mensagem_Erro = ""
            Data_De.Mensagem_Atencao = ""
        End If

    End Sub

#End Region

End Class
