' Code-behind for a WPF screen that settles one or more accounts, either receiving from customers
' or paying suppliers, split across cash, cards, cheques, credit and other forms. Every value
' lives in a Classe_Formas_Recebimento_Pagamento_v2 controller, which is the DataContext; the
' screen adds display flags, the card and cheque child controls, search pop-ups and keyboard
' shortcuts around it. The controller is built or received in the constructor, Inicializacao wires
' the child controls, and Loaded presets today's date while keeping the interest, fine and
' discount values. Receber then asks the controller to confirm, checks change and partial payment,
' and raises Confirmou. Validation exceptions from that path go to Tratar_Excecao, which marks the
' matching field and shows a message.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes.Financeiras_Matematicas
Imports S9_Utilitarios_Dados

Public Class ReceiptPaymentScreen
    Implements INotifyPropertyChanged

#Region "Eventos Públicos"
    ''' <summary>
    ''' Raised by Envia_Propriedade_Alterada for this screen's own display properties; the
    ''' controller's values notify through the controller itself.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raised when the operation is accepted: directly by Receber, from the partial-payment screen
    ''' once it confirms, or by Verifica_Troco when it is called with Chamar_Evento set.
    ''' </summary>
    Public Event Confirmou()
    ''' <summary>
    ''' Raised at the start of Receber, after the confirm button is disabled and before any
    ''' validation runs, so listeners can update the controller first.
    ''' </summary>
    Public Event Antes_Receber()
    ''' <summary>
    ''' Raised only after the hide animation in B_Cancelar_Click finishes.
    ''' </summary>
    Public Event Cancelou()
#End Region

#Region "Propriedades"
#Region "Espera Circular"
    ''' <summary>
    ''' Holds the spinner shown by Mostrar_Espera_Circular so that Ocultar_Espera_Circular hides
    ''' that same instance.
    ''' </summary>
    Private _Tela_Espera As Espera_Circular
#End Region

#Region "userControls"
    ''' <summary>
    ''' Passed as the target when the cash tab is selected in Tratar_Excecao; the lookups that
    ''' follow read the cash control back from Slider_Menu, not from this field.
    ''' </summary>
    Private _UC_Rec_Dinheiro As UC_Rec_Dinheiro_v2
    ''' <summary>
    ''' Created for both modes in Inicializacao; for payments its tab is hidden through
    ''' Exibe_Aba_Cartao rather than by leaving the control out.
    ''' </summary>
    Private WithEvents _UC_Rec_Cartoes As CardBlockedScreen
    ''' <summary>
    ''' Only one of the two cheque controls is created, depending on whether the controller receives
    ''' or pays; the other stays Nothing.
    ''' </summary>
    Private WithEvents _UC_Rec_Cheques As ChequeReceiptControl
    Private WithEvents _UC_Pag_Cheques As ChequePaymentControl
#End Region

#Region "Telas Diversas"
    ''' <summary>
    ''' Created anew for each customer/supplier search; WithEvents lets
    ''' _Pesquisa_Fornecedor_Terminou_Pesquisa receive the result of whichever instance is current.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
#End Region

#Region "Controladores"

#Region "Formas_Recebimento_Pagamento"
    ''' <summary>
    ''' Snapshots of the controller's values taken on Loaded and in Substituir_Controlador;
    ''' Verifica_Alteracao_Juros compares against them to find what the user changed. Ajuste_Atual
    ''' keeps its default 0, so any nonzero Ajuste counts as changed.
    ''' </summary>
    Dim Juros_Atual, Multa_Atual, Desconto_Atual, Ajuste_Atual As Decimal

    ''' <summary>
    ''' WithEvents so that controller events can be handled here; Substituir_Controlador replaces it
    ''' at run time.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Formas_Recebimento_Pagamento_v2
    Public ReadOnly Property Controlador As Classe_Formas_Recebimento_Pagamento_v2
        Get
            Return _Controlador
        End Get
    End Property
#End Region

#End Region

#Region "Exibe Tela"
    ''' <summary>
    ''' The display flags below all follow one pattern: the setter stores the value and raises
    ''' PropertyChanged with the property's name, so XAML bindings to this screen refresh.
    ''' </summary>
    Private _Permite_Resumo As Boolean = True
    Public Property Permite_Resumo As Boolean
        Get
            Return _Permite_Resumo
        End Get
        Set(ByVal value As Boolean)
            _Permite_Resumo = value
            Envia_Propriedade_Alterada("Permite_Resumo")
        End Set
    End Property

    Private _Exibe_Falta_Rodape As Boolean = True
    Public Property Exibe_Falta_Rodape As Boolean
        Get
            Return _Exibe_Falta_Rodape
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Falta_Rodape = value
            Envia_Propriedade_Alterada("Exibe_Falta_Rodape")
        End Set
    End Property

    Private _Exibe_Troco_Rodape As Boolean = True
    Public Property Exibe_Troco_Rodape As Boolean
        Get
            Return _Exibe_Troco_Rodape
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Troco_Rodape = value
            Envia_Propriedade_Alterada("Exibe_Troco_Rodape")
        End Set
    End Property

    Private _Permite_Alterar_Intervalo_Cheque As Boolean = True
    Public Property Permite_Alterar_Intervalo_Cheque As Boolean
        Get
            Return _Permite_Alterar_Intervalo_Cheque
        End Get
        Set(ByVal value As Boolean)
            _Permite_Alterar_Intervalo_Cheque = value
            Envia_Propriedade_Alterada("Permite_Alterar_Intervalo_Cheque")
        End Set
    End Property

    Private _Exibe_Resumo As Boolean
    Public Property Exibe_Resumo As Boolean
        Get
            Return _Exibe_Resumo
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Resumo = value
            Envia_Propriedade_Alterada("Exibe_Resumo")
        End Set
    End Property

    Private _Confirmar_Habilitado As Boolean = True
    Public Property Confirmar_Habilitado As Boolean
        Get
            Return _Confirmar_Habilitado
        End Get
        Set(ByVal value As Boolean)
            _Confirmar_Habilitado = value
            Envia_Propriedade_Alterada("Confirmar_Habilitado")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other flags, this one is also pushed down to the card and cheque child controls,
    ''' because they keep their own enabled state.
    ''' </summary>
    Private _Campos_Habilitados As Boolean = True
    Public Property Campos_Habilitados As Boolean
        Get
            Return _Campos_Habilitados
        End Get
        Set(ByVal value As Boolean)
            _Campos_Habilitados = value
            Envia_Propriedade_Alterada("Campos_Habilitados")
            ' Null checks are needed because only one of the two cheque controls exists, and
            ' during XAML initialisation none of them exists yet.
            If _UC_Pag_Cheques IsNot Nothing Then _UC_Pag_Cheques.Campos_Habilitados = value
            If _UC_Rec_Cheques IsNot Nothing Then _UC_Rec_Cheques.Campos_Habilitados = value
            If _UC_Rec_Cartoes IsNot Nothing Then _UC_Rec_Cartoes.Campos_Habilitados = value
        End Set
    End Property

    Private _Exibe_Grid_Data_Quitacao As Boolean = True
    Public Property Exibe_Grid_Data_Quitacao As Boolean
        Get
            Return _Exibe_Grid_Data_Quitacao
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Grid_Data_Quitacao = value
            Envia_Propriedade_Alterada("Exibe_Grid_Data_Quitacao")
        End Set
    End Property

    Private _Exibe_Grid_Descricao_Contas As Boolean = False
    Public Property Exibe_Grid_Descricao_Contas As Boolean
        Get
            Return _Exibe_Grid_Descricao_Contas
        End Get

        Set(ByVal value As Boolean)
            _Exibe_Grid_Descricao_Contas = value
            Envia_Propriedade_Alterada("Exibe_Grid_Descricao_Contas")
        End Set
    End Property

    Private _Exibe_Cabecalho As Boolean = True
    Public Property Exibe_Cabecalho As Boolean
        Get
            Return _Exibe_Cabecalho
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Cabecalho = value
            Envia_Propriedade_Alterada("Exibe_Cabecalho")
        End Set
    End Property

    ''' <summary>
    ''' Always the inverse of Exibe_Cabecalho; it has no field of its own and only refreshes when
    ''' its name is raised.
    ''' </summary>
    Public ReadOnly Property Exibe_Aba_Saidas As Boolean
        Get
            Return Not (Exibe_Cabecalho)
        End Get
    End Property

    Private _Exibe_Plano_Contas As Boolean = True
    Public Property Exibe_Plano_Contas As Boolean
        Get
            Return _Exibe_Plano_Contas
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Plano_Contas = value
            Envia_Propriedade_Alterada("Exibe_Plano_Contas")
        End Set
    End Property

    Private _Exibe_Ajuste As Boolean = True
    Public Property Exibe_Ajuste As Boolean
        Get
            Return _Exibe_Ajuste
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Ajuste = value
            Envia_Propriedade_Alterada("Exibe_Ajuste")
        End Set
    End Property

    Private _Exibe_Protesto As Boolean = True
    Public Property Exibe_Protesto As Boolean
        Get
            Return _Exibe_Protesto
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Protesto = value
            Envia_Propriedade_Alterada("Exibe_Protesto")
        End Set
    End Property

    Private _Exibe_Juros As Boolean = True
    Public Property Exibe_Juros As Boolean
        Get
            Return _Exibe_Juros
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Juros = value
            Envia_Propriedade_Alterada("Exibe_Juros")
        End Set
    End Property

    Private _Exibe_Desconto As Boolean = True
    Public Property Exibe_Desconto As Boolean
        Get
            Return _Exibe_Desconto
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Desconto = value
            Envia_Propriedade_Alterada("Exibe_Desconto")
        End Set
    End Property

    Private _Exibe_Multa As Boolean = True
    Public Property Exibe_Multa As Boolean
        Get
            Return _Exibe_Multa
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Multa = value
            Envia_Propriedade_Alterada("Exibe_Multa")
        End Set
    End Property

    Private _Exibe_Conta_Paga As Boolean = False
    Public Property Exibe_Conta_Paga As Boolean
        Get
            Return _Exibe_Conta_Paga
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Conta_Paga = value
            Envia_Propriedade_Alterada("Exibe_Conta_Paga")
        End Set
    End Property

    Private _Exibe_Info_Cliente As Boolean = True
    ''' <summary>
    ''' True when the selected accounts belong to more than one customer or supplier, as reported by
    ''' Qtde_Cli_For_Contas; the backing field above plays no part.
    ''' </summary>
    Public ReadOnly Property Exibe_Info_Cliente As Boolean
        Get
            Return Controlador.Qtde_Cli_For_Contas > 1
        End Get
    End Property

    Private _Titulo_Simples_Aba_Credito As Boolean
    Public Property Titulo_Simples_Aba_Credito As Boolean
        Get
            Return _Titulo_Simples_Aba_Credito
        End Get
        Set(ByVal value As Boolean)
            _Titulo_Simples_Aba_Credito = value
            Envia_Propriedade_Alterada("Titulo_Simples_Aba_Credito")
        End Set
    End Property

    ''' <summary>
    ''' Label text that follows the operation type: "Cliente" when receiving and "Fornecedor"
    ''' otherwise.
    ''' </summary>
    Public ReadOnly Property Cliente_Fornecedor As String
        Get
            Return If(_Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Receber, "Cliente", "Fornecedor")
        End Get
    End Property

    Private _Exibe_Competencia As Boolean = True
    Public Property Exibe_Competencia As Boolean
        Get
            Return _Exibe_Competencia
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Competencia = value
            Envia_Propriedade_Alterada("Exibe_Competencia")
        End Set
    End Property

    Private _Exibe_Aba_Especie As Boolean = True
    Public Property Exibe_Aba_Especie As Boolean
        Get
            Return _Exibe_Aba_Especie
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Aba_Especie = value
            Envia_Propriedade_Alterada("Exibe_Aba_Especie")
        End Set
    End Property

    Private _Exibe_Aba_Parcelamento As Boolean = True
    Public Property Exibe_Aba_Parcelamento As Boolean
        Get
            Return _Exibe_Aba_Parcelamento
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Aba_Parcelamento = value
            Envia_Propriedade_Alterada("Exibe_Aba_Parcelamento")
        End Set
    End Property

    Private _Exibe_Aba_Cheque As Boolean = True
    Public Property Exibe_Aba_Cheque As Boolean
        Get
            Return _Exibe_Aba_Cheque
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Aba_Cheque = value
            Envia_Propriedade_Alterada("Exibe_Aba_Cheque")
        End Set
    End Property

    Private _Exibe_Aba_Cartao As Boolean = True
    Public Property Exibe_Aba_Cartao As Boolean
        Get
            ' Cards only apply when receiving, so for payments the tab is hidden whatever was
            ' stored.
            If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar Then Return False
            Return _Exibe_Aba_Cartao
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Aba_Cartao = value
            Envia_Propriedade_Alterada("Exibe_Aba_Cartao")
        End Set
    End Property

    Private _Exibe_Aba_Credito As Boolean = True
    Public Property Exibe_Aba_Credito As Boolean
        Get
            Return _Exibe_Aba_Credito
        End Get
        Set(ByVal value As Boolean)
            _Exibe_Aba_Credito = value
            Envia_Propriedade_Alterada("Exibe_Aba_Credito")
        End Set
    End Property

    ''' <summary>
    ''' One tab slot serves two options: for payments it follows Permite_Troca_Produto, for receipts
    ''' Permite_Conta_Caderno. This is computed, so Loaded raises its name once the configuration is
    ''' settled.
    ''' </summary>
    Public ReadOnly Property Visivel_Se_Conta_Caderno_Produtos_Trocados As Boolean
        Get
            If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar Then Return Controlador.Configuracoes.Permite_Troca_Produto Else Return Controlador.Configuracoes.Permite_Conta_Caderno
        End Get
    End Property

    ''' <summary>
    ''' Receipts show it when Permite_Vale is on. Payments show it only when the credit tab is
    ''' visible and Permite_Cheque_Cliente is on.
    ''' </summary>
    Public ReadOnly Property Visivel_Se_Vale_Cheque_Cliente As Boolean
        Get
            If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Receber Then Return Controlador.Configuracoes.Permite_Vale
            If _Exibe_Aba_Credito = False Then Return False
            Return Controlador.Configuracoes.Permite_Cheque_Cliente
        End Get
    End Property

    Public ReadOnly Property Texto_Resumo As String
        Get
            Return "Informações do " & Ex_Enumeradores.Ler_Adicional(Controlador.Tipo_Recebimento_Pagamento).ToString & " (Ctrl + I)"
        End Get
    End Property

    ''' <summary>
    ''' Optional outer grid that hosts pop-ups and dialogs; when it is Nothing, the screen's own
    ''' Tela_Raiz is used.
    ''' </summary>
    Private _Container_Raiz As Grid
    Public ReadOnly Property Container_Raiz As Grid
        Get
            Return _Container_Raiz
        End Get
    End Property

    ''' <summary>
    ''' Optional grid that is disabled behind pop-ups; when it is Nothing, the screen's own
    ''' Tela_Em_Si is used.
    ''' </summary>
    Private _Container_Desabilitar As Grid
    Public ReadOnly Property Container_Desabilitar As Grid
        Get
            Return _Container_Desabilitar
        End Get
    End Property

    Private _Titulo_Cheques_Empresa_Clientes As String = "Cheques de Clientes"
    Public Property Titulo_Cheques_Empresa_Clientes As String
        Get
            Return _Titulo_Cheques_Empresa_Clientes
        End Get
        Set(ByVal value As String)
            _Titulo_Cheques_Empresa_Clientes = value
            Envia_Propriedade_Alterada("Titulo_Cheques_Empresa_Clientes")
        End Set
    End Property

    Private _Mostrar_Botao_Divisao_Tabela As Boolean
    Public Property Mostrar_Botao_Divisao_Tabela() As Boolean
        Get
            Return _Mostrar_Botao_Divisao_Tabela
        End Get
        Set(ByVal value As Boolean)
            _Mostrar_Botao_Divisao_Tabela = value
            Envia_Propriedade_Alterada("Mostrar_Botao_Divisao_Tabela")
        End Set
    End Property

#End Region

#End Region

#Region "New"
    ''' <summary>
    ''' Wraps an existing controller, for example one that callers have already filled, and lets
    ''' pop-ups be hosted in the caller's grids.
    ''' </summary>
    Public Sub New(ByVal Controlador As Classe_Formas_Recebimento_Pagamento_v2, _
                   Optional ByVal Container_Raiz As Grid = Nothing, _
                   Optional ByVal Container_Desabilitar As Grid = Nothing)

        _Controlador = Controlador
        _Container_Raiz = Container_Raiz
        _Container_Desabilitar = Container_Desabilitar
        Inicializacao()
    End Sub

    ''' <summary>
    ''' Builds a new controller from the operation type, the source screen and an optional list of
    ''' account details; the customer, branch and amount are passed as Nothing.
    ''' </summary>
    Public Sub New(ByVal Tipo_RecPag As Pagar_Receber, _
                   ByVal Tela_Origem As Tela_De_Origem, _
                   Optional ByVal Lista_Informacoes_Contas As ObjectModel.ObservableCollection(Of Informacoes_Contas_Recebimento_Pagamento) = Nothing, _
                   Optional ByVal Container_Raiz As Grid = Nothing, _
                   Optional ByVal Container_Desabilitar As Grid = Nothing)

        _Controlador = New Classe_Formas_Recebimento_Pagamento_v2(Tipo_RecPag, Tela_Origem, Nothing, Nothing, Nothing,
                                                                  Lista_Informacoes_Contas)
        _Container_Raiz = Container_Raiz
        _Container_Desabilitar = Container_Desabilitar
        Inicializacao()
    End Sub

    ''' <summary>
    ''' Builds a controller for one customer/supplier order. The Integer and Decimal optionals
    ''' default to Nothing, which means 0. No containers are kept, so pop-ups fall back to this
    ''' screen's own grids.
    ''' </summary>
    Public Sub New(ByVal Tipo_RecPag As Pagar_Receber, ByVal Tela_Origem As Tela_De_Origem, _
                   ByVal Ordem_Cli_For As Integer, Optional ByVal Ordem_Filial As Integer = Nothing, _
                   Optional ByVal Valor_Cobrado As Decimal = Nothing)

        _Controlador = New Classe_Formas_Recebimento_Pagamento_v2(Tipo_RecPag, Tela_Origem, Ordem_Cli_For, Ordem_Filial, Valor_Cobrado, Nothing)
        Inicializacao()
    End Sub

    ''' <summary>
    ''' Shared by every constructor; it must run after _Controlador is set, because it reads the
    ''' card/cheque controllers and the operation type from it.
    ''' </summary>
    Private Sub Inicializacao()
        InitializeComponent()
        ' InitializeComponent must come first: Slider_Menu, the tabs and the grids referenced from
        ' here on exist only after it.
        Slider_Menu.Host = Grid_Host

        ' Passando os containers.
        Dim Tela_Raiz2 As Grid = _Container_Raiz
        Dim Desabilita_Fundo As Grid = _Container_Desabilitar
        ' Child controls are given the caller's containers when there are any, so their pop-ups
        ' cover the caller's whole window instead of just this screen.
        If Tela_Raiz2 Is Nothing Then Tela_Raiz2 = Tela_Raiz
        If Desabilita_Fundo Is Nothing Then Desabilita_Fundo = Tela_Em_Si

        _UC_Rec_Cartoes = New CardBlockedScreen(Controlador.Controlador_Cartoes, Tela_Raiz2, Desabilita_Fundo)
        ' Enables the card control's request-value button, which is answered by
        ' Botao_Valor_Cartoes_Click.
        _UC_Rec_Cartoes.Exibe_Requisitar_Valor = True
        Aba_Cartoes.UserControl = _UC_Rec_Cartoes

        ' The cheque control is chosen by operation type. Substituir_Controlador and
        ' Botao_Valor_Cheque_Click depend on this choice, because each uses only the control that
        ' matches the current type.
        If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Receber Then
            _UC_Rec_Cheques = New ChequeReceiptControl(Controlador.Controlador_Cheques, Tela_Raiz2, Desabilita_Fundo, Nothing)
            _UC_Rec_Cheques.Exibe_Parcelamento = True
            Aba_Cheques.UserControl = _UC_Rec_Cheques
        Else
            _UC_Pag_Cheques = New ChequePaymentControl(Controlador.Controlador_Cheques, Tela_Raiz2, Desabilita_Fundo)
            Aba_Cheques.UserControl = _UC_Pag_Cheques
            ' Adjustment and protest fields are hidden for payments; they go through the public
            ' setters, so bindings are notified.
            Exibe_Ajuste = False
            Exibe_Protesto = False
        End If

        ' Bindings in the XAML resolve against the controller, not against this class.
        Me.DataContext = _Controlador

        ' Financeiro para loja não tem estas formas de pagamento.
        If _Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar Then
            ' These settings are written onto the controller's configuration object, so the
            ' credit-related visibility properties read them as off from here on.
            _Controlador.Configuracoes.Permite_Vale = False
            _Controlador.Configuracoes.Permite_Conta_Caderno = False
            _Controlador.Configuracoes.Permite_Lancamento_Nao_Identificado = False
        End If
    End Sub
#End Region

#Region "Envia Propriedade Alterada"
    ''' <summary>
    ''' Central notifier for this screen's properties; Loaded also uses it for computed properties
    ''' that have no setter.
    ''' </summary>
    Public Sub Envia_Propriedade_Alterada(ByVal Nome As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(Nome))
    End Sub
#End Region

#Region "Métodos"

#Region "Adiciona Forma de Pagamento"
    ''' <summary>
    ''' F12 shortcut: adds whatever is still missing to the cash amount and opens the cash tab. For
    ''' example, with 35 missing and 15 already in cash, cash becomes 50.
    ''' </summary>
    Public Sub Recebimento_Rapido_Dinheiro()
        ' Skipped while the cash tab is disabled, so the shortcut cannot fill a form the user
        ' cannot see.
        If Not Aba_Dinheiro.IsEnabled Then Return

        Controlador.Linha.Dinheiro_Valor += Controlador.Valor_Faltante
        Slider_Menu.Seleciona_UserControl(Of UC_Rec_Dinheiro_v2)(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Same as the quick cash method, but the missing amount goes to Conta_Caderno_Valor; it needs
    ''' the cash tab enabled and Permite_Conta_Caderno on.
    ''' </summary>
    Public Sub Recebimento_Rapido_Conta_Caderno()
        If Not Aba_Dinheiro.IsEnabled OrElse
           Not Controlador.Configuracoes.Permite_Conta_Caderno Then Return

        Controlador.Linha.Conta_Caderno_Valor += Controlador.Valor_Faltante
        Slider_Menu.Seleciona_UserControl(Of UC_Rec_Dinheiro_v2)(Nothing, Nothing)
    End Sub

    ''' <summary>Chooses the cash form: the cash tab is shown (while it is enabled), with nothing added to it.</summary>
    Public Sub Forma_Dinheiro()
        If Not Aba_Dinheiro.IsEnabled Then Return
        Slider_Menu.Seleciona_UserControl(Of UC_Rec_Dinheiro_v2)(Nothing, Nothing)
    End Sub
#End Region

#Region "Erros"

#Region "Espera Circular"
    ''' <summary>
    ''' Creates a new spinner on every call and overlays it on Tela_Raiz/Tela_Em_Si; the optional
    ''' callback is passed on to the animation.
    ''' </summary>
    Public Sub Mostrar_Espera_Circular(Optional ByRef CallBack As Animacoes.Opacidade_CallBack = Nothing)
        _Tela_Espera = New Espera_Circular()
        Modulo_Animacoes.Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 150, 0, True, CallBack, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Hides the spinner stored by the last Mostrar_Espera_Circular.
    ''' </summary>
    Public Sub Ocultar_Espera_Circular(Optional ByRef CallBack As Animacoes.Opacidade_CallBack = Nothing)
        Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, 100, 0, True, CallBack, False, Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' Maps an exception to a field: it marks the field's Mensagem_Erro, opens the tab or summary
    ''' that contains it, and shows a non-modal dialog that returns focus there. ex is an Object, so
    ''' members such as Nome_Campo are resolved late at run time. Fields not listed keep focus on
    ''' B_Receber.
    ''' </summary>
    Public Sub Tratar_Excecao(ByVal ex As Object)

        ' Lembre-se que o Select se estiver fora deste bloco, não funcionará (Parece-me que ele só converte a instrução em método  estilo C# e não"retorna o tipo de ex" ao qual, nesse caso, é System.exception)

        Dim objeto_com_foco As Control = B_Receber ' O primeiro objeto será o Botão confirmar.

        If TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco Then
            ' Re-enables confirm so the user can retry once the blank field is filled.
            Confirmar_Habilitado = True

            Select Case ex.Nome_Campo
                Case "Caixa"
                    objeto_com_foco = Caixa_Busca
                    Caixa_Busca.Mensagem_Erro = ex.Message
                Case "Conta Bancária"
                    ' The bank account field is inside the cash tab, so the tab is selected first
                    ' and the control is then fetched from Slider_Menu to reach its search box.
                    Slider_Menu.Seleciona_UserControl(Of UC_Rec_Dinheiro_v2)(_UC_Rec_Dinheiro, Nothing)

                    With Slider_Menu.Retorna_UserControl(Of UC_Rec_Dinheiro_v2)
                        objeto_com_foco = .Conta_Banc_Busca
                        .Conta_Banc_Busca.Mensagem_Erro = ex.Message
                    End With
                ' Plan, description and due date are in the summary panel, so Exibe_Resumo is
                ' forced on to make the marked field visible.
                Case "Plano de Contas 3"
                    Exibe_Resumo = True
                    Plano3_Busca.Mensagem_Erro = ex.Message
                    objeto_com_foco = Plano3_Busca
                Case "Descrição"
                    Exibe_Resumo = True
                    Descricao.Mensagem_Erro = ex.Message
                    objeto_com_foco = Descricao
                Case "Vencimento"
                    Exibe_Resumo = True
                    ' The cast reaches Mensagem_Erro on the JaltaRio text box type.
                    DirectCast(Vencimento, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = ex.Message
                    objeto_com_foco = Vencimento
            End Select
            Exibir_Dialogo("Atenção", ex.Message, objeto_com_foco)

        ElseIf TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Incorreto Then
            Select Case ex.Nome_Campo
                Case "Crédito"
                    Slider_Menu.Seleciona_UserControl(Of CreditReceiptView)(Nothing, Nothing)
                    objeto_com_foco = Slider_Menu.Retorna_UserControl(Of CreditReceiptView).TextBox_Valor_Credito
                Case "Desconto"
                    ' Interest, fine and discount fields are only marked for payments; for
                    ' receipts the dialog still appears but focus stays on B_Receber.
                    If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar Then
                        Exibe_Resumo = True
                        objeto_com_foco = Valor_Desconto_Cobrado
                        Valor_Desconto_Cobrado.Mensagem_Erro = ex.Message
                    End If
                Case "Juros"
                    If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar Then
                        Exibe_Resumo = True
                        objeto_com_foco = Valor_Juros_Cobrado
                        Valor_Juros_Cobrado.Mensagem_Erro = ex.Message
                    End If
                Case "Multa"
                    If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar Then
                        Exibe_Resumo = True
                        objeto_com_foco = Valor_Multa_Cobrado
                        Valor_Multa_Cobrado.Mensagem_Erro = ex.Message
                    End If
                ' Conta caderno exists only on the cash tab of a receipt; the error text is set
                ' before the tab is selected so it is already there when shown.
                Case "Conta Caderno"
                    If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Receber Then
                        Slider_Menu.Retorna_UserControl(Of UC_Rec_Dinheiro_v2).TextBox_Conta_Caderno.Mensagem_Erro = ex.Message
                        objeto_com_foco = Slider_Menu.Retorna_UserControl(Of UC_Rec_Dinheiro_v2).TextBox_Conta_Caderno
                        Slider_Menu.Seleciona_UserControl(Of UC_Rec_Dinheiro_v2)(Nothing, Nothing)
                    End If
            End Select
            Exibir_Dialogo("Atenção", ex.message, objeto_com_foco)

        ElseIf TypeOf ex Is S9_Excecao.Excecoes.Validacao.Valor_Invalido Then
            Confirmar_Habilitado = True
            Select Case ex.Nome_Campo
                Case "Valor Recebimento Pagamento"
                    Exibir_Dialogo("Atenção", ex.Message, objeto_com_foco)
            End Select

        ElseIf TypeOf ex Is S9_Excecao.Excecoes.Permissao.Funcionario_Acesso_Nao_Autorizado Then
            Confirmar_Habilitado = True
            objeto_com_foco = Caixa_Busca
            Caixa_Busca.Mensagem_Erro = ex.Message
            Exibir_Dialogo("Atenção", ex.message, objeto_com_foco)

        ElseIf TypeOf ex Is System.Data.SqlClient.SqlException AndAlso CType(ex, System.Data.SqlClient.SqlException).Number = 1205 Then
            Confirmar_Habilitado = True
            Exibir_Dialogo("Atenção", "Outro usuário acessando o banco no momento. " & vbCrLf & "Tente novamente.", objeto_com_foco)

        ElseIf TypeOf ex Is Exception Then
            Confirmar_Habilitado = True
            Exibir_Dialogo("Atenção", ex.Message, objeto_com_foco)
        End If
    End Sub

    ''' <summary>
    ''' Async counterpart of Tratar_Excecao with the same type and field mapping, but each dialog is
    ''' awaited through Exibir_DialogoAsync, so a caller can wait until the message is dealt with.
    ''' In the required-field branch the dialog is shown per case, so only cases with an await show
    ''' a message.
    ''' </summary>
    Public Async Function Tratar_ExcecaoAsync(ByVal ex As Object) As Task
        ' Lembre-se que o Select se estiver fora deste bloco, não funcionará (Parece-me que ele só converte a instrução em método  estilo C# e não"retorna o tipo de ex" ao qual, nesse caso, é System.exception)

        Dim objeto_com_foco As Control = B_Receber ' O primeiro objeto será o Botão confirmar.

        If TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco Then
            Confirmar_Habilitado = True

            Select Case ex.Nome_Campo
                Case "Caixa"
                    objeto_com_foco = Caixa_Busca
                    Caixa_Busca.Mensagem_Erro = ex.Message
                Case "Conta Bancária"
                    Slider_Menu.Seleciona_UserControl(Of UC_Rec_Dinheiro_v2)(_UC_Rec_Dinheiro, Nothing)

                    With Slider_Menu.Retorna_UserControl(Of UC_Rec_Dinheiro_v2)
                        objeto_com_foco = .Conta_Banc_Busca
                        .Conta_Banc_Busca.Mensagem_Erro = ex.Message
                    End With

                    Await Exibir_DialogoAsync("Atenção", ex.Message, objeto_com_foco)

                Case "Plano de Contas 3"
                    Exibe_Resumo = True
                    Plano3_Busca.Mensagem_Erro = ex.Message
                    objeto_com_foco = Plano3_Busca

                    Await Exibir_DialogoAsync("Atenção", ex.Message, objeto_com_foco)

                Case "Descrição"
                    Exibe_Resumo = True
                    Descricao.Mensagem_Erro = ex.Message
                    objeto_com_foco = Descricao

                    Await Exibir_DialogoAsync("Atenção", ex.Message, objeto_com_foco)

                Case "Vencimento"
                    Exibe_Resumo = True
                    DirectCast(Vencimento, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = ex.Message
                    objeto_com_foco = Vencimento

                    Await Exibir_DialogoAsync("Atenção", ex.Message, objeto_com_foco)

            End Select

        ElseIf TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Incorreto Then
            Select Case ex.Nome_Campo
                Case "Crédito"
                    Slider_Menu.Seleciona_UserControl(Of CreditReceiptView)(Nothing, Nothing)
                    objeto_com_foco = Slider_Menu.Retorna_UserControl(Of CreditReceiptView).TextBox_Valor_Credito
                Case "Desconto"
                    If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar Then
                        Exibe_Resumo = True
                        objeto_com_foco = Valor_Desconto_Cobrado
                        Valor_Desconto_Cobrado.Mensagem_Erro = ex.Message
                    End If
                Case "Juros"
                    If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar Then
                        Exibe_Resumo = True
                        objeto_com_foco = Valor_Juros_Cobrado
                        Valor_Juros_Cobrado.Mensagem_Erro = ex.Message
                    End If
                Case "Multa"
                    If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar Then
                        Exibe_Resumo = True
                        objeto_com_foco = Valor_Multa_Cobrado
                        Valor_Multa_Cobrado.Mensagem_Erro = ex.Message
                    End If
                Case "Conta Caderno"
                    If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Receber Then
                        Slider_Menu.Retorna_UserControl(Of UC_Rec_Dinheiro_v2).TextBox_Conta_Caderno.Mensagem_Erro = ex.Message
                        objeto_com_foco = Slider_Menu.Retorna_UserControl(Of UC_Rec_Dinheiro_v2).TextBox_Conta_Caderno
                        Slider_Menu.Seleciona_UserControl(Of UC_Rec_Dinheiro_v2)(Nothing, Nothing)
                    End If
            End Select
            Await Exibir_DialogoAsync("Atenção", ex.message, objeto_com_foco)

        ElseIf TypeOf ex Is S9_Excecao.Excecoes.Validacao.Valor_Invalido Then
            Confirmar_Habilitado = True
            Select Case ex.Nome_Campo
                Case "Valor Recebimento Pagamento"
                    Await Exibir_DialogoAsync("Atenção", ex.Message, objeto_com_foco)
            End Select

        ElseIf TypeOf ex Is S9_Excecao.Excecoes.Permissao.Funcionario_Acesso_Nao_Autorizado Then
            Confirmar_Habilitado = True
            objeto_com_foco = Caixa_Busca
            Caixa_Busca.Mensagem_Erro = ex.Message

            Await Exibir_DialogoAsync("Atenção", ex.message, objeto_com_foco)

        ElseIf TypeOf ex Is System.Data.SqlClient.SqlException AndAlso CType(ex, System.Data.SqlClient.SqlException).Number = 1205 Then
            Confirmar_Habilitado = True
            Await Exibir_DialogoAsync("Atenção", "Outro usuário acessando o banco no momento. " & vbCrLf & "Tente novamente.", objeto_com_foco)

        ElseIf TypeOf ex Is Exception Then
            Confirmar_Habilitado = True
            Await Exibir_DialogoAsync("Atenção", ex.Message, objeto_com_foco)
        End If
    End Function

    ''' <summary>
    ''' Shows a message with a title; Retorno_Foco receives focus afterwards. No call in this file
    ''' sets Modal, so the non-modal path is the one used here.
    ''' </summary>
    Private Sub Exibir_Dialogo(ByVal Titulo As String, _
                                ByVal Mensagem As String, _
                                ByVal Retorno_Foco As UIElement, _
                                Optional ByVal Modal As Boolean = False)

        If Modal Then
            ' The modal path ignores the container fields and uses Dialogo_Modal with a single OK
            ' button.
            Dialogo_Modal.Mostrar(Titulo, Mensagem, Retorno_Foco, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
        Else
            ' Tem tela raiz inicial ?
            ' SIM > Pode ter INS ?
            ' SIM > Continua com Tela INS, e Tela Raiz
            ' NÃO > Verifica local da tela.
            ' NÃO > Verifica local da tela.

            ' Tela INS
            ' 1 - INS e Raiz
            ' 2 - Tela
            ' Tela Raiz

            ' Tem TELA RAIZ ?
            ' SIM > Pode ter INS ?
            ' SIM > Continua com Tela INS, e Tela Raiz
            ' NÃO > Verifica local da tela.
            ' NÃO > Verifica local da tela.

            Dim TelaRaiz As Grid = _Container_Raiz
            Dim TelaINS As Grid = _Container_Desabilitar

            ' Same container fallback as Inicializacao: the caller's grids when given, otherwise
            ' this screen's own.
            If TelaRaiz Is Nothing Then TelaRaiz = Tela_Raiz
            If TelaINS Is Nothing Then TelaINS = Tela_Em_Si

            Dim dlg As New Dialogo(TelaRaiz, TelaINS, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
                                   Nothing, Retorno_Foco, False, "", True, False)
        End If
    End Sub
#End Region

#Region "Submetodo"

    ''' <summary>
    ''' Swaps in another controller without rebuilding the screen. The new controller must have the
    ''' same Tipo_Recebimento_Pagamento as the one used at construction, because only the matching
    ''' cheque control was created and the other field is Nothing.
    ''' </summary>
    Public Sub Substituir_Controlador(ByVal Novo As Classe_Formas_Recebimento_Pagamento_v2)
        _Controlador = Novo
        ' Re-takes the snapshots so Verifica_Alteracao_Juros measures user changes against the new
        ' controller's values.
        Juros_Atual = _Controlador.Juros
        Multa_Atual = _Controlador.Multa
        Desconto_Atual = _Controlador.Desconto
        ' Resetting DataContext rebinds the whole screen to the new controller.
        Me.DataContext = _Controlador
        _UC_Rec_Cartoes.Substituir_Controlador(_Controlador.Controlador_Cartoes)

        If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Receber Then
            _UC_Rec_Cheques.Substituir_Controlador(_Controlador.Controlador_Cheques)

        Else
            _UC_Pag_Cheques.Substituir_Controlador(_Controlador.Controlador_Cheques)
        End If

        ' Clears the child controllers after the child controls have been rebound to them, so the
        ' tabs start empty for the new controller.
        _Controlador.Controlador_Cartoes.Limpar_Propriedades()
        _Controlador.Controlador_Cheques.Limpar_Propriedades()
        _Controlador.Controlador_Parcelamento.Limpar_Propriedades()
    End Sub
#End Region

#Region "Controles"
#Region "Ajuda"
    ''' <summary>
    ''' Kept so that a second click does not open a duplicate pop-up while one is still open.
    ''' </summary>
    Private AdjustmentHelpPopup As Ajuda_Ajuste
    Private CompetenceHelpPopup As Ajuda_Competencia

    Private Sub B_Ajuda_Ajuste_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Ajuste.MouseUp
        ' A new pop-up is created only when none exists or the last one reports Fechado; clicks
        ' while it is open do nothing.
        If AdjustmentHelpPopup Is Nothing OrElse AdjustmentHelpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            AdjustmentHelpPopup = New Ajuda_Ajuste
            AdjustmentHelpPopup.Mostrar(Me, B_Ajuda_Ajuste, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Competencia_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Competencia.MouseUp
        If CompetenceHelpPopup Is Nothing OrElse CompetenceHelpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            CompetenceHelpPopup = New Ajuda_Competencia
            CompetenceHelpPopup.Mostrar(Me, B_Ajuda_Competencia, Nothing)
        End If
    End Sub

    Private Sub B_Gerar_Paga_Click(sender As Object, e As RoutedEventArgs) Handles B_Gerar_Paga.Click
        ' Opens the card "conta paga" data screen on the controller's
        ' Controlador_Conta_Paga_Cartao, as a modal overlay on this screen's own grids.
        Dim Tela_Gerar_Paga As New Tela_Dados_Gerar_Conta_Paga_Cartao(Controlador.Controlador_Conta_Paga_Cartao)
        Modulo_Animacoes.Exibir_Tela(Tela_Gerar_Paga, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Guards Loaded, which WPF can raise again when the element is re-attached to the visual tree;
    ''' the setup below must run only once.
    ''' </summary>
    Private _loadHandled As Boolean

    ''' <summary>
    ''' Runs the first-show setup: focus, today's date as settlement date, and the due date when
    ''' there is one account; it then raises the computed properties so bindings read the final
    ''' configuration.
    ''' </summary>
    Private Sub Tela_Recebimento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If _loadHandled Then Exit Sub
        _loadHandled = True

        ' Quando a tela for chamada para selecionar uma forma de pagamento, não será necessário foco.
        ' Onde se recebe/paga, o foco será no caixa_busca.
        ' (Inclusive ao apertar escape para recuperar foco).
        If Not (Controlador.Tela_Origem = Tela_De_Origem.Dinheiro Or
           Controlador.Tela_Origem = Tela_De_Origem.Valor) Then _
           Caixa_Busca.Focus()

        ' Salva o valor do juro, multa e desconto.
        Juros_Atual = Controlador.Juros
        Multa_Atual = Controlador.Multa
        Desconto_Atual = Controlador.Desconto

        ' Presets settlement for today. Juros, multa and desconto are saved just before and
        ' written back right after, so any change this call makes to them is undone.
        Controlador.Recebimento_Hoje() ' Pré define recebimento/pagamento hoje(a vista).

        ' Recupera os valores do juro, multa e desconto.
        Controlador.Juros = Juros_Atual
        Controlador.Multa = Multa_Atual
        Controlador.Desconto = Desconto_Atual

        ' With exactly one account its due date is shown. With none, or with several, the date is
        ' left as it is.
        If Controlador.Lista_Informacoes_Contas IsNot Nothing AndAlso Controlador.Lista_Informacoes_Contas.Count = 1 Then _
            Controlador.Data_Vencimento = Controlador.Lista_Informacoes_Contas.First.Data_Vencimento

        Envia_Propriedade_Alterada("Visivel_Se_Vale_Cheque_Cliente")
        Envia_Propriedade_Alterada("Visivel_Se_Conta_Caderno_Produtos_Trocados")
        Envia_Propriedade_Alterada("Texto_Resumo")
        Envia_Propriedade_Alterada("Titulo_Cheques_Empresa_Clientes")
    End Sub

    ''' <summary>
    ''' Sets the settlement to the due date through the controller.
    ''' </summary>
    Public Sub B_Pagar_Em_Dia_Vencimento_Click() Handles B_Pagar_Em_Dia_Vencimento.Click
        Controlador.Recebimento_No_Vencimento()
    End Sub

    ''' <summary>
    ''' Returns the settlement to today, as done on load.
    ''' </summary>
    Public Sub B_Pagar_Hoje_click() Handles B_Pagar_Hoje.Click
        Controlador.Recebimento_Hoje()
    End Sub

    Private Sub Tela_Recebimento_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Dim alt As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt)
        Dim ctrl As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)
        ' With Alt held, WPF reports Key.System and puts the real key in SystemKey.
        Dim eKey As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        If Not ctrl And Not alt Then
            Select Case eKey

                Case Key.F2
                    ' A hidden or disabled confirm button lets F2 pass through unhandled. Focusing
                    ' first makes pending edits in the focused field commit before Receber runs.
                    If B_Receber.IsVisible = True And B_Receber.IsEnabled = True Then
                        B_Receber.Focus()
                        B_Receber_Click()
                    Else
                        e.Handled = False
                    End If

                Case Key.Escape
                    If B_Cancelar.IsEnabled = True Then
                        B_Cancelar.Focus()
                        B_Cancelar_Click()
                    Else
                        e.Handled = False
                    End If

                ' F12 stays handled even when Recebimento_Rapido_Dinheiro returns early because
                ' the cash tab is disabled.
                Case Key.F12
                    Recebimento_Rapido_Dinheiro()

                Case Else
                    e.Handled = False
            End Select

        ElseIf ctrl And Not alt Then
            Select Case eKey
                Case Key.I
                    If Botao_Resumo.IsEnabled = True Then
                        Botao_Resumo.Focus()
                        Botao_Resumo_Click()
                    Else
                        e.Handled = False
                    End If
                Case Else
                    e.Handled = False
            End Select

        Else
            e.Handled = False
        End If
    End Sub

    Private Sub B_Receber_Click() Handles B_Receber.Click
        Receber()
    End Sub

    ''' <summary>
    ''' Confirm flow. Verifica_Troco sets Confirmar_Habilitado back to True when the user stops at a
    ''' change prompt, which is how the check after it detects a stop. Any exception goes to
    ''' Tratar_Excecao, and Finally always re-enables the button.
    ''' </summary>
    Private Sub Receber()
        ' Disabling first blocks double submission while the dialogs below are open.
        Confirmar_Habilitado = False
        RaiseEvent Antes_Receber()

        Try
            ' Rateio flags must be set before Confirmar_Recebimento so the controller knows which
            ' values the user edited.
            Verifica_Alteracao_Juros()
            Controlador.Confirmar_Recebimento(True)
            ' Called with False so that it does not raise Confirmou itself; Confirmou is raised
            ' further down, once.
            Verifica_Troco(False)

            If Confirmar_Habilitado Then Exit Sub

            ' Verifica se houve recebimento maior que o valor da conta e se permite efetuar cálculo
            If (Controlador.Total_Geral - Controlador.Valor_Pago_Recebido_Calculado) > 0 _
               AndAlso (Controlador.Configuracoes.Permite_Recebimento_Parcial OrElse _
               Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar) Then

                If Dialogo_Modal.Mostrar("Atenção", "O valor informado é menor que o valor da conta. " & _
                                         "Ao continuar, será gerada uma nova conta no valor de R$ " & _
                                         Format(Controlador.Valor_Faltante, "#,##0.00") & ". " & _
                                         "Deseja continuar?", B_Receber, {"Sim", "Não"}, _
                                         {"Estilo_Botao_Apagar", _
                                         "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio) = "Sim" Then

                    ' The partial-payment screen is shown without waiting, so Confirmou fires
                    ' later from its own Confirmou event, with Gerou_Parcial already set.
                    Dim UC_Parcial As New UC_Parcial_v2(Me)
                    AddHandler UC_Parcial.Confirmou, Sub()
                                                         Controlador.Gerou_Parcial = True
                                                         RaiseEvent Confirmou()
                                                     End Sub
                    Modulo_Animacoes.Exibir_Tela(UC_Parcial, Tela_Raiz, Tela_Em_Si, True, 300, 0, True,
                                                 Sub() UC_Parcial.Vencimento.Focus(), Nothing, True, Nothing)
                Else
                    ' Answering "Não" leaves without raising Confirmou or opening the cheque
                    ' report; Finally still re-enables the button.
                    Exit Sub
                End If
            Else
                RaiseEvent Confirmou()
            End If

            ' When customer cheques are in the list, the report of passed-on cheques opens after
            ' confirmation, and also after the partial screen has been opened.
            If Controlador.Lista_Cheques_Cliente IsNot Nothing AndAlso Controlador.Lista_Cheques_Cliente.Count > 0 Then Controlador.Abrir_Relatorio_Cheques_Repassados()

        Catch ex As Exception
            Tratar_Excecao(ex)
        Finally
            Confirmar_Habilitado = True
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when there is change to give. It may block the operation, turn the change into
    ''' customer credit, or ask for confirmation of cash change. On a stop it sets
    ''' Confirmar_Habilitado to True, which Receber reads as "abort".
    ''' </summary>
    Public Sub Verifica_Troco(Optional ByVal Chamar_Evento As Boolean = True)
        If Controlador.Troco > 0 Then
            ' Example: a 100 bill paid with 120 by card and 0 in cash gives change of 20; with
            ' this setting on, the operation is blocked until corrected.
            If Controlador.Configuracoes.Nao_Permite_Troco_Forma_Pagamento_Diferente_Dinheiro And _
                Controlador.Linha.Dinheiro_Valor = 0 Then

                Exibir_Dialogo("Atenção", "A tela está configurada para não permitir troco para forma de pagamento diferente de dinheiro. " & _
                               "Favor corrigir.", B_Receber)
                Confirmar_Habilitado = True
                Exit Sub
            End If

            ' The credit question is asked only when the screen is configured to ask and the
            ' current branch works with customer credit.
            If Controlador.Configuracoes.Pergunta_Se_Troco_Transforma_Em_Credito _
                AndAlso Filial_Atual.Instancia.Financeiro_Trabalha_Credito_Cliente Then

                If Dialogo_Modal.Mostrar("Troco", "Deseja transformar o troco em crédito?",
                                         B_Receber, {"Sim", "Não"},
                                         {"Estilo_Botao_Apagar",
                                         "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio) = "Sim" Then

                    Controlador.Transforma_Troco_Em_Credito = True
                Else
                    ' When paying, declining credit needs no further prompt; when receiving, cash
                    ' change must be confirmed explicitly.
                    If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Receber Then

                        Controlador.Transforma_Troco_Em_Credito = False

                        If Dialogo_Modal.Mostrar("Troco", "Recebimento com troco em dinheiro. " &
                                                 "Deseja continuar?",
                                                 B_Receber, {"Sim", "Não"},
                                                 {"Estilo_Botao_Apagar",
                                                 "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio) = "Sim" Then
                            If Chamar_Evento Then RaiseEvent Confirmou()
                        Else
                            Confirmar_Habilitado = True
                            Exit Sub
                        End If
                    End If
                End If
            Else
                ' Without the credit question, change is never turned into credit; only receipts
                ' still need the cash-change confirmation.
                Controlador.Transforma_Troco_Em_Credito = False

                If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Receber Then
                    If Dialogo_Modal.Mostrar("Troco", "Recebimento com troco em dinheiro. " &
                                             "Deseja continuar?",
                                             B_Receber, {"Sim", "Não"},
                                             {"Estilo_Botao_Apagar",
                                             "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio) = "Sim" Then
                        If Chamar_Evento Then RaiseEvent Confirmou()
                    Else
                        Confirmar_Habilitado = True
                        Exit Sub
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets a Permite_Rateio flag for each value whose current amount differs from its snapshot.
    ''' Flags are only ever set to True here and never cleared.
    ''' </summary>
    Public Sub Verifica_Alteracao_Juros()
        ' Verifica se houve alterações nas variáveis.
        If Not Controlador.Juros = Juros_Atual Then
            Controlador.Permite_Rateio_Juros = True
        End If

        If Not Controlador.Multa = Multa_Atual Then
            Controlador.Permite_Rateio_Multa = True
        End If

        If Not Controlador.Desconto = Desconto_Atual Then
            Controlador.Permite_Rateio_Desconto = True
        End If

        If Not Controlador.Ajuste = Ajuste_Atual Then
            Controlador.Permite_Rateio_Ajuste = True
        End If
    End Sub

    ''' <summary>
    ''' Animates the screen out over 300 ms and raises Cancelou from the completion callback.
    ''' </summary>
    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Cancelou(), False, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the customer/supplier search over this screen. Fornecedor selects both the title and
    ''' the single person type kept in the filter, and the chosen entity comes back through
    ''' Terminou_Pesquisa.
    ''' </summary>
    Private Sub Prepara_Fornecedor_Cliente(ByVal Retorno_Foco As Control, ByVal Texto_Inicial As String, ByVal Retorno_Foco_Cancelamento As Control, Optional ByVal Fornecedor As Boolean = True)
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                                                 IIf(Fornecedor, "Fornecedores", "Clientes") & " - Busca", _
                                                 {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, _
                                                 "Estilo_Expander_Busca_Financeiro", _
                                                 "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing,
                                                 False, False, Nothing, "", "Últimos Acessados",
                                                 Nothing, True, Nothing, False, Versao_Shop.Padrao, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photos are fetched from the start only in the complete layout, and are turned on by any
        ' later change of template.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        ' Apaga quaisquer valores salvos nos filtros.
        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
            ' Saved filters are cleared before the type flags are set, so only the requested type
            ' and active records are searched, three per page.
            .Limpar_Propriedades()

            .Tipo_Cliente = Not Fornecedor
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = Fornecedor
            .Tipo_Funcionario = False
            .Registros_Pagina = 3
            .Ativo = True
        End With

        ' The search is at least as large as this screen's current rendered size, so it fully
        ' covers it.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Retorno_Foco, Texto_Inicial, _
                                             New Thickness(15, 35, 65, 35), Retorno_Foco_Cancelamento, False, False, True, True, True)
    End Sub

    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente_Busca.Clicou_Lupa
        ' Suppliers are searched when paying and customers when receiving; the box's current text
        ' seeds the search, and focus returns to the box whether or not the search is cancelled.
        Prepara_Fornecedor_Cliente(Cliente_Busca, Cliente_Busca.Text, Cliente_Busca, (Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar))
    End Sub

    ''' <summary>
    ''' A cancelled search changes nothing. The selected entity must be a Cli_For, otherwise the
    ''' casts below throw InvalidCastException.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        If Cancelado = True Then
            Exit Sub
        End If

        ' Code, order and name are written between Desabilita_Buscas set to True and back to
        ' False, so the detail is filled straight from the chosen entity.
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo
        Controlador.Detalhe_Cli_For.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem
        Controlador.Detalhe_Cli_For.Valor_Detalhe = DirectCast(Entidade_Selecionada, Cli_For).Nome
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = False
    End Sub

    Private Sub Plano3_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano3_Busca.Clicou_Lupa
        ' Opens the level-3 chart-of-accounts search seeded with the box text, using this screen's
        ' own grids and fixed margins.
        _Controlador.Detalhe_Plano_Contas3.Selecionar(Tela_Raiz, Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Plano3_Busca, Nothing, Plano3_Busca.Text,
                                                      Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing,
                                                      False, False, Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Opens the percentage dialog for discount. Simple mode applies the percentage to
    ''' Total_Contas, for example 5 on 200 gives 10. Otherwise each account's discount is computed
    ''' for its due date and the settlement date and the results are summed, which requires
    ''' Lista_Informacoes_Contas to be set.
    ''' </summary>
    Private Sub B_Calc_Desconto_Click(sender As Object, e As RoutedEventArgs) Handles B_Calc_Desconto.Click
        Dim UC_Desconto As New UC_Calculo_Diferenciado("Desconto Diferenciado", B_Calc_Desconto, B_Calc_Desconto)
        Dim UC_Desconto_Text As String = ""

        AddHandler UC_Desconto.Confirmou, Sub(Valor As Decimal?)
                                              If UC_Desconto.Calculo_Simples.IsChecked Then
                                                  Controlador.Desconto = Controlador.Total_Contas * (Valor / 100)
                                              Else
                                                  Dim Desconto As Decimal = 0
                                                  For Each Item In Controlador.Lista_Informacoes_Contas
                                                      Dim ValDes As Decimal = 0
                                                      ' The discount comes back through the fourth
                                                      ' argument, passed ByRef; the percentage goes in the
                                                      ' discount-rate slot, with the branch's grace period
                                                      ' taken from Filial_Atual.
                                                      Calcular_Valores_Juros_Multa_Desconto_Novo(Item.Valor_Conta, Item.Data_Vencimento, Controlador.Data_Recebimento_Pagamento, ValDes, 0, 0, Filial_Atual.Instancia.Financeiro_Carencia,
                                                      0, 0, Valor, 0, True, True, True)
                                                      Desconto = Desconto + ValDes
                                                  Next
                                                  Controlador.Desconto = Desconto
                                              End If

                                              Me.Valor_Desconto_Cobrado.Focus()
                                          End Sub

        Modulo_Animacoes.Exibir_Tela(UC_Desconto, Tela_Raiz, Tela_Em_Si, True, 300,
                                     0, True, Sub() UC_Desconto.Valor_Porc.Focus(), Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Same as the discount calculator, but for interest: the percentage goes in the interest slot
    ''' and the interest result is summed per account.
    ''' </summary>
    Private Sub B_Calc_Juros_Click(sender As Object, e As RoutedEventArgs) Handles B_Calc_Juros.Click
        Dim UC_Juros As New UC_Calculo_Diferenciado("Juro Diferenciado", B_Calc_Juros, B_Calc_Juros)
        Dim UC_Juros_Text As String = ""

        AddHandler UC_Juros.Confirmou, Sub(Valor As Decimal?)
                                           If UC_Juros.Calculo_Simples.IsChecked Then
                                               Controlador.Juros = Controlador.Total_Contas * (Valor / 100)
                                           Else
                                               Dim Juros As Decimal = 0
                                               For Each Item In Controlador.Lista_Informacoes_Contas
                                                   Dim ValJur As Decimal = 0
                                                   Calcular_Valores_Juros_Multa_Desconto_Novo(Item.Valor_Conta, Item.Data_Vencimento, Controlador.Data_Recebimento_Pagamento, 0, ValJur, 0, Filial_Atual.Instancia.Financeiro_Carencia,
                                                   0, Valor, 0, 0, True, True, True)
                                                   Juros = Juros + ValJur
                                               Next
                                               Controlador.Juros = Juros
                                           End If

                                           Valor_Juros_Cobrado.Focus()
                                       End Sub

        Modulo_Animacoes.Exibir_Tela(UC_Juros, Tela_Raiz, Tela_Em_Si, True, 300,
                                     0, True, Sub() UC_Juros.Valor_Porc.Focus(), Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Same as the discount calculator, but for fine: the percentage goes in the fine slot and the
    ''' fine result is summed per account.
    ''' </summary>
    Private Sub B_Calc_Multa_Click(sender As Object, e As RoutedEventArgs) Handles B_Calc_Multa.Click
        Dim UC_Multa As New UC_Calculo_Diferenciado("Multa Diferenciada", B_Calc_Multa, B_Calc_Multa)
        Dim UC_Multa_Text As String = ""

        AddHandler UC_Multa.Confirmou, Sub(Valor As Decimal?)
                                           If UC_Multa.Calculo_Simples.IsChecked Then
                                               Controlador.Multa = Controlador.Total_Contas * (Valor / 100)
                                           Else
                                               Dim Multa As Decimal = 0
                                               For Each Item In Controlador.Lista_Informacoes_Contas
                                                   Dim ValMul As Decimal = 0
                                                   Calcular_Valores_Juros_Multa_Desconto_Novo(Item.Valor_Conta, Item.Data_Vencimento, Controlador.Data_Recebimento_Pagamento, 0, 0, ValMul, Filial_Atual.Instancia.Financeiro_Carencia,
                                                   Valor, 0, 0, 0, True, True, True)
                                                   Multa = Multa + ValMul
                                               Next
                                               Controlador.Multa = Multa
                                           End If

                                           Valor_Multa_Cobrado.Focus()
                                       End Sub

        Modulo_Animacoes.Exibir_Tela(UC_Multa, Tela_Raiz, Tela_Em_Si, True, 300,
                                     0, True, Sub() UC_Multa.Valor_Porc.Focus(), Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the cash-register search with the caller's containers when given, otherwise this
    ''' screen's own; Caixa_Busca gets focus back both on selection and on cancel.
    ''' </summary>
    Private Sub Caixa_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Caixa_Busca.Clicou_Lupa
        ' Tem tela raiz inicial ?
        ' SIM > Pode ter INS ?
        ' SIM > Continua com Tela INS, e Tela Raiz
        ' NÃO > Verifica local da tela.
        ' NÃO > Verifica local da tela.

        ' Tela INS
        ' 1 - INS e Raiz
        ' 2 - Tela
        ' Tela Raiz

        ' Tem TELA RAIZ ?
        ' SIM > Pode ter INS ?
        ' SIM > Continua com Tela INS, e Tela Raiz
        ' NÃO > Verifica local da tela.
        ' NÃO > Verifica local da tela.

        Dim TelaRaiz As Grid = _Container_Raiz
        Dim TelaINS As Grid = _Container_Desabilitar

        If TelaRaiz Is Nothing Then TelaRaiz = Tela_Raiz
        If TelaINS Is Nothing Then TelaINS = Tela_Em_Si

        _Controlador.Detalhe_Caixa.Selecionar(TelaRaiz, TelaINS, "Caixas - Busca", Caixa_Busca, Nothing, Caixa_Busca.Text,
                                              Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Caixa_Busca,
                                              False, False, Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Botao_Resumo_Click() Handles Botao_Resumo.Click
        Exibe_Resumo = Not Exibe_Resumo
    End Sub

    ''' <summary>
    ''' Answers the cheque control's value request: adds the missing amount to the cheque controller
    ''' of the current type and hands Valor_Faltante back through the ByRef parameter.
    ''' </summary>
    Private Sub Botao_Valor_Cheque_Click(ByRef Valor As Decimal) Handles _UC_Rec_Cheques.Requisitar_Valor, _UC_Pag_Cheques.Requisitar_Valor
        If Controlador.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar Then
            With _UC_Pag_Cheques.Controlador_Cheques
                .Valor += Controlador.Valor_Faltante
            End With
        Else
            With _UC_Rec_Cheques.Controlador_Cheques
                .Valor += Controlador.Valor_Faltante
            End With
        End If

        ' Valor_Faltante is read after the cheque amount was increased, so it reflects whatever
        ' the controller reports at that moment.
        Valor = Controlador.Valor_Faltante
    End Sub

    ''' <summary>
    ''' Card counterpart of the cheque handler: adds the missing amount to the card controller's
    ''' value and returns Valor_Faltante through Valor.
    ''' </summary>
    Private Sub Botao_Valor_Cartoes_Click(ByRef Valor As Decimal) Handles _UC_Rec_Cartoes.Requisitar_Valor
        With _UC_Rec_Cartoes.Controlador_Cartoes
            .Valor += Controlador.Valor_Faltante
        End With

        Valor = Controlador.Valor_Faltante
    End Sub

    ''' <summary>
    ''' Resets interest to the controller's default value; the discount and fine buttons below do
    ''' the same for their own values.
    ''' </summary>
    Private Sub B_Transf_Juros_Click() Handles B_Transf_Juros.Click
        Controlador.Preenche_Valor_Padrao_Juros()
    End Sub

    Private Sub B_Transf_Desconto_Click() Handles B_Transf_Desconto.Click
        Controlador.Preenche_Valor_Padrao_Desconto()
    End Sub

#Region "Transf. Multa Original"
    Private Sub B_Transf_Multa_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Transf_Multa.Click
        Controlador.Preenche_Valor_Padrao_Multa()
    End Sub
#End Region

#Region "Recalcula Valores"
    ''' <summary>
    ''' Recalculates interest, fine and discount only when automatic calculation is on in the
    ''' configuration; otherwise the click does nothing.
    ''' </summary>
    Private Sub B_Calc_Valores_Click(sender As Object, e As RoutedEventArgs) Handles B_Calc_Valores.Click
        If Controlador.Configuracoes.Calcular_Desconto_Juros_Multa_Automaticamente Then
            Controlador.Atualiza_Juros_Multa_Desconto(Nothing, Nothing, Nothing, True, False)
        End If
    End Sub
#End Region

#Region "Verifica Juros"
    ''' <summary>
    ''' Checks the interest limit only when the typed value differs from the calculated one. An
    ''' exception from the check becomes the field's error and a dialog that returns focus to the
    ''' field, instead of propagating.
    ''' </summary>
    Private Sub Valor_Juros_Cobrado_Lost_Focus() Handles Valor_Juros_Cobrado.LostFocus
        Dim msgErro As String = ""
        Try
            If Controlador.Juros_Calculado <> Controlador.Juros Then
                Controlador.Valida_Juros_Acima_Limite()
            End If
        Catch ex As Exception
            msgErro = ex.Message
        End Try
        If Not String.IsNullOrWhiteSpace(msgErro) Then
            Valor_Juros_Cobrado.Mensagem_Erro = msgErro
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msgErro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                           Valor_Juros_Cobrado, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub

#End Region

#Region "Verifica Desconto"
    ''' <summary>
    ''' Same check for discount: it runs only when the value was edited away from the calculated
    ''' discount.
    ''' </summary>
    Private Sub Valor_Desconto_Cobrado_Lost_Focus() Handles Valor_Desconto_Cobrado.LostFocus
        Dim msgErro As String = ""
        Try
            If Controlador.Desconto_Calculado <> Controlador.Desconto Then
                Controlador.Valida_Desconto_Acima_Limite()
            End If
        Catch ex As Exception
            msgErro = ex.Message
        End Try
        If Not String.IsNullOrWhiteSpace(msgErro) Then
            Valor_Desconto_Cobrado.Mensagem_Erro = msgErro
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msgErro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                           Valor_Desconto_Cobrado, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub

#End Region

#Region "Verifica Multa"
    ''' <summary>
    ''' Same check for fine. Besides the fine field, it also runs when the interest calculator
    ''' button B_Calc_Juros loses focus.
    ''' </summary>
    Private Sub Valor_Multa_Cobrado_Lost_Focus() Handles Valor_Multa_Cobrado.LostFocus, B_Calc_Juros.LostFocus
        Dim msgErro As String = ""
        Try
            If Controlador.Multa_Calculado <> Controlador.Multa Then
                Controlador.Valida_Multa_Acima_Limite()
            End If
        Catch ex As Exception
            msgErro = ex.Message
        End Try
        If Not String.IsNullOrWhiteSpace(msgErro) Then
            Valor_Multa_Cobrado.Mensagem_Erro = msgErro
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msgErro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                           Valor_Multa_Cobrado, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub

#End Region

#End Region
End Class
