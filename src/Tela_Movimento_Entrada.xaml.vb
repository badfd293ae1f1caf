' Runs the entry screen for incoming goods on top of MovementScreenBase. It hands the base the
' entry controller, the child controls and the search screens that the base asks for through its
' Instancia and Instanciar overrides. It adds toolbar actions that import items from sales, other
' entries, transfers, XML, text and transfer files, and others for purchase orders, labels,
' receipts and third-party note data. Nearly every action reads and changes state through
' Controlador_Movimento and shows its outcome in dialogs rooted at Tela_Raiz and Tela_Em_Si. A
' DirtyChecker over Grid_Dados_Nota_Terceiro is built on the first load and restarted after saves,
' selections and checkout, so the note-save button is enabled only after an edit. The
' purchase-order merge sets _Junta_Pedido_Compra before it opens the entry search, and that
' search's completion handler reads the flag and then clears it.
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Movimento.Tela_Alteracao_Vendedor
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Movimento

Imports S9_Classes
Imports S9_Classes.Classe_Movimento_Item_Entrada
Imports S9_Classes.Classe_Movimento_Entrada_Tela_Entrada

Imports S9_DirtyChecker

Imports S9_Excecao.Excecoes.Validacao

Imports S9_Funcoes

Imports S9_Telas.MovementScreenBase

Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Threading.Tasks

Imports TXTextControl

Imports JaltaRioControls
Imports JaltaRio_Funcoes

Imports S9_Sync_Classes

#Region " Tela_Movimento_Entrada "

Public Class Tela_Movimento_Entrada
    Inherits MovementScreenBase

#Region " Propriedades (privadas) "

    ''' <summary>
    ''' Only Pedido_Compra_Junta_Pedido_MouseUp sets this, just before it opens the entry search.
    ''' The search's Terminou_Pesquisa handler reads it through Validar_Movimento_Importado and
    ''' resets it to False on every completion, cancelled or not. The question about deleting the
    ''' imported order therefore appears for that one search only, and a later ordinary search never
    ''' asks it.
    ''' </summary>
    Private _Junta_Pedido_Compra As Boolean

    ''' <summary>
    ''' Transforma_Pedido_Compra_MouseUp assigns this dialog. Because the field is WithEvents,
    ''' assigning it hooks _Dialogo_Pedido_Compra_Confirmacao_Dialogo_Concluido to the new dialog
    ''' and unhooks the previous one. That handler opens the operation picker when the answer is
    ''' "Sim".
    ''' </summary>
    Private WithEvents _Dialogo_Pedido_Compra_Confirmacao As Dialogo

    ''' <summary>
    ''' Gerar_Etiquetas_MouseUp assigns this question. On "Sim", its Dialogo_Concluido handler adds
    ''' the entry's items that are not deleted to the label list.
    ''' </summary>
    Private WithEvents _Dialogo_Etiqueta As Dialogo

    ''' <summary>
    ''' This dialog is assigned only after a partial receipt, and only when the order's financial
    ''' part had been effected before that receipt. Its Parametros_Adicionais carries the
    ''' Retorno_Copia_Entrada of the new order. The completion handler casts that value back and
    ''' opens the order in a new screen.
    ''' </summary>
    Private WithEvents _Dialogo_Pedido_Compra_Efetivar As Dialogo

    ''' <summary>
    ''' Validar_Movimento_Importado assigns this dialog after a merge search. Parametros_Adicionais
    ''' carries the View_Movimento_Pesquisa row that was imported, so the handler knows which order
    ''' to undo without keeping any other state.
    ''' </summary>
    Private WithEvents _Dialogo_Pedido_Compra_Junta As Dialogo

    Private _Carregou_Handler_Desefetivacao As Boolean = False

#End Region

#Region " Propriedades (protegidas) "

    Protected WithEvents _Tela_Liberar_Movimento As Tela_Liberar_Movimento

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Holds the configuration screen opened by Chama_Tela_Configuracoes. Each opening replaces it
    ''' with a new instance built over the current Configuracoes_Movimento.
    ''' </summary>
    Private _Tela_Configuracoes As Tela_Entradas_Configuracoes

#End Region

#Region " Propriedades (sobrescritas de bases) "

    ''' <summary>
    ''' The base uses this caption on the settlement tab. An entry pays its supplier, so the word is
    ''' "Pagamento" and not the receiving caption.
    ''' </summary>
    Public Overrides ReadOnly Property Titulo_Recebimento_Pagamento() As String
        Get
            Return "Pagamento"
        End Get
    End Property

#End Region

#Region " Wrappers para propriedades de controlador "

    ''' <summary>
    ''' Typed view of the base's _Controlador_Movimento. The cast holds because
    ''' Instancia_Controlador always builds a Classe_Movimento_Entrada_Tela_Entrada. Once Unloaded
    ''' sets the field to Nothing, this property also returns Nothing.
    ''' </summary>
    Public ReadOnly Property Controlador_Movimento() As Classe_Movimento_Entrada_Tela_Entrada
        Get
            Return CType(_Controlador_Movimento, Classe_Movimento_Entrada_Tela_Entrada)
        End Get
    End Property

#End Region

#Region " Wrappers para propriedades de UC_Movimento_Inicio "

    ''' <summary>
    ''' Typed view of the base's start panel. The cast holds because Instanciar_Tela_Inicio builds a
    ''' UC_Movimento_Inicio_Entrada. Mostrar_Recibo checks the property for Nothing before it uses
    ''' it, for the case where no start panel was made.
    ''' </summary>
    Public ReadOnly Property UC_Movimento_Inicio As UC_Movimento_Inicio_Entrada
        Get
            Return CType(_UC_Movimento_Inicio, UC_Movimento_Inicio_Entrada)
        End Get
    End Property

#End Region

#Region " Wrappers para propriedades de UC_Movimento_Prod_Serv "

    ''' <summary>
    ''' Typed view of the product and service panel. It is valid because
    ''' Instanciar_UC_Movimento_Prod_Serv returns UC_Movimento_Prod_Serv_Entrada. Many handlers take
    ''' Busca_ProdServ from its header as the control that gets focus back.
    ''' </summary>
    Public ReadOnly Property UC_Movimento_Prod_Serv As UC_Movimento_Prod_Serv_Entrada
        Get
            Return CType(_UC_Movimento_Prod_Serv, UC_Movimento_Prod_Serv_Entrada)
        End Get
    End Property

#End Region

#Region " Declaração de WithEvents Dinâmico "

    ''' <summary>
    ''' Watches the controls inside Grid_Dados_Nota_Terceiro, and its DirtyChanged event sets
    ''' B_Gravar_Nota.IsEnabled. It stays Nothing until the screen's first Loaded event creates it,
    ''' which is why Prepara_Tela tests it before calling Start.
    ''' </summary>
    Private WithEvents _DChecker_Dados_Nota_Terceiro As DirtyChecker

#End Region

#Region " Construtores "

    Public Sub New()
        ' The parameterless form always uses the start panel.
        Me.New(True)
    End Sub

    Public Sub New(ByVal Usar_Tela_Inicio As Boolean)

        ' Chains to the three-argument constructor with the Entradas screen type. The NFC-e and
        ' SAT combos are collapsed afterwards, and only on this path. A screen built directly
        ' through the three-argument constructor keeps them as the base left them.
        Me.New(Usar_Tela_Inicio, Enumerador.Movimento.Telas.Telas_Movimento.Entradas)

        Me.Combo_NFCe.Visibility = Windows.Visibility.Collapsed
        Me.Combo_SAT.Visibility = Windows.Visibility.Collapsed

    End Sub

    Public Sub New(ByVal Usar_Tela_Inicio As Boolean, ByVal Tipo_Tela As Enumerador.Movimento.Telas.Telas_Movimento)

        MyBase.New(Usar_Tela_Inicio, Tipo_Tela)

        ' Set after MyBase.New returns, so this value takes the place of whatever the base
        ' constructor left in _Tela_Enum and marks the screen's origin as Entradas.
        _Tela_Enum = Enumerador.Tela_Origem_Logs.Entradas

    End Sub

#End Region

#Region " Instanciar Controlador "

    ''' <summary>
    ''' The base calls this to build its controller. Desfazer_Pedido_Compra_Importado and the merge
    ''' button also call it to get separate, short-lived controllers. Each of those controllers
    ''' therefore carries the same supplier-mismatch alert handler.
    ''' </summary>
    Protected Overrides Function Instancia_Controlador() As Classe_Movimento
        Dim Controlador As New Classe_Movimento_Entrada_Tela_Entrada
        ' The item controller may raise Alertar_Fornecedor_Diferente while imports run through
        ' Executar_Acao_Assincrona or Task.Run. For that reason the handler checks the dispatcher
        ' before it touches any WPF control.
        AddHandler Controlador.Controlador_Itens.Alertar_Fornecedor_Diferente,
            Sub()
                If Application.Current.Dispatcher.CheckAccess() Then
                    ' Already on the UI thread, so the dialog is shown directly. Focus goes back
                    ' to the product search field, where the mismatching product was entered.
                    Me.Exibir_Dialogo("Atenção",
                                      "O produto informado não pertence a esse fornecedor.",
                                      Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ,
                                      False)
                Else
                    ' Dispatcher.Invoke is synchronous: the raising thread waits until
                    ' Exibir_Dialogo has run on the UI thread, and only then does the controller
                    ' continue with its work.
                    Application.Current.Dispatcher.Invoke(New Action(
                        Sub()
                            Me.Exibir_Dialogo("Atenção",
                                              "O produto informado não pertence a esse fornecedor.",
                                              Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ,
                                              False)
                        End Sub))
                End If
            End Sub
        Return Controlador
    End Function

#End Region

#Region " Instanciar Tela_Fila_De_Funcionarios "

    Protected Overrides Function Instancia_Tela_Fila_De_Funcionarios(Controlador As Classe_Movimento) As Tela_Fila_De_Funcionarios
        ' The Controlador argument is not used. The queue screen is built from this screen, and
        ' the screen holds the controller.
        Return New Tela_Fila_De_Funcionarios_Movimento(Me)
    End Function

#End Region

#Region " Instanciar UC_Movimento_Troca_Vendedor "

    Protected Overrides Function Instancia_Troca_Vendedor(Tela_Pai As MovementScreenBase, Tipo As UC_Movimento_Troca_Vendedor.Tipo_Vendedor) As UC_Movimento_Troca_Vendedor
        ' Returns the plain seller-swap control for the requested seller slot, with no
        ' entry-specific subclass.
        Return New UC_Movimento_Troca_Vendedor(Tela_Pai, Tipo)
    End Function

#End Region

#Region " Instanciar Tela_Movimento_Erro_Troca_Operacao "

    Protected Overrides Function Instanciar_Tela_Movimento_Erro_Troca_Operacao(Tela_Pai As MovementScreenBase, Erros As List(Of S9_Classes.Classe_Movimento.Erro_Troca_Operacao)) As TrocaOperacaoErroTela
        ' The list of failed items from an operation swap is passed through unchanged to the
        ' generic error screen.
        Return New TrocaOperacaoErroTela(Tela_Pai, Erros)
    End Function

#End Region

#Region " Chama_Tela_Inicio_Limpar "

    ''' <summary>
    ''' Runs when the screen is cleared. With USAR_TELA_ENTRADA set, the start panel gathers the
    ''' operation, the supplier and the defaults. Otherwise this method applies the configured
    ''' defaults itself in a fixed order: operation, supplier, price table, item defaults, note
    ''' model, presence indicator, Prepara_Tela, follow-up screens and finally the product panel.
    ''' Later steps read values that the earlier steps load.
    ''' </summary>
    Protected Overrides Sub Chama_Tela_Inicio_Limpar()

        If Controlador_Movimento.Configuracoes_Movimento.USAR_TELA_ENTRADA Then

            Chama_Tela_Inicio()

        Else

            ' A configured default operation is loaded only when it is positive and differs from
            ' the current one, where 0 means none is configured. For example, default 4 with
            ' current 4 does nothing, and default 4 with current 2 loads 4. The plain And
            ' evaluates both comparisons every time.
            If (Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO > 0) And _
                (Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO <> Controlador_Movimento.Controlador_Operacoes.Linha.Ordem) Then

                Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Ordem(Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO, False)

            End If

            ' The supplier follows the same rule: it is skipped when not configured (0) or when it
            ' is already the current supplier, so an unchanged supplier is not loaded again.
            Dim Ordem_Cli_For_Padrao As Integer = Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO

            If (Ordem_Cli_For_Padrao > 0) AndAlso (Ordem_Cli_For_Padrao <> Controlador_Movimento.Controlador_Cli_For.Linha.Ordem) Then
                Controlador_Movimento.Inicia_Cli_For(Ordem_Cli_For_Padrao)
            End If

            ' Price-table precedence: the supplier's own table wins whenever it is non-zero. For
            ' example, a configured default of 3 with supplier table 7 gives 7, while supplier
            ' table 0 keeps 3. This must come after Inicia_Cli_For because it reads the supplier
            ' just loaded.
            Dim Ordem_Tabela_Padrao As Integer = Controlador_Movimento.Configuracoes_Movimento.ORDEM_TABELA_PADRAO
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then
                Ordem_Tabela_Padrao = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco
            End If
            ' Stored on the movement line before the item defaults are set, because
            ' Inicializa_Padroes_Linha reads it back from Linha.Ordem_Tabela_Preco.
            Me.Controlador_Movimento.Linha.Ordem_Tabela_Preco = Ordem_Tabela_Padrao

            'Atualiza o controlador dos itens
            Me.Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Me.Controlador_Movimento.Linha.Ordem_Tabela_Preco,
                                                                                Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem,
                                                                                Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2,
                                                                                0,
                                                                                Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo,
                                                                                Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido,
                                                                                Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo,
                                                                                Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido,
                                                                                0,
                                                                                "")

            ' Both configured codes are written to the line first, and then the two Atualiza calls
            ' run against the values now stored on it.
            Me.Controlador_Movimento.Linha.Modelo_Nota = Me.Controlador_Movimento.Configuracoes_Movimento.MODELO_NOTA_PADRAO
            Me.Controlador_Movimento.Linha.Indicador_Presencial = Me.Controlador_Movimento.Configuracoes_Movimento.INDICADOR_PRESENCIAL_PADRAO
            Me.Controlador_Movimento.Atualiza_Modelo_Nota()
            Me.Controlador_Movimento.Atualiza_Indicador_Presencial()

            'essa função é chamada para preparar os campos da tela como CFOP, ICMS... usados/definidos posteriormente
            Me.Prepara_Tela(Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem, _
                        Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo, _
                        Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido, _
                        Ordem_Tabela_Padrao, _
                        Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem, _
                        Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo, _
                        Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido, _
                        Controlador_Movimento.Controlador_Comissionado.Linha.Ordem, _
                        CInt(Controlador_Movimento.Controlador_Comissionado.Linha.Codigo), _
                        Controlador_Movimento.Controlador_Comissionado.Linha.Nome, _
                        Controlador_Movimento.Ordem_Caixa_Padrao)

            ' Called only after Prepara_Tela, so the follow-up screens open over a movement whose
            ' defaults are already in place.
            Exibir_Telas_Apos_Iniciar_Movimento()

            ' The product and service panel is configured last, against a screen whose operation,
            ' supplier, table and sellers are already set.
            Me._UC_Movimento_Prod_Serv.Configurar(Me)

        End If

    End Sub

#End Region

#Region " Validar_Movimento "

    ''' <summary>
    ''' The base validation runs first, so its refusals are thrown before this one. Here a return
    ''' that the simplified exchange produced is refused, because that return is edited only on its
    ''' own screen.
    ''' </summary>
    Protected Overrides Sub Validar_Movimento()

        MyBase.Validar_Movimento()

        If CBool(Me.Controlador_Movimento.Entrada_Geraada_Atraves_Troca_Simplificada()) Then
            Throw New Exception("Não é possível editar esta devolução. Favor usar a tela de troca simplificada.")
        End If

    End Sub

#End Region

#Region " Instanciar UC_Movimento_Troca_Indicador_Presencial "

    Protected Overrides Function Instancia_Troca_Indicador_Presencial() As UC_Movimento_Troca_Presencial

        Return New UC_Movimento_Troca_Presencial(Me)

    End Function

#End Region

#Region " Instanciar Troca_Modelo_Nota "

    Protected Overrides Function Instancia_Troca_Modelo_Nota() As UC_Movimento_Troca_Modelo_Nota

        Return New UC_Movimento_Troca_Modelo_Nota(Me)

    End Function

#End Region

#Region " Validar_Troca_Aba "

    ''' <summary>
    ''' The base decides first, and this override can only turn an allowed switch into a refusal.
    ''' The payment tab is refused for an entry with no supplier (Ordem_Cli_For = 0). Every other
    ''' tab, and every base refusal, passes through unchanged.
    ''' </summary>
    Protected Overrides Function Validar_Troca_Aba(Aba As MovementScreenBase.Abas_Movimento) As Boolean

        Dim Troca_Permitida As Boolean = MyBase.Validar_Troca_Aba(Aba)
        If Troca_Permitida Then

            ' Focus goes back to the current tab's control, so the user stays where they were.
            If Aba = MovementScreenBase.Abas_Movimento.Recebimento AndAlso Controlador_Movimento.Linha.Ordem_Cli_For = 0 Then
                Me.Exibir_Dialogo("Atenção",
                                  "Essa entrada não possui um cliente. Não será possível abrir a aba de pagamento.",
                                  Me.Retorna_Objeto_Foco_Aba_Atual(),
                                  False)
                Return False
            End If

        End If

        Return Troca_Permitida

    End Function

#End Region

#Region " Instanciar Permissoes_Email "

    Protected Overrides Function Instanciar_Permissoes_Email() As Permissoes_Email
        ' Returns the entry-specific e-mail permissions object to the base.
        Return New Classe_Movimento_Entrada_Permissoes_Email
    End Function

#End Region

#Region " Configurar_Controladores_UC_Recebimento_Pagamento "

    ''' <summary>
    ''' Shared payment settings. Installment, wallet, bank slip, booklet, cash, credit, cheque,
    ''' dated cheque, card and bank-account forms are allowed, while unidentified entries and
    ''' vouchers are not. Instanciar_UC_Movimento_Recebimento_Pagamento_Frete uses it for the
    ''' freight payment screen.
    ''' </summary>
    Protected Overrides Sub Configurar_Controladores_UC_Recebimento_Pagamento(Tela As ReceiptPaymentScreen)

        Tela.Controlador.Configuracoes.Permite_Parcelamento = True
        Tela.Controlador.Configuracoes.Permite_Carteira = True
        Tela.Controlador.Configuracoes.Permite_Boleto = True
        Tela.Controlador.Configuracoes.Permite_Carne = True
        Tela.Controlador.Configuracoes.Permite_Dinheiro = True
        Tela.Controlador.Configuracoes.Permite_Credito = True
        Tela.Controlador.Configuracoes.Permite_Cheque_Pre = True
        Tela.Controlador.Configuracoes.Permite_Cheque = True
        Tela.Controlador.Configuracoes.Permite_Cartao_Convenio = True
        Tela.Controlador.Configuracoes.Permite_Cartao_Credito = True
        Tela.Controlador.Configuracoes.Permite_Cartao_Debito = True
        Tela.Controlador.Configuracoes.Permite_Conta_Bancaria = True
        Tela.Controlador.Configuracoes.Permite_Lancamento_Nao_Identificado = False
        Tela.Controlador.Configuracoes.Permite_Vale = False

        Tela.Exibe_Grid_Descricao_Contas = True

        ' This screen allows up to 999 cheques with Cheques_Prazo 999, while the main payment
        ' screen sets Cheques_Prazo to 1.
        Tela.Controlador.Configuracoes.Cheques_Permite_Alterar_Intervalo = True
        Tela.Controlador.Configuracoes.Cheques_Quantidade_Maxima = 999
        Tela.Controlador.Configuracoes.Cheques_Prazo = 999

        ' Fields stay editable only while the financial part is neither effected nor unwound. The
        ' non-short-circuit Or reads both flags, so, for example, effected = True gives
        ' Campos_Habilitados = False.
        Tela.Campos_Habilitados = Not (Me._Controlador_Movimento.Linha.Efetivado_Financeiro Or Me._Controlador_Movimento.Linha.Desefetivado_Financeiro)
        Tela.Exibe_Grid_Data_Quitacao = False
        Tela.Permite_Resumo = False

        Tela.Exibe_Troco_Rodape = False

    End Sub

    ''' <summary>
    ''' Builds the freight payment screen on the freight settlement controller, with Nothing for
    ''' both containers, and then applies the shared settings above. Antes_Chamar_Gravar_Linha later
    ''' validates this controller for a CIF freight.
    ''' </summary>
    Public Function Instanciar_UC_Movimento_Recebimento_Pagamento_Frete() As ReceiptPaymentScreen

        Dim uc As New ReceiptPaymentScreen(Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento_Frete, Nothing, Nothing)
        uc.Padding = New Thickness(75, 100, 75, 100)
        Me.Configurar_Controladores_UC_Recebimento_Pagamento(uc)
        Return uc

    End Function

#End Region

#Region " Instanciar Tela_Documentos "

    Protected Overrides Function Instanciar_Tela_Documentos() As DocumentRegistrationScreen
        ' Returns a fresh document registration screen each time the base asks for one.
        Return New DocumentRegistrationScreen
    End Function

#End Region

#Region " Instanciar Tela_Movimento_Dados_NFSe "

    Protected Overrides Function Instanciar_Tela_Dados_NFSe() As Tela_Movimento_Dados_NFSe
        ' The NFS-e data screen shares the controller and sends focus back to the product search
        ' field.
        Return New Tela_Movimento_Dados_NFSe(Controlador_Movimento, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
    End Function

#End Region

#Region " Instanciar Tela_Inicio "

    ''' <summary>
    ''' Builds the entry start panel. Tela_Pai is cast to Tela_Movimento_Entrada, so the call
    ''' succeeds only when it comes from this kind of screen.
    ''' </summary>
    Protected Overrides Function Instanciar_Tela_Inicio(Tela_Pai As MovementScreenBase,
                                                        Ordem_Operacao_Inicial As Integer,
                                                        Ordem_Cli_For_Inicial As Long,
                                                        Ordem_Vendedor_Inicial As Integer,
                                                        Ordem_Tabela_Inicial As Integer,
                                                        Ordem_Vendedor2_Inicial As Integer,
                                                        Ordem_Comissionado_Inicial As Integer,
                                                        Cod_Modelo_Nota As String,
                                                        Cod_Indicador_Presencial As String) As MovimentoInicioControl

        Return New UC_Movimento_Inicio_Entrada(CType(Tela_Pai, Tela_Movimento_Entrada),
                                               Ordem_Operacao_Inicial,
                                               Ordem_Cli_For_Inicial,
                                               Ordem_Vendedor_Inicial,
                                               Ordem_Tabela_Inicial,
                                               Ordem_Vendedor2_Inicial,
                                               Ordem_Comissionado_Inicial,
                                               Cod_Modelo_Nota,
                                               Cod_Indicador_Presencial)

    End Function

#Region " Atribui_Cli_For_Tela_Inicio "

    Public Overrides Sub Atribui_Cli_For_Tela_Inicio(Cli_For As Cli_For)

        ' Only the supplier's Ordem and Codigo go to the start panel, which does the rest of the
        ' loading itself.
        Me.UC_Movimento_Inicio.Seta_Cliente(Cli_For.Ordem, Cli_For.Codigo)

    End Sub

#End Region

#End Region

#Region " Instanciar UC_Movimento_Prod_Serv "

    Protected Overrides Function Instanciar_UC_Movimento_Prod_Serv() As UC_Movimento_Prod_Serv

        ' This is the concrete panel type that the UC_Movimento_Prod_Serv property casts back to.
        Return New UC_Movimento_Prod_Serv_Entrada

    End Function

#End Region

#Region " Verificar_Permissao_Enviar_NFe "

    ''' <summary>
    ''' NF-e sending is refused, by throwing with the message to show, when the user lacks
    ''' ENTRADAS_PERMITE_ENVIAR_NFE. It is also refused when a third-party note is already recorded,
    ''' that is, a non-empty Modelo together with Tipo_Documento "T".
    ''' </summary>
    Protected Overrides Sub Verificar_Permissao_Enviar_NFe()

        If Not Me.Controlador_Movimento.Controlador_Permissoes.ENTRADAS_PERMITE_ENVIAR_NFE Then
            Throw New Exception("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar NF-e.")
        End If

        If Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Modelo <> "" AndAlso
           Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Tipo_Documento = "T" Then
            Throw New Exception("Já há uma nota de terceiros informada para esta entrada. Não é possível enviar NF-e.")
        End If

    End Sub

#End Region

#Region " Instanciar UC_Movimento_Recebimento_Pagamento "

    ''' <summary>
    ''' Builds the main payment screen. It starts the cash detail at Ordem_Caixa, applies the
    ''' payment-form settings, loads this movement's settlement with Acha1 and then chooses the
    ''' chart-of-accounts item. It differs from the freight screen in using the root containers and
    ''' Permite_Alterar_Caixa_Padrao, in Cheques_Prazo 1 and in not allowing partial payment.
    ''' </summary>
    Protected Overrides Function Instanciar_UC_Movimento_Recebimento_Pagamento(Ordem_Caixa As Integer) As ReceiptPaymentScreen

        Dim uc As New ReceiptPaymentScreen(Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento, Tela_Raiz, Tela_Em_Si)
        uc.Controlador.Detalhe_Caixa.Inicializar()
        uc.Controlador.Detalhe_Caixa.Valor_Salvar = Ordem_Caixa

        uc.Controlador.Configuracoes.Permite_Alterar_Caixa = Me.Permite_Alterar_Caixa_Padrao

        uc.Controlador.Configuracoes.Permite_Parcelamento = True
        uc.Controlador.Configuracoes.Permite_Carteira = True
        uc.Controlador.Configuracoes.Permite_Boleto = True
        uc.Controlador.Configuracoes.Permite_Carne = True
        uc.Controlador.Configuracoes.Permite_Dinheiro = True
        uc.Controlador.Configuracoes.Permite_Credito = True
        uc.Controlador.Configuracoes.Permite_Cheque_Pre = True
        uc.Controlador.Configuracoes.Permite_Cheque = True
        uc.Controlador.Configuracoes.Permite_Cartao_Convenio = True
        uc.Controlador.Configuracoes.Permite_Cartao_Credito = True
        uc.Controlador.Configuracoes.Permite_Cartao_Debito = True
        uc.Controlador.Configuracoes.Permite_Conta_Bancaria = True
        uc.Controlador.Configuracoes.Permite_Lancamento_Nao_Identificado = False
        uc.Controlador.Configuracoes.Permite_Vale = False

        uc.Controlador.Configuracoes.Cheques_Permite_Alterar_Intervalo = True
        uc.Controlador.Configuracoes.Cheques_Quantidade_Maxima = 999
        uc.Controlador.Configuracoes.Cheques_Prazo = 1
        uc.Controlador.Configuracoes.Permite_Recebimento_Parcial = False

        ' The question about turning change into credit is asked only when Corporate is enabled
        ' and PERGUNTA_TRANSFROMAR_TROCO_EM_CREDITO is set. If either is false, the question is
        ' not asked.
        uc.Controlador.Configuracoes.Pergunta_Se_Troco_Transforma_Em_Credito = ((Ambiente.Seguranca.Habilita_Corporate) AndAlso (Me.Controlador_Movimento.Configuracoes_Movimento.PERGUNTA_TRANSFROMAR_TROCO_EM_CREDITO))

        ' Loads this movement's settlement before the account default is applied, so the
        ' Valor_Salvar written below lands on the loaded data.
        uc.Controlador.Acha1(Me.Controlador_Movimento.Linha.Ordem)

        ' Account precedence: the operation's E_Ordem_Plano_Contas3 when it is positive, otherwise
        ' PLANO_DE_CONTAS_PADRAO. For example, operation 0 with default 12 saves 12. When both are
        ' 0, the early return also skips the two grid settings at the end, which keep the
        ' control's own values.
        If (Me.Controlador_Movimento.Controlador_Operacoes.Linha.E_Ordem_Plano_Contas3 = 0) And (Me.Controlador_Movimento.Configuracoes_Movimento.PLANO_DE_CONTAS_PADRAO = 0) Then

            Return uc

        ElseIf Me.Controlador_Movimento.Controlador_Operacoes.Linha.E_Ordem_Plano_Contas3 > 0 Then

            uc.Controlador.Detalhe_Plano_Contas3.Valor_Salvar = _
                Me.Controlador_Movimento.Controlador_Operacoes.Linha.E_Ordem_Plano_Contas3

        Else

            uc.Controlador.Detalhe_Plano_Contas3.Valor_Salvar = _
                Me.Controlador_Movimento.Configuracoes_Movimento.PLANO_DE_CONTAS_PADRAO

        End If

        uc.Exibe_Grid_Data_Quitacao = False

        uc.Exibe_Grid_Descricao_Contas = True

        Return uc

    End Function

#End Region

#Region " Permitir_Novo "

    Public Overrides Function Permitir_Novo() As Boolean

        Return True

    End Function

#End Region

#Region " Instanciar Tela_Digita_Grade "

    Protected Overrides Function Instanciar_Tela_Digita_Grade() As Tela_Digita_Grade

        ' The grid entry screen gets the supplier's state, the current operation line, the
        ' movement's price table and the supplier's Simples Nacional flag, so the taxes for the
        ' chosen products follow this entry.
        Return New Tela_Digita_Grade(Digita_Grade, "", Nothing, Me.Controlador_Movimento.Controlador_Cli_For.Linha.Estado, Me.Controlador_Movimento.Controlador_Operacoes.Linha, True, False, True,
                                     Me.Controlador_Movimento.Linha.Ordem_Tabela_Preco, Me.Controlador_Movimento.Controlador_Cli_For.Linha.Usar_Impostos_Simples_Nacional)

    End Function

#End Region

#Region " Instanciar Tela_Busca (Overrided) "

    Protected Overrides Function Instanciar_Tela_Busca(Controlador_Busca As Classe_Movimento, _
    Permite_Checkout As Boolean) As MovementSearchScreen

        ' The entry search shares the root containers and passes on whether checkout is allowed.
        Return New Tela_Movimento_Busca_Entrada(Controlador_Busca, Tela_Raiz, Tela_Em_Si, Permite_Checkout)

    End Function

#End Region

#Region " Instancia_Troca_Operacao (sobrescrita) "

    Protected Overrides Function Instancia_Troca_Operacao() As OperationSwapControl

        ' Returns the entry-specific operation swap control, bound to this screen.
        Return New UC_Movimento_Troca_Operacao_Entrada(Me)

    End Function

#End Region

#Region " Instancia_Troca_Cli_For (sobrescrita) "

    Protected Overrides Function Instancia_Troca_Cli_For(Optional Representa_Comissionado As Boolean = False) As CustomerSwapControl
        ' Representa_Comissionado is not used. The control returned is always the supplier swap
        ' for entries.
        Return New UC_Movimento_Troca_Cliente_Entrada(Me)
    End Function

#End Region

#Region " Instancia_Troca_Tabela_Preco (sobrescrita) "

    Protected Overrides Function Instancia_Troca_Tabela() As UC_Movimento_Troca_Tabela

        ' Returns the entry-specific price-table swap control.
        Return New UC_Movimento_Troca_Tabela_Entrada(Me)

    End Function

#End Region

#Region " Instanciar Tela_Despesas_Acessoarias (sobrescrita) "

    Protected Overrides Function Instanciar_Tela_Despesas_Acessoarias() As Tela_Movimento_Despesas_Acessorias

        'Usa a busca da tela principal chamadora para ser usada na tela chamada
        Return New Tela_Movimento_Despesas_Acessorias(
            _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, Me)

    End Function

#End Region

#Region " Instanciar Tela_Descontos (sobrescrita) "

    Protected Overrides Function Instanciar_Tela_Descontos() As UC_Movimento_Descontos_Acrescimos

        ' Discount screen for the movement line, with 100 for each of the three numeric arguments
        ' and empty strings for the three text arguments.
        Return New UC_Movimento_Descontos_Acrescimos(
            Me, UC_Movimento_Descontos_Acrescimos.Tipo_Tela.Desconto, Me.Controlador_Movimento.Linha, 100D, 100D, 100D, "", "", "")

    End Function

#End Region

#Region " Validar Momento da Troca "

    ''' <summary>
    ''' Every kind of swap is blocked on a return that the simplified exchange produced. The refusal
    ''' message names the swap and returns focus to Retorno_Foco. Any other movement may swap.
    ''' </summary>
    Protected Overrides Function Validar_Momento_Troca(Tipo As MovementScreenBase.Tipo_Troca, Retorno_Foco As Control) As Boolean

        'Pega o nome do enum
        Dim Nome_Enum As String = Ex_Enumeradores.Ler_Nome(Tipo)
        ' For the Cli_For kind, the "[Cli_For]" part of the enum name is replaced by "Fornecedor",
        ' because on this screen that party is the supplier.
        If Tipo = Tipo_Troca.Cli_For Then Nome_Enum = Nome_Enum.Replace("[Cli_For]", "Fornecedor")

        If CBool(Me.Controlador_Movimento.Entrada_Geraada_Atraves_Troca_Simplificada()) Then
            Me.Exibir_Dialogo("Atenção",
                              "Não é possível trocar " & Nome_Enum & " desta devolução. Favor usar a tela de troca simplificada.",
                              Retorno_Foco,
                              False)
            Return False
        End If

        Return True

    End Function

#End Region

#Region " Permite Busca "

    Public Overrides Function Permite_Busca() As Boolean
        ' The F11 search depends only on the ENTRADAS_USAR_F11 permission.
        Return Me.Controlador_Movimento.Controlador_Permissoes.ENTRADAS_USAR_F11
    End Function

#End Region

#Region " Permissões Importação XML "

    ''' <summary>
    ''' XML import (Importar_XML_MouseUP) checks this permission after it has checked the operation.
    ''' </summary>
    Public Function Permite_Importar_XML() As Boolean
        Return Me.Controlador_Movimento.Controlador_Permissoes.ENTRADAS_PERMITE_IMPORTAR_XML
    End Function

    Public Function Permite_Configurar_Importacao_XML() As Boolean
        Return Me.Controlador_Movimento.Controlador_Permissoes.ENTRADAS_PERMITE_CONFIG_IMPORTACAO_XML
    End Function

#End Region

#Region " Chamada Tela_Entradas_Configuracoes "

    ''' <summary>
    ''' Without the ENTRADAS configuration permission, a refusal naming the current user is shown
    ''' and the method returns. Otherwise a new configuration screen is built over the movement's
    ''' configuration, shown with animation, and the opening is logged.
    ''' </summary>
    Public Overrides Sub Chama_Tela_Configuracoes(Container_Raiz As Grid, Container_Desabilitar As Grid)

        If Not Classe_Permissoes_Telas_Configuracao.ENTRADAS Then
            Dim Retorno As Dialogo.CallBack_Opcional = Nothing
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.Retorna_Objeto_Foco_Aba_Atual(),
                           Retorno, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        _Tela_Configuracoes = New Tela_Entradas_Configuracoes(Me, Me.Controlador_Movimento.Configuracoes_Movimento)

        Modulo_Animacoes.Exibir_Tela(_Tela_Configuracoes,
                                     Container_Raiz,
                                     Container_Desabilitar,
                                     True,
                                     300, 0, True)

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Abriu tela de configurações.")

    End Sub

#End Region

#Region " Antes_Chamar_Gravar_Linha "

    ''' <summary>
    ''' After the base checks, an entry whose settlement has started (_Iniciado_Receber) must carry
    ''' freight data that matches its freight type. Com_CIF needs a carrier, a description and a
    ''' valid freight payment. Sem_CIF needs only the carrier. Any other type adds nothing. A throw
    ''' here stops the save.
    ''' </summary>
    Protected Overrides Sub Antes_Chamar_Gravar_Linha(ByRef Continuar As Boolean)

        MyBase.Antes_Chamar_Gravar_Linha(Continuar)

        If _Iniciado_Receber Then
            ' Dados obrigatórios quando há pagamento de frete

            Select Case Me.Controlador_Movimento.Linha.Tipo_Recebimento_Frete_Enum

                Case Enumerador.Tipo_Recebimento_Frete.Com_CIF

                    ' Valor_Salvar 0 means no carrier is selected. The message also covers a
                    ' carrier with no supplier linked to it.
                    If Me.Controlador_Movimento.Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Salvar = 0 Then
                        Throw New Campo_Incorreto("Frete_Transportadora", "Não foi informada a transportadora ou não há um fornecedor associado.")
                    End If

                    ' Descrição do recebimento
                    If String.IsNullOrWhiteSpace(Me.Controlador_Movimento.Linha.Frete_Descricao_Conta) Then
                        Throw New Campo_Incorreto("Frete_Descricao", "O campo 'Descrição' deve ser preenchido.")
                    End If

                    ' Forma de pagamento
                    Try
                        ' Any failure from validating the freight payment is replaced by one
                        ' Campo_Obrigatorio_Branco on "Frete". The user then sees a single clear
                        ' message instead of the inner detail.
                        Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento_Frete.Validar_Dados()
                    Catch ex As Exception
                        Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco(
                            "Frete", "Determine a Forma de Pagamento do Frete antes de efetivar a Entrada.")
                    End Try

                Case Enumerador.Tipo_Recebimento_Frete.Sem_CIF

                    If Me.Controlador_Movimento.Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Salvar = 0 Then
                        Throw New Campo_Incorreto("Frete_Transportadora", "Não foi informada a transportadora ou não há um fornecedor associado.")
                    End If

            End Select

        End If

    End Sub

#End Region

#Region " Confirmou_Recebimento_Pagamento "

    Protected Overrides Sub Confirmou_Recebimento_Pagamento()

        ' The receipt lists the accounts the entry's settlement wrote: an entry not yet effected is saved first
        ' (its settlement with it) and the receipt follows that save (Finalizou_Realiza_Gravacao).
        If Not Me.Controlador_Movimento.Linha.Efetivado_Financeiro Then
            ' Finalizou_Realiza_Gravacao reads this flag and clears it after the save, and shows
            ' the receipt only if that save left the financial part effected.
            _Recibo_Apos_Gravar = True
            MyBase.Confirmou_Recebimento_Pagamento()
            Exit Sub
        End If

        Mostrar_Recibo()

    End Sub

    ''' <summary>The receipt of the accounts the effected entry's settlement wrote, as OBRIGATORIEDADE_IMPRESSAO_RECIBO says.</summary>
    Private Sub Mostrar_Recibo()

        ' Runs when no receipt is shown, and also after the receipt screen unloads. With
        ' LIMPAR_APOS_EFETIVAR set, it clears the screen and, if the start panel's new-entry
        ' button is enabled, makes that button the next focus.
        Dim Acao_Sem_Recibo As New UiCallback(
            Sub()

                If Me.Controlador_Movimento.Configuracao.LIMPAR_APOS_EFETIVAR Then

                    Me.B_Limpar_MouseUp()

                    If Me.UC_Movimento_Inicio IsNot Nothing Then

                        Dim ucinicio As UC_Movimento_Inicio_Entrada = Me.UC_Movimento_Inicio

                        If ucinicio.B_Nova.IsEnabled Then ucinicio.Proximo_Foco = ucinicio.B_Nova

                    End If

                End If

            End Sub)

        ' Builds the receipt from the accounts the settlement wrote. A pay-side account controller
        ' for Entradas shares this movement's payment forms, loads the settlement by
        ' Ordem_Financeiro, prepares its editable list, and then collects the child accounts whose
        ' Ordem_Pai equals that same Ordem_Financeiro.
        Dim Imprimir_Recibo As New UiCallback(
            Sub()

                Try

                    Dim Controlador_Contas As New Classe_Financeiro_Contas_Manutencao_v2(Enumerador.Financeiro.Pagar_Receber.Pagar,
                                                                                          Enumerador.Financeiro.Tela_De_Origem.Entradas)
                    Controlador_Contas.Formas_Recebimento_Pagamento = Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento
                    Controlador_Contas.Acha1(Me.Controlador_Movimento.Linha.Ordem_Financeiro, False)
                    Controlador_Contas.Inicia_Lista_Editavel()

                    ' The children are queried from Contexto_Lista, the context of the account
                    ' controller, after Inicia_Lista_Editavel has run, and are wrapped in an
                    ' ObservableCollection for Gerar_Recibo.
                    Dim Contas As ObservableCollection(Of IFinanceiro_Contas) =
                        Observable.ToObservableCollection(Of IFinanceiro_Contas)(
                            Controlador_Contas.Contexto_Lista.Set(Of Financeiro_Contas)().Where(
                                Function(Item) Item.Ordem_Pai = Me.Controlador_Movimento.Linha.Ordem_Financeiro).ToList())

                    Dim Recibo As Classe_Financeiro_Recibos = Controlador_Contas.Gerar_Recibo(Contas, False, False, False)

                    Dim Tela_Recibo As New Tela_Financeiro_Recibo(Enumerador.Financeiro.Tela_De_Origem.Entradas,
                                                                  True,
                                                                  Me.Controlador_Movimento.Configuracoes_Movimento.PERMITE_ALTERAR_INFORMACOES_RECIBO,
                                                                  False,
                                                                  False,
                                                                  Recibo,
                                                                  False)

                    ' When the receipt screen unloads, the no-receipt action runs. Clearing after
                    ' effecting therefore happens both when a receipt is shown and when it is not.
                    AddHandler Tela_Recibo.Unloaded,
                        Sub()
                            Dim Ao_Fechar As New UiCallback(Sub() Acao_Sem_Recibo.Invoke())
                            Ao_Fechar.Invoke()
                        End Sub

                    Modulo_Animacoes.Exibir_Tela(Tela_Recibo,
                                                 Me.Tela_Raiz,
                                                 Me.Tela_Em_Si,
                                                 True,
                                                 300, 0, True,
                                                 Sub() Tela_Recibo.B_Imprimir_Padrao.Focus())

                Catch ex As Exception

                    ' A failure while building or showing the receipt is shown with its message.
                    ' Dismissing that message still runs the no-receipt action, so the screen is
                    ' not left half-finished.
                    Dim Continuar As Dialogo.CallBack_Opcional = Sub() Acao_Sem_Recibo.Invoke()
                    Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message,
                                   Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                                   Continuar, "", TextAlignment.Center, False, True, False)

                End Try

            End Sub)

        ' OBRIGATORIEDADE_IMPRESSAO_RECIBO chooses what happens: the Imprimir code shows the
        ' receipt, the Perguntar code asks first (only "Sim" shows it), and any other value skips
        ' it.
        If Me.Controlador_Movimento.Configuracoes_Movimento.OBRIGATORIEDADE_IMPRESSAO_RECIBO =
            Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Obrigatoriedade.Imprimir) Then

            Imprimir_Recibo.Invoke()

        ElseIf Me.Controlador_Movimento.Configuracoes_Movimento.OBRIGATORIEDADE_IMPRESSAO_RECIBO =
            Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Obrigatoriedade.Perguntar) Then

            If Dialogo_Modal.Mostrar("Atenção",
                             "Deseja imprimir o recibo agora?",
                             Me.Retorna_Objeto_Foco_Aba_Atual,
                             {"Sim", "Não"},
                             {"Estilo_Botao_Busca", "Estilo_Botao_Apagar"}, False, "Sim", Tamanhos_Dialogo_Modal.Medio) = "Sim" Then

                Imprimir_Recibo.Invoke()

            Else

                Acao_Sem_Recibo.Invoke()

            End If

        Else

            Acao_Sem_Recibo.Invoke()

        End If

    End Sub

#End Region

#Region " Prepara_Aba_Financeiro "

    ''' <summary>
    ''' After the base preparation, the payment controller is marked as producing a return when the
    ''' operation type is the code for a customer merchandise return. The credit controller is then
    ''' built with the opposite flag, and the supplier's credit data is loaded. The flag must be set
    ''' first because both later calls use it.
    ''' </summary>
    Protected Overrides Sub Prepara_Aba_Financeiro()

        MyBase.Prepara_Aba_Financeiro()

        ' Tipo is compared with the enum code converted to a string, so the two values must match
        ' as text.
        Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Gerando_Devolucao =
            ((Me.Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Devolucao_de_Mercadoria_de_Cliente).ToString))

        Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Instanciar_Controlador_Credito(Not Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Gerando_Devolucao)
        Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Carrega_Informacoes_Credito_Cli_For()

    End Sub

#End Region

#Region " Botao Desefetivar - Toolbar "

#Region " Myself "

    ''' <summary>
    ''' An Async Sub cannot be awaited, so it catches its own exceptions. The unwinding itself is
    ''' done by Classe_Movimento_Tela_Saida.Desefetivar with this entry's controller and screen.
    ''' </summary>
    Private Async Sub Desefetivar()

        Try
            Await Classe_Movimento_Tela_Saida.Desefetivar(Controlador_Movimento, Me)
        Catch ex As Exception
            ' A refusal (an account the entry made was settled since) is told, and nothing is undone.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, B_Fechar_Titulo:=True, Tamanho_Dialogo:=S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno_Sem_Titulo)
        End Try

    End Sub

#End Region

    Private Sub B_Desefetivar_Movimento_MouseUp() Handles Desefetivar_Movimento.MouseUp

        ' Fire-and-forget: the click handler returns at Desefetivar's first Await, before the
        ' unwinding has finished.
        Desefetivar()

    End Sub

#End Region

#Region " Botao Copiar Entradas - Toolbar "

    ''' <summary>
    ''' Copies this entry under Ordem_Nova_Operacao while the wait indicator shows, then opens the
    ''' copy in a new screen. A Nothing result ends silently. A failure with no movement means the
    ''' source entry was deleted, and that is reported.
    ''' </summary>
    Private Async Function Copia_Entrada(Ordem_Nova_Operacao As Integer) As Task

        Dim Nova_Entrada As Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada =
            Await Me.Executar_Funcao_Assincrona_Aguarde(
                Function() Me.Controlador_Movimento.Copia_Entrada(Ordem_Nova_Operacao, Nothing, True, False))

        If Nova_Entrada Is Nothing Then Exit Function

        If Nova_Entrada.Falha AndAlso Nova_Entrada.Movimento Is Nothing Then

            Me.Exibir_Dialogo("Atenção",
                              "A " & Me._Controlador_Movimento.Entrada_Saida_Minusculo & " selecionada " & "não será copiada porque já foi apagada.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Function

        End If

        'Abre nova tela
        Dim Tela As New Tela_Movimento_Entrada(False)

        ' The new screen has no start panel and no thumbnail and is loaded with the copied
        ' movement. It is then configured under the Entradas submenu and handed to
        ' Menu_Pai.Desacoplar.
        Tela.Ignorar_Miniatura = True
        Tela.Carregar_Copia_Movimento(Nova_Entrada.Movimento)

        Tela.Configurar(Me.Menu_Pai, Me.Menu_Pai.Localiza_Item_Por_Nome("SubMenu_Movimento_Entradas"), "Entradas")
        Menu_Pai.Desacoplar(Tela)

    End Function

#End Region

#Region " Botao Buscar Movimento Tipo Inverso - Toolbar "

    ''' <summary>
    ''' Imports items from a sale into this entry. It requires the permission to import sales into
    ''' returns. For a customer return with IMPORTAR_PRODUTOS_VENDEDOR_ATUAL set, the current item
    ''' line must also have a seller; otherwise the seller field is marked and the search does not
    ''' open.
    ''' </summary>
    Protected Overrides Sub Buscar_Movimento_Tipo_Inverso()

        If Not Me.Controlador_Movimento.Controlador_Permissoes.ENTRADAS_PERMITE_IMPORTAR_SAIDA_NA_DEVOLUCAO Then
            Me.Exibir_Dialogo("Atenção",
                              "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar saídas na operação de devolução de mercadoria.",
                              Me.Importar_Operacao_Contraria,
                              False)
            Exit Sub
        End If

        If Me._Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Devolucao_de_Mercadoria_de_Cliente) AndAlso
            Me.Controlador_Movimento.Configuracoes_Movimento.IMPORTAR_PRODUTOS_VENDEDOR_ATUAL AndAlso
            Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor = 0 Then

            Dim Mensagem_Erro As String = "É necessário informar o vendedor dos produtos. Favor verificar."
            Me.Exibir_Dialogo("Atenção",
                              Mensagem_Erro,
                              Me._UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Vendedor,
                              False)
            ' Besides the dialog, the message stays on the seller field as its error text.
            Me._UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Vendedor.Mensagem_Erro = Mensagem_Erro
            Exit Sub

        End If

        Dim Titulo = "Saídas - Busca"
        Dim Nome_Tela_Chamadora = "Movimento_Saida"

        ' The completion handler clears this whether the search was cancelled or not.
        Me.Buscando_Movimento = True

        ' Busca
        Dim Controlador_Busca As New Classe_Movimento_Saida_Tela_Saida(True)
        ' Marks the sale controller as a search for importing items, so the selected sale's items
        ' are loaded into its Controlador_Itens.Lista_Tipo.
        Controlador_Busca.Busca_Importacao_Itens = True

        Dim Tela_Busca_Padrao As Tela_Busca_Movimento_Saida = New Tela_Busca_Movimento_Saida(Titulo,
                                                                                             New UC_Movimento_Busca_Filtro_Basico_Saida,
                                                                                             True,
                                                                                             Controlador_Busca,
                                                                                             Nome_Tela_Chamadora)

        Dim ListBox_Busca As JaltaRioDataGrid = Nothing
        Dim List_Seleciona As JaltaRioListBox = Tela_Busca_Padrao.ListBox_Busca

        ' On a selection, each sale item is copied by Transfere_Dados into a new
        ' Movimento_Item_Entrada bound to this entry's item controller. The whole list is then
        ' imported with the sale's customer. A cancel, or no entity selected, imports nothing.
        AddHandler Tela_Busca_Padrao.Terminou_Pesquisa,
            Sub(Cancelado As Boolean, Entidade_Selecionada As View_Movimento_Pesquisa)

                Me.Buscando_Movimento = False

                If Not Cancelado Then

                    If Entidade_Selecionada Is Nothing Then Exit Sub

                    Dim Lista_Itens As New List(Of Movimento_Item)

                    For Each Item In Tela_Busca_Padrao.Controlador.Controlador_Itens.Lista_Tipo

                        Dim Item_Entrada As New Movimento_Item_Entrada(Me.Controlador_Movimento.Controlador_Itens)
                        Transfere_Dados(Of Movimento_Item, Movimento_Item_Entrada)(Item, Item_Entrada)
                        Lista_Itens.Add(Item_Entrada)

                    Next

                    Me.Importar_Itens_Entrada(Lista_Itens, Tela_Busca_Padrao.Controlador.Controlador_Cli_For.Linha)

                End If

            End Sub

        ' When the full template is selected on opening, the list switches to the wrap panel and,
        ' if it has no ItemsSource yet, the editable list is started.
        If Tela_Busca_Padrao.Templates.SelectedItem IsNot Nothing AndAlso
            CType(Tela_Busca_Padrao.Templates.SelectedItem, Template_Busca).Nome_Template = "Busca_Completa_Movimento" Then

            Dim Panel As ItemsPanelTemplate = CType(Tela_Busca_Padrao.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)
            If Panel IsNot Nothing Then Tela_Busca_Padrao.ListBox_Busca.ItemsPanel = Panel

            If Tela_Busca_Padrao.ListBox_Busca.ItemsSource Is Nothing Then Tela_Busca_Padrao.Controlador.Inicia_Lista_Editavel()

            Tela_Busca_Padrao.Usar_Wrap_Panel = True

        End If

        Tela_Busca_Padrao.Abrir_Selecao(Me.Tela_Raiz,
                                           Me.Tela_Em_Si,
                                           Me.Retorna_Objeto_Foco_Aba_Atual,
                                           "",
                                           New Thickness(45, 40, 45, 40),
                                           Me.Retorna_Objeto_Foco_Aba_Atual,
                                           False, True, False, False, False)

    End Sub

#End Region

    ''' <summary>
    ''' Opens the entry search over the given controller. When that controller's
    ''' Busca_Importacao_Itens is False, the selection loads the entry into this screen. When it is
    ''' True, the entry's items are imported instead; the purchase-order merge uses that mode.
    ''' </summary>
    Public Overloads Overrides Sub Buscar_Movimento(Container_Raiz As Grid, Container_Desabilitar As Grid, Retorno_Foco As Control, Controlador As Classe_Movimento, Exibir_Grade_Prod_Serv As Boolean, Optional Permite_Salvar_Filtros As Boolean = True)

        Me.Buscando_Movimento = True

        Dim Tela_Busca_Padrao As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)
        Dim Titulo_Tela As String

        Dim Controle_Filtro As MovimentoBuscaFiltroBasico
        ' Fiscal mode uses a different basic filter control.
        If Not Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Controle_Filtro = New UC_Movimento_Busca_Filtro_Basico_Entrada
        Else
            Controle_Filtro = New UC_Movimento_Busca_Filtro_Basico_Entrada_Fiscal
        End If

        If Me.Controlador_Movimento.Controlador_Filtros IsNot Nothing Then

            ' When neither date is set, the filter defaults to today on the server clock: at
            ' 14:30, Data_Inicial is 00:00:00 and Data_Final is 23:59:59 of that day. If even one
            ' date is set, both are left as they are.
            If Not Me.Controlador_Movimento.Controlador_Filtros.Data_Inicial.HasValue _
                AndAlso Not Me.Controlador_Movimento.Controlador_Filtros.Data_Final.HasValue Then

                Dim dh = Me.Controlador_Movimento.Controlador_Filtros.MSSQL_GetDate()

                Me.Controlador_Movimento.Controlador_Filtros.Data_Inicial = dh.Date
                Me.Controlador_Movimento.Controlador_Filtros.Data_Final = dh.Date.AddDays(1).AddSeconds(-1)

            End If

        End If

        ' When filters may not be saved, the save and clear buttons are collapsed.
        If Not Permite_Salvar_Filtros Then

            Controle_Filtro.B_Gravar.Visibility = Windows.Visibility.Collapsed
            Controle_Filtro.B_Limpar.Visibility = Windows.Visibility.Collapsed

        End If

        If Not Controlador.Busca_Importacao_Itens Then
            Titulo_Tela = "Entradas - Busca"
        Else
            Titulo_Tela = "Importar Prod./Serv. de Outra Entrada - Busca"
        End If

        Dim Conteudo_Adicional As UC_Movimento_Busca_Conteudo_Adicional(Of Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)
        ' The extra product and service content appears in the results only when
        ' Exibir_Grade_Prod_Serv is True.
        If Not Exibir_Grade_Prod_Serv Then
            Conteudo_Adicional = Nothing
        Else
            Conteudo_Adicional = New UC_Movimento_Busca_Conteudo_Adicional(Of Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)
        End If

        'Instancia a Tela
        Tela_Busca_Padrao = New Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)(
                          Titulo_Tela,
                          New String() {"Busca_Simples_Movimento", "Busca_Completa_Movimento"},
                          "Estilo_Expander_Busca_Movimento",
                          "Estilo_Borda_Externa_Movimento",
                          "Nome",
                          Controle_Filtro,
                          Nothing,
                          Nothing,
                          False,
                          False,
                          Nothing,
                          "",
                          "Últimos Acessados",
                          Nothing,
                          True,
                          Nothing,
                          False,
                          S9_Ambiente.Ambiente.Versao_Shop.PDV,
                          CType(Controlador, Classe_Movimento_Entrada_Tela_Entrada),
                          New UC_Movimento_Busca_Filtro_Cabecalho_Entrada,
                          Conteudo_Adicional,
                          "Movimento_Entrada",
                          Nothing)

        ' Same opening set-up as the sale search: the full template uses the wrap panel and starts
        ' the list if it has no source.
        If Tela_Busca_Padrao.Templates.SelectedItem IsNot Nothing AndAlso
            CType(Tela_Busca_Padrao.Templates.SelectedItem, Template_Busca).Nome_Template = "Busca_Completa_Movimento" Then

            Dim Panel As ItemsPanelTemplate = CType(Tela_Busca_Padrao.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)
            If Panel IsNot Nothing Then Tela_Busca_Padrao.ListBox_Busca.ItemsPanel = Panel

            If Tela_Busca_Padrao.ListBox_Busca.ItemsSource Is Nothing Then Tela_Busca_Padrao.Controlador.Inicia_Lista_Editavel()

            Tela_Busca_Padrao.Usar_Wrap_Panel = True

        End If

        ' A template switch changes the items panel. The full template resets the search's timer,
        ' uses the wrap panel, starts an empty list and refreshes its default view. Any other
        ' template uses the stack panel, and does nothing if that resource cannot be found.
        AddHandler Tela_Busca_Padrao.Alterou_Template,
            Sub(send As Object, Nome_Template As String)

                If Nome_Template = "Busca_Completa_Movimento" Then

                    Tela_Busca_Padrao.Buscar.Reseta_7_Segundos()

                    Dim Panel_Wrap As ItemsPanelTemplate = CType(Tela_Busca_Padrao.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)
                    If Panel_Wrap IsNot Nothing Then Tela_Busca_Padrao.ListBox_Busca.ItemsPanel = Panel_Wrap

                    If Tela_Busca_Padrao.ListBox_Busca.ItemsSource Is Nothing Then Tela_Busca_Padrao.Controlador.Inicia_Lista_Editavel()

                    Tela_Busca_Padrao.Usar_Wrap_Panel = True

                    CollectionViewSource.GetDefaultView(Tela_Busca_Padrao.ListBox_Busca.ItemsSource).Refresh()

                Else

                    Dim Panel_Stack As ItemsPanelTemplate = CType(Tela_Busca_Padrao.FindResource("ItemsPanel_Stack"), ItemsPanelTemplate)
                    If Panel_Stack Is Nothing Then Exit Sub
                    Tela_Busca_Padrao.ListBox_Busca.ItemsPanel = Panel_Stack

                End If

            End Sub

        ' Buscando_Movimento is reset first. A selection then takes one of two paths according to
        ' the controller's import flag, and the merge flag is cleared at the end whatever
        ' happened.
        AddHandler Tela_Busca_Padrao.Terminou_Pesquisa,
            Sub(Cancelado As Boolean, Entidade_Selecionada As View_Movimento_Pesquisa)

                Me.Buscando_Movimento = False

                If Not Cancelado Then

                    If Entidade_Selecionada Is Nothing Then Exit Sub

                    If Tela_Busca_Padrao.Controlador.Busca_Importacao_Itens Then

                        ' The selected entry's items, already loaded into the search controller,
                        ' are imported with that entry's supplier.
                        Me.Importar_Itens_Entrada(Tela_Busca_Padrao.Controlador.Controlador_Itens.Lista_Tipo, Tela_Busca_Padrao.Controlador.Controlador_Cli_For.Linha)
                        ' A merge of purchase orders then offers to undo the order whose items came in.
                        Me.Validar_Movimento_Importado(Entidade_Selecionada)

                    Else

                        ' Pausing the checker keeps the loading of the selected movement from
                        ' counting as user edits, so B_Gravar_Nota does not light up from the load
                        ' alone.
                        Me._DChecker_Dados_Nota_Terceiro.Pausado = True
                        Me.Selecionar(Entidade_Selecionada.Ordem)
                        ' The movement is read by now: what it shows becomes the saved values, and the note's data can be changed and written.
                        Me._DChecker_Dados_Nota_Terceiro.Start()

                    End If

                End If
                ' The next search is no merge unless the merge button opens it.
                _Junta_Pedido_Compra = False

            End Sub


        Tela_Busca_Padrao.Abrir_Selecao(Container_Raiz,
                                           Container_Desabilitar,
                                           Retorno_Foco,
                                           "",
                                           New Thickness(45, 40, 45, 40),
                                           Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ,
                                           False, True, False, False, False)

    End Sub

#Region " Importar_Itens_Entrada "

#Region " Myself "

    ''' <summary>
    ''' Shows a detailed wait and runs the import, the commission recalculation and the log inside
    ''' Executar_Acao_Assincrona. Once the wait is closed, it lists any items the controller
    ''' refused.
    ''' </summary>
    Private Async Sub Importar_Itens_Entrada(Lista_Itens As IEnumerable(Of Movimento_Item), Cli_For As Cli_For)

        Me.Mostrar_Espera_Detalhada("Importando itens...", Controlador_Movimento.Controlador_Itens.Linha.Codigo)

        Dim msg_erro As String = Nothing
        Dim Itens_Nao_Importados As Dictionary(Of Movimento_Item, Exception) = Nothing

        Await Me.Executar_Acao_Assincrona(
            Sub()

                ' Importar_Itens returns the items it did not import, each paired with the
                ' exception that explains why.
                Itens_Nao_Importados =
                    Me.Controlador_Movimento.Importar_Itens(Lista_Itens, Cli_For)

                ' Commissions are recalculated after the new items are in, so the imported lines
                ' are included.
                Me.Controlador_Movimento.Controlador_Itens.Recalcular_Comissao_Itens()

                Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Importou Itens.")

            End Sub)

        Me.Fechar_Espera_Detalhada()

        If Not String.IsNullOrEmpty(msg_erro) Then

            Me.Exibir_Dialogo("Atenção",
                              msg_erro,
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)

        ElseIf Itens_Nao_Importados IsNot Nothing AndAlso Itens_Nao_Importados.Count > 0 Then

            ' Each refused item is listed with its error, and focus goes back to the current tab.
            UC_Movimento_Erro_Item_Nao_Importado.Exibir(Itens_Nao_Importados,
                                                        Tela_Raiz,
                                                        Tela_Em_Si,
                                                        "Itens não importados",
                                                        Retorna_Objeto_Foco_Aba_Atual)

        End If

    End Sub

#End Region

#End Region

#Region " Validar_Movimento_Importado "

    ''' <summary>
    ''' Acts only when the search came from the merge button. The question carries the imported row,
    ''' and assigning the WithEvents field hooks the handler that can undo that order.
    ''' </summary>
    Private Sub Validar_Movimento_Importado(Movimento_Importado As View_Movimento_Pesquisa)

        If _Junta_Pedido_Compra Then

            Me._Dialogo_Pedido_Compra_Junta =
                         New Dialogo(Me.Tela_Raiz,
                                     Me.Tela_Em_Si,
                                     "Atenção",
                                     "Os pedidos foram unidos, deseja apagar o pedido importado?",
                                     {"Sim", "Não"},
                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                     False, "Não", Tamanhos_Dialogo_Modal.Medio, Movimento_Importado, Me.Retorna_Objeto_Foco_Aba_Atual, False, "", True, False)

        End If

    End Sub

#End Region

#Region " Prepara_Tela "

    ''' <summary>
    ''' The note-data checker, if it exists yet, restarts before the base prepares the screen.
    ''' </summary>
    Public Overrides Sub Prepara_Tela(Ordem_Vendedor_1 As Integer, Codigo_Vendedor_1 As Integer, Nome_Vendedor_1 As String, Ordem_Tabela_Preco As Integer, Ordem_Vendedor_2 As Integer, Codigo_Vendedor_2 As Integer, Nome_Vendedor_2 As String, Ordem_Comissionado As Integer, Codigo_Comissionado As Integer, Nome_Comissionado As String, Ordem_Caixa As Integer)

        If Me._DChecker_Dados_Nota_Terceiro IsNot Nothing Then Me._DChecker_Dados_Nota_Terceiro.Start()

        MyBase.Prepara_Tela(Ordem_Vendedor_1, Codigo_Vendedor_1, Nome_Vendedor_1, Ordem_Tabela_Preco, Ordem_Vendedor_2, Codigo_Vendedor_2, Nome_Vendedor_2, Ordem_Comissionado, Codigo_Comissionado, Nome_Comissionado, Ordem_Caixa)

    End Sub

#End Region

#Region " Importar_Arquivo_Transferencia_Entrada "

    Private Sub Importar_Arquivo_Transferencia_MouseUp(sender As Object, e As RoutedEventArgs) Handles Importar_Arquivo_Transferencia.MouseUp

        ' Fire-and-forget: the click returns while the transfer-file import is still running.
        Importar_Arquivo_Transferencia_Entrada()

    End Sub

#Region " Myself "

    ''' <summary>
    ''' Awaits the controller's transfer-file import. Refused items are shown first, an exception
    ''' message second. With neither, focus moves on to the next control.
    ''' </summary>
    Private Async Sub Importar_Arquivo_Transferencia_Entrada()

        Dim Mensagem_Erro As String = Nothing
        Dim Itens_Nao_Importados As Dictionary(Of Movimento_Item, Exception) = Nothing

        Try
            Itens_Nao_Importados = Await Me.Controlador_Movimento.Importar_Arquivo_Transferencia()
        Catch ex As Exception
            ' After an exception, Itens_Nao_Importados stays Nothing, so only the message branch
            ' below can apply.
            Mensagem_Erro = ex.Message
        End Try

        If Itens_Nao_Importados IsNot Nothing AndAlso Itens_Nao_Importados.Any() Then

            UC_Movimento_Erro_Item_Nao_Importado.Exibir(Itens_Nao_Importados,
                                                        Tela_Raiz,
                                                        Tela_Em_Si,
                                                        "Itens não importados",
                                                        Retorna_Objeto_Foco_Aba_Atual)

        ElseIf Not String.IsNullOrEmpty(Mensagem_Erro) Then

            Me.Exibir_Dialogo("Atenção",
                              Mensagem_Erro,
                              Nothing,
                              False)

        Else

            Me.Mover_Foco_Proximo()

        End If

    End Sub

#End Region

#End Region

#Region " Importar_Itens_Transferencia_Entrada"

    ''' <summary>
    ''' Importing transfer items is refused in offline mode and for an entry whose stock or
    ''' financial part is already effected. Otherwise the user confirms, and a transfer search fixed
    ''' to concluded transfers sent to this branch opens.
    ''' </summary>
    Private Sub Importar_Itens_Transferencia_MouseUp(sender As Object, e As RoutedEventArgs) Handles Importar_Itens_Transferencia_Entrada.MouseUp

        If Ambiente.Banco_Dados.Base_OffLine Then
            Me.Exibir_Dialogo("Atenção",
                               "Não será possível importar produtos/serviços de transferência quando estiver em modo offline.",
                               Me.Retorna_Objeto_Foco_Aba_Atual,
                               False)
            Exit Sub
        End If

        If Me.Controlador_Movimento.Linha.Efetivado_Estoque OrElse Me.Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Me.Exibir_Dialogo("Atenção",
                              "Esta entrada já foi efetivada e não pode ser alterada.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        End If

        Dim _Importar_Itens_Transferira As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si,
           "Atenção",
            "Esta rotina importa os produtos de uma Transferência. Se a transferência já foi efetivada use uma operação que não altere o estoque. Deseja continuar?",
           New String() {"Sim", "Não"},
           New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
           False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, False, "", True, False)

        AddHandler _Importar_Itens_Transferira.Dialogo_Concluido,
            Sub(d As Dialogo, a As Dialogo_Concluido_EventArgs)

                If d.Botao_Selecionado = "Não" Then
                    Exit Sub
                End If

                ' Checked only after "Sim": an operation with Movimenta_Estoque is refused, which
                ' matches the warning in the confirmation text.
                If Me.Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Estoque Then
                    Me.Exibir_Dialogo("Atenção",
                                      "A operação selecionada esta configurada para aumentar o estoque, não será possível importar os produtos de uma transferência.",
                                      Me.Retorna_Objeto_Foco_Aba_Atual,
                                      False)
                    Exit Sub
                End If

                'dados da busca Transferência entre Filiais
                Dim Controle_Filtro_Transferencia As New Tela_Transferencia_Entre_Filiais_Busca_Filtro_Completo
                Dim Titulo = "Transferência entre Filiais - Busca"
                ' The transfer search uses its own Classe_Saida_Tela_Transferencia controller. The
                ' simple filter grid is disabled so the filters set below cannot be changed there.
                Dim Transferencia = New Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento_Transferencia_Detalhes, Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais)(
                                                    Titulo,
                                                    New String() {"Busca_Simples_Transferencia_Filiais", "Busca_Completa_Transferencia_Filiais"},
                                                    "Estilo_Expander_Busca_Movimento",
                                                    "Estilo_Borda_Externa_Movimento",
                                                    "Nome",
                                                    Controle_Filtro_Transferencia,
                                                    Nothing,
                                                    Nothing,
                                                    False,
                                                    False,
                                                    New Tela_Transferencia_Entre_Filiais_Busca_Filtro_Simples,
                                                    "",
                                                    "Últimos Acessados",
                                                    Nothing,
                                                    True,
                                                    Nothing,
                                                    False,
                                                    S9_Ambiente.Ambiente.Versao_Shop.PDV,
                                                    New Classe_Saida_Tela_Transferencia(False),
                                                    Nothing,
                                                    Nothing,
                                                    "Movimento_Transferencia",
                                                    Nothing)

                Transferencia.Grid_Filtro_Simples.IsEnabled = False

                'Adiciona o filtro na busca
                Transferencia.Controlador.Controlador_Filtro.Limpa_Propriedades()

                ' The filter is fixed to concluded transfers only, Tipo_3 only and the current
                ' branch as destination. The type selector is disabled as well, so the user cannot
                ' widen the search.
                Transferencia.Controlador.Controlador_Filtro.Situacao_Concluida = True
                Transferencia.Controlador.Controlador_Filtro.Situacao_Em_Andamento = False
                Controle_Filtro_Transferencia.Stack_Tipos_Buscar.IsEnabled = False

                Transferencia.Controlador.Controlador_Filtro.Tipo_1 = False
                Transferencia.Controlador.Controlador_Filtro.Tipo_2 = False
                Transferencia.Controlador.Controlador_Filtro.Tipo_3 = True

                Transferencia.Controlador.Controlador_Filtro.Ordem_Filial_Destino = Ambiente.Filial_Atual.Instancia.Ordem

                ' Async lambda. On a selection, it loads the transfer's items by Ordem_Movimento
                ' into the transfer controller, imports them without configuration and logs, all
                ' in the background. It then lists refused items or returns focus.
                AddHandler Transferencia.Terminou_Pesquisa,
                  Async Sub(Cancelado As Boolean, Entidade_Selecionada As Movimento_Transferencia_Detalhes)

                      If Cancelado Then
                          Exit Sub
                      End If

                      If Entidade_Selecionada Is Nothing Then
                          Exit Sub
                      End If


                      Dim msg_erro As String = Nothing
                      Dim itens_nao_importados As Dictionary(Of Movimento_Item, Exception) = Nothing
                      Mostrar_Espera_Detalhada("Importando itens da transferência de " & Entidade_Selecionada.Ordem_Movimento & "...",
                                               Entidade_Selecionada.Numero)

                      Await Executar_Acao_Assincrona(
                          Sub()

                              ' Items must be loaded into the transfer controller before that
                              ' controller is passed to Importar_Itens_Sem_Configuracao.
                              Transferencia.Controlador.Controlador_Itens.Pesquisar(Entidade_Selecionada.Ordem_Movimento)
                              itens_nao_importados =
                                  Me.Controlador_Movimento.Importar_Itens_Sem_Configuracao(Transferencia.Controlador, False, False)

                              Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Importou itens de transferencia")

                          End Sub)

                      Fechar_Espera_Detalhada()

                      If Not String.IsNullOrEmpty(msg_erro) Then
                          Me.Exibir_Dialogo("Atenção",
                                            msg_erro,
                                            Me.Retorna_Objeto_Foco_Aba_Atual,
                                            False)
                      ElseIf itens_nao_importados IsNot Nothing AndAlso itens_nao_importados.Count > 0 Then

                          UC_Movimento_Erro_Item_Nao_Importado.Exibir(itens_nao_importados,
                                                                      Tela_Raiz,
                                                                      Tela_Em_Si,
                                                                      "Itens não importados",
                                                                      Retorna_Objeto_Foco_Aba_Atual)

                      Else

                          Me.Retorna_Objeto_Foco_Aba_Atual.Focus()

                      End If

                  End Sub

                Transferencia.Abrir_Selecao(Me.Tela_Raiz,
                                           Me.Tela_Em_Si,
                                           Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ,
                                           "",
                                           New Thickness(45, 40, 45, 40),
                                           Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ,
                                           False, True, True, False, True)

            End Sub

    End Sub

#End Region

#Region " Botao Custo_Venda_Click - Toolbar "

    Private Sub B_Calculo_Custo_Venda_MouseUp(sender As Object, e As RoutedEventArgs) Handles Calculo_Custo_Venda.MouseUp

        ' Refused in the PDV version.
        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.PDV Then

            Dim Retorno As Dialogo.CallBack_Opcional = Nothing
            Dialogo.Exibir(Me.Tela_Raiz,
                           Me.Tela_Em_Si,
                           "Atenção",
                           "Essa função é exclusiva das versões Corporate/Plus.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                           Retorno, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        ' limpa a grid que guarda os dados e copia os itens
        Me.Controlador_Movimento.Controlador_Custo_Venda.Limpar_Dados()
        Me.Controlador_Movimento.Controlador_Custo_Venda.Adicionar_Itens(
            Me.Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Cast(Of Movimento_Item)())

        ' Exibe tela de comparar custo
        Dim Tela As New UC_Calculo_Custo_Venda
        Modulo_Animacoes.Exibir_Tela(Tela,
                                     Me.Tela_Raiz,
                                     Me.Tela_Em_Si,
                                     True,
                                     300, 0, True)

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Abriu Tela de Calculo de Custo de Venda")

    End Sub

#End Region

#Region "Informações Importação"

    ''' <summary>
    ''' The import-data screen needs a saved entry with no unsaved changes whose operation has
    ''' Dados_Importacao. The first check that fails is reported and the method returns. An entry
    ''' with stock or financial part effected opens the screen read-only.
    ''' </summary>
    Private Sub B_Informacoes_Importacao_MouseUp() Handles Informacoes_Importacao.MouseUp

        If Not Me.Tela_Em_Si.IsEnabled Then Exit Sub

        Dim Parte_Da_NFe As Boolean = False

        If Me.Controlador_Movimento.Linha_Nova Then

            Me.Exibir_Dialogo("Atenção",
                              "Encontre ou grave uma " & Me._Controlador_Movimento.Entrada_Saida_Minusculo & ".",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub

        ElseIf Me._Controlador_Movimento.Movimento_Alterado Then
            Me.Exibir_Dialogo("Atenção",
                              "Esta " & Me._Controlador_Movimento.Entrada_Saida_Minusculo & " possui alterações não gravadas. Grave antes de continuar.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub

        ElseIf Not Me._Controlador_Movimento.Controlador_Operacoes.Linha.Dados_Importacao Then

            Me.Exibir_Dialogo("Atenção",
                              "A operação utilizada não está com a opção 'Permite Dados da Importação' habilitada.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        End If

        ' Effected stock or financial part makes the data read-only, since it is by then part of
        ' the NF-e.
        If Me.Controlador_Movimento.Linha.Efetivado_Estoque OrElse Me.Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Parte_Da_NFe = True
        End If

        Abrir_Tela_Importar_Xml_Produto_Geral(Parte_Da_NFe, True)

    End Sub

#End Region

#Region " Importação XML Produtos "

    Private Sub Tela_Saidas_V2_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        'impede que teclas especiais sigam adiante
        e.Handled = True

        Dim Alt As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt)
        Dim Ctrl As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)
        Dim Shift As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift)

        ' Alt combinations arrive as Key.System, so SystemKey gives the letter actually pressed.
        ' For Alt+I, _Key is Key.I.
        Dim _Key As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        ' On a disabled screen, every key passes through untouched.
        If Not Me.Tela_Em_Si.IsEnabled Then
            e.Handled = False ' habilita teclas pois não está em modo de edição
            Exit Sub
        End If

        Select Case _Key
            Case Key.I
                If Alt = True Then
                    B_Importar_Itens_Click()
                Else
                    e.Handled = False
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Opens the XML product-data screen. On confirm, it imports the controller's items into
    ''' itself, clears Importando_XML, logs, lists refused items and restores focus. Closing only
    ''' restores focus. Somente_Leitura and Permite_Sair_Sem_Gravar go straight to the control.
    ''' </summary>
    Private Sub Abrir_Tela_Importar_Xml_Produto_Geral(Somente_Leitura As Boolean, Permite_Sair_Sem_Gravar As Boolean)

        Dim Tela_Importar As New ImportarXmlProdutoGeralControl(Controlador_Movimento, Somente_Leitura, Permite_Sair_Sem_Gravar)

        Modulo_Animacoes.Exibir_Tela(Tela_Importar,
                                         Tela_Raiz,
                                         Tela_Em_Si,
                                         True,
                                         300, 0, True)

        AddHandler Tela_Importar.Confirmou,
            Async Sub()

                Dim msg_erro As String = Nothing
                Dim itens_nao_importados As Dictionary(Of Movimento_Item, Exception) = Nothing
                Mostrar_Espera_Detalhada("Importando itens...")

                ' Task.Run runs the import on a pool thread. The code after Await resumes on the
                ' UI thread's context, where the wait indicator and dialogs can be used.
                Await Task.Run(
                    Sub()

                        ' The same controller is both source and target of this import.
                        itens_nao_importados = Me.Controlador_Movimento.Importar_Itens_Sem_Configuracao(Controlador_Movimento, False, False)

                    End Sub)

                ' Cleared once the import has returned.
                Controlador_Movimento.Importando_XML = False

                Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Importou Itens.")

                Fechar_Espera_Detalhada()

                If Not String.IsNullOrEmpty(msg_erro) Then
                    Me.Exibir_Dialogo("Atenção",
                              msg_erro,
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
                ElseIf itens_nao_importados IsNot Nothing AndAlso itens_nao_importados.Count > 0 Then

                    UC_Movimento_Erro_Item_Nao_Importado.Exibir(itens_nao_importados,
                                                                Tela_Raiz,
                                                                Tela_Em_Si,
                                                                "Itens não importados",
                                                                Retorna_Objeto_Foco_Aba_Atual)

                End If

                ' With no focus target there is nothing left to do, so the handler ends.
                Dim Tela = Retorna_Objeto_Foco_Aba_Atual()
                If Tela Is Nothing Then
                    Exit Sub
                End If
                Tela.Focus()

            End Sub

        AddHandler Tela_Importar.Fechou_Tela,
            Sub()

                Dim Tela = Retorna_Objeto_Foco_Aba_Atual()
                If Tela Is Nothing Then
                    Exit Sub
                End If
                Tela.Focus()

            End Sub


        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Abriu Tela de Informações de Importação")

    End Sub

#End Region

#Region " Confirmar e Verificar Todos os Impostos Importados "

    ''' <summary>
    ''' Works like the import-data button but requires the operation's Importa_XML and an imported
    ''' XML file. Confirming warns about the taxes and reopens the product screen as editable,
    ''' without the option to leave unsaved.
    ''' </summary>
    Private Sub Confirmar_Verificar_Impostos_XML_MouseUP() Handles Confirmar_Verificar_Impostos_XML.MouseUp

        If Not Me.Tela_Em_Si.IsEnabled Then Exit Sub

        Dim Parte_Da_NFe As Boolean = False

        If Me.Controlador_Movimento.Linha_Nova Then

            Me.Exibir_Dialogo("Atenção",
                              "Encontre ou grave uma " & Me._Controlador_Movimento.Entrada_Saida_Minusculo & ".",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        ElseIf Me._Controlador_Movimento.Movimento_Alterado Then
            Me.Exibir_Dialogo("Atenção",
                              "Esta " & Me._Controlador_Movimento.Entrada_Saida_Minusculo & " possui alterações não gravadas. Grave antes de continuar.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        ElseIf Not Me._Controlador_Movimento.Controlador_Operacoes.Linha.Importa_XML Then
            Me.Exibir_Dialogo("Atenção",
                              "A operação utilizada não está com a opção 'Importar Xml' habilitada.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        End If

        ' Importa_XML is already known to be True here. An empty Arquivo_XML_Importado means that
        ' no XML has been imported into this entry yet.
        If Me._Controlador_Movimento.Controlador_Operacoes.Linha.Importa_XML AndAlso
           Me._Controlador_Movimento.Linha.Arquivo_XML_Importado = "" Then
            Me.Exibir_Dialogo("Atenção",
                              "Importe um Xml antes de alterar os Dados da Importação.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        End If

        If Me.Controlador_Movimento.Linha.Efetivado_Estoque OrElse Me.Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Parte_Da_NFe = True
        End If

        Dim Tela_Importar As New ImportarXmlProdutoGeralControl(Me.Controlador_Movimento, Parte_Da_NFe, True)

        Modulo_Animacoes.Exibir_Tela(Tela_Importar,
                                         Me.Tela_Raiz,
                                         Me.Tela_Em_Si,
                                         True,
                                         300, 0, True)

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Abriu Tela de Importar XML")

        AddHandler Tela_Importar.Confirmou,
        Sub()

            Me.Exibir_Dialogo("Atenção",
                              "Para concluir a importação dos itens, certifique-se que os impostos mostrados na tela a seguir estão corretos em relação aos impostos gerados no XML importado.",
                              Me.B_Gravar,
                              False,
                              Nothing)

            ' False, False opens the product screen editable and without the option to leave
            ' unsaved.
            Me.Abrir_Tela_Importar_Xml_Produto_Geral(False, False)

            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Nenhuma, "Gravou Tela de Importar XML")

        End Sub


        AddHandler Tela_Importar.Fechou_Tela,
        Sub()

            ' Closing clears Importando_XML before it restores focus.
            Me.Controlador_Movimento.Importando_XML = False

            Dim Tela = Retorna_Objeto_Foco_Aba_Atual()
            If Tela Is Nothing Then
                Exit Sub
            End If
            Tela.Focus()

        End Sub

    End Sub

#End Region

#Region " Opções de Importação "

#Region "Dialogo pedido compra confirnação "

    Private Sub _Dialogo_Pedido_Compra_Confirmacao_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Pedido_Compra_Confirmacao.Dialogo_Concluido

        ' On "Sim", opens the operation picker for the new operation of the order.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Dim Tela As New UC_Movimento_Troca_Operacao_Entrada_Transformar_Pedido(Me)

        Tela.Cab_Nome.Text = "Nova Operação"

        AddHandler Tela.Concluiu_Troca,
            Sub(Operacao As Operacoes)
                ' Voltar chooses no operation: the order stays as it is.
                If Operacao Is Nothing Then Exit Sub
                ' The exception is kept instead of shown at once, so the movement is reopened
                ' before any message appears.
                Dim Erro As Exception = Nothing
                Try
                    Controlador_Movimento.Transforma_Pedido_Compra(Operacao)
                Catch ex As Exception
                    Erro = ex
                End Try
                ' Runs whether or not the conversion threw, reloading the movement by its original
                ' Ordem.
                Reabrir_Movimento(Controlador_Movimento.Linha_Original.Ordem, , True)
                ' Items the new operation refuses are listed as the operation swap lists them.
                Dim Falhou = TryCast(Erro, S9_Excecao.Excecoes.Movimento.Troca_Operacao_Falhou)
                ' Troca_Operacao_Falhou with entries lists them at the operation-swap button. Any
                ' other error shows its message, and only a clean conversion is logged.
                If Falhou IsNot Nothing AndAlso Falhou.Lista_Erros.Count > 0 Then
                    Exibir_Dialogo_Operacao(Button_Troca_Operacao, Falhou.Lista_Erros)
                ElseIf Erro IsNot Nothing Then
                    Exibir_Dialogo("Atenção", Erro.Message, Retorna_Objeto_Foco_Aba_Atual, False)
                Else
                    Grava_Log_V2(Util.Log.Enum.Acao_BASICO.Editar, "Transformou o Pedido de Compra.")
                End If
            End Sub

        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si)

    End Sub

#End Region

#Region " Botao Transforma_Pedido_Compra MouseUp"

    ''' <summary>
    ''' Converting an order into a purchase requires a saved entry whose operation type is the
    ''' purchase-order code and whose stock is confirmed. The first check that fails is reported.
    ''' </summary>
    Private Sub Transforma_Pedido_Compra_MouseUp(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Transforma_Pedido_Compra.MouseUp

        ' In a single-line If, every statement joined by ":" belongs to Then, so Exit Sub runs
        ' only when the condition is true.
        If Controlador_Movimento.Linha_Nova Then Exibir_Dialogo("Atenção", "Encontre ou grave uma entrada.", Retorna_Objeto_Foco_Aba_Atual, False) : Exit Sub

        If Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Pedido_de_Compra) Then Exibir_Dialogo("Atenção", "Esta Entrada não é um Pedido de Compra.", Retorna_Objeto_Foco_Aba_Atual, False) : Exit Sub

        If Not Controlador_Movimento.Linha.Efetivado_Estoque Then Exibir_Dialogo("Atenção", "Este Pedido de Compra ainda não foi confirmado. Utilize o botão de Estoque.", Retorna_Objeto_Foco_Aba_Atual, False) : Exit Sub

        'Construindo Mensagem e Dialogo
        _Dialogo_Pedido_Compra_Confirmacao = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Deseja transformar esse pedido em uma compra?", {"Sim", "Não"},
                                 {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Retorna_Objeto_Foco_Aba_Atual, False, "", True, False)

    End Sub

#End Region

#Region " Pedido_Compra_Efetivar "

    Private Sub _Dialogo_Pedido_Compra_Efetivar_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Pedido_Compra_Efetivar.Dialogo_Concluido

        ' On "Sim", opens the new order copy carried in Parametros_Adicionais in a new screen
        ' without a start panel or thumbnail. It passes False to Configurar and True to
        ' Desacoplar, unlike Copia_Entrada.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Dim Tela As Tela_Movimento_Entrada
        Dim Novo_Pedido As Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada = CType(e.Parametros_Adicionais, Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada)

        Tela = New Tela_Movimento_Entrada(False)
        Tela.Ignorar_Miniatura = True
        Tela.Carregar_Copia_Movimento(Novo_Pedido.Movimento)

        Tela.Configurar(Me.Menu_Pai, Me.Menu_Pai.Localiza_Item_Por_Nome("SubMenu_Movimento_Entradas"), "Entradas", False)
        Menu_Pai.Desacoplar(Tela, True)

    End Sub

#End Region

#Region " Botao Pedido_Compra_Recebimento_Parcial MouseUp "

    ''' <summary>
    ''' Partial receipt uses the same three checks as converting an order. On confirm, this screen
    ''' loads the new entry, and the remaining products go into a new order whose sequence is
    ''' reported.
    ''' </summary>
    Private Sub Pedido_Compra_Recebimento_Parcial_MouseUp(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Pedido_Compra_Recebimento_Parcial.MouseUp

        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma entrada.", Retorna_Objeto_Foco_Aba_Atual, False)
            Exit Sub
        End If

        If Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Pedido_de_Compra) Then
            Exibir_Dialogo("Atenção", "Esta Entrada não é um Pedido de Compra.", Retorna_Objeto_Foco_Aba_Atual, False)
            Exit Sub
        End If

        If Not Controlador_Movimento.Linha.Efetivado_Estoque Then
            Exibir_Dialogo("Atenção", "Este Pedido de Compra ainda não foi confirmado. Utilize o botão de Estoque.", Retorna_Objeto_Foco_Aba_Atual, False)
            Exit Sub
        End If

        ' Read before the partial-receipt screen runs. Afterwards the old order's financial part
        ' is no longer effected, so only this copy shows what it was.
        Dim Financeiro_Efetivado As Boolean = Controlador_Movimento.Linha.Efetivado_Financeiro

        Dim Tela_Recebimento_Parcial As New UC_Movimento_Pedido_Compra_Recebimento_Parcial(Me)

        AddHandler Tela_Recebimento_Parcial.Confirmou_Recebimento_Parcial,
            Sub(Novo_Pedido_Compra As Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada,
                Novo_Movimento_Entrada As Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada)

                ' This screen takes the new entry movement. The new order is opened only through
                ' the effect question below.
                Me.Carregar_Copia_Movimento(Novo_Movimento_Entrada.Movimento)

                ' Once the panel is hidden, the new order's sequence is shown. Closing that
                ' message asks about effecting the new financial part only if the old one had been
                ' effected.
                Modulo_Animacoes.Ocultar_Tela(Tela_Recebimento_Parcial, 300, 0, True,
                    Sub()

                        Dim Perguntar_Efetivar As Dialogo.CallBack_Opcional =
                            Sub()

                                If Financeiro_Efetivado Then

                                    Me._Dialogo_Pedido_Compra_Efetivar =
                                        New Dialogo(Me.Tela_Raiz,
                                                    Me.Tela_Em_Si,
                                                    "Atenção",
                                                    "O Pedido de Compra tinha o financeiro efetivado e o mesmo foi desfeito, deseja efetivar o novo financeiro?",
                                                    {"Sim", "Não"},
                                                    {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                    False, "Não", Tamanhos_Dialogo_Modal.Medio, Novo_Pedido_Compra, Me.Retorna_Objeto_Foco_Aba_Atual, False, "", True, False)

                                End If

                            End Sub

                        Dialogo.Exibir(Me.Tela_Raiz,
                                       Me.Tela_Em_Si,
                                       "Atenção",
                                       "Foi gerado o Pedido de Compra com a Sequência " & CStr(Novo_Pedido_Compra.Movimento.Linha.Sequencia) & " com o restante dos Produtos.",
                                       Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.Retorna_Objeto_Foco_Aba_Atual,
                                       Perguntar_Efetivar, "", TextAlignment.Center, False, True, False)

                    End Sub, False, Nothing)

            End Sub

        Modulo_Animacoes.Exibir_Tela(Tela_Recebimento_Parcial, Tela_Raiz, Tela_Em_Si)

    End Sub

#End Region

#Region " Pedido_Compra_Junta_Pedido "

    Private Sub _Dialogo_Pedido_Compra_Junta_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Pedido_Compra_Junta.Dialogo_Concluido

        ' On "Sim", the imported order carried in Parametros_Adicionais is undone.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Desfazer_Pedido_Compra_Importado(CType(e.Parametros_Adicionais, View_Movimento_Pesquisa))

    End Sub

    ''' <summary>
    ''' A separate controller from Instancia_Controlador finds the imported order by Ordem and
    ''' undoes it. Finally disposes that controller even if either call throws. The log is written
    ''' only when both calls succeed.
    ''' </summary>
    Private Async Sub Desfazer_Pedido_Compra_Importado(Movimento As View_Movimento_Pesquisa)

        Await Me.Executar_Acao_Assincrona(
            Sub()

                Dim Controlador As Classe_Movimento_Entrada_Tela_Entrada = CType(Me.Instancia_Controlador(), Classe_Movimento_Entrada_Tela_Entrada)

                Try
                    Controlador.Acha1(Function(F) F.Ordem = Movimento.Ordem)
                    Controlador.Desfazer_Pedido_Compra()
                Finally
                    Controlador.Dispose()
                End Try

                Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Desfez pedido de compra")

            End Sub)

    End Sub

    ''' <summary>
    ''' Merging orders needs Corporate and a saved purchase order not yet confirmed in stock. It
    ''' builds a search controller fixed to the same supplier and to purchase orders with stock
    ''' confirmed, leaves this order out and marks the search as an item import. It then sets the
    ''' merge flag and opens the search.
    ''' </summary>
    Private Sub Pedido_Compra_Junta_Pedido_MouseUp(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Pedido_Compra_Junta_Pedido.MouseUp

        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dim Retorno As Dialogo.CallBack_Opcional = Nothing
            Dialogo.Exibir(Me.Tela_Raiz,
                           Me.Tela_Em_Si,
                           "Atenção",
                           Ambiente.Sistema.Mensagem_Padrao_Para_Corporate,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.Retorna_Objeto_Foco_Aba_Atual(),
                           Retorno, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave um pedido.", Retorna_Objeto_Foco_Aba_Atual, False)
            Exit Sub
        End If

        If Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Pedido_de_Compra) Then
            Exibir_Dialogo("Atenção", "Esta Entrada não é um Pedido de Compra.", Retorna_Objeto_Foco_Aba_Atual, False)
            Exit Sub
        End If

        ' GetValueOrDefault treats a Nothing stock flag as not confirmed, so such an order may
        ' still be merged.
        If Controlador_Movimento.Linha.Efetivado_Estoque.GetValueOrDefault() Then
            Exibir_Dialogo("Atenção", "Este Pedido de Compra já foi confirmado. Não será possível juntar pedidos.", Retorna_Objeto_Foco_Aba_Atual, False)
            Exit Sub
        End If

        Dim Controlador As Classe_Movimento_Entrada_Tela_Entrada = CType(Me.Instancia_Controlador(), Classe_Movimento_Entrada_Tela_Entrada)

        Controlador.Controlador_Filtros.Habilitar_Troca_Cli_For = False
        Controlador.Controlador_Filtros.Detalhe_Cli_For.Desabilita_Buscas = True
        ' The current supplier's Ordem, Codigo and Nome fill the filter, while
        ' Habilitar_Troca_Cli_For is False so the user cannot pick another supplier.
        Controlador.Controlador_Filtros.Detalhe_Cli_For.Valor_Salvar = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem
        Controlador.Controlador_Filtros.Detalhe_Cli_For.Valor_Chave = Controlador_Movimento.Controlador_Cli_For.Linha.Codigo
        Controlador.Controlador_Filtros.Detalhe_Cli_For.Valor_Detalhe = Controlador_Movimento.Controlador_Cli_For.Linha.Nome
        Controlador.Controlador_Filtros.Detalhe_Cli_For.Desabilita_Buscas = False
        Controlador.Controlador_Filtros.Habilitar_Troca_Operacao = False
        Controlador.Controlador_Filtros.Tipo_Operacao_Pedido_Compra = True
        Controlador.Controlador_Filtros.Habilita_Trocar_Efetivacao_Estoque = False
        ' Only orders with confirmed stock can be merged in, the opposite of the state this order
        ' must have.
        Controlador.Controlador_Filtros.Estoque_Efetivado = True
        ' Leaves this order out so it cannot be merged into itself.
        Controlador.Controlador_Filtros.Ordem_Movimento_Desconsiderar = Controlador_Movimento.Linha.Ordem
        Controlador.Busca_Importacao_Itens = True

        ' Set before Buscar_Movimento opens the search, so the completion handler sees it.
        _Junta_Pedido_Compra = True

        Buscar_Movimento(Tela_Raiz, Tela_Em_Si, Retorna_Objeto_Foco_Aba_Atual(), Controlador, True, True)

    End Sub

#End Region

#Region " Botao Gerar_Etiquetas_Click - Toolbar "

    Private Sub Gerar_Etiquetas_MouseUp(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Gerar_Etiquetas.MouseUp

        ' Labels require a saved entry. The answer to the question is handled by
        ' _Dialogo_Etiqueta_Dialogo_Concluido.
        If Me.Controlador_Movimento.Linha_Nova Then
            Me.Exibir_Dialogo("Atenção",
                              "Encontre ou grave uma entrada.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        End If

        _Dialogo_Etiqueta = New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si,
                                    "Atenção", "Deseja adicionar os produtos dessa entrada na lista de etiquetas a imprimir?",
                                    {"Sim", "Não"},
                                    {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                    False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.Retorna_Objeto_Foco_Aba_Atual, False, "", True, False)

    End Sub

    ''' <summary>
    ''' "Sim" adds this entry's items (those not deleted) to the list of labels to print.
    ''' </summary>
    Private Sub _Dialogo_Etiqueta_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Etiqueta.Dialogo_Concluido

        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        ' Any error while adding the items is shown in a dialog instead of being thrown.
        Try
            Dim Etiquetas As New Classe_Etiquetas_Prod_Serv
            Etiquetas.Adicionar_Itens_Movimento(Me.Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Cast(Of Movimento_Item)())
        Catch ex As Exception
            Me.Exibir_Dialogo("Atenção", ex.Message, Me.Retorna_Objeto_Foco_Aba_Atual, False)
        End Try

    End Sub

#End Region

#Region " Botao Importar_XML - Toolbar "

    ''' <summary>
    ''' XML import requires an operation that allows it, a user with permission, a cleared screen
    ''' (Ordem 0) and no items. It then opens the import screen with Importando_XML set.
    ''' </summary>
    Private Sub Importar_XML_MouseUP() Handles Importar_XML.MouseUp

        If Not Me.Controlador_Movimento.Controlador_Operacoes.Linha.Importa_XML Then
            Me.Exibir_Dialogo("Atenção",
                              "A operação deve permitir Importação de XML.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        End If

        If Not Me.Permite_Importar_XML() Then
            Me.Exibir_Dialogo("Atenção",
                              "Seu usuário não tem acesso a essa função.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        End If

        If Me.Controlador_Movimento.Linha.Ordem <> 0 Then
            Me.Exibir_Dialogo("Atenção",
                              "Limpe a tela para fazer uma nova importação.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        End If

        If Me.Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count > 0 Then
            Me.Exibir_Dialogo("Atenção",
                              "Não é possível importar um xml com itens lançados.",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        End If

        Dim Tela_Importar As New UC_Movimento_Importar_XML(Me.Controlador_Movimento, Me)

        Modulo_Animacoes.Exibir_Tela(Tela_Importar,
                                         Me.Tela_Raiz,
                                         Me.Tela_Em_Si,
                                         True,
                                         300, 0, True)

        ' Stays set while the import screen is open, and the close handler clears it after
        ' focusing the product search.
        Me.Controlador_Movimento.Importando_XML = True

        AddHandler Tela_Importar.Confirmou,
            Sub()

                Dim Mensagem As String = "Para concluir a importação dos itens, certifique-se que os impostos mostrados na tela a seguir estão corretos em relação aos impostos gerados no XML importado."

                ' Only "Ok" opens the product screen for checking taxes. The log line runs in
                ' every case.
                If Dialogo_Modal.Mostrar("Atenção",
                                         Mensagem,
                                         Me.B_Gravar,
                                         {"Ok"},
                                         {"Estilo_Botao_Busca"},
                                         False, "Ok", Tamanhos_Dialogo_Modal.Medio) = "Ok" Then

                    Me.Abrir_Tela_Importar_Xml_Produto_Geral(False, False)

                End If

                Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Nenhuma, "Gravou Tela de Importa XML")

            End Sub

        AddHandler Tela_Importar.Fechou_Tela,
            Sub()

                Dim Busca = Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ
                If Busca Is Nothing Then
                    Exit Sub
                End If
                Busca.Focus()

                Me.Controlador_Movimento.Importando_XML = False

            End Sub

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Abriu Tela de Importa XML")

    End Sub

#End Region

#Region " Botao Importar_Arquivo_Texto - Toolbar "
    Private Sub Importar_Arquivo_Texto_MouseUP() Handles Importar_Itens_Arquivo_Texto.MouseUp

        Importa_Arquivo_Texto()

    End Sub

#Region " Myself "

    ''' <summary>
    ''' Runs only for an operation whose Tipo is the Compra code, and otherwise returns silently.
    ''' The chosen file is imported in the background. An error appears in a scrolling dialog, and
    ''' focus returns either way.
    ''' </summary>
    Private Async Sub Importa_Arquivo_Texto()

        If Me._Controlador_Movimento.Controlador_Operacoes.Linha.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Compra) Then Exit Sub

        Dim Selecao_Arquivo As New Microsoft.Win32.OpenFileDialog
        Selecao_Arquivo.Filter = "Arquivos de texto (*.txt)|*.txt|Todos os arquivos (*.*)|*.*"
        ' A cancelled or closed file dialog gives False or Nothing, and both count as no file
        ' chosen.
        If Not Selecao_Arquivo.ShowDialog().GetValueOrDefault() Then Exit Sub

        Dim Arquivo As String = Selecao_Arquivo.FileName

        Dim FMsg_Erro As String = ""
        Try
            Await Me.Executar_Acao_Assincrona(
                Sub()

                    Me.Controlador_Movimento.Importar_Arquivo_Texto(Arquivo)

                    Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Importou Arquivo de Texto")

                End Sub)
        Catch ex As Exception
            FMsg_Erro = ex.Message
        End Try

        If Not String.IsNullOrEmpty(FMsg_Erro) Then
            Dialogo_Modal_Com_Scroll.Mostrar("Atenção", FMsg_Erro, Retorna_Objeto_Foco_Aba_Atual,
                            {"Ok"}, {"Estilo_Botao_Busca"}, False, "Ok")
        End If

        Retorna_Objeto_Foco_Aba_Atual.Focus()

    End Sub

#End Region

#End Region

#Region " Botao Informações Nota Fiscal Referenciada e Ajuste - Toolbar "

    ''' <summary>
    ''' Requires a saved entry. It points the referenced-documents controller at this movement's
    ''' Ordem before building its screen, so the screen loads this entry's references.
    ''' </summary>
    Private Sub Informacoes_Nota_Fiscal_Referenciada_Ajuste_MouseUp() Handles Informacoes_Nota_Fiscal_Ajuste.MouseUp

        If Me.Controlador_Movimento.Linha_Nova Then
            Me.Exibir_Dialogo("Atenção",
                              "Encontre ou grave uma " & Me._Controlador_Movimento.Entrada_Saida_Minusculo & ".",
                              Me.Retorna_Objeto_Foco_Aba_Atual,
                              False)
            Exit Sub
        End If

        Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Ordem_Movimento = Me.Controlador_Movimento.Linha.Ordem

        Dim Tela As New UC_Movimento_Documentos_Fiscais_Referenciadas(Me.Controlador_Movimento, Me.Tela_Raiz, Me.Tela_Em_Si, Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
        Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si)

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Abriu Tela de Enviar NF-e Referenciada/Ajuste")

    End Sub

#End Region

#End Region

#Region " Finalizou_Realiza_Gravacao "

    ''' <summary>
    ''' After a save, the receipt is shown if Confirmou_Recebimento_Pagamento deferred it and the
    ''' save effected the financial part. The flag is then cleared on every outcome. For example, a
    ''' deferred receipt whose save failed shows nothing and the flag goes back to False.
    ''' </summary>
    Protected Overrides Sub Finalizou_Realiza_Gravacao(Sucesso As Boolean)

        If Sucesso AndAlso _Recibo_Apos_Gravar AndAlso Me.Controlador_Movimento.Linha.Efetivado_Financeiro Then Mostrar_Recibo()
        _Recibo_Apos_Gravar = False

        ' A successful customer return with no referenced document yet, under an operation that
        ' allows notes, opens the referenced-note screen straight away.
        If Sucesso AndAlso
            Me.Controlador_Movimento.Linha.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Devolucao_de_Mercadoria_de_Cliente) AndAlso
            Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Ordem_Movimento = 0 AndAlso
            Me._Controlador_Movimento.Controlador_Operacoes.Linha.Permite_Nota Then

            Me.Informacoes_Nota_Fiscal_Referenciada_Ajuste_MouseUp()

        End If

        ' Restarting takes the saved values as the new clean state of the note fields.
        Me._DChecker_Dados_Nota_Terceiro.Start()

    End Sub

#End Region

    ''' <summary>
    ''' After checkout, the checker restarts from the values that checkout loaded.
    ''' </summary>
    Protected Overrides Sub Inicia_Rotina_Checkout_Movimento()

        MyBase.Inicia_Rotina_Checkout_Movimento()

        Me._DChecker_Dados_Nota_Terceiro.Start()

    End Sub

#Region " Tela_Movimento_Entrada_Loaded "

    Private Sub Tela_Movimento_Entrada_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' In an instance method, a VB Static local lives per screen instance. The checker is
        ' therefore created and started on the first Loaded only, and later Loaded events keep the
        ' same one.
        Static Carregou_Handler As Boolean = False

        If Carregou_Handler Then Exit Sub
        Carregou_Handler = True

        Me._DChecker_Dados_Nota_Terceiro = New DirtyChecker
        ' Every control inside Grid_Dados_Nota_Terceiro is watched.
        Me._DChecker_Dados_Nota_Terceiro.Container = Me.Grid_Dados_Nota_Terceiro
        Me._DChecker_Dados_Nota_Terceiro.Start()

    End Sub

#End Region

#Region " _DChecker_Dados_Nota_Terceiro_DirtyChanged "

    Private Sub _DChecker_Dados_Nota_Terceiro_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker_Dados_Nota_Terceiro.DirtyChanged

        ' The note-save button is enabled exactly while the watched grid holds changes.
        Me.B_Gravar_Nota.IsEnabled = e.Dirty

    End Sub

#End Region

#Region " Iniciou_Realiza_Gravacao (sobrescrita) "

    Protected Overrides Sub Iniciou_Realiza_Gravacao()

        MyBase.Iniciou_Realiza_Gravacao()

        ' Each save start clears the access-key error left by an earlier attempt.
        Me.NFe_Entrada_Chave.Mensagem_Erro = ""

    End Sub

#End Region

#Region " Gravar Nota Terceiro "

#Region " Myself "

    ''' <summary>
    ''' Writes the third-party note data, restarts the checker so the saved values count as clean,
    ''' and logs. A validation exception whose field name matches marks that field and makes it the
    ''' focus target. Any message is shown with that control, which is B_Gravar_Nota by default.
    ''' </summary>
    Private Sub B_Gravar_Nota_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar_Nota.Click

        ' Clears the key and number markers left by an earlier attempt before saving again.
        Me.NFe_Entrada_Chave.Mensagem_Erro = ""
        Me.Numero_NFe_Entrada.Mensagem_Erro = ""

        Dim Msg As String = ""
        Dim Controle As Control = Me.B_Gravar_Nota

        Try
            Me.Controlador_Movimento.Gravar_Dados_Nota_Terceiro(True)
            Me._DChecker_Dados_Nota_Terceiro.Start()

            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Gravou Nota de Terceiros")

        Catch ex As Campo_Incorreto

            ' Nome_Campo picks the field, and a name that matches none keeps the focus target on
            ' B_Gravar_Nota.
            If ex.Nome_Campo = "Chave NF-e" Then
                Me.NFe_Entrada_Chave.Mensagem_Erro = ex.Message
                Controle = Me.NFe_Entrada_Chave
            End If
            If ex.Nome_Campo = "Nota" Then
                Me.Numero_NFe_Entrada.Mensagem_Erro = ex.Message
                Controle = Me.Numero_NFe_Entrada
            End If
            If ex.Nome_Campo = "Data de Emissão" Then
                Me.DatePicker_NFe_Entrada_Emissao.Mensagem_Erro = ex.Message
                Controle = Me.DatePicker_NFe_Entrada_Emissao
            End If
            If ex.Nome_Campo = "Modelo" Then
                Me.Combo_Modelo.Mensagem_Erro = ex.Message
                Controle = Me.Combo_Modelo
            End If

            Msg = ex.Message

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            If ex.Nome_Campo = "Chave NF-e" Then
                Me.NFe_Entrada_Chave.Mensagem_Erro = ex.Message
                Controle = Me.NFe_Entrada_Chave
            End If
            If ex.Nome_Campo = "Data de Emissão" Then
                Me.DatePicker_NFe_Entrada_Emissao.Mensagem_Erro = ex.Message
                Controle = Me.DatePicker_NFe_Entrada_Emissao
            End If
            If ex.Nome_Campo = "Modelo" Then
                Me.Combo_Modelo.Mensagem_Erro = ex.Message
                Controle = Me.Combo_Modelo
            End If
            Msg = ex.Message

        Catch ex As Exception

            Msg = ex.Message

        End Try

        If Not String.IsNullOrEmpty(Msg) Then
            Exibir_Dialogo("Atenção", Msg, Controle, False)
        End If

    End Sub

#End Region

#End Region

#Region " Validar_Data_Emissao_Atraves_Chave_Acesso_Nota_Terceiro "

    Private Sub Validar_Data_Emissao_Atraves_Chave_Acesso_Nota_Terceiro()

        ' The controller returns a message when the emission date does not agree with the access
        ' key. An empty or whitespace result means they agree and nothing is shown.
        Dim Msg_Se_Invalida As String = Me.Controlador_Movimento.Validar_Data_Emissao_Atraves_Chave_Nota_Terceiro

        If Not String.IsNullOrWhiteSpace(Msg_Se_Invalida) Then

            Dialogo_Modal.Mostrar("Atenção", Msg_Se_Invalida, Me.B_Gravar_Nota)

        End If

    End Sub

#End Region

#Region " Chave_Acesso_NFe_Entrada_LostFocus "

    Private Sub Chave_Acesso_NFe_Entrada_LostFocus(sender As Object, e As RoutedEventArgs) Handles NFe_Entrada_Chave.LostFocus

        ' Pushes the typed key into its binding first, so the check below reads it and not the
        ' previous value.
        Me.NFe_Entrada_Chave.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        Me.Validar_Data_Emissao_Atraves_Chave_Acesso_Nota_Terceiro()

    End Sub

#End Region

#Region " Validar_Nota_Terceiros_Se_Data_Emissao "

    Private Sub DatePicker_Emissao_NFe_Entrada(sender As Object, e As RoutedEventArgs) Handles DatePicker_NFe_Entrada_Emissao.LostFocus

        ' The date picker's binding is pushed first, for the same reason as with the key.
        Me.DatePicker_NFe_Entrada_Emissao.GetBindingExpression(JaltaRioDatePicker.Data_SelecionadaProperty).UpdateSource()
        Me.Validar_Data_Emissao_Atraves_Chave_Acesso_Nota_Terceiro()

    End Sub

#End Region

#Region " Numero_NFe_Entrada_LostFocus "

    Private Sub Numero_NFe_Entrada_LostFocus(sender As Object, e As RoutedEventArgs) Handles Numero_NFe_Entrada.LostFocus

        ' Pushes the number to its source first. 0 means no number and skips the duplicate check.
        ' A duplicate shows a modal, and focus then goes to the series field.
        Me.Numero_NFe_Entrada.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()

        If Me.Numero_NFe_Entrada.Valor <> 0 Then

            Try

                Me.Controlador_Movimento.Verificar_Numero_Nota_Ja_Utilizado(CStr(Me.Numero_NFe_Entrada.Valor))

            Catch ex As Exception

                Dialogo_Modal.Mostrar("Atenção",
                                      ex.Message,
                                      Me.Serie_NFe_Entrada)

            End Try

        End If

    End Sub

#End Region

#Region " Funcoes_Pos_Envio_NFe "

    Protected Overrides Async Function Funcoes_Pos_Envio_NFe() As Task

        ' After an NF-e is sent for an entry, its account is generated through the shared
        ' entry-controller routine.
        Await Classe_Movimento_Entrada_Tela_Entrada.Gera_Conta(Controlador_Movimento)

    End Function

#End Region

#Region " Entradas_Cli_Detalhe1_MouseUp "

    Private Sub Entradas_Cli_Detalhe1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Entradas_Cli_Detalhe1.MouseUp

        ' SecondaryScreen gets the controller and the current focus target to return to.
        Dim Tela As New SecondaryScreen(Me.Controlador_Movimento, Me.Retorna_Objeto_Foco_Aba_Atual)

        Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si)

    End Sub

#End Region

#Region " Log Apagar "

    ''' <summary>
    ''' The delete log line lists order, sequence, operation type, total with discount and both
    ''' effected flags as Sim or Não. For example: "Ordem:10 Seq.:3 Tipo:" followed by the operation
    ''' code, then " Valor:150 Efetivado Estoque:Sim Efetivado Financeiro:Não".
    ''' </summary>
    Protected Overrides Sub Gravar_Log_Apagar()

        Dim log_obj

        log_obj = "Ordem:" & CStr(Me.Controlador_Movimento.Linha.Ordem) &
                  " Seq.:" & CStr(Me.Controlador_Movimento.Linha.Sequencia) &
                  " Tipo:" & Me.Controlador_Movimento.Linha.Tipo_Operacao &
                  " Valor:" & CStr(Me.Controlador_Movimento.Linha.Preco_Total_Com_Desconto_Somado) &
                  " Efetivado Estoque:" & CStr(IIf(Me.Controlador_Movimento.Linha.Efetivado_Estoque, "Sim", "Não")) &
                  " Efetivado Financeiro:" & CStr(IIf(Me.Controlador_Movimento.Linha.Efetivado_Financeiro, "Sim", "Não"))

        Util.Log.Escrever(Util.Log.Enum.Modulo.Movimento,
                            Util.Log.Enum.Telas.Entradas,
                            Util.Log.Enum.Acao_BASICO.Apagar,
                            log_obj)

    End Sub

#End Region

#Region " Tela_Movimento_Entrada_Unloaded "

    Private Sub Tela_Movimento_Entrada_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

        ' Ao descarregar a tela, descarrega também o controlador.
        Me.Controlador_Movimento.Dispose()
        ' After unload, Controlador_Movimento returns Nothing, so any code that runs later finds
        ' no controller.
        Me._Controlador_Movimento = Nothing
        ' Fim da descarga do controlador

    End Sub

#End Region

#Region " Depois_Calcula_Acrescimo_Desconto (sobrescrita) "

    ''' <summary>
    ''' Commissions are recalculated from the new discounts or additions before the base's follow-up
    ''' runs, so that follow-up sees the updated values.
    ''' </summary>
    Protected Overrides Sub Depois_Calcula_Acrescimo_Desconto()

        Me.Controlador_Movimento.Controlador_Itens.Recalcular_Comissao_Itens()
        MyBase.Depois_Calcula_Acrescimo_Desconto()

    End Sub

#End Region

End Class
#End Region
