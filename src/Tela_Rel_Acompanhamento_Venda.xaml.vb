' Drives a sales follow-up report screen whose fields bind to a report controller set as its
' DataContext. Printing asks the controller to search, and the controller's Pesquisa_Concluida
' event then opens the report behind a wait screen. Validation exceptions from that search are
' mapped back to the offending field before a warning dialog appears. Lookup buttons open detail
' searches that pass focus along a fixed chain of fields. The client and seller searches first
' resize this screen, then open a search panel, and write the chosen record back into the
' controller when it closes.
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Excecao
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports System.Windows
Imports System.Windows.Input


Public Class Tela_Rel_Acompanhamento_Venda
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel



#Region "Propriedades"
    ''' <summary>
    ''' Shared by the bindings, the print handler and every lookup; WithEvents lets
    ''' Controlador_Pesquisa_Concluida receive its Pesquisa_Concluida event.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Acompanhamento_Venda_Relatorio
    ''' <summary>
    ''' Duration in milliseconds for the seller search animations, converted to Integer at each use;
    ''' the client search uses a literal 100 instead.
    ''' </summary>
    Private Tempo As Decimal = 100
    ''' <summary>
    ''' One wait indicator reused by every report run: shown when the search finishes and hidden
    ''' once the report has been opened.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' WithEvents, so each new search panel assigned here is wired to
    ''' _Pesquisa_Cliente_Terminou_Pesquisa, and assigning a new panel drops the handler from the
    ''' previous one.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Same pattern as the client search: each new panel assigned here raises Terminou_Pesquisa
    ''' into _Pesquisa_Vendedores_Terminou_Pesquisa.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

#Region "Construtor"
    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        Me.InitializeComponent()
        ' Must follow InitializeComponent so the controls exist when bindings resolve against the
        ' controller.
        Me.DataContext = Controlador

        ' The branch help button is only shown when the running edition is Corporate; otherwise it
        ' is collapsed and takes no layout space.
        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Corporate Then
            Me.B_Ajuda_Filial.Visibility = Windows.Visibility.Visible
        Else
            Me.B_Ajuda_Filial.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

#End Region

#Region "Funções"

#Region "KeyDown"
    ''' <summary>
    ''' Marks the key as handled up front, and each branch that does not act resets Handled to False
    ''' so the key keeps routing.
    ''' </summary>
    Private Sub Tela_Rel_Acompanhamento_Venda_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        ' Reads the modifier state from the keyboard rather than from the event, masking out Shift
        ' and Alt so that only Control is tested.
        Dim Control_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P  'CTRL + P
                If Control_Pressionado Then
                    ' Ctrl+P prints only when the print button is enabled. The key stays handled
                    ' even when disabled, while a bare P is passed on for typing.
                    If Me.btnImprimir.IsEnabled Then Me.btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape is always swallowed, but the screen closes only while the print button is
                ' enabled.
                If Me.btnImprimir.IsEnabled Then Me.Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select
    End Sub
#End Region

#Region "Validação dos Campos"
    ''' <summary>
    ''' Handles both the button click and Ctrl+P. The log entry is written only when
    ''' Pesquisar_Acompanhamento returns without throwing, so failed validations are never logged as
    ''' prints.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim Dialogo As Dialogo = Nothing
        Dim Resultado_Dialogo As String = ""
        ' Stays Nothing when an exception names a field not listed below; the dialog is then shown
        ' with no control attached.
        Dim Controle As Windows.Controls.Control = Nothing
        Try
            Controlador.Pesquisar_Acompanhamento()
            Dim Detalhe As String = "Imprimiu relatório"
            S9_Classe_Dados.Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Movimento, Util.Log.Enum.Telas.Relatorios___Acompanhamento_de_Vendas, Util.Log.Enum.Acao_INTERMEDIARIO.Relatório, Detalhe)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Field names are matched exactly against the strings the controller puts in
            ' Nome_Campo; a renamed field on that side falls through silently.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Controle = Me.Text_Filiais
                    Me.Text_Filiais.Mensagem_Erro = ex.Message

                Case "Data Inicial"
                    Controle = Me.Data_De
                    Me.Data_De.Mensagem_Erro = ex.Message

                Case "Data Final"
                    Controle = Me.Data_Fim
                    Me.Data_Fim.Mensagem_Erro = ex.Message

                ' Example: an empty price table raises Campo_Obrigatorio_Branco with Nome_Campo
                ' "Tabela", so the combo gets the red message and is handed to the dialog.
                Case "Tabela"
                    Controle = Me.cbo_Tabela
                    Me.cbo_Tabela.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Covers an invalid start date and a branch the user may not access; both report their
            ' message on the field itself as well as in the dialog.
            Select Case ex.Nome_Campo

                Case "Data Inicial"
                    Controle = Me.Data_De
                    Me.Data_De.Mensagem_Erro = ex.Message

                Case "Filial Acesso"
                    Controle = Me.Text_Filiais
                    Me.Text_Filiais.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)


        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Corporate
            ' Radio buttons have no error text property, so for the two cost options only the
            ' control is handed to the dialog.
            Select Case ex.Nome_Campo

                Case "Cliente"
                    Controle = Me.Text_Cliente
                    Me.Text_Cliente.Mensagem_Erro = ex.Message

                Case "Custo no Momento da Venda"
                    Controle = Me.Radio_Custo

                Case "Custo Medio no Momento da Venda"
                    Controle = Me.Radio_Custo_Medio

                Case "Vendedor"
                    Controle = Me.Text_Vendedor
                    Me.Text_Vendedor.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            ' Any other failure is shown with an "Erro" title instead of "Atenção"; Controle is
            ' still Nothing at this point.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Runs after the controller finishes the search that the print handler started; the wait
    ''' screen covers the time spent building the report.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida() Handles Controlador.Pesquisa_Concluida
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True, Nothing)
        Dim Caminho_Logo As String = ""
        Caminho_Logo = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
        ' Tells the report which control to return focus to, so the print button regains focus
        ' after the report closes.
        S9_Classes.Relatorio.Retorno_Foco = Me.btnImprimir
        Controlador.Abrir_Relatorio()
        ' Hides with a 300 ms fade, longer than the 100 ms show, once Abrir_Relatorio has
        ' returned.
        Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
    End Sub

#Region "Detalhe Sub Tabelas"
#Region "Fabricante"
    ''' <summary>
    ''' Each product hierarchy lookup passes the next field as the focus target: Fabricante, Classe,
    ''' Subclasse, Grupo, Família, Pesquisa 1–3 and finally the print button.
    ''' </summary>
    Private Sub Text_Fabricante_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa
        ' The typed text is passed as the initial search term, and the field itself is passed as
        ' the control the selection fills.
        Controlador.Detalhe_Fabricante.Selecionar(Tela_Raiz, Tela_Em_Si, "Fabricantes - Busca", Text_Classe, Nothing, Me.Text_Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Fabricante, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region "Classe"
    Private Sub Text_Classe_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        Controlador.Detalhe_Classe.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes - Busca", Text_Subclasse, Nothing, Me.Text_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Classe, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region "Subclasse"
    Private Sub Text_Subclasse_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Subclasse.Clicou_Lupa
        Controlador.Detalhe_SubClasse.Selecionar(Tela_Raiz, Tela_Em_Si, "Subclasses - Busca", Text_Grupo, Nothing, Me.Text_Subclasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Subclasse, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "Grupo"
    Private Sub Text_Grupo_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa
        Controlador.Detalhe_Grupo.Selecionar(Tela_Raiz, Tela_Em_Si, "Grupos - Busca", Text_Familia, Nothing, Me.Text_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Grupo, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "Família"
    Private Sub Text_Familia_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        Controlador.Detalhe_Familia.Selecionar(Tela_Raiz, Tela_Em_Si, "Famílias - Busca", Text_Pesquisa1, Nothing, Me.Text_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Familia, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "Pesquisa 1"
    Private Sub Text_Pesquisa1_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        ' The title comes from the controller's Pesquisa1 label, so it reads e.g. "Cor - Busca"
        ' when that label is "Cor".
        Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa1 & " - Busca", Text_Pesquisa2, Nothing, Me.Text_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Pesquisa1, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "Pesquisa 2"
    Private Sub Text_Pesquisa2_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa2 & " - Busca", Text_Pesquisa3, Nothing, Me.Text_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Pesquisa2, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region "Pesquisa 3"
    Private Sub Text_Pesquisa3_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        ' Last lookup in the chain, so focus moves on to the print button after a selection.
        Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa3 & " - Busca", Me.btnImprimir, Nothing, Me.Text_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Pesquisa3, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region "Filiais"
    Private Sub Text_Filiais_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filiais.Clicou_Lupa
        ' Unlike the other lookups, the focus target is the branch field itself, so focus stays
        ' there after choosing a branch.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filiais, Nothing, Me.Text_Filiais.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Text_Filiais, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#End Region

#Region "Biblioteca Geral"
#Region "Clientes"
    ''' <summary>
    ''' Builds a fresh search panel on every click. It grows this screen to the panel's minimum size
    ''' with a height animation, then a width animation, and opens the panel only when the width
    ''' animation completes.
    ''' </summary>
    Private Sub Text_Cliente_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Text_Cliente.Clicou_Lupa
        ' The three template names are the layouts the panel can switch between; the last one is
        ' the full layout that also loads photos.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                                              {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                              "Estilo_Expander_Busca_Movimento",
                                                                                              "Estilo_Borda_Externa_Movimento",
                                                                                              "Nome",
                                                                                              New CustomerSupplierSearchFilterView,
                                                                                              Nothing, Nothing, False, False, Nothing, "",
                                                                                              "Últimos Acessados",
                                                                                              Nothing, True, Nothing, False,
                                                                                              Ambiente.Versao_Shop.Corporate,
                                                                                              New Classe_Cli_For(False, False),
                                                                                              Nothing, Nothing, "", Nothing)
        ' Photos are fetched only while the full layout is active; this handler follows later
        ' layout switches.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                       End Sub
        ' Sets the photo flag for the starting layout, because Alterou_Template only fires on
        ' later changes.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            ' Filters are cleared first so nothing from a previous search carries over, then
            ' narrowed to active records of the customer type only, three per page.
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Registros_Pagina = 3
            .Ativo = True

        End With
        ' 432×808 is the size this screen animates to and, through the completion callbacks, the
        ' size of the host window.
        _Pesquisa_Cliente.MinHeight = 432
        _Pesquisa_Cliente.MinWidth = 808
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Cliente.MinHeight), Nothing, 100, 0,
                                       Sub()
                                           Elemento.Height = _Pesquisa_Cliente.MinHeight
                                           ' The host window is resized only when it is a
                                           ' JaltaRioJanela_Host. Its width is set here when the
                                           ' height finishes, and its height when the width
                                           ' finishes.
                                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Cliente.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Cliente.MinWidth), Nothing, 100, 0,
                                        Sub()
                                            ' Opens the panel invisible and fades it in over 100
                                            ' ms. Focus moves to the seller field after a
                                            ' selection.
                                            _Pesquisa_Cliente.Opacity = 0
                                            _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Me.Text_Vendedor, Me.Text_Cliente.Text, New Thickness(10, 50, 10, 50), Me.Text_Cliente, False, True, True, True, True)
                                            Extensoes_Opacidade.Exibir(_Pesquisa_Cliente, 100, 0, Nothing, True)
                                            Elemento.Width = _Pesquisa_Cliente.MinWidth
                                            If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Cliente.MinHeight
                                            End If
                                        End Sub, False)
    End Sub
    ''' <summary>
    ''' Runs for both cancel and selection. This screen always shrinks back to the root's minimum
    ''' size before the result is checked.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Janela_Pai = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0,
                                       Sub() Elemento.Height = Me.Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0,
                                        Sub() Elemento.Width = Me.Tela_Raiz.MinWidth, True)

        ' A cancelled search or an empty selection leaves the controller's client untouched.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub
        ' Ordem, Codigo and Nome are written while Desabilita_Buscas is raised, and the flag is
        ' lowered only after all three are set; keep any new assignment inside that bracket.
        Me.Controlador.Detalhe_Cliente.Desabilita_Buscas = True
        Me.Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
        Me.Controlador.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
        Me.Controlador.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
        Me.Controlador.Detalhe_Cliente.Desabilita_Buscas = False
    End Sub
#End Region

#Region "Vendedores"


    ''' <summary>
    ''' Same flow as the client search, but with the Tempo duration, a wider panel (908) and focus
    ''' passed on to the start date after a selection.
    ''' </summary>
    Private Sub Text_Vendedor_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa

        _Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca",
                                                                                              {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                              "Estilo_Expander_Busca_Movimento",
                                                                                              "Estilo_Borda_Externa_Movimento",
                                                                                              "Nome",
                                                                                              New Tela_Funcionarios_Busca_Filtro,
                                                                                              Nothing, Nothing, False, False, Nothing, "",
                                                                                              "Últimos Acessados",
                                                                                              Nothing, True, Nothing, False,
                                                                                              Ambiente.Versao_Shop.Corporate,
                                                                                              New Classe_Funcionarios(False, False),
                                                                                              Nothing, Nothing, "", Nothing)
        ' Switches photo loading on only for the full employee layout; unlike the client search,
        ' no flag is set here for the starting layout.
        AddHandler _Pesquisa_Vendedores.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                          End Sub

        ' Clears the three single-role filters and sets the combined seller/technician option,
        ' listing three records per page; no Limpar_Propriedades call precedes these settings.
        With _Pesquisa_Vendedores.Controlador.Controlador_Filtro
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = False
            .Todos_Vendedor_Tecnico = True
            .Registros_Pagina = 3

        End With

        _Pesquisa_Vendedores.MinHeight = 432
        _Pesquisa_Vendedores.MinWidth = 908

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' Convert.ToInt32(100D) gives 100 ms for both animations, matching the fade duration
        ' passed through CInt below.
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Vendedores.MinHeight), Nothing, Convert.ToInt32(Tempo), 0,
                                       Sub()
                                           Elemento.Height = _Pesquisa_Vendedores.MinHeight
                                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Vendedores.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Vendedores.MinWidth), Nothing, Convert.ToInt32(Tempo), 0,
                                        Sub()
                                            _Pesquisa_Vendedores.Opacity = 0
                                            _Pesquisa_Vendedores.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Me.Data_De, Me.Text_Vendedor.Text, New Thickness(10, 50, 10, 50), Me.Text_Vendedor, False, True, True, True, True)
                                            Extensoes_Opacidade.Exibir(_Pesquisa_Vendedores, CInt(Tempo), 0, Nothing, True)
                                            Elemento.Width = _Pesquisa_Vendedores.MinWidth
                                            If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Vendedores.MinHeight
                                            End If
                                        End Sub, False)
    End Sub

    ''' <summary>
    ''' Restores this screen's size whether or not a seller was chosen, then ignores a cancel or a
    ''' Nothing selection.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
        Dim Janela_Pai = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, Convert.ToInt32(Tempo), 0,
                                       Sub() Elemento.Height = Me.Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, Convert.ToInt32(Tempo), 0,
                                        Sub() Elemento.Width = Me.Tela_Raiz.MinWidth, True)

        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' The seller's Apelido, not the full name, is shown as the detail text; the values are
            ' again written between raising and lowering Desabilita_Buscas.
            Me.Controlador.Detalhe_Vendedor1.Desabilita_Buscas = True
            Me.Controlador.Detalhe_Vendedor1.Valor_Salvar = Entidade_Selecionada.Ordem
            Me.Controlador.Detalhe_Vendedor1.Valor_Chave = Entidade_Selecionada.Codigo
            Me.Controlador.Detalhe_Vendedor1.Valor_Detalhe = Entidade_Selecionada.Apelido
            Me.Controlador.Detalhe_Vendedor1.Desabilita_Buscas = False
        End If
    End Sub

#End Region
#End Region


    ''' <summary>
    ''' The Static flag lives per screen instance. On the first Loaded the branch field gets focus;
    ''' on later Loaded events, with Corporate disabled, it is only marked required and focus is
    ''' left alone.
    ''' </summary>
    Private Sub Tela_Rel_Acompanhamento_Vendas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static Conhece_Filiais As Boolean = False
        ' With Corporate enabled, this test is always false, so every Loaded event falls through
        ' and refocuses the branch field.
        If Conhece_Filiais AndAlso Not Ambiente.Seguranca.Habilita_Corporate Then
            Me.Text_Filiais.Requerido = True
            Exit Sub
        End If
        Conhece_Filiais = True
        ' Without Corporate security, a branch must be chosen; the controller reports it as a
        ' blank "Filial" in the print handler.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Me.Text_Filiais.Requerido = True
        End If
        Me.Text_Filiais.Focus()
    End Sub
#End Region

    ''' <summary>
    ''' A Data Inicial error set by the print handler stays on Data_De until reset, so choosing a
    ''' new end date clears both its error and warning text.
    ''' </summary>
    Private Sub Data_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Fim.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Me.Data_De.Mensagem_Erro) Then
            Me.Data_De.Mensagem_Erro = ""
            Me.Data_De.Mensagem_Atencao = ""
        End If
    End Sub

    ''' <summary>
    ''' The Static popup lives per screen instance. A new popup is built only when none exists or
    ''' the previous one reports Fechado, so repeated clicks while it is open do nothing.
    ''' </summary>
    Private Sub B_Ajuda_Filial_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Filial.MouseUp
        Static popup_Ajuda_Filial As Ajuda_Filial_Acompanhamento_Venda
        If popup_Ajuda_Filial Is Nothing OrElse popup_Ajuda_Filial.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            popup_Ajuda_Filial = New Ajuda_Filial_Acompanhamento_Venda
            ' Shown relative to the help button, which serves as the anchor element.
            popup_Ajuda_Filial.Mostrar(Me, Me.B_Ajuda_Filial, Nothing)

        End If

    End Sub
End Class
