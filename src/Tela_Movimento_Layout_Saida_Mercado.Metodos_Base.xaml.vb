' Code-behind for a sale screen in a supermarket layout. It shows dialogs, picks where focus
' returns, opens the sale search under the user's permissions, loads a sale by number, imports
' items from another sale and resets the screen for a new sale. Dialogs and searches open inside
' the innermost child movement screen when one exists, and take their focus target from
' Retorna_Objeto_Foco_Aba_Atual. A reset runs in a fixed order: Novo checks Permitir_Novo and the
' close confirmation, tells the checkout, then calls Novo_Base. Novo_Base clears state and calls
' Chama_Tela_Inicio_Limpar for defaults, and Setar_Foco places the cursor.
Imports Xceed.Wpf.DataGrid.Converters
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Edicao_Local
    Implements ITela_Movimento
    Implements ITela_Pai_Menu_Fiscal
    Implements S9_Classes.ITEF_Envio_Nota

#Region " Propriedades "

#End Region

#Region " Telas Chamadas "

#End Region

#Region " Métodos Gerais de Infraestrutura de Telas "


    ''' <summary>
    ''' Dialogs are hosted by the screen's own root and content grids unless a child movement screen
    ''' exists below Tela_Raiz. In that case the last one found hosts the dialog. Its Retorno_Foco
    ''' is used only when the caller passed no focus target.
    ''' </summary>
    Public Overloads Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As UIElement = Nothing, Optional Dialogo_Erro As Boolean = False, Optional Callback As Dialogo.CallBack_Opcional = Nothing)
        Dim Pai = Me
        Dim Container_Raiz_Dialogo = Tela_Raiz
        Dim Container_Em_Si_Dialogo = Tela_Em_Si
        '   Caso seja on do, descarto os argumentos pois prevelace a Tela Filha Movimento (Ex-USC_MOVIMENTO)
        Dim Tela_Filha = DirectCast(Arvore_Visual.Localiza_Visual_Children_Recursivo(Tela_Raiz, GetType(ITela_Filha_Movimento)).LastOrDefault, ITela_Filha_Movimento)
        If Tela_Filha IsNot Nothing Then
            Container_Raiz_Dialogo = Tela_Filha.Grid_Raiz
            Container_Em_Si_Dialogo = Tela_Filha.Grid_Em_Si
            If Retorno_Foco Is Nothing Then Retorno_Foco = Tela_Filha.Retorno_Foco
        End If

        Dim Callback_Dialogo As Dialogo.CallBack_Opcional = Nothing
        ' When no callback is given, Finalizou_Dialogo_Interno receives the dialog's completion,
        ' so a callback is always supplied.
        If Callback Is Nothing Then
            Callback_Dialogo = New Dialogo.CallBack_Opcional(AddressOf Finalizou_Dialogo_Interno)
        Else
            Callback_Dialogo = Callback
        End If

        ' No button captions are passed, and the dialog is shown at medium size. Dialogo_Erro is
        ' forwarded unchanged.
        Dialogo.Exibir(Container_Raiz_Dialogo, Container_Em_Si_Dialogo, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, , Retorno_Foco, Callback_Dialogo, , , Dialogo_Erro, True)
    End Sub

    ''' <summary>
    ''' Focus target chain, first non-null wins: the child movement screen's Predict_Focus, then
    ''' WPF's prediction to the right of Tela_Raiz, then the header search box. Dialogs and searches
    ''' in this class pass this result as the place focus returns to.
    ''' </summary>
    Public Function Retorna_Objeto_Foco_Aba_Atual() As Control
        Dim Objeto_Retorno_Foco As Control = Nothing

        '   Caso seja on do, descarto os argumentos pois prevelace a Tela Filha Movimento (Ex-USC_MOVIMENTO)
        Dim Tela_Filha = DirectCast(Arvore_Visual.Localiza_Visual_Children_Recursivo(Tela_Raiz, GetType(ITela_Filha_Movimento)).LastOrDefault, ITela_Filha_Movimento)
        If Tela_Filha IsNot Nothing Then
            Objeto_Retorno_Foco = Tela_Filha.Predict_Focus
        End If
        If Objeto_Retorno_Foco Is Nothing Then
            ' PredictFocus only asks WPF which element would receive focus moving right; focus is
            ' not moved here.
            Objeto_Retorno_Foco = Tela_Raiz.PredictFocus(System.Windows.Input.FocusNavigationDirection.Right)
        End If
        If Objeto_Retorno_Foco Is Nothing Then
            ' With no prediction from the child screen or the root, the header's product search
            ' box receives focus.
            Objeto_Retorno_Foco = _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ
        End If

        Return Objeto_Retorno_Foco
    End Function

#End Region

#Region " Métodos Abstrados Reimplementados "

    ''' <summary>
    ''' Reimplementar para buscar o moviemnto
    ''' </summary>
    Public Overridable Sub Buscar_Movimento(Container_Raiz As Grid, Container_Desabilitar As Grid, Retorno_Foco As Control, Controlador As Classe_Movimento, Exibir_Grade_Prod_Serv As Boolean, Optional Permite_Salvar_Filtros As Boolean = True) Implements ITela_Movimento.Buscar_Movimento
        ' Defaults for a normal sale search. Both are replaced when the controller is importing
        ' items from another sale.
        Dim CaminhoBusca As String = "Saídas - Busca"
        Dim CampoBusca As String = "Movimento_Saida"
        ' The flag is set before any check below runs, so it is already True when the permission
        ' check exits early.
        Buscando_Movimento = True

        ' The controller must be a Classe_Movimento_Saida_Tela_Saida; DirectCast throws
        ' InvalidCastException for any other type.
        Dim Controle = DirectCast(Controlador, Classe_Movimento_Saida_Tela_Saida)

        If Controlador.Busca_Importacao_Itens Then
            CaminhoBusca = "Importar Prod./Serv. de Outra Saída - Busca"
            CampoBusca = "Importar_Itens_Movimento_Saida"
        End If

        ' The permission to search sales is checked only for a normal search; an item-import
        ' search skips it.
        If Controlador.Busca_Importacao_Itens = False Then
            If Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_ENCONTRAR_F11 = False Then
                Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para buscar saídas.", Retorna_Objeto_Foco_Aba_Atual)
                Exit Sub
            End If
        End If

        Dim uc_Filtros As New UC_Movimento_Busca_Filtro_Basico_Saida
        ' A user limited to their own sales gets the seller filter fixed to themselves. Order,
        ' code and nickname are written while Desabilita_Buscas is True, and the seller panel is
        ' then disabled so it cannot be changed.
        If Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_ENCONTRAR_PROPRIAS_F11 = True Then
            Controle.Controlador_Filtros.Detalhe_Vendedor.Desabilita_Buscas = True

            Controle.Controlador_Filtros.Detalhe_Vendedor.Valor_Salvar = Ambiente.Usuario_Atual.Instancia.Ordem
            Controle.Controlador_Filtros.Detalhe_Vendedor.Valor_Chave = Ambiente.Usuario_Atual.Instancia.Codigo
            Controle.Controlador_Filtros.Detalhe_Vendedor.Valor_Detalhe = Ambiente.Usuario_Atual.Instancia.Apelido

            Controle.Controlador_Filtros.Detalhe_Vendedor.Desabilita_Buscas = False
            uc_Filtros.Stack_Vendendor.IsEnabled = False
        End If

        ' Without permission to save filters, the save and clear buttons of the filter panel are
        ' hidden.
        If Permite_Salvar_Filtros = False Then
            uc_Filtros.B_Gravar.Visibility = Visibility.Collapsed
            uc_Filtros.B_Limpar.Visibility = Visibility.Collapsed
        End If

        ' The search screen offers a simple and a complete template. The product/service grid is
        ' added only when Exibir_Grade_Prod_Serv is True, and the search field name depends on the
        ' import case set above.
        Dim Tela_Busca = New Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida)(CaminhoBusca, {"Busca_Simples_Movimento", "Busca_Completa_Movimento"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", uc_Filtros, , , , , , , "Últimos Acessados", , True, , , Ambiente.Versao_Shop.Pro, Controlador, New UC_Movimento_Busca_Filtro_Cabecalho_Saida, If(Exibir_Grade_Prod_Serv = True, New UC_Movimento_Busca_Conteudo_Adicional(Of Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida), Nothing), CampoBusca, )
        ' If the template selected at opening is the complete one, the list switches to the
        ' wrap-panel layout. The editable list is started only when it has no items source yet, so
        ' an existing list is not rebuilt.
        If Tela_Busca.Templates.SelectedItem IsNot Nothing Then
            If DirectCast(Tela_Busca.Templates.SelectedItem, Template_Busca).Nome_Template = "Busca_Completa_Movimento" Then
                Dim Painel = TryCast(Tela_Busca.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)
                If Painel IsNot Nothing Then Tela_Busca.ListBox_Busca.ItemsPanel = Painel
                If Tela_Busca.ListBox_Busca.ItemsSource Is Nothing Then
                    Tela_Busca.Controlador.Inicia_Lista_Editavel()
                End If

                Tela_Busca.Usar_Wrap_Panel = True
            End If
        End If

        '   Verifica o comportamento para quando achar uma unidade
        AddHandler Tela_Busca.Alterou_Template, AddressOf Tela_Busca_Alterou_Template
        ' Tela_Busca_Terminou_Pesquisa handles the end of the search, as the template change is
        ' handled above.
        AddHandler Tela_Busca.Terminou_Pesquisa, AddressOf Tela_Busca_Terminou_Pesquisa

        ' The search opens inside the given containers with margins of 45 left and right and 40
        ' top and bottom, and returns focus through Retorna_Objeto_Foco_Aba_Atual.
        Tela_Busca.Abrir_Selecao(Container_Raiz, Container_Desabilitar, Retorno_Foco, "", New Thickness(45, 40, 45, 40), Retorna_Objeto_Foco_Aba_Atual,, True)
    End Sub

#End Region

#Region " Métodos Abstrados "

    ''' <summary>
    ''' Prepara o evento de adição de propriedade em uma tela
    ''' </summary>
    ''' <param name="Nome_Propriedade">Nome da propriedade alterada na linha atual</param>
    Public Sub Envia_Propriedade_Alterada(Nome_Propriedade As String)
        ' Raises INotifyPropertyChanged.PropertyChanged so bindings on the named property re-read
        ' their value.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome_Propriedade))
    End Sub

#End Region

#Region " Métodos Implementados "

    ''' <summary>
    ''' Método utilizado para configurar alguma condição específica em uma busca
    ''' </summary>
    ''' <param name="Tela_Pai">Tela de busca</param>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
    End Sub

    ''' <summary>
    ''' Edita um movimento na tela de movimento
    ''' </summary>
    ''' <param name="Valor_Localizar">Objeto para identificar qual é o movimento a ser editado</param>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        ' As the sale screen's box: the sale of that number (or key, Usar_Ordem) is read with its
        ' items; a number that finds nothing leaves the sale on screen as it was.
        If Controlador_Movimento Is Nothing Then Exit Sub
        ' Editar_Ordem returns True when a sale was found and loaded; only then is the header's
        ' recording state refreshed. A missing controller exits before any lookup.
        If Await Controlador_Movimento.Editar_Ordem(Valor_Localizar, Volta_Primeira_Aba, False, Procura_Codigo, True,, Usar_Ordem) Then
            Mudar_Estado_Gravacao_Movimento_Cabecalho()
        Else
            ShowSequenceNotFoundDialog()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' WithEvents lets the Handles clause below follow whichever Dialogo instance is assigned here.
    ''' </summary>
    Private WithEvents _Dialogo_Importar_Itens_Novamente As Dialogo

#Region " Métodos Complexos Genéricos "

    Private Sub _Dialogo_Importar_Itens_Novamente_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Importar_Itens_Novamente.Dialogo_Concluido
        ' Only the exact caption "Não" cancels; any other selected button goes on to import.
        If Me._Dialogo_Importar_Itens_Novamente.Botao_Selecionado = "Não" Then Exit Sub

        Importar_Itens()
    End Sub


    ''' <summary>
    ''' Importar itens de uma outra saída
    ''' </summary>
    Private Sub Importar_Itens_Saida(Controlador_Origem As Classe_Movimento)
        ' When the sale already has items, the import waits for confirmation and runs from the
        ' dialog handler above. An empty list imports at once.
        If Controlador_Movimento.Controlador_Itens.Lista.Count > 0 Then
            _Dialogo_Importar_Itens_Novamente = Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Confirmar",
                                                       "Deseja realmente importar os itens da origem novamente?",
                                                       "Sim", "Não", True, , , , Retorna_Objeto_Foco_Aba_Atual, )
            Exit Sub
        End If

        Importar_Itens()
    End Sub

    ''' <summary>
    ''' True lets the screen be cleared. A sale already posted to finance or stock returns True at
    ''' once. Otherwise the result is False only when the configuration demands a password and
    ''' VENDAS_PODE_LIBERAR_LIMPAR_TELA, called with that setting, returns False.
    ''' </summary>
    Private Function Validar_Exige_Senha_Ao_Limpar() As Boolean
        If Controlador_Movimento.Linha.Efetivado_Financeiro OrElse Controlador_Movimento.Linha.Efetivado_Estoque Then
            Return True
        End If

        If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.EXIGE_SENHA_PARA_LIMPAR_TELA Then
            If Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_LIBERAR_LIMPAR_TELA(Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.EXIGE_SENHA_PARA_LIMPAR_TELA) = False Then
                Return False
            End If
        End If

        Return True
    End Function

    Public Overridable Function Permitir_Novo() As Boolean
        ' An empty item list or a superuser never needs the clearing check.
        If Me.Controlador_Movimento.Controlador_Itens.Lista.Count = 0 OrElse Ambiente.Usuario_Atual.Instancia.Superusuario Then Return True

        Return Validar_Exige_Senha_Ao_Limpar()
    End Function

    Public Overloads Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        ' The permission check runs before the close confirmation, so a refused user is never
        ' asked to confirm.
        If Permitir_Novo() = False Then Return False
        If Confirma_Fechar_Tela() = False Then Return False

        If Controlador_Movimento.Linha.Ordem > 0 Then
            If Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Acha1(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFE, Me.Controlador_Movimento.Linha.Ordem) Then
                If Me.Controlador_Movimento.Linha.Efetivado_Financeiro = True Then

                End If
            End If
        End If

        ' The checkout is told the current sale number before Novo_Base replaces the line, because
        ' that number is lost afterwards.
        If Controlador_Movimento.Controlador_Checkout IsNot Nothing Then
            Controlador_Movimento.Controlador_Checkout.Fechou_Movimento(Controlador_Movimento.Linha.Ordem)
        End If

        Novo_Base()
        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        Return True
    End Function

    Protected Sub Chama_Tela_Inicio_Limpar()
        ' When the configuration calls for the start panel, that panel collects operation, client
        ' and sellers, and the defaults below are skipped.
        If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.CHAMAR_TELA_ENTRADA_LIMPAR = True Then
            Chama_Tela_Inicio()
            Exit Sub
        End If

        If Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO > 0 Then
            Me.Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Ordem(Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO)
        End If
        ' Seller precedence: the configured first seller is replaced by the client's seller when
        ' it is non-zero. Example: configured 3, client seller 7, so 7 is used. When both are 0,
        ' the field _Ordem_Vendedor_Inicial is tried. The second seller comes only from the
        ' client.
        Dim Ordem_Cli_For_Inicial As Integer = Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO
        Dim Ordem_Vendedor_Inicial = Me.Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.ORDEM_VENDEDOR1_PADRAO
        Dim Ordem_Vendedor2_Inicial = 0

        If Ordem_Cli_For_Inicial > 0 Then
            Me.Controlador_Movimento.Inicia_Cli_For(Ordem_Cli_For_Inicial)
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor <> 0 Then Ordem_Vendedor_Inicial = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2 <> 0 Then Ordem_Vendedor2_Inicial = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2
        End If
        If Ordem_Vendedor_Inicial > 0 Then
            Me.Controlador_Movimento.Controlador_Vendedor_1.Acha1_Movimento_Ordem(Ordem_Vendedor_Inicial)
        ElseIf _Ordem_Vendedor_Inicial > 0 Then
            Me.Controlador_Movimento.Controlador_Vendedor_1.Acha1_Movimento_Ordem(_Ordem_Vendedor_Inicial)
        End If
        If Ordem_Vendedor2_Inicial > 0 Then
            Me.Controlador_Movimento.Controlador_Vendedor_2.Acha1_Movimento_Ordem(Ordem_Vendedor2_Inicial)
        End If

        Me.Controlador_Movimento.Linha.Ordem_Tabela_Preco = Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_TABELA_PADRAO
        ' The item defaults take the price table, the first seller and the client's second seller,
        ' so new item lines start with the header's choices.
        Me.Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Me.Controlador_Movimento.Linha.Ordem_Tabela_Preco, Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem, Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2, 0, Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo, Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido, Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem, Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido, , )

        ' Note model and presence indicator come from the configuration, and the Atualiza calls
        ' then apply them through the controller.
        Me.Controlador_Movimento.Linha.Modelo_Nota = Me.Controlador_Movimento.Configuracoes_Movimento.MODELO_NOTA_PADRAO
        Me.Controlador_Movimento.Linha.Indicador_Presencial = Me.Controlador_Movimento.Configuracoes_Movimento.INDICADOR_PRESENCIAL_PADRAO
        Me.Controlador_Movimento.Atualiza_Modelo_Nota()
        Me.Controlador_Movimento.Atualiza_Indicador_Presencial()

        ' The client data screen is opened only when needed, and on completion focus goes to the
        ' product search.
        Chamar_Tela_Dados_Cliente_Se_Necessario(AddressOf FocusProdServSearchFinal)
    End Sub

    Protected Overridable Sub Novo_Base()
        ' Flags for the payment, recording and stock steps are reset so the next sale starts those
        ' steps over.
        _Iniciado_Receber = False
        _Iniciado_Gravacao = False
        _Iniciado_Estoque = False

        If _UC_Recebimento_Pagamento IsNot Nothing AndAlso _UC_Recebimento_Pagamento.IsVisible Then
            Ocultar_Tela(_UC_Recebimento_Pagamento)
        End If
        ' The payment panel is hidden if visible and its reference dropped, so the next sale
        ' creates a new one.
        _UC_Recebimento_Pagamento = Nothing

        ' A new line is created before the defaults are applied, so Chama_Tela_Inicio_Limpar
        ' writes them into the new sale.
        Controlador_Movimento.Nova_Linha()

        Chama_Tela_Inicio_Limpar()

        Limpa_Mensagens_Erro(Me)

        ' All six stock and finance effectuation panels (posted, not posted, reversed) are hidden
        ' for the new sale.
        Ocultar_Aba_Efetivacao(Conteudo_Estoque_Efetivado)
        Ocultar_Aba_Efetivacao(Conteudo_Estoque_Nao_Efetivado)
        Ocultar_Aba_Efetivacao(Conteudo_Estoque_Desefetivado)

        Ocultar_Aba_Efetivacao(Conteudo_Financ_Efetivado)
        Ocultar_Aba_Efetivacao(Conteudo_Financ_Nao_Efetivado)
        Ocultar_Aba_Efetivacao(Conteudo_Financ_Desefetivado)
    End Sub


    Public Sub Setar_Foco(Optional Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco = True Then
            Exit Sub
        End If

        ' Valor_Localizar is an Object, so this is a late-bound comparison. Zero means no code was
        ' given: focus moves into the start panel when one exists, otherwise to the search box.
        ' Any other value focuses the search box.
        If Valor_Localizar = 0 Then
            If _UC_Movimento_Inicio IsNot Nothing Then
                _UC_Movimento_Inicio.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
            Else
                Me._UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
            End If
            Exit Sub
        End If

        Me._UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Public Overridable Sub Chama_Tela_Configuracoes(Container_Raiz As Grid, Container_Desabilitar As Grid) Implements ITela_Movimento.Chama_Tela_Configuracoes
        ' Without the settings permission, a warning is shown and the settings screen is not
        ' built.
        If Classe_Permissoes_Telas_Configuracao.VENDAS_SAIDAS = False Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de " &
                           "configurações.", , , False, , Tamanhos_Dialogo_Modal.Medio, , Retorna_Objeto_Foco_Aba_Atual, , , , , True)
            Exit Sub
        End If

        ' A new settings screen is created on each call, bound to this screen and the current sale
        ' configuration.
        _Tela_Saidas_Configuracoes = New Tela_Saidas_Configuracoes(Me, Controlador_Movimento_Tela_Saida.Configuracoes_Movimento)

        Exibir_Tela(_Tela_Saidas_Configuracoes, Container_Raiz, Container_Desabilitar)
    End Sub

    Public Sub Mover_Foco_Proximo() Implements ITela_Movimento.Mover_Foco_Proximo
        Me.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' Derived screens can override this to supply another start panel with the same initial
    ''' values.
    ''' </summary>
    Protected Overridable Function Instanciar_Tela_Inicio(Tela_Pai As Tela_Movimento_Layout_Saida_Mercado, Ordem_Operacao_Inicial As Integer, Ordem_Cli_For_Inicial As Long, Ordem_Vendedor_Inicial As Integer, Ordem_Tabela_Inicial As Integer, Ordem_Vendedor2_Inicial As Integer, Ordem_Comissionado_Inicial As Integer, Cod_Modelo_Nota As String, Cod_Indicador_Presencial As String) As UC_Movimento_Layout_Mercado_Inicial
        Return New UC_Movimento_Layout_Mercado_Inicial(Tela_Pai, Ordem_Operacao_Inicial, Ordem_Cli_For_Inicial, Ordem_Vendedor_Inicial, Ordem_Tabela_Inicial, Ordem_Vendedor2_Inicial, Ordem_Comissionado_Inicial, Cod_Modelo_Nota, Cod_Indicador_Presencial)
    End Function

    Protected Sub Chama_Tela_Inicio()
        ' The current user's order is passed as the first seller, and 0 for the second seller and
        ' the commissioned person. The operation, client, table, note model and presence values
        ' come from the configuration.
        Me._UC_Movimento_Inicio = Instanciar_Tela_Inicio(Me, Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO, Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO, Ambiente.Usuario_Atual.Instancia.Ordem, Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_TABELA_PADRAO, 0, 0, Me.Controlador_Movimento.Configuracoes_Movimento.MODELO_NOTA_PADRAO, Me.Controlador_Movimento.Configuracoes_Movimento.INDICADOR_PRESENCIAL_PADRAO)

        Exibir_Tela(Me.UC_Movimento_Inicio, Me.Tela_Raiz, Me.Tela_Em_Si, , 100)
    End Sub

#End Region

End Class
