' The user control is the product and service edit screen that a simple search screen hosts. The
' constructor builds the dirty checker and the event handler that will later resume it, so it must
' run before Configura. Configura takes the controller and menu from the parent search screen, or
' creates a new controller when none arrives. It then pulls each section panel from Slider_Menu,
' makes the controller the DataContext of Grid_Host, and points the dirty checker at that grid.
' The configuration screen and the visible menus are set up last, from the same controller.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Funcoes

Partial Public Class Tela_ProdServ
    Inherits Global.System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

    Private WithEvents _DChecker_Valores As DirtyChecker

#Region "Eventos"
    ''' <summary>
    ''' Listeners receive the Prod_Serv instance that was saved.
    ''' </summary>
    Public Event Gravou_Prod(Prod_Serv As Prod_Serv)

#End Region

#Region "Variaveis"

    Private Property Abriu_Sem_Tela_Busca As Boolean

    ''' <summary>
    ''' Declared WithEvents so the controller's events can be handled in this class; Configura fills
    ''' it from the parent or with a new Classe_ProdServ.
    ''' </summary>
    Private WithEvents _Controlador_Produtos As Classe_ProdServ
    Public Property Controlador_Produtos As Classe_ProdServ
        Get
            Return _Controlador_Produtos
        End Get
        Set(value As Classe_ProdServ)
            _Controlador_Produtos = value
        End Set
    End Property

    Public ReadOnly Property UC_Cadastrais As FractionalStockScreen
        Get
            Return _UC_Cadastrais
        End Get
    End Property

    Public ReadOnly Property UC_Impostos As ProdServImpostosPanel
        Get
            Return Me._UC_Impostos
        End Get
    End Property

    Public ReadOnly Property UC_Adicionais As ProdServAdicionaisView
        Get
            Return Me._UC_Adicionais
        End Get
    End Property

    Public ReadOnly Property Tela_Configuracao As ProdServConfigScreen
        Get
            Return Me._Tela_Configura
        End Get
    End Property

    Public ReadOnly Property UC_Info_Fiscal As ProdServFiscalPanel
        Get
            Return _UC_Info_Fiscal
        End Get
    End Property

    Dim _Menu_Pai As JaltaRioControls.JaltaRioMenu_Principal = Nothing

    Public ReadOnly Property Menu_Pai As JaltaRioControls.JaltaRioMenu_Principal
        Get
            Return _Menu_Pai
        End Get
    End Property

    Dim _Editando As Boolean = False


    Dim Codigo_Produto_Editar As String = ""

    Dim _Concluido_Foto_Cabecalho As Boolean = False
    Dim _Servico As Boolean = False

    Public WithEvents DChecker As DirtyChecker

    Dim _Despausa_DirtyChecker As Object

    Dim _Permite_Abrir_Configuracao As Boolean


    Dim _Fotos_Carregadas As Boolean = False

    Dim _Espera_Circular_Editar As Espera_Circular
    ''' <summary>
    ''' The constructor rebuilds this list of five small spinners, so the instances created here are
    ''' replaced.
    ''' </summary>
    Dim _Lista_Espera_Circular As New List(Of Espera_Circular_Pequena)(New Espera_Circular_Pequena() {New Espera_Circular_Pequena(), New Espera_Circular_Pequena(), New Espera_Circular_Pequena(), New Espera_Circular_Pequena(), New Espera_Circular_Pequena()})
    Dim _Espera_Circular_Pequena_Foto As Espera_Circular_Pequena

    ''' <summary>
    ''' The log origin is fixed for this screen, whatever parent hosts it.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.Tela_Cadastro_Produtos
        End Get
    End Property

    ''' <summary>
    ''' This needs a parent passed to Configura, because the title is read from Tela_Pai with no
    ''' null check.
    ''' </summary>
    Public Overridable ReadOnly Property Titulo_Log As String
        Get
            Return Tela_Pai.Titulo
        End Get
    End Property

    ''' <summary>
    ''' The parent is typed with this control as the editor type, so its Controlador is already a
    ''' Classe_ProdServ.
    ''' </summary>
    Private WithEvents _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
        Get
            Return _Tela_Pai
        End Get
    End Property

    Dim _UC_Cadastrais As FractionalStockScreen
    Dim _UC_Adicionais As ProdServAdicionaisView
    Dim _UC_Precos As ProdServEditScreen
    Dim _UC_Impostos As ProdServImpostosPanel
    Dim _UC_Fornecedores As ProdServFornecedoresScreen
    Dim _UC_Promocional As ProductPromotionsView
    Dim _UC_Fracionamento As ProductFractionView
    Dim _UC_Info_Fiscal As ProdServFiscalPanel
    Private WithEvents _UC_Fotos As ProductPhotosControl
    Dim _UC_Localizacao As ProdServLocalizacaoPanel
    Public _UC_Estoque As MinIdealStockControl
    Dim _UC_Calculo_Preco As ProdServAuditScreen
    Dim _UC_Industria As IndustryPanel
    Dim _UC_Web As ExportWebControl
    Dim _UC_Precos_Faixa As PriceRangeEditor
    Dim _UC_ProdServ_Similares As ProdServSimilaresControl

    Dim _Bloqueado_Mov_Abaixado As Boolean
    Dim _Bloqueado_Venda_Abaixado As Boolean
    Dim _Inativo_Abaixado As Boolean

    Dim _Tela_Configura As ProdServConfigScreen
    Dim _Tela_Ultimas_Movimentacoes As ProdServUltimasMovimentacoesScreen

    Private WithEvents _Tela_Altera_Codigo As ProdServCodeChange
    Private WithEvents _Tela_Estoque_Inicial As InitialStockScreen

    Public Event Editar_Terminou As Editar_TerminouEventHandler
    Private Chama_Click_Menu_Item As Editar_TerminouEventHandler

    Private _Ultima_Verificacao_Data_Cadastro As Date?
    Private _Ultima_Verificacao_Estoque As Date?

#End Region

#Region "Controles"

    Friend WithEvents OnMouseEnter2_BeginStoryboard1 As BeginStoryboard
    Friend WithEvents OnMouseLeave1_BeginStoryboard1 As BeginStoryboard

#End Region

    Public Sub New()

        InitializeComponent()

        ' Five fresh spinner instances replace those built by the field initializer.
        _Lista_Espera_Circular = New List(Of Espera_Circular_Pequena)(New Espera_Circular_Pequena() {New Espera_Circular_Pequena(), New Espera_Circular_Pequena(), New Espera_Circular_Pequena(), New Espera_Circular_Pequena(), New Espera_Circular_Pequena()})
        ' The permission to open the configuration screen is read once, when the control is built.
        _Permite_Abrir_Configuracao = Classe_Permissoes_Telas_Configuracao.CADASTRO_PROD_SERV
        ' The delegate is held as Object and points to OnSearchConcluded, the handler that resumes
        ' the dirty checker after a search ends.
        _Despausa_DirtyChecker = New Pesquisa_ConcluidaEventHandler(AddressOf OnSearchConcluded)
        ' The checker has no container until Configura assigns Grid_Host.
        DChecker = New DirtyChecker()

    End Sub

    ''' <summary>
    ''' With a Nothing parent, the parent, controller and menu fields keep their earlier values, and
    ''' only a missing controller is replaced.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura

        If Tela_Pai IsNot Nothing Then

            _Tela_Pai = Tela_Pai
            _Controlador_Produtos = _Tela_Pai.Controlador
            _Menu_Pai = _Tela_Pai.Menu_Pai

        End If

        ' This guarantees a controller, because the data binding below and the Configuracao read
        ' for the configuration screen both depend on one.
        If Controlador_Produtos Is Nothing Then
            Controlador_Produtos = New Classe_ProdServ()
        End If


        ' Each panel is fetched from the slider, and most receive this control as Tela_Pai. The
        ' fraction, price-calculation and industry panels are fetched without that assignment.
        _UC_Cadastrais = Slider_Menu.Retorna_UserControl(Of FractionalStockScreen)()
        _UC_Cadastrais.Tela_Pai = Me
        _UC_Adicionais = Slider_Menu.Retorna_UserControl(Of ProdServAdicionaisView)()
        _UC_Adicionais.Tela_Pai = Me
        _UC_Precos = Slider_Menu.Retorna_UserControl(Of ProdServEditScreen)()
        _UC_Precos.Tela_Pai = Me
        _UC_Impostos = Slider_Menu.Retorna_UserControl(Of ProdServImpostosPanel)()
        _UC_Impostos.Tela_Pai = Me
        _UC_Fornecedores = Slider_Menu.Retorna_UserControl(Of ProdServFornecedoresScreen)()
        _UC_Fornecedores.Tela_Pai = Me
        _UC_Promocional = Slider_Menu.Retorna_UserControl(Of ProductPromotionsView)()
        _UC_Promocional.Tela_Pai = Me
        _UC_Fotos = Slider_Menu.Retorna_UserControl(Of ProductPhotosControl)()
        _UC_Fotos.Tela_Pai = Me
        _UC_Localizacao = Slider_Menu.Retorna_UserControl(Of ProdServLocalizacaoPanel)()
        _UC_Localizacao.Tela_Pai = Me
        _UC_Precos_Faixa = Slider_Menu.Retorna_UserControl(Of PriceRangeEditor)()
        _UC_Precos_Faixa.Tela_Pai = Me
        _UC_Fracionamento = Slider_Menu.Retorna_UserControl(Of ProductFractionView)()
        _UC_Info_Fiscal = Slider_Menu.Retorna_UserControl(Of ProdServFiscalPanel)()
        _UC_Info_Fiscal.Tela_Pai = Me
        _UC_Estoque = Slider_Menu.Retorna_UserControl(Of MinIdealStockControl)()
        _UC_Estoque.Tela_Pai = Me
        _UC_Calculo_Preco = Slider_Menu.Retorna_UserControl(Of ProdServAuditScreen)()
        _UC_ProdServ_Similares = Slider_Menu.Retorna_UserControl(Of ProdServSimilaresControl)()
        _UC_ProdServ_Similares.Tela_Pai = Me
        _UC_Industria = Slider_Menu.Retorna_UserControl(Of IndustryPanel)()


        ' Binding the controller here lets every panel inside the grid bind to the same product
        ' data.
        Grid_Host.DataContext = _Controlador_Produtos
        ' The checker watches only controls under Grid_Host, so anything outside that grid is not
        ' tracked for changes.
        DChecker.Container = Grid_Host

        ' The configuration screen is created after the controller is guaranteed, so Configuracao
        ' is read from a real instance.
        _Tela_Configura = New ProdServConfigScreen(Me, Controlador_Produtos.Configuracao)

        ' Menu visibility is configured only after all panels and the configuration screen exist.
        Configura_Menus_Visiveis()

    End Sub

    ''' <summary>
    ''' A derived screen can override this to supply a different code-change screen; by default the
    ''' screen receives this control.
    ''' </summary>
    Protected Overridable Function Instanciar_UC_ProdServ_Altera_Codigo() As ProdServCodeChange
        Return New ProdServCodeChange(Me)
    End Function

End Class
