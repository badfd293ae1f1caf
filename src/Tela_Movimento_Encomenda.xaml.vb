' Drives the screen for recording customer product orders ("encomendas"). The controls are bound
' to a Classe_Movimento_Encomendas controller, and that controller is taken from the
' purchase-order generation controller, so both work on one shared instance. Popups let the user
' pick the branch, customer, supplier and product, and their results are written back into the
' controller's detail objects. The order is then validated, checked for stock and saved, or it can
' be deleted, browsed from a search grid, given a deposit credit, or turned into purchase orders.
' A DirtyChecker watching Tela_em_Si switches the save button on and off. It is restarted after
' every load, save and reset, and it is asked before unsaved edits are discarded. A few flags
' carry state between handlers: which party a search is for, whether the product code was
' incomplete, and whether the manager comment is due.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Estatico
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Constantes
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Validadores.Validadores_Tipos
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Movimento
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes.Seguranca
Imports S9_Recursos
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports System.Windows.Media.Animation
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Movimento_Encomendas
    Inherits JaltaRioTela_Acoplavel

#Region "Declarações de Classe / Variáveis"

    ''' <summary>
    ''' Backing field of Controlador_Encomendas. It is never created here; it is filled from the
    ''' purchase-order controller's Controlador_Encomenda, so both controllers share one order
    ''' controller. Being WithEvents, assigning it also hooks Pesquisa_Concluida.
    ''' </summary>
    Private WithEvents _Controlador_Encomendas As Classe_Movimento_Encomendas

    Private WithEvents _Detalhe_Fornecedor As Detalhes_Sub_Tabela(Of Cli_For)
    ''' <summary>
    ''' Watches Tela_em_Si for unsaved edits. Its DirtyChanged event enables Button_Gravar, and
    ''' Confirma_Cancelar_Alteracoes is asked before a grid selection, a new row or closing the
    ''' screen would discard changes.
    ''' </summary>
    Private WithEvents _DC As New DirtyChecker

    ''' <summary>
    ''' One popup type serves both customers and suppliers. It is rebuilt on every lupa click by
    ''' Prepara_Fornecedor_Cliente, and its Terminou_Pesquisa handler reads _isFornecedor to decide
    ''' which detail receives the chosen record.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Set by the customer and supplier lupa handlers just before the popup opens, and read when it
    ''' finishes. True sends the choice to Detalhe_Fornecedor; False sends it to Detalhe_Cli_For.
    ''' </summary>
    Private _isFornecedor As Boolean

    ''' <summary>
    ''' Picker for the product's grid variants. It is created on the up arrow only when the typed
    ''' code was reported as incomplete, and its Selecionou_Grade handler fills the code, color and
    ''' size.
    ''' </summary>
    Private WithEvents _Busca_Produto_Grade As Tela_Busca_Produtos_Grade
    ''' <summary>
    ''' True only after the last product lookup threw Codigo_Incompleto_Grade. Every lookup resets
    ''' it to False first, so it always describes the most recent code.
    ''' </summary>
    Private _Controle_Produto_Grade As Boolean = False
    Private _Ignora_Lost_Focus_Codigo_Produto As Boolean = False

    ''' <summary>
    ''' Search overlay, created lazily by Button_Buscar_Click. It is set back to Nothing once a
    ''' search returns rows, so the next search builds a fresh one. When nothing is found it is
    ''' kept, so the user can change the criteria.
    ''' </summary>
    Private WithEvents _Tela_Busca As UC_Busca_Encomendas

    ''' <summary>
    ''' Purchase-order generation controller, created lazily by its property. Its Gravacao_Concluida
    ''' event opens the results panel.
    ''' </summary>
    Private WithEvents _Controlador_Encomendas_Gerar_Pedidos As Classe_Movimento_Encomendas_Pedido_Compra
    ''' <summary>
    ''' Wait indicator that Gravacao_Concluida hides before showing the generated orders.
    ''' </summary>
    Public _Espera As New Espera_Circular
    ''' <summary>
    ''' Results panel, built anew after each completed generation. Its Fechou_Tela event returns
    ''' focus to the branch code.
    ''' </summary>
    Private WithEvents _Tela_Resultados As UC_Movimento_Encomenda_Pedidos_Gerados

    ''' <summary>
    ''' Read once when the screen is constructed. It decides whether MENU_CONFIGURAR_TELA may open
    ''' the configuration panel.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.ENCOMENDAS
    ''' <summary>
    ''' One-shot flag for the manager comment. It is armed when the customer code loses focus, when
    ''' a customer is picked from search, or when a customer is registered from here.
    ''' Exibir_Comentario_Gerente only shows the comment while the flag is True and clears it after
    ''' its lookup, so the note appears once per customer choice rather than on every change of
    ''' Valor_Salvar.
    ''' </summary>
    Private _Exibir_Comentarios_Gerente As Boolean = False
#End Region

#Region "Declarações de Propriedades"
    ''' <summary>
    ''' Identifies this screen to the F1 help and to Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Tela_Movimento_Encomenda
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor. The first call also creates the purchase-order controller, because the order
    ''' controller is read from it.
    ''' </summary>
    Public ReadOnly Property Controlador_Encomendas() As Classe_Movimento_Encomendas
        Get
            If _Controlador_Encomendas Is Nothing Then
                _Controlador_Encomendas = Controlador_Encomendas_Gerar_Pedidos.Controlador_Encomenda
            End If
            Return _Controlador_Encomendas
        End Get
    End Property
    Public ReadOnly Property Controlador_Encomendas_Gerar_Pedidos() As Classe_Movimento_Encomendas_Pedido_Compra
        Get
            If _Controlador_Encomendas_Gerar_Pedidos Is Nothing Then
                _Controlador_Encomendas_Gerar_Pedidos = New Classe_Movimento_Encomendas_Pedido_Compra
            End If
            Return _Controlador_Encomendas_Gerar_Pedidos
        End Get
    End Property

#End Region


#Region "Tela Encomendas"
    ''' <summary>
    ''' Focus is set on every Loaded. The Static flag limits the rest to the first Loaded, because
    ''' WPF raises Loaded again whenever the element is re-attached. Running it twice would
    ''' subscribe Exibir_Comentario_Gerente twice and restart the checker on a new baseline.
    ''' </summary>
    Private Sub Tela_Movimento_Encomendas_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Setar_Foco()

        Static Carregado As Boolean = False
        If Carregado Then Exit Sub
        Carregado = True

        ' Each change of the customer's saved value triggers the manager-comment check. The check
        ' itself only acts while _Exibir_Comentarios_Gerente is armed.
        AddHandler Controlador_Encomendas.Detalhe_Cli_For.Valor_SalvarChanged, AddressOf Exibir_Comentario_Gerente

        ToggleButton_Busca.IsChecked = False

        ' All screen bindings resolve against the shared order controller from here on.
        Me.DataContext = Controlador_Encomendas

        ' The checker is given its container and started after the DataContext is set, so the
        ' watched controls already hold the bound values.
        _DC.Container = Tela_em_Si
        _DC.Start()

    End Sub


    ''' <summary>
    ''' Only MENU_CONFIGURAR_TELA is handled here; any other menu entry does nothing.
    ''' </summary>
    Private Sub Menu_Opcoes_Encomenda_Click(sender As Object, e As RoutedEventArgs)

        Dim strMenuClicado As String = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        Select Case strMenuClicado

            Case "MENU_CONFIGURAR_TELA"

                ' The permission captured at construction is checked here; when it is denied, the
                ' dialog returns focus to B_Novo.
                If Not _Permite_Abrir_Configuracao Then
                    Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "O funcionário '" & Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", , , , , , , Me.B_Novo)
                    Exit Sub
                End If

                Dim ConfiguracoesTela As UC_Movimento_Encomenda_Configuracoes
                ConfiguracoesTela = New UC_Movimento_Encomenda_Configuracoes()
                ConfiguracoesTela.Tela_Pai = Me

                ' The callback runs once the panel is shown. It focuses the stock-check option in
                ' corporate mode and the back button otherwise.
                Exibir_Tela(ConfiguracoesTela, Me.Tela_Raiz, Me.Tela_em_Si, True, 300, 0, True,
                             Sub()

                                 If Ambiente.Seguranca.Habilita_Corporate Then
                                     ConfiguracoesTela.Check_Verificar_Estoque.Focus()
                                 Else
                                     ConfiguracoesTela.B_Voltar.Focus()
                                 End If

                             End Sub)
        End Select

    End Sub
#Region "Botoes de Pesquisa"

    ''' <summary>
    ''' After a pick, focus goes to the order date; on cancel it returns to the customer code box.
    ''' The typed code seeds the search.
    ''' </summary>
    Private Sub TextBox_Cliente_Codigo_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles TextBox_Cliente_Codigo.Clicou_Lupa
        _isFornecedor = False
        Prepara_Fornecedor_Cliente(Me.DatePicker_Data_Encomenda, Me.TextBox_Cliente_Codigo.Text, Me.TextBox_Cliente_Codigo, _isFornecedor)
    End Sub

    ''' <summary>
    ''' Only arms the flag. The comment itself appears when Detalhe_Cli_For next raises
    ''' Valor_SalvarChanged.
    ''' </summary>
    Private Sub TextBox_Cliente_Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Cliente_Codigo.LostFocus
        _Exibir_Comentarios_Gerente = True
    End Sub

    ''' <summary>
    ''' Branch search is handled by Detalhe_Filial.Selecionar, seeded with the typed branch code and
    ''' given an empty margin.
    ''' </summary>
    Private Sub TextBox_Filial_Codigo_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles TextBox_Filial_Codigo.Clicou_Lupa

        Dim Margem As New Thickness

        Controlador_Encomendas.Detalhe_Filial.Selecionar(Me.Tela_Raiz, Me.Tela_em_Si,
          "Filiais - Busca", Me.TextBox_Cliente_Codigo, Nothing, Me.TextBox_Filial_Codigo.Text, Nothing, Nothing, Nothing,
          "", Nothing, Nothing, Margem, Me.TextBox_Filial_Codigo)

    End Sub

    ''' <summary>
    ''' The supplier is the last field before saving, so after a pick focus goes straight to
    ''' Button_Gravar.
    ''' </summary>
    Private Sub TextBox_Fornecedor_Codigo_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles TextBox_Fornecedor_Codigo.Clicou_Lupa
        _isFornecedor = True
        Prepara_Fornecedor_Cliente(Me.Button_Gravar, Me.TextBox_Fornecedor_Codigo.Text, Me.TextBox_Fornecedor_Codigo, _isFornecedor)
    End Sub

    ''' <summary>
    ''' Each click builds a new advanced search, so OnProdutoAvancadaSelecionado is attached once
    ''' per search instance, after the popup is opened.
    ''' </summary>
    Private Sub TextBox_Produto_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Produto_Codigo.Clicou_Lupa
        Dim busca = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Movimento, True, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", , True, New UC_Texto_Adicional_Busca_Avancada_2)
        busca.Abrir_Selecao(Tela_Raiz, Tela_em_Si, Me,
                            Me.TextBox_Produto_Codigo.Text, New Thickness(10, 10, 10, 10), Nothing, False, True, True, 0)
        AddHandler busca.Terminou_Pesquisa, AddressOf OnProdutoAvancadaSelecionado
    End Sub

    ''' <summary>
    ''' Cancel and a Nothing selection are ignored. Otherwise the product is loaded by the chosen
    ''' row's code. Campo_Incorreto for "Produto" marks the product box and focuses it, while any
    ''' other field focuses the save button. Codigo_Incompleto_Grade marks the box and arms
    ''' _Controle_Produto_Grade, so the up arrow opens the grid picker.
    ''' </summary>
    Private Sub OnProdutoAvancadaSelecionado(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv)
        If Cancelado Then
            Exit Sub
        End If

        If Entidade_Selecionada Is Nothing Then Exit Sub

        Dim f_Codigo_Incorreto As Campo_Incorreto
        Dim m_Controle As Control
        Try
            _Controle_Produto_Grade = False
            Controlador_Encomendas.Consulta_Produto(Entidade_Selecionada.Linha_Banco_Dados.Codigo)
        Catch ex_Codigo_Incorreto As Campo_Incorreto
            f_Codigo_Incorreto = ex_Codigo_Incorreto
            m_Controle = Button_Gravar
            If f_Codigo_Incorreto.Nome_Campo = "Produto" Then
                Me.TextBox_Produto_Codigo.Mensagem_Erro = f_Codigo_Incorreto.Message
                m_Controle = Me.TextBox_Produto_Codigo

            End If
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "erro", f_Codigo_Incorreto.Message, , , , , , , m_Controle)
        Catch Ex_Ja_Existe As Codigo_Incompleto_Grade
            Me.TextBox_Produto_Codigo.Mensagem_Erro = Ex_Ja_Existe.Message
            _Controle_Produto_Grade = True
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "erro", ex.Message, , , , , , , Me.Button_Gravar)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh search popup on each call. The title reads "Fornecedores - Busca" or
    ''' "Clientes - Busca" depending on Fornecedor, and three layouts are offered. Retorno_Foco
    ''' receives focus after a pick, and Retorno_Foco_Cancelamento receives it after a cancel.
    ''' </summary>
    Private Sub Prepara_Fornecedor_Cliente(Retorno_Foco As Control, Texto_Inicial As String, Retorno_Foco_Cancelamento As Control, Optional Fornecedor As Boolean = True)
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                                                                   If(Fornecedor, "Fornecedores", "Clientes") & " - Busca",
                                                                   {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                    "Estilo_Expander_Busca_Movimento",
                                                                    "Estilo_Borda_Externa_Movimento",
                                                                    "Nome",
                                                                    New CustomerSupplierSearchFilterView(),
                                                                    Nothing,
                                                                    Nothing,
                                                                    , False, Nothing, "", "Últimos Acessados", , True, , , , New Classe_Cli_For(False, False))

        ' Any layout switch inside the popup turns photo lookup on for its controller. The
        ' starting value is set just below.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub()

                                                                      _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True

                                                                  End Sub

        ' Photos are fetched from the start only when the popup opens in the complete layout.
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = If(_Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor", True, False)

        Dim Controlador_Filtro = _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro

        ' The filter is cleared and then restricted to one party type. For example, Fornecedor =
        ' True gives Tipo_Cliente False and Tipo_Fornecedor True, and the other type flags are set
        ' to Nothing.
        Controlador_Filtro.Limpar_Propriedades()


        Controlador_Filtro.Tipo_Cliente = Not Fornecedor
        Controlador_Filtro.Tipo_Comissionado = Nothing
        Controlador_Filtro.Tipo_Outros = Nothing
        Controlador_Filtro.Tipo_Revendedor = Nothing
        Controlador_Filtro.Tipo_Fornecedor = Fornecedor
        Controlador_Filtro.Tipo_Funcionario = Nothing
        Controlador_Filtro.Registros_Pagina = 3
        Controlador_Filtro.Ativo = True
        ' The popup's minimum size is this screen's current size, so it covers at least the whole
        ' screen.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth
        ' The popup sits 25 units in from the top and bottom and 30 from the left and right.
        Dim Margem As New Thickness
        Margem.Top = 25
        Margem.Bottom = 25
        Margem.Left = 30
        Margem.Right = 30
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_em_Si,
        Retorno_Foco, Texto_Inicial, Margem, Retorno_Foco_Cancelamento,,
        Me.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)

    End Sub

#End Region

#Region "Validações Botões"
#Region "Teclas de Atalho"

    ''' <summary>
    ''' e.Handled is set to True up front and reset to False only in Case Else. So every listed key
    ''' is consumed even when its target is disabled, while unlisted keys keep bubbling.
    ''' </summary>
    Private Sub Tela_Movimento_Encomendas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown


#Region "Teclas de Acesso"

        e.Handled = True

        Select Case e.Key

            ' F1 opens the help for this screen, identified by Tela_Enum.
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            ' Focus moves to the save button before Gravar. The field being edited therefore loses
            ' focus first, and its LostFocus work, such as the product lookup, runs before
            ' validation.
            Case Key.F2
                If Me.Button_Gravar.IsEnabled Then
                    Me.Button_Gravar.Focus()
                    Me.Button_Gravar.Gravar()
                End If

            ' F3 flips the list toggle only when it is enabled.
            Case Key.F3
                If Me.ToggleButton_Busca.IsEnabled Then
                    Me.ToggleButton_Busca.IsChecked = Not Me.ToggleButton_Busca.IsChecked
                End If

            Case Key.F11
                If Me.Button_Buscar.IsEnabled Then
                    Button_Buscar_Click()
                End If

            Case Key.Escape
                If Me.Botoes_Controle_Tela.IsEnabled Then
                    Me.Botoes_Controle_Tela.Fechar()
                End If

            Case Key.F5
                If Me.B_Novo.IsEnabled Then
                    B_Novo_Click()
                End If

            ' F7 moves the grid selection up and stops at the first row. With 5 rows and nothing
            ' selected it selects index 0; at index 0 it stays put.
            Case Key.F7
                If Me.DataGrid_Encomendas.IsEnabled Then

                    If (Me.DataGrid_Encomendas.HasItems) Then

                        If (Me.DataGrid_Encomendas.SelectedItems.Count = 0) Then
                            Me.DataGrid_Encomendas.SelectedIndex = 0
                        ElseIf (Me.DataGrid_Encomendas.SelectedIndex > 0) Then
                            Me.DataGrid_Encomendas.SelectedIndex -= 1
                        End If

                        Me.DataGrid_Encomendas.ScrollIntoView(Me.DataGrid_Encomendas.SelectedItem)

                    End If

                End If
            ' F8 moves the grid selection down and stops at the last row. With 5 rows and nothing
            ' selected it selects index 4; at index 4 it stays put.
            Case Key.F8
                If Me.DataGrid_Encomendas.IsEnabled Then

                    If (Me.DataGrid_Encomendas.HasItems) Then

                        If (Me.DataGrid_Encomendas.SelectedItems.Count = 0) Then
                            Me.DataGrid_Encomendas.SelectedIndex = Me.DataGrid_Encomendas.Items.Count - 1
                        ElseIf (Me.DataGrid_Encomendas.SelectedIndex < Me.DataGrid_Encomendas.Items.Count - 1) Then
                            Me.DataGrid_Encomendas.SelectedIndex += 1
                        End If

                        Me.DataGrid_Encomendas.ScrollIntoView(Me.DataGrid_Encomendas.SelectedItem)

                    End If

                End If
            Case Else
                e.Handled = False
        End Select

#End Region

    End Sub
#End Region

#Region "Gravação"

    ''' <summary>
    ''' Runs before the button saves. The steps are: permission for insert when Ordem is 0 or edit
    ''' otherwise, a pending product error, required fields, the optional duplicate check, stock,
    ''' the save itself and then the log. Any failure sets e.Ocorreu_Erro, and each step that fails
    ''' stops the later ones.
    ''' </summary>
    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao

        Dim strMsgLog As String
        Dim Cancelar_Gravacao As Boolean = False
        strMsgLog = ""
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Encomendas",
              If(Controlador_Encomendas.Linha.Ordem = 0,
                 Classe_Segurancas.Tipo_Funcao.Gravacao_Insercao,
                 Classe_Segurancas.Tipo_Funcao.Gravacao_Edicao), Me.Button_Gravar) Then

            e.Ocorreu_Erro = True

        Else
            ' True when the row is new: Ordem 0 gives CBool(1). It is captured before
            ' Gravar_Encomenda runs, so the log records whether the row was new when saving began.
            Cancelar_Gravacao = CBool(If(Controlador_Encomendas.Linha.Ordem <> 0, 0, 1))
            Try

                ' A message still on the product box, for example from an incomplete grid code,
                ' blocks saving until it is cleared.
                If (Me.TextBox_Produto_Codigo.Mensagem_Erro.Trim().Length > 0) Then

                    Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", Me.TextBox_Produto_Codigo.Mensagem_Erro, , , , , , , Me.TextBox_Produto_Codigo)
                    e.Ocorreu_Erro = True
                    Exit Sub
                End If

                ' Throws Campo_Obrigatorio_Branco. Its Nome_Campo is mapped below to the control
                ' that gets the message and focus.
                Me.Controlador_Encomendas.Validar_Campos_Obrigatorios()

                ' Runs only when the configuration asks for it. A positive return is the number of
                ' an existing matching order. Answering "Não", which is the default button, aborts
                ' the save.
                If Controlador_Encomendas.Controlador_Configuracao.VERIFICA_ENCOMENDAS_IGUAIS Then

                    Dim Ordem_Encomenda As Integer = Me.Controlador_Encomendas.Verificar_Encomendas_Iguais()

                    If Ordem_Encomenda > 0 Then
                        If Dialogo_Modal.Mostrar("Atenção", "Produto já encomendado para este cliente. Encomenda " & Ordem_Encomenda & vbNewLine &
                                       "Deseja gravar mesmo assim?", Me.Button_Gravar, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                       False, "Não") = "Não" Then
                            e.Ocorreu_Erro = True
                            Exit Sub
                        End If
                    End If
                End If

                ' Must run before Gravar_Encomenda, because the user's answer can set Reservar or
                ' zero Quantidade_Disponivel, and the save then uses those values.
                If Not Verificar_Estoque() Then
                    e.Ocorreu_Erro = True
                    Exit Sub
                End If

                ' After saving, the checker is restarted on the saved values and focus goes to
                ' B_Novo, ready for the next order.
                Me.Controlador_Encomendas.Gravar_Encomenda()

                Me._DC.Start()
                Me.B_Novo.Focus()
                ' The log action follows the flag captured before the save: Inserir for a new
                ' order, Alterar for an edited one. The customer code and product code are
                ' included in the text.
                If Cancelar_Gravacao Then
                    strMsgLog = "Gravou encomenda para o cliente " & Me.Controlador_Encomendas.Detalhe_Cli_For.Valor_Chave & ", produto " & Me.Controlador_Encomendas.Codigo_Produto
                    ' Grava log
                    Log.Escrever([Enum].Modulo.FINANCEIRO, [Enum].Telas.Encomendas, [Enum].Acao_INTERMEDIARIO.Inserir, strMsgLog)
                Else
                    strMsgLog = "Alterou encomenda para o cliente " & Me.Controlador_Encomendas.Detalhe_Cli_For.Valor_Chave & ", produto " & Me.Controlador_Encomendas.Codigo_Produto
                    ' Grava log
                    Log.Escrever([Enum].Modulo.FINANCEIRO, [Enum].Telas.Encomendas, [Enum].Acao_INTERMEDIARIO.Alterar, strMsgLog)
                End If

            Catch excecao_Campo As Campo_Obrigatorio_Branco
                ' Each known Nome_Campo marks its own control and sends focus there. A name that
                ' is not listed leaves focus on Button_Gravar and marks no field.
                e.Ocorreu_Erro = True
                Dim m_Controle_Focado As Object
                m_Controle_Focado = Me.Button_Gravar

                Select Case excecao_Campo.Nome_Campo
                    Case "Filial"
                        Me.TextBox_Filial_Codigo.Mensagem_Erro = excecao_Campo.Message
                        m_Controle_Focado = Me.TextBox_Filial_Codigo

                    Case "Cliente"
                        m_Controle_Focado = Me.TextBox_Cliente_Codigo
                        Me.TextBox_Cliente_Codigo.Mensagem_Erro = excecao_Campo.Message

                    Case "Produto"
                        m_Controle_Focado = Me.TextBox_Produto_Codigo
                        Me.TextBox_Produto_Codigo.Mensagem_Erro = excecao_Campo.Message

                    Case "Qtde."
                        m_Controle_Focado = Me.TextBox_Quantidade
                        Me.TextBox_Quantidade.Mensagem_Erro = excecao_Campo.Message

                    Case "Data"
                        m_Controle_Focado = Me.DatePicker_Data_Encomenda
                        Me.DatePicker_Data_Encomenda.Mensagem_Erro = excecao_Campo.Message

                    Case "Fornecedor"
                        m_Controle_Focado = Me.TextBox_Fornecedor_Codigo
                        Me.TextBox_Fornecedor_Codigo.Mensagem_Erro = excecao_Campo.Message

                End Select
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", excecao_Campo.Message, , , , , , , m_Controle_Focado)

            Catch excecao_Formato_Incorreto As Campo_Incorreto

                ' Only a "Produto" format error is tied to a control; any other field name focuses
                ' the save button.
                e.Ocorreu_Erro = True
                Dim m_Controle_Focado As Object
                m_Controle_Focado = Me.Button_Gravar

                Select Case excecao_Formato_Incorreto.Nome_Campo
                    Case "Produto"
                        m_Controle_Focado = Me.TextBox_Produto_Codigo
                        Me.TextBox_Produto_Codigo.Mensagem_Erro = excecao_Formato_Incorreto.Message

                End Select

                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", excecao_Formato_Incorreto.Message, , , , , , , m_Controle_Focado)

            Catch ex As Exception

                ' Any other exception cancels the save and shows its message, with focus on the
                ' save button.
                e.Ocorreu_Erro = True
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex.Message, , , , , , , Me.Button_Gravar)

            End Try

        End If

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' The controller fills the message, button captions, colors and default answer. An empty
    ''' message means no stock issue, and the function returns True. "Reservar" sets Reservar;
    ''' "Encomendar Total" or "Sim" sets Quantidade_Disponivel to 0; any other answer returns False,
    ''' and the save is cancelled.
    ''' </summary>
    Private Function Verificar_Estoque() As Boolean
        Dim strMensagem As String = "", Botao_Complementar() As String = Nothing, Cor_Complementar() As String = Nothing, Padrao As String = Nothing
        Controlador_Encomendas.Validar_Estoque_Produto(strMensagem, Botao_Complementar, Cor_Complementar, Padrao)
        If strMensagem.Trim().Length > 0 Then
            Dim bRet As String = Dialogo_Modal.Mostrar("Atenção", strMensagem, Me.Button_Gravar, Botao_Complementar, Cor_Complementar, False, Padrao)
            Select Case bRet
                Case "Reservar"
                    Controlador_Encomendas.Reservar = True
                    Return True
                Case "Encomendar Total", "Sim"
                    Controlador_Encomendas.Quantidade_Disponivel = 0
                    Return True
                Case Else
                    Return False
            End Select
        End If
        Return True
    End Function
#End Region

#Region "Eventos Botões Fornecedor"

    ''' <summary>
    ''' Cancel leaves both details untouched. In each branch the three values are written between
    ''' Desabilita_Buscas True and False, so setting the key runs with searches switched off.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa

        If Cancelado = True Then
            Exit Sub
        End If

        If _isFornecedor = True Then
            Me.Controlador_Encomendas.Detalhe_Fornecedor.Desabilita_Buscas = True
            Me.Controlador_Encomendas.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
            Me.Controlador_Encomendas.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem
            Me.Controlador_Encomendas.Detalhe_Fornecedor.Valor_Detalhe = Entidade_Selecionada.Nome
            Me.Controlador_Encomendas.Detalhe_Fornecedor.Desabilita_Buscas = False
        Else
            ' The flag is armed before Valor_Salvar is assigned, so the Valor_SalvarChanged raised
            ' by that assignment finds it True and shows the manager comment.
            _Exibir_Comentarios_Gerente = True
            Me.Controlador_Encomendas.Detalhe_Cli_For.Desabilita_Buscas = True
            Me.Controlador_Encomendas.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
            Me.Controlador_Encomendas.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
            Me.Controlador_Encomendas.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
            Me.Controlador_Encomendas.Detalhe_Cli_For.Desabilita_Buscas = False
        End If
    End Sub

#End Region



#Region "Eventos Face Busca"

    ''' <summary>
    ''' Reuses the overlay kept from a search with no results; otherwise it builds a new one.
    ''' </summary>
    Private Sub Button_Buscar_Click() Handles Button_Buscar.Click


        If _Tela_Busca Is Nothing Then
            _Tela_Busca = New UC_Busca_Encomendas
        End If

        Exibir_Tela(_Tela_Busca, Me.Tela_Raiz, Me.Tela_em_Si)

    End Sub

    ''' <summary>
    ''' With rows: the spinner and the overlay are hidden, the overlay is dropped and focus returns
    ''' to Buscar. Without rows: only the spinner is hidden, and the "no records" dialog opens
    ''' inside the overlay so the user can search again. The list toggle always mirrors whether rows
    ''' exist.
    ''' </summary>
    Private Sub _Controlador_Encomendas_Pesquisa_Concluida(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs) Handles _Controlador_Encomendas.Pesquisa_Concluida

        e.Handled = True

        If Me.Controlador_Encomendas.Lista_Tem_Registros Then
            Ocultar_Tela(_Tela_Busca.Espera_Circular, , , , , False)
            Ocultar_Tela(_Tela_Busca, , , , , False)


            _Tela_Busca = Nothing
            Me.Button_Buscar.Focus()
        Else
            Ocultar_Tela(_Tela_Busca.Espera_Circular, , , ,
                         Sub()
                             Dialogo.Exibir(_Tela_Busca.Tela_Raiz, _Tela_Busca.Tela_em_Si, "Atenção", "Nenhum registro encontrado.", , , , , , , _Tela_Busca.Button_Buscar)
                         End Sub, False)
        End If

        ' Ajusta Togglebutton
        Me.ToggleButton_Busca.IsChecked = Me.Controlador_Encomendas.Lista_Tem_Registros

        'mensagem de erro
        If e.Exception IsNot Nothing Then
            ' A search error is reported on the main screen, and focus then moves to the next
            ' element.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", e.Exception.Message, , , , , , , Nothing,
                           Sub()
                               Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                           End Sub)
        End If

    End Sub

    ''' <summary>
    ''' An order is loaded only if the user accepts discarding unsaved edits. B_Novo sets
    ''' SelectedIndex to -1, which arrives here with SelectedItem Nothing, so nothing is loaded.
    ''' </summary>
    Private Sub DataGrid_Encomendas_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles DataGrid_Encomendas.SelectionChanged


        If Me._DC.Confirma_Cancelar_Alteracoes(Me.Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then


            If Me.DataGrid_Encomendas.SelectedItem IsNot Nothing Then
                ' Grid rows are expected to be View_Encomendas, and only their Ordem is used to
                ' load the full order.
                Dim Ordem As Integer = DirectCast(Me.DataGrid_Encomendas.SelectedItem, View_Encomendas).Ordem


                ' The checker is restarted after loading, so the freshly loaded values are not
                ' counted as edits.
                Me.Controlador_Encomendas.Pesquisa_Encomenda(Ordem)
                Me._DC.Start()


            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles B_Informar_Sinal. A deposit needs a saved order (Ordem not 0) and no credit already
    ''' linked (Ordem_Credito_Cli_For = 0), which keeps it to one deposit per order.
    ''' </summary>
    Private Sub Button_Receber_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Informar_Sinal.Click

        If (Me.Controlador_Encomendas.Linha.Ordem = 0) Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "É necessário gravar uma Encomenda antes.", , , , , , , Me.TextBox_Filial_Codigo)
            Exit Sub
        End If

        If (Me.Controlador_Encomendas.Linha.Ordem_Credito_Cli_For <> 0) Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "Já foi lançado um sinal para esta Encomenda.", , , , , , , Me.B_Novo)
            Exit Sub
        End If

        Inicializar_Tela_Lancamento_Credito_Cliente_Empresa()


    End Sub

    ''' <summary>
    ''' The save button is enabled exactly while the checker reports unsaved changes.
    ''' </summary>
    Private Sub _DC_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DC.DirtyChanged
        Me.Button_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Closing is cancelled when the user declines to discard unsaved edits.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        If Not Me._DC.Confirma_Cancelar_Alteracoes(Me.Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            e.Cancelar = True
        End If
    End Sub

    ''' <summary>
    ''' Needs insert permission on "Cli_For". When the registration screen saves, the new record
    ''' becomes the order's customer; when it closes, focus moves on to the product code.
    ''' </summary>
    Private Sub B_Novo_Cliente_Click(sender As Object, e As RoutedEventArgs) Handles B_Novo_Cliente.Click

        If Not Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Cli_For",
               Classe_Segurancas.Tipo_Funcao.Gravacao_Insercao, Me.B_Novo_Cliente) Then
            Exit Sub
        End If

        Dim tlaClienteFornecedor As Tela_Cli_For
        tlaClienteFornecedor = New Tela_Cli_For()

        AddHandler tlaClienteFornecedor.Gravou_Cli_For, AddressOf Tela_Cli_For_Gravou_Cli_For
        AddHandler tlaClienteFornecedor.Fechou_Tela, AddressOf Tela_ClienteFornecedor_Fechou_Tela
        tlaClienteFornecedor.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_em_Si, Visibility.Visible, , , , , Menu_Pai)
    End Sub

    ''' <summary>
    ''' The customer registered from the order becomes the order's customer.
    ''' </summary>
    Private Sub Tela_Cli_For_Gravou_Cli_For(ByVal Cli_For As Cli_For)
        ' Armed before Valor_Salvar is set, so the manager comment for the new customer is shown.
        _Exibir_Comentarios_Gerente = True
        Me.Controlador_Encomendas.Detalhe_Cli_For.Desabilita_Buscas = True
        Me.Controlador_Encomendas.Detalhe_Cli_For.Valor_Chave = Cli_For.Codigo
        Me.Controlador_Encomendas.Detalhe_Cli_For.Valor_Salvar = Cli_For.Ordem
        Me.Controlador_Encomendas.Detalhe_Cli_For.Valor_Detalhe = Cli_For.Nome
        Me.Controlador_Encomendas.Detalhe_Cli_For.Desabilita_Buscas = False
    End Sub

    Private Sub Tela_ClienteFornecedor_Fechou_Tela()
        Me.TextBox_Produto_Codigo.Focus()
    End Sub

    ''' <summary>
    ''' The product registered from the order becomes the order's product.
    ''' </summary>
    Private Sub Tela_Produtos_Gravou_Prod(Prod_Serv As Prod_Serv)
        ' Setting Text in code does not move focus, so LostFocus would not fire; the lookup is
        ' called directly instead.
        Me.TextBox_Produto_Codigo.Text = Prod_Serv.Codigo
        TextBox_Produto_Codigo_LostFocus()
    End Sub

    ''' <summary>
    ''' After the product registration screen closes, the next field to fill is the quantity.
    ''' </summary>
    Private Sub Tela_Produtos_Fechou_Tela()
        Me.TextBox_Quantidade.Focus()
    End Sub

    ''' <summary>
    ''' Needs insert permission on "Prod_Serv". A product saved there is written into the product
    ''' code box and looked up.
    ''' </summary>
    Private Sub B_Novo_Produto_Click(sender As Object, e As RoutedEventArgs) Handles B_Novo_Produto.Click

        If Not Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Prod_Serv",
                   Classe_Segurancas.Tipo_Funcao.Gravacao_Insercao, Me.B_Novo_Produto) Then

            Exit Sub
        End If

        Dim tlaProdServ As New Tela_ProdServ
        AddHandler tlaProdServ.Gravou_Prod, AddressOf Tela_Produtos_Gravou_Prod
        AddHandler tlaProdServ.Fechou_Tela, AddressOf Tela_Produtos_Fechou_Tela

        tlaProdServ.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_em_Si, Visibility.Visible, True, , , True, Menu_Pai)

    End Sub

    ''' <summary>
    ''' Stops if the user keeps unsaved edits. Otherwise the checker is paused while the row is
    ''' reset, the selection is cleared and the error messages are removed, and it is restarted only
    ''' after focus is placed on the branch code.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click

        If Not Me._DC.Confirma_Cancelar_Alteracoes(Me.Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Exit Sub
        End If

        Me._DC.Pausado = True
        Me.Controlador_Encomendas.Nova_Linha()
        Me.DataGrid_Encomendas.SelectedIndex = -1
        Funcoes.Limpa_Mensagens_Erro(Me)
        Me.TextBox_Filial_Codigo.Focus()
        Me._DC.Start()

    End Sub





#End Region

    ''' <summary>
    ''' Needs delete permission and a saved row (Ordem not 0). The confirmation defaults to "Não",
    ''' and the deletion happens in OnApagarDialogoConcluido.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        Dim strMSG As String
        Dim dlgMensagem As Dialogo
        If Not Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Encomendas", Classe_Segurancas.Tipo_Funcao.Exclusao, Me.B_Apagar) Then
            Exit Sub
        End If

        If (Controlador_Encomendas.Linha.Ordem = 0) Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "Selecione uma conta para apagar.", , , , , , , Me.B_Apagar)
            Exit Sub
        End If

        strMSG = "Deseja apagar esse registro?"

        dlgMensagem = New Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Apagar", strMSG, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não", , , Me.B_Apagar)
        AddHandler dlgMensagem.Dialogo_Concluido, AddressOf OnApagarDialogoConcluido

    End Sub

    ''' <summary>
    ''' Any button other than "Não" deletes. The log texts and the Ordem are read before
    ''' Apagar_Linha and Nova_Linha replace the row. For example, Ordem 15, Filial 1 and Cliente 230
    ''' give "15 - Filial: 1 - Cliente: 230".
    ''' </summary>
    Private Sub OnApagarDialogoConcluido(ByVal Dialogo As Dialogo, ByVal ev As S9_Funcoes.Dialogo_Concluido_EventArgs)

        Dim strMensagemLog As String
        Dim strLinhaBanco As String
        If Dialogo.Botao_Selecionado <> "Não" Then

            Try


                strMensagemLog = Me.Controlador_Encomendas.Linha.Ordem & " - Filial: " & Me.Controlador_Encomendas.Linha.Codigo_Filial & " - Cliente: " & Me.Controlador_Encomendas.Linha.Codigo_Cliente
                Dim Ordem_Apagada As Integer = Me.Controlador_Encomendas.Linha.Ordem
#Region "Log"
                strLinhaBanco = "Ordem:" & Me.Controlador_Encomendas.Linha.Ordem &
                    " Filial:" & Me.Controlador_Encomendas.Linha.Codigo_Filial &
                    " Cliente:" & Me.Controlador_Encomendas.Linha.Codigo_Cliente &
                    " Produto:" & Me.Controlador_Encomendas.Linha.Codigo_Prod_Serv &
                    " Qtde:" & Me.Controlador_Encomendas.Linha.Quantidade
                ' Grava_Log below reads Linha.Ordem, so it runs before Nova_Linha resets the row.
                Me.Controlador_Encomendas.Apagar_Linha()

                Grava_Log("Apagou registro: " & strMensagemLog, Funcoes_Util_Dados.Tipo_Log.Apagar)
                Log.Escrever([Enum].Modulo.FINANCEIRO, [Enum].Telas.Encomendas, [Enum].Acao_BASICO.Apagar, strLinhaBanco)
#End Region
                Me.Controlador_Encomendas.Nova_Linha()
                ' Drops the deleted row from Lista so the grid stops showing it. The row is
                ' matched by the deleted order's Ordem.
                Dim Item_Apagado As View_Encomendas = Me.DataGrid_Encomendas.Items.OfType(Of View_Encomendas)().FirstOrDefault(Function(v) v.Ordem = Ordem_Apagada)
                If Item_Apagado IsNot Nothing Then
                    Me.Controlador_Encomendas.Lista.Remove(Item_Apagado)
                End If

            Catch ex As Exception
                S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Erro", ex.Message, , , , , , , Me.B_Apagar)
            End Try


        End If

    End Sub


#Region "Separar encomendas em pedidos de compras"

    ''' <summary>
    ''' Color and size are stored before the lookup runs, and the error is cleared, so the full grid
    ''' code no longer blocks saving.
    ''' </summary>
    Private Sub _Busca_Produto_Grade_Selecionou_Grade(ByVal Grade_Selecionada As View_Prod_Serv_Grade) Handles _Busca_Produto_Grade.Selecionou_Grade
        Me.TextBox_Produto_Codigo.Text = Grade_Selecionada.Codigo
        Me.Controlador_Encomendas.Ordem_Cor = Grade_Selecionada.Ordem_Cor
        Me.Controlador_Encomendas.Ordem_Tamanho = Grade_Selecionada.Ordem_Tamanho
        Me.TextBox_Produto_Codigo.Mensagem_Erro = ""
        TextBox_Produto_Codigo_LostFocus()
        Me.TextBox_Quantidade.Focus()
    End Sub

    ''' <summary>
    ''' Gerar_Pedido is an Async Sub, so the click handler only starts it.
    ''' </summary>
    Private Sub B_Gerar_Pedido_Click() Handles B_Gerar_Pedido.Click
        Gerar_Pedido()
    End Sub

    ''' <summary>
    ''' Without a configured purchase operation (ORDEM_MOVIMENTO_PEDIDO_COMPRA = 0), it offers to
    ''' open the purchase-order configuration. Otherwise it awaits Consultar_Pedido_Compra_Encomenda
    ''' and reports any exception in a dialog.
    ''' </summary>
    Private Async Sub Gerar_Pedido()

        If Controlador_Encomendas.Controlador_Configuracao.ORDEM_MOVIMENTO_PEDIDO_COMPRA = 0 Then

            Dim dlgConfirmacao As New Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "Para gerar pedido(s), é necessário informar uma operação de entrada na tela de Configurações da tela de Pedidos de Compra. Deseja fazer esta configuração agora?",
                                              New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Gravar", "Estilo_Botao_Busca"}, False, "Sim")

            AddHandler dlgConfirmacao.Dialogo_Concluido,
                Sub(dlg As Dialogo, ev As Dialogo_Concluido_EventArgs)

                    ' On "Não", focus goes to the branch code in corporate mode and to B_Novo
                    ' otherwise.
                    If dlg.Botao_Selecionado = "Não" Then

                        If Ambiente.Seguranca.Habilita_Corporate Then
                            Me.TextBox_Filial_Codigo.Focus()
                            Exit Sub
                        End If

                        Me.B_Novo.Focus()
                        Exit Sub

                    End If

                    ' Opening the configuration also needs the purchase-order configuration
                    ' permission.
                    If Not Classe_Permissoes_Telas_Configuracao.PEDIDO_COMPRA Then
                        Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "O funcionário '" & Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", , , , , , , Me.B_Gerar_Pedido)
                        Exit Sub
                    End If

                    ' The configuration panel shares the purchase-order controller. It is given
                    ' the control that should receive focus when it closes: the branch code in
                    ' corporate mode, B_Novo otherwise.
                    Dim tela = New UC_Encomenda_Pedido_Compra_Configuracoes(Controlador_Encomendas_Gerar_Pedidos, Me.Tela_Raiz, Me.Tela_em_Si,
                                                                        If(Ambiente.Seguranca.Habilita_Corporate, Me.TextBox_Filial_Codigo, Me.B_Novo))

                    Exibir_Tela(tela, Me.Tela_Raiz, Me.Tela_em_Si, True, 300, 0, True,
                            Sub()

                                If Ambiente.Seguranca.Habilita_Corporate Then
                                    tela.Operacao.Focus()
                                Else
                                    tela.B_Voltar.Focus()
                                End If

                            End Sub)

                End Sub

        Else

            Try

                Await Controlador_Encomendas.Consultar_Pedido_Compra_Encomenda()

            Catch Ex_Campo_Invalido As Campo_Incorreto

                ' A Campo_Incorreto carries its own Parent, which is used as the focus target.
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atençao", Ex_Campo_Invalido.Message, , , , , , , Ex_Campo_Invalido.Parent)

            Catch Ex As Exception

                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", Ex.Message, , , , , , , Me.TextBox_Filial_Codigo)

            End Try

        End If

    End Sub
    ''' <summary>
    ''' BeginInvoke queues the work on this screen's dispatcher thread. There the wait indicator is
    ''' hidden, and only after that a new results panel is built with this screen as parent and
    ''' shown. The checker is then restarted.
    ''' </summary>
    Private Sub Gravacao_Concluida() Handles _Controlador_Encomendas_Gerar_Pedidos.Gravacao_Concluida

        Dispatcher.BeginInvoke(Sub()

                                   Ocultar_Tela(_Espera, , , , Sub()
                                                                   _Tela_Resultados = New UC_Movimento_Encomenda_Pedidos_Gerados(Controlador_Encomendas_Gerar_Pedidos)
                                                                   _Tela_Resultados.Tela_Pai = Me
                                                                   Exibir_Tela(_Tela_Resultados, Tela_Raiz, Tela_em_Si)
                                                                   _DC.Start()
                                                               End Sub, False)
                               End Sub)
    End Sub

    ''' <summary>
    ''' Closing the results returns focus to the first entry field.
    ''' </summary>
    Private Sub Tela_REsultados_Fechou_Tela() Handles _Tela_Resultados.Fechou_Tela
        Me.TextBox_Filial_Codigo.Focus()
    End Sub

#End Region

    ''' <summary>
    ''' Any resize collapses the list toggle.
    ''' </summary>
    Private Sub Tela_Movimento_Encomendas_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        Me.ToggleButton_Busca.IsChecked = False
    End Sub


    ''' <summary>
    ''' The lookup runs first, so the flag reflects the current text. If the code is an incomplete
    ''' grid code, the picker opens, with the quantity as the next field, and the arrow key is
    ''' marked handled.
    ''' </summary>
    Private Sub TextBox_Produto_Codigo_Seta_Cima(sender As Object, e As Seta_CimaEventArgs) Handles TextBox_Produto_Codigo.Seta_Cima

        TextBox_Produto_Codigo_LostFocus()

        If (_Controle_Produto_Grade) Then
            e.Handled = True
            _Busca_Produto_Grade = New Tela_Busca_Produtos_Grade(Tela_Raiz, Tela_em_Si, Me.TextBox_Quantidade, Me.TextBox_Produto_Codigo.Text, Me.TextBox_Produto_Codigo)
        End If
    End Sub

    ''' <summary>
    ''' An empty code, only spaces, or "0" exits with the flag already False, so no lookup is made.
    ''' Campo_Incorreto shows a dialog, focused on the box when the field is "Produto".
    ''' </summary>
    Private Sub TextBox_Produto_Codigo_LostFocus() Handles TextBox_Produto_Codigo.LostFocus
        Try

            _Controle_Produto_Grade = False
            If (TextBox_Produto_Codigo.Text.Trim.Length() = 0 OrElse TextBox_Produto_Codigo.Text = "0") Then
                Exit Sub
            End If

            Controlador_Encomendas.Consulta_Produto(Me.TextBox_Produto_Codigo.Text)

        Catch ex_Codigo_Incorreto As Campo_Incorreto

            Dim m_Controle As Control
            m_Controle = Button_Gravar
            If ex_Codigo_Incorreto.Nome_Campo = "Produto" Then
                Me.TextBox_Produto_Codigo.Mensagem_Erro = ex_Codigo_Incorreto.Message
                m_Controle = Me.TextBox_Produto_Codigo
            End If
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "erro", ex_Codigo_Incorreto.Message, , , , , , , m_Controle)
        Catch ex_Ja_Existe As Codigo_Incompleto_Grade

            ' The partial product's code and name are kept in the controller. The box's message
            ' then blocks saving until a grid variant is chosen, which clears it.
            Me.Controlador_Encomendas.Codigo_Produto = ex_Ja_Existe.Codigo_Prod_Serv
            Me.Controlador_Encomendas.Nome_Produto = ex_Ja_Existe.Nome_Prod_Serv
            Me.TextBox_Produto_Codigo.Mensagem_Erro = ex_Ja_Existe.Message
            _Controle_Produto_Grade = True

        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Erro", ex.Message, , , , , , , Button_Gravar)
        End Try
    End Sub

#Region "Exibir Comentários Gerente"

    ''' <summary>
    ''' Acts only when the configuration enables it, the flag is armed and a customer is set. It
    ''' reads Comentarios_Gerente for the Cli_For whose Ordem equals Valor_Salvar. The flag is
    ''' cleared only after that lookup, so the early exits leave it as it was.
    ''' </summary>
    Private Sub Exibir_Comentario_Gerente()

        If Controlador_Encomendas.Controlador_Configuracao.EXIBE_OBSERVACAO_GERENTE = False Then Exit Sub

        If Not _Exibir_Comentarios_Gerente Then Exit Sub
        If Controlador_Encomendas.Detalhe_Cli_For.Valor_Salvar Is Nothing Then Exit Sub

        Dim codigo_cli_for As Integer = Controlador_Encomendas.Detalhe_Cli_For.Valor_Salvar

        Dim resultado As String = Me.Controlador_Encomendas.Contexto_Lista.Set(Of Cli_For)().Where(Function(Cliente) _
                                            Cliente.Ordem = codigo_cli_for) _
                                            .Select(Function(Cliente) Cliente.Comentarios_Gerente) _
                                            .FirstOrDefault

        Dim strComentario As String

        If Not String.IsNullOrWhiteSpace(resultado) Then

            strComentario = resultado


            strComentario = resultado

            ' Notes longer than 1400 characters are cut to fit. For example, a 2000-character note
            ' becomes its first 1397 characters plus "...", exactly 1400.
            If resultado.Length > 1400 Then
                strComentario = Left(resultado, 1397) & "..."
            End If

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Comentários do Gerente", strComentario, , , , , , , Me.TextBox_Produto_Codigo)

        End If

        _Exibir_Comentarios_Gerente = False

    End Sub

#End Region

#Region "Log"
    ''' <summary>
    ''' Writes an activity log line for this screen. It is tagged with the current order's Ordem and
    ''' the current branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Movimento, Tela_Enum, Tipo, _
                    Funcoes_Util_Dados.Nivel_Log.Atividade_Usuario, Descricao, Me.Controlador_Encomendas.Linha.Ordem, , , Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

#End Region

    ''' <summary>
    ''' Opens the credit entry prefilled with this order's branch and customer, the date from
    ''' MSSQL_GetDate and a description naming Sequencia_Movimento_Pedido. When it unloads, a saved
    ''' credit (Ordem not 0) is linked to the order and the order is saved again. The handler is
    ''' attached before the screen is shown.
    ''' </summary>
    Private Sub Inicializar_Tela_Lancamento_Credito_Cliente_Empresa()
        Dim tlaTela As New Tela_Lanc_Credito_Encomenda

        AddHandler tlaTela.Unloaded, Sub()
                                         If tlaTela.Controlador.Linha.Ordem <> 0 Then
                                             Controlador_Encomendas.Linha.Ordem_Credito_Cli_For = tlaTela.Controlador.Linha.Ordem
                                             Me.Controlador_Encomendas.Gravar_Linha()
                                         End If
                                         TextBox_Filial_Codigo.Focus()
                                     End Sub

        ' Each detail is copied between Desabilita_Buscas True and False, so setting its values
        ' runs with searches switched off.
        tlaTela.Controlador.Detalhe_Filial.Desabilita_Buscas = True
        tlaTela.Controlador.Detalhe_Filial.Valor_Salvar = Controlador_Encomendas.Detalhe_Filial.Valor_Salvar
        tlaTela.Controlador.Detalhe_Filial.Valor_Chave = Controlador_Encomendas.Detalhe_Filial.Valor_Chave
        tlaTela.Controlador.Detalhe_Filial.Valor_Detalhe = Controlador_Encomendas.Detalhe_Filial.Valor_Detalhe
        tlaTela.Controlador.Detalhe_Filial.Desabilita_Buscas = False

        tlaTela.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        tlaTela.Controlador.Detalhe_Cli_For.Valor_Salvar = Controlador_Encomendas.Detalhe_Cli_For.Valor_Salvar
        tlaTela.Controlador.Detalhe_Cli_For.Valor_Chave = Controlador_Encomendas.Detalhe_Cli_For.Valor_Chave
        tlaTela.Controlador.Detalhe_Cli_For.Valor_Detalhe = Controlador_Encomendas.Detalhe_Cli_For.Valor_Detalhe
        tlaTela.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

        tlaTela.Controlador.Linha.Data = tlaTela.Controlador.MSSQL_GetDate
        tlaTela.Controlador.Linha.Descricao = "Referente à encomenda " & Controlador_Encomendas.Linha.Sequencia_Movimento_Pedido
        tlaTela.Controlador.Linha.Descricao_Destino = "Referente à encomenda " & Controlador_Encomendas.Linha.Sequencia_Movimento_Pedido
        tlaTela.Controlador.Acao_Valor_Movimentado = Credito_Fornecedor_Acao_Valor_Movimentado.Pagamento_Cliente_Para_Empresa

        tlaTela.Exibir_Tela_Fora_Menu(Tela_Raiz, Tela_em_Si)

    End Sub

    ''' <summary>
    ''' In corporate mode the branch code gets keyboard focus. Otherwise B_Novo is recorded as the
    ''' focused element for this screen through FocusManager.
    ''' </summary>
    Public Sub Setar_Foco()
        If Ambiente.Seguranca.Habilita_Corporate Then
            TextBox_Filial_Codigo.Focus()
        Else
            FocusManager.SetFocusedElement(Me, B_Novo)
        End If
    End Sub

    ''' <summary>
    ''' On template columns, sorting by the code member swaps in the template that highlights the
    ''' code; any other sort path for the same header highlights the name. For example, sorting
    ''' "Cliente" by Codigo_Cliente picks Template_Cliente_Destaque_Codigo. Other headers and
    ''' non-template columns are left unchanged.
    ''' </summary>
    Private Sub DataGrid_Encomendas_Alterou_Ordenacao(ByVal coluna As Object, ByVal e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Encomendas.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna_Template As JaltaRioDataGridColuna_Template = e.Coluna
            Select Case Coluna_Template.Header
                Case "Filial"
                    If e.SortMemberPath = "Codigo_Filial" Then
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Filial_Destaque_Codigo")
                    Else
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Filial_Destaque_Nome")
                    End If
                Case "Cliente"
                    If e.SortMemberPath = "Codigo_Cliente" Then
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Cliente_Destaque_Codigo")
                    Else
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Cliente_Destaque_Nome")
                    End If
                Case "Produto"
                    If e.SortMemberPath = "Codigo_Prod_Serv" Then
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Produto_Destaque_Codigo")
                    Else
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Produto_Destaque_Nome")
                    End If
                Case "Tamanho"
                    If e.SortMemberPath = "Codigo_Tamanho" Then
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Tamanho_Destaque_Codigo")
                    Else
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Tamanho_Destaque_Nome")
                    End If
                Case "Cor"
                    If e.SortMemberPath = "Codigo_Cor" Then
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Cor_Destaque_Codigo")
                    Else
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Cor_Destaque_Nome")
                    End If
                Case "Fornecedor"
                    If e.SortMemberPath = "Codigo_Fornecedor" Then
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Fornecedor_Destaque_Codigo")
                    Else
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Fornecedor_Destaque_Nome")
                    End If
                Case "Gravada por"
                    If e.SortMemberPath = "Codigo_Operador" Then
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Operador_Destaque_Codigo")
                    Else
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Operador_Destaque_Nome")
                    End If
                Case "Pesquisa 1"
                    If e.SortMemberPath = "Codigo_Pesquisa_1" Then
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Pesquisa_1_Destaque_Codigo")
                    Else
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Pesquisa_1_Destaque_Nome")
                    End If
                Case "Pesquisa 2"
                    If e.SortMemberPath = "Codigo_Pesquisa_2" Then
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Pesquisa_2_Destaque_Codigo")
                    Else
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Pesquisa_2_Destaque_Nome")
                    End If
                Case "Pesquisa 3"
                    If e.SortMemberPath = "Codigo_Pesquisa_3" Then
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Pesquisa_3_Destaque_Codigo")
                    Else
                        Coluna_Template.CellTemplate = Me.FindResource("Template_Pesquisa_3_Destaque_Nome")
                    End If
            End Select
        End If
    End Sub

End Class
