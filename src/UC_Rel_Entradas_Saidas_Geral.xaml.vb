' Holds the filter fields of the entries and exits report and opens the lookup screens behind
' their magnifier buttons. Each lookup reaches the parent report screen through Tela_Pai, which is
' found in the visual tree and cached. The customer/supplier search and the product search are
' built anew on every click. Their Terminou_Pesquisa handlers copy the chosen record's code, order
' and name into the matching detail object of the parent's controller. The product search also
' animates this control to the search screen's minimum size before opening, then shrinks it back
' to the root screen's minimum size when it ends.
Imports System.Windows.Controls.Primitives
Imports TXTextControl.DocumentServer.Tables
Imports TXTextControl.DocumentServer.Text
Imports TXTextControl
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente.Enumerador
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports System.Linq.Expressions
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Ambiente
Imports System.Windows.Media.Animation
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Funcoes_Listas.Classe

Partial Public Class UC_Rel_Entradas_Saidas_Geral



#Region " Campos "

    ''' <summary>
    ''' Replaced on every product magnifier click; being WithEvents, the Handles clause on its
    ''' Terminou_Pesquisa handler follows whichever instance is currently assigned.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
    ''' <summary>
    ''' Cache behind Tela_Pai; stays Nothing until the first successful lookup or an explicit
    ''' assignment.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Entradas_Saidas
    ''' <summary>
    ''' Rebuilt on every customer/supplier magnifier click, so filter settings from an earlier
    ''' search do not carry over.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)


#End Region

#Region " Propriedades "


    ''' <summary>
    ''' If no Tela_Rel_Entradas_Saidas ancestor is found, the cache stays Nothing and the tree is
    ''' searched again on the next read.
    ''' </summary>
    Public Property Tela_Pai As Tela_Rel_Entradas_Saidas
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Entradas_Saidas)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Entradas_Saidas)
            _Tela_Pai = value
        End Set
    End Property


#End Region

#Region " Eventos "
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Branch offices are looked up through the parent controller's own detail object, seeded
        ' with the text already typed and shown with a 200/70 margin.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Text_Cli_For, , Text_Filial.Text, , , , , , , New Thickness(200, 70, 200, 70), Text_Filial)
    End Sub
    Private Sub Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Cli_For.Clicou_Lupa
        ' Entry reports search suppliers; any other movement type searches customers.
        If Tela_Pai.Tipo_Movimento = Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada Then
            Prepara_Fornecedor_Cliente(Dtp_Inicio, Text_Cli_For.Text, Text_Cli_For)
        Else
            Prepara_Fornecedor_Cliente(Dtp_Inicio, Text_Cli_For.Text, Text_Cli_For, False)
        End If
    End Sub

    ' Prepara a pesquisa, já jogando o texto digitado no nome.
    Private Sub Prepara_Fornecedor_Cliente(Retorno_Foco As Control, Texto_Inicial As String, Retorno_Foco_Cancelamento As Control, Optional Fornecedor As Boolean = True)

        ' The title becomes "Fornecedores - Busca" or "Clientes - Busca" from the flag.
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(IIf(Fornecedor = True, "Fornecedores", "Clientes") & " - Busca",
                                                          {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                          "Estilo_Expander_Busca_Movimento",
                                                          "Estilo_Borda_Externa_Movimento",
                                                          "Nome",
                                                          New CustomerSupplierSearchFilterView(), , , , , , , , , , , , ,
                                                          New Classe_Cli_For(False, False))
        ' Photo loading is enabled whenever the user switches template, but at start only if the
        ' initial layout is the complete one.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
            ' Properties are cleared first, so the type flags set next are the only ones in force:
            ' exactly one of customer or supplier is true.
            .Limpar_Propriedades()
            .Tipo_Cliente = Not Fornecedor
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = Fornecedor
            .Tipo_Funcionario = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        ' The search window is at least as large as this control currently is.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        ' A chosen record sends focus to the start date, while a cancel returns it to the
        ' customer/supplier box.
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Retorno_Foco, Texto_Inicial, New Thickness(10, 40, 10, 40), Retorno_Foco_Cancelamento, Mostrar_Chanfro:=Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro)


    End Sub


    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        ' On cancel, the parent's customer/supplier detail is left unchanged.
        If Cancelado Then Return
        ' Desabilita_Buscas is true only while the three values are written, and reset to false
        ' right after.
        Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True

        Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
        Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
        Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome

        Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

    End Sub


    Private Sub Dtp_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Fim.Data_Selecionada_Changed
        ' Changing the end date clears the start date's error and warning, but only when an error
        ' is currently shown.
        If Not String.IsNullOrEmpty(Dtp_Inicio.Mensagem_Erro) Then
            Dtp_Inicio.Mensagem_Erro = ""
            Dtp_Inicio.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub Text_Produto_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Produto.Clicou_Lupa

        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)(
                                    "Produtos - Busca",
                                    {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"},
                                    "Estilo_Expander_Busca_Movimento",
                                    "Estilo_Borda_Externa_Movimento",
                                    "Nome",
                                    New Tela_ProdServ_Busca_Filtro(), , , , ,
                                    New UC_ProdServ_Filtro_Texto_Adicional(), , , , , , , ,
                                    New Classe_ProdServ(False, False))

        ' Every product type flag is turned on, so the search excludes none of them.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Tipo_Edicao = True
            .Tipo_Grade = True
            .Tipo_Lote = True
            .Tipo_Normal = True
            .Tipo_Serie = True
            .Tipo_Servico = True
        End With

        ' The window and element are captured here for the completion callbacks, which run after
        ' the animations finish.
        Dim Janela As Window = Tela_Pai.Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' Height is animated with speed 100 to the search's minimum; at the end it is fixed
        ' explicitly and, in a JaltaRioJanela_Host window, the window width is set to the search's
        ' minimum width.
        Animar_Altura(Elemento, Elemento.ActualHeight, _Pesquisa_Prod_Serv.Altura_Minima, Nothing, 100, ,
                      Sub()
                          Elemento.Height = _Pesquisa_Prod_Serv.Altura_Minima

                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                          End If
                      End Sub, False)

        Animar_Largura(Elemento, Elemento.ActualWidth, _Pesquisa_Prod_Serv.Largura_Minima, Nothing, 100, ,
                       Sub()
                           ' The search starts at opacity 0 and is shown through Exibir(100) only
                           ' after opening, once the width animation has ended.
                           _Pesquisa_Prod_Serv.Opacity = 0
                           ' Focus returns to the product box both on selection and on cancel.
                           _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Produto, Text_Produto.Text, New Thickness(10, 40, 10, 10), Text_Produto, Mostrar_Chanfro:=Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro)

                           _Pesquisa_Prod_Serv.Exibir(100)
                           Elemento.Width = _Pesquisa_Prod_Serv.Largura_Minima
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               ' Inside a host window, its height is matched to the search's
                               ' minimum height.
                               Janela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                           End If
                       End Sub, False)
    End Sub
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        ' Alternativa com Animação ---------------------------------------------------------------------------
        Dim Velocidade As Decimal = 100
        Dim Elemento As FrameworkElement = Me

        ' Resizing back runs before the cancel and null checks, so the control is restored however
        ' the search ends.
        Animar_Altura(Elemento, Elemento.ActualHeight, Tela_Pai.Tela_Raiz.MinHeight, Nothing, Velocidade, ,
                      Sub()
                          Elemento.Height = Tela_Pai.Tela_Raiz.MinHeight
                      End Sub, True)

        Animar_Largura(Elemento, Elemento.ActualWidth, Tela_Raiz.MinWidth, Nothing, Velocidade, ,
                       Sub()
                           Elemento.Width = Tela_Pai.Tela_Raiz.MinWidth
                       End Sub, True)

        ' A cancel or an empty selection leaves the parent's product detail untouched.
        If Cancelado Then Return
        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' As with customers, Desabilita_Buscas is true only while the order, code and name are
        ' written, then set back to false.
        Tela_Pai.Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = True
        Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Salvar = CType(Entidade_Selecionada, Prod_Serv).Ordem
        Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Chave = CType(Entidade_Selecionada, Prod_Serv).Codigo
        Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Detalhe = CType(Entidade_Selecionada, Prod_Serv).Nome
        Tela_Pai.Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = False

    End Sub
#End Region

End Class
