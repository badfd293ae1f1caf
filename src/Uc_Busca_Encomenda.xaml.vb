' A WPF search panel for the orders screen that collects filter values into the parent screen's
' order controller and runs its search. Lookup buttons on the branch, client, supplier and product
' boxes open selection windows. When a selection finishes, the chosen code, order and name are
' written back into the controller's detail objects or product fields. F11, F5 and Escape repeat
' the Buscar, Limpar and Voltar buttons. Every handler reaches the controller through Tela_Pai, so
' the control only works while it is hosted inside a Tela_Movimento_Encomendas.
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports System.Windows.Input
Imports S9_Ambiente
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.ComponentModel
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Excecao.Excecoes

Public Class UC_Busca_Encomendas

    ''' <summary>
    ''' One window type serves both client and supplier searches and is rebuilt on each lens click,
    ''' and _Fornecedor records the mode so Terminou_Pesquisa writes the result to the matching
    ''' detail object.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private _Fornecedor As Boolean
    Public Espera_Circular As Espera_Circular

    ''' <summary>
    ''' Created only when the up arrow is pressed on a product code that the lookup reports as an
    ''' incomplete grade code, and declared WithEvents so Selecionou_Grade is handled below.
    ''' </summary>
    Private WithEvents _Busca_Produto_Grade As Tela_Busca_Produtos_Grade
    ''' <summary>
    ''' Set by TextBox_Produto_Codigo_LostFocus when the lookup throws Codigo_Incompleto_Grade, and
    ''' read right afterwards by the up-arrow handler to decide whether to open the grade search.
    ''' </summary>
    Private _Controle_Produto_Grade As Boolean = False

#Region "Variaveis Sobre Tela"

    ''' <summary>
    ''' Walks the logical tree on every access instead of caching the parent, so it returns Nothing
    ''' if the control is not placed under a Tela_Movimento_Encomendas.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Tela_Movimento_Encomendas
        Get
            Return Arvore_Logica.Localiza_Logical_Parent(Of Tela_Movimento_Encomendas)(Me, Nothing)
        End Get
    End Property

#End Region

#Region "Construtor da Tela"

    Private Sub UC_Busca_Encomendas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Focus is set before the one-time guard, so every Loaded, including a reshow of the
        ' panel, lands on the branch field.
        TextBox_Filial_Codigo.Focus()

        ' A Static local in an instance method keeps its value per instance between calls, so the
        ' guard is passed only on the first Loaded.
        Static Ja_Carregado As Boolean
        If Ja_Carregado Then Exit Sub
        Ja_Carregado = True
    End Sub

#End Region

    Private Sub Button_Limpar_Click() Handles Button_Limpar.Click
        Limpar_Campos()
    End Sub

    Private Sub TextBox_Sequencia_Encomenda_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles TextBox_Sequencia_Encomenda.PreviewTextInput
        ' An empty result from Verifica_Tecla_Integer means the typed text is rejected, and
        ' marking the event handled stops it from reaching the sequence box.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then e.Handled = True
    End Sub

    Private Sub UC_Busca_Encomendas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key

            ' F11 runs the search directly, without the Espera_Circular indicator that the button
            ' click shows, and only while Buscar is enabled.
            Case Key.F11
                e.Handled = True
                If Me.Button_Buscar.IsEnabled Then
                    Tela_Pai.Controlador_Encomendas.Executa_Pesquisa()
                End If

            ' F5 clears the filters through the same routine as the Limpar button, guarded by that
            ' button's enabled state.
            Case Key.F5
                e.Handled = True
                If Me.Button_Limpar.IsEnabled Then
                    If Me.Button_Limpar.IsEnabled Then
                        Button_Limpar_Click()
                    End If
                End If

            Case Key.Escape
                e.Handled = True
                If Me.Button_Voltar.IsEnabled Then
                    Button_Voltar_Click()
                End If

        End Select


    End Sub

    Private Sub Button_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Buscar.Click
        ' Each click builds a new wait indicator and keeps it in the public field. The search is
        ' handed to Exibir_Tela as a delegate instead of being called here.
        Espera_Circular = New Espera_Circular

        Exibir_Tela(Espera_Circular, Tela_Pai.Tela_Raiz, Tela_em_Si, True, , , True, Sub() Tela_Pai.Controlador_Encomendas.Executa_Pesquisa())
    End Sub

    Private Sub TextBox_Cliente_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Cliente_Codigo.Clicou_Lupa
        ' The flag must be set before the window opens, because the completion handler reads it to
        ' choose the client detail object.
        _Fornecedor = False
        Prepara_Fornecedor_Cliente(_Fornecedor)
    End Sub

    Private Sub TextBox_Filial_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Filial_Codigo.Clicou_Lupa
        ' Opens the controller's branch selection with the current branch text as the starting
        ' value and the branch box as the last argument, as the client/supplier search also does.
        Tela_Pai.Controlador_Encomendas.Detalhe_Filial_Busca.Selecionar(Tela_Pai.Tela_Raiz, Tela_em_Si, "Filiais - Busca", _
                                                                    TextBox_Cliente_Codigo, , TextBox_Filial_Codigo.Text, , , , "", , , New Thickness(80, 0, 80, 0), TextBox_Filial_Codigo)
    End Sub

    Private Sub TextBox_Fornecedor_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Fornecedor_Codigo.Clicou_Lupa
        _Fornecedor = True
        Prepara_Fornecedor_Cliente(_Fornecedor)
    End Sub

    Public Sub Button_Voltar_Click() Handles Button_Voltar.Click
        ' Clearing before hiding means the panel reopens with empty filters, and focus then goes
        ' back to the parent screen.
        Limpar_Campos()
        Ocultar_Tela(Me)
        Tela_Pai.Setar_Foco()
    End Sub

#Region "Busca Fornecedor/Cliente"

    Private Sub Prepara_Fornecedor_Cliente(Fornecedor As Boolean)
        ' The title and type filters depend on Fornecedor, and the three layout names give the
        ' simple, medium and complete result templates.
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
            If(Fornecedor, "Fornecedores", "Clientes") & " - Busca",
            New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
            "Estilo_Expander_Busca_Movimento",
            "Estilo_Borda_Externa_Movimento",
            "Nome", New CustomerSupplierSearchFilterView(),
            , , , , , , , , , , , ,
            New Classe_Cli_For(False, False))

        ' Any template change turns photo search on, because the user may have moved to the
        ' complete layout.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub()
                                                                      _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
                                                                  End Sub

        ' Photos are searched at start only when the initial layout is the complete one; for
        ' example, Busca_Simples_CliFor gives False.
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        With _Pesquisa_Fornecedor_Cliente
            Dim Filtros = .Controlador.Controlador_Filtro

            ' Filters are reset and then only one type is enabled. A supplier search gives
            ' Tipo_Fornecedor True and Tipo_Cliente False, and a client search gives the reverse,
            ' both limited to active records at 3 per page.
            Filtros.Limpar_Propriedades()
            Filtros.Tipo_Cliente = Not Fornecedor
            Filtros.Tipo_Comissionado = False
            Filtros.Tipo_Outros = False
            Filtros.Tipo_Revendedor = False
            Filtros.Tipo_Fornecedor = Fornecedor
            Filtros.Tipo_Funcionario = False
            Filtros.Registros_Pagina = 3
            Filtros.Ativo = True
        End With


        ' In supplier mode the product box is passed third and the supplier box supplies the
        ' initial text and the last argument. In client mode the supplier box is passed third and
        ' the client box plays those roles.
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_em_Si,
                                                    If(Fornecedor, TextBox_Produto_Codigo, TextBox_Fornecedor_Codigo),
                                                    If(Fornecedor, TextBox_Fornecedor_Codigo, TextBox_Cliente_Codigo).Text,
                                                    New Thickness(30, 25, 30, 25), If(Fornecedor, TextBox_Fornecedor_Codigo, TextBox_Cliente_Codigo))


    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        ' A cancelled search leaves the controller's detail objects unchanged.
        If Cancelado Then Return
        If _Fornecedor Then
            With Tela_Pai.Controlador_Encomendas.Detalhe_Fornecedor_Busca
                ' The three values are written between Desabilita_Buscas True and False, so they
                ' are all set while the detail object has searching disabled.
                .Desabilita_Buscas = True

                ' The selection arrives as Cli_For_Movimento and is cast to Cli_For for Codigo,
                ' Ordem and Nome, and CType throws InvalidCastException if the instance is not a
                ' Cli_For.
                .Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
                .Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
                .Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
                .Desabilita_Buscas = False
            End With
        Else
            With Tela_Pai.Controlador_Encomendas.Detalhe_Cli_For_Busca
                .Desabilita_Buscas = True

                .Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
                .Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
                .Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
                .Desabilita_Buscas = False
            End With
        End If

    End Sub

#End Region

    Private Sub Limpar_Campos()

        ' Zero keys and Nothing values are the values this routine uses to clear each controller
        ' filter. The status combo returns to its first item.
        Tela_Pai.Controlador_Encomendas.Detalhe_Filial_Busca.Valor_Chave = 0
        Tela_Pai.Controlador_Encomendas.Detalhe_Cli_For_Busca.Valor_Chave = 0
        Tela_Pai.Controlador_Encomendas.Detalhe_Fornecedor_Busca.Valor_Chave = 0
        Tela_Pai.Controlador_Encomendas.Data_Encomenda_Busca = Nothing
        Tela_Pai.Controlador_Encomendas.Sequencia_Encomenda_Busca = 0
        Tela_Pai.Controlador_Encomendas.Codigo_Produto_Busca = Nothing
        Tela_Pai.Controlador_Encomendas.Ordem_Produto_Busca = Nothing
        Tela_Pai.Controlador_Encomendas.Nome_Produto_Busca = Nothing
        Tela_Pai.Controlador_Encomendas.Ordem_Cor_Busca = Nothing
        Tela_Pai.Controlador_Encomendas.Ordem_Tamanho_Busca = Nothing
        Combo_Situacao_Encomenda.SelectedIndex = 0
        TextBox_Filial_Codigo.Focus()
    End Sub

    Private Sub TextBox_Produto_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Produto_Codigo.Clicou_Lupa
        ' A new advanced product search is built on every click, restricted to products, with the
        ' extra-text control UC_Texto_Adicional_Busca_Avancada_2.
        Dim _Busca_Avancada = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Produto, True,
                                                            "Estilo_Borda_Externa_Movimento",
                                                            "Estilo_Expander_Busca_Movimento",
                                                            "", False, New UC_Texto_Adicional_Busca_Avancada_2)

        ' The additional-buttons area of the advanced search is hidden for this use.
        CType(_Busca_Avancada.UC_Botoes_Adicionais, UC_ProdServ_Busca_Avancada_Botoes_Adicionais).Visibility = Windows.Visibility.Collapsed

        ' A fresh filter object is set with the context "Encomendas" and 100 rows per page.
        _Busca_Avancada.Controlador.Controlador_Filtro_Busca_Avancada = _
        New Classe_ProdServ_Filtros_Avancados(Tipo_Busca_Avancada_Prod_Serv.Produto, "Encomendas", False)

        With _Busca_Avancada.Controlador.Controlador_Filtro_Busca_Avancada
            .Quantidade_Exibicao = Classe_ProdServ_Filtros_Avancados.Quantidades_Exibicao._100_Por_Pagina
        End With


        ' The parentheses pass Date_Data_Encomenda as an expression, so a ByRef parameter would
        ' get a temporary and could not reassign the field.
        _Busca_Avancada.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_em_Si,
                                             (Date_Data_Encomenda),
                                             TextBox_Produto_Codigo.Text,
                                             New Thickness(10, 10, 10, 10), TextBox_Produto_Codigo)

        ' The lambda captures this panel, so a finished selection fills the controller's product
        ' code, order and name and then moves focus to the order date.
        AddHandler _Busca_Avancada.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv)
                                                          If Cancelado Then Return
                                                          With Tela_Pai.Controlador_Encomendas
                                                              .Codigo_Produto_Busca = Entidade_Selecionada.Linha_Banco_Dados.Codigo
                                                              .Ordem_Produto_Busca = Entidade_Selecionada.Linha_Banco_Dados.Ordem
                                                              .Nome_Produto_Busca = Entidade_Selecionada.Linha_Banco_Dados.Nome
                                                          End With

                                                          Date_Data_Encomenda.Focus()

                                                      End Sub
    End Sub

    Private Sub TextBox_Produto_Codigo_LostFocus() Handles TextBox_Produto_Codigo.LostFocus

        Try
            ' The flag is reset on every call, so it reflects only the result of this lookup.
            _Controle_Produto_Grade = False

            ' An empty code or "0" means no product filter and skips the lookup.
            If TextBox_Produto_Codigo.Text.Trim.Length = 0 OrElse TextBox_Produto_Codigo.Text = "0" Then Exit Sub

            Tela_Pai.Controlador_Encomendas.Consulta_Produto_Busca(TextBox_Produto_Codigo.Text)

        Catch ex As Validacao.Campo_Incorreto
            ' For a field validation error, focus goes to Buscar by default, or back to the
            ' product box with an inline message when the failing field is "Produto".
            Dim _Controle_Focus As Control = Me.Button_Buscar

            If ex.Nome_Campo = "Produto" Then
                TextBox_Produto_Codigo.Mensagem_Erro = ex.Message
                _Controle_Focus = TextBox_Produto_Codigo
            End If

            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, _Controle_Focus)

        Catch ex As S9_Excecao.Excecoes.Movimento.Codigo_Incompleto_Grade
            ' An incomplete grade code shows no dialog. It only marks the box and sets the flag so
            ' the up arrow can open the grade picker.
            TextBox_Produto_Codigo.Mensagem_Erro = ex.Message
            _Controle_Produto_Grade = True
        Catch ex As Exception

            ' Any other failure is shown in a dialog, and focus then moves on to the order date.
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Date_Data_Encomenda)
        End Try
    End Sub

    Private Sub TextBox_Produto_Codigo_Seta_Cima(sender As Object, e As Seta_CimaEventArgs) Handles TextBox_Produto_Codigo.Seta_Cima
        ' The lookup is run again here to refresh the flag. For example, a code without its grade
        ' makes the flag True, and the arrow key is then consumed and the grade window opened with
        ' the current text.
        TextBox_Produto_Codigo_LostFocus()
        If _Controle_Produto_Grade Then
            e.Handled = True

            Me._Busca_Produto_Grade = _
            New Tela_Busca_Produtos_Grade(Me.Tela_Raiz, Me.Tela_em_Si,
                                          Me.Date_Data_Encomenda,
                                          TextBox_Produto_Codigo.Text,
                                          Me.TextBox_Produto_Codigo)

        End If
    End Sub

    Private Sub _Busca_Produto_Grade_Selecionou_Grade(Grade_Selecionada As View_Prod_Serv_Grade) Handles _Busca_Produto_Grade.Selecionou_Grade
        ' The complete grade code replaces the typed text, and color and size orders go to the
        ' controller. The error is cleared and the lookup is run again so the controller resolves
        ' the full code before focus moves to the date.
        TextBox_Produto_Codigo.Text = Grade_Selecionada.Codigo
        Tela_Pai.Controlador_Encomendas.Ordem_Cor_Busca = Grade_Selecionada.Ordem_Cor
        Tela_Pai.Controlador_Encomendas.Ordem_Tamanho_Busca = Grade_Selecionada.Ordem_Tamanho

        TextBox_Produto_Codigo.Mensagem_Erro = ""
        TextBox_Produto_Codigo_LostFocus()

        Date_Data_Encomenda.Focus()
    End Sub

End Class
