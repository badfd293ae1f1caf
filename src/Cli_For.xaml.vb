' Hosts the screen for editing one Cli_For record, with a tab strip (Slider_Menu) of sub-controls
' for registration, delivery, billing, contacts, credit, mailing, sellers and NFe data. Configura
' must run before the screen is used: it takes the Classe_Cli_For controller and main menu from
' the parent search screen, or creates a fresh controller when none is given. It then pulls each
' tab's user control out of Slider_Menu, links it back to this screen, binds the shared controller
' and its sub-controllers as DataContexts, points the DirtyChecker at the form and hides the tabs
' the controller's permissions deny. Selecionou_Menu is called when the tab changes and shows the
' last-purchase icon only on the first tab of a record whose Linha.Ordem is nonzero.
Imports System.ComponentModel
Imports System.Data.Entity
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports System.Windows.Controls.Primitives
Imports S9_DirtyChecker
Imports S9_Utilitarios_Dados
Imports Boleto

Partial Public Class Tela_Cli_For
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fixed at CADASTRO_CLI_FOR and exposed read-only through Tela_Enum; nothing in this class
    ''' reassigns it.
    ''' </summary>
    Private _Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.CADASTRO_CLI_FOR
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

#Region "Delegates e Eventos"
    '=============================================================================================================
    'ESTA TELA NUNCA É ABERTA PELO MENU PAI, ELA SEMPRE É BLOQUEADA PARA SER CHAMADA PELA TELA DE BUSCA SIMPLES
    'O MENU PAI É ENVIADO POR CONFIGURAÇÃO, SOMENTE PARA CHAMAR OS CLI_FOR QUANDO DERMOS "DUPLO CLICK"
    '=============================================================================================================

    Private _Menu_Pai As JaltaRioMenu_Principal = Nothing

    Public Event Gravou_Cli_For As Gravou_Cli_ForEventHandler
    Public Event Fechou_Tela As Fechou_TelaEventHandler
    Public Event Editar_Terminou As Editar_TerminouEventHandler

    ''' <summary>
    ''' A plain field of the Editar_Terminou handler type rather than an event, so it holds a single
    ''' delegate reference that is replaced by assignment instead of accumulating subscribers.
    ''' </summary>
    Private Chama_Click_Menu_Item As Editar_TerminouEventHandler

#End Region

#Region "Alteração do Código"
    '=============================================================================================================
    ' ALTERAÇÃO DO CÓDIGO DO CLI_FOR
    '=============================================================================================================

    Private _Anula_LostFocus_Codigo As Boolean = False
    ''' <summary>
    ''' Read/write wrapper over _Anula_LostFocus_Codigo, which starts False.
    ''' </summary>
    Public Property Anula_LostFocus_Codigo As Boolean
        Get
            Return _Anula_LostFocus_Codigo
        End Get
        Set(value As Boolean)
            _Anula_LostFocus_Codigo = value
        End Set
    End Property
#End Region

#Region "Icone_Ultima_Compra: Declarações"

    ''' <summary>
    ''' Nullable, so Nothing means no check has been recorded yet, which is kept apart from any real
    ''' date.
    ''' </summary>
    Private _Ultima_Verificacao_Data_Cadastro? As Date

    Private _Ultima_Verificacao_Ultima_Compra? As Date

#End Region

#Region "Editando"
    '=============================================================================================================
    'Indica que o Cli_For foi carregado para edição
    '=============================================================================================================
    Private _Editando As Boolean = False
    ''' <summary>
    ''' Backed by _Editando, which starts False and has no setter, so only code inside the class can
    ''' change it.
    ''' </summary>
    Public ReadOnly Property Editando As Boolean
        Get
            Return _Editando
        End Get
    End Property
#End Region

#Region " Alterar o Vendedor do Cli_For de uma Vez "

    Private _Espera_Circular_Editar As Espera_Circular
    Private WithEvents _UC_Altera_Codigo As PartyCodeChangeControl

    Private _Tela_Altera_Vendedor As UC_Cli_For_Altera_Vendedor
    Private _Espera_Altera_Vendedor As Espera_Cinza

#End Region

#Region " Busca UF "

    ''' <summary>
    ''' Created together with the control and declared WithEvents so its events can be handled
    ''' through Handles clauses; Configura later sets its Container to Tela_Em_Si.
    ''' </summary>
    Public WithEvents DChecker As New DirtyChecker


#End Region

#Region " Busca Cidades e IBGE "

    Private WithEvents _Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)
    Private WithEvents _Busca_Cidades_Entrega As Tela_Busca_Basicos(Of Cidades, Cidades)
    Private _Tipo_Cli_For_Padrao As String

    ''' <summary>
    ''' Replacing the search screen through this setter also moves any Handles wiring to the new
    ''' instance, because the backing field is WithEvents.
    ''' </summary>
    Public Property Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)
        Get
            Return _Busca_Cidades
        End Get
        Set(value As Tela_Busca_Basicos(Of Cidades, Cidades))
            _Busca_Cidades = value
        End Set
    End Property

    Public Property Busca_Cidades_Entrega As Tela_Busca_Basicos(Of Cidades, Cidades)
        Get
            Return _Busca_Cidades_Entrega
        End Get
        Set(value As Tela_Busca_Basicos(Of Cidades, Cidades))
            _Busca_Cidades_Entrega = value
        End Set
    End Property

#End Region

#Region " Tela de Configurações "

    ''' <summary>
    ''' Read once when the control is constructed, so a later change to that permission is not seen
    ''' by this instance.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.CADASTRO_CLI_FOR

#End Region

#Region "thread Alterna_Cabecalho"

    Private _Abriu_Sem_Tela_Busca As Boolean

    Private Property Abriu_Sem_Tela_Busca As Boolean
        Get
            Return _Abriu_Sem_Tela_Busca
        End Get
        Set(value As Boolean)
            _Abriu_Sem_Tela_Busca = value
        End Set
    End Property

#End Region

#Region "Configura"

    '=============================================================================================================
    'Guarda uma referência do controlador que o chamou para poder fazer algumas propriedades
    '=============================================================================================================
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Set only by Configura, and stays Nothing when Configura receives no parent.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
        Get
            Return _Tela_Pai
        End Get
    End Property

    Private _UC_Cadastrais As CustomerSupplierDetailsView
    Public ReadOnly Property UC_Cadastrais As CustomerSupplierDetailsView
        Get
            Return _UC_Cadastrais
        End Get
    End Property

    Private _UC_Adicionais As UC_Cli_For_Adicionais
    Private _UC_Saidas As UC_Cli_For_Saidas
    Private _UC_Entrega As UC_Cli_For_Entrega
    Private _UC_Cobranca As UC_Cli_For_Cobranca
    Private _UC_Empresarial As UC_Cli_For_Cadastro_Empresarial
    Private _UC_Efetuados As UC_Cli_For_Contatos_Efetuados
    Private _UC_Credito As UC_Cli_For_Credito
    Private _UC_Mala_Direta As UC_Cli_For_Mala_Direta
    Private _UC_Vendedores As UC_Cli_For_Vendedores
    Public ReadOnly Property UC_NFe As UC_Cli_For_NFe
        Get
            Return _UC_NFe
        End Get
    End Property

    Private _UC_NFe As UC_Cli_For_NFe
    Public ReadOnly Property UC_Saidas As UC_Cli_For_Saidas
        Get
            Return _UC_Saidas
        End Get
    End Property
    Public ReadOnly Property UC_Vendedores As UC_Cli_For_Vendedores
        Get
            Return _UC_Vendedores
        End Get
    End Property
    Public ReadOnly Property UC_Credito As UC_Cli_For_Credito
        Get
            Return _UC_Credito
        End Get
    End Property

    Private _Espera_Contato As Espera_Circular
    Private _Espera_Contato_Efetuado As Espera_Circular

    Private _Espera_Foto As Espera_Circular_Pequena
    Private _Espera_Mala As Espera_Circular

    Private _Cli_For_Contato As NewContactControl
    Private _Cli_For_Efetuado As NovoContatoEfetuadoControl

    Private _Tela_Configura As Cli_For_Configuracoes
    ''' <summary>
    ''' These busy flags all start False.
    ''' </summary>
    Private _Rodando_Acha_Foto As Boolean

    Private _Rodando_Acha_Contato As Boolean
    Private _Rodando_Acha_Efetuado As Boolean
    Private _Rodando_Acha_Mala As Boolean


    Private _Verifica_Nome_Repetido As Boolean

    Public ReadOnly Property Verifica_Nome_Repetido As Boolean
        Get
            Return _Verifica_Nome_Repetido
        End Get
    End Property

    Private _Controlador_Cli_For As Classe_Cli_For
    ''' <summary>
    ''' Configura overwrites this with the parent's controller or a new one, so a value assigned
    ''' before Configura runs may be replaced.
    ''' </summary>
    Public Property Controlador_Cli_For As Classe_Cli_For
        Get
            Return _Controlador_Cli_For
        End Get
        Set(value As Classe_Cli_For)
            _Controlador_Cli_For = value
        End Set
    End Property

    ''' <summary>
    ''' The order matters: the controller is settled first, because every DataContext binding below
    ''' reads it, and the menu permissions are applied last from that same controller.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura


        ' Without a parent, _Tela_Pai and _Menu_Pai stay Nothing, and only the fallback controller
        ' below is used.
        If Tela_Pai IsNot Nothing Then

            _Tela_Pai = Tela_Pai

            _Controlador_Cli_For = _Tela_Pai.Controlador
            _Menu_Pai = _Tela_Pai.Menu_Pai

        End If

        ' *NOVO: COLOCA O NOVO CONTROLADOR NO DATACONTEXT
        If _Controlador_Cli_For Is Nothing Then
            ' Covers both a missing parent and a parent whose Controlador is Nothing; past this
            ' point _Controlador_Cli_For is always set, which the bindings below rely on.
            _Controlador_Cli_For = New Classe_Cli_For
        End If


        ' Each tab's control is fetched by type from Slider_Menu and given Me as Tela_Pai; the
        ' registration, delivery and billing tabs each bind IBGE_OK to a separate city controller,
        ' so the three addresses validate their cities independently.
        _UC_Cadastrais = Me.Slider_Menu.Retorna_UserControl(Of CustomerSupplierDetailsView)()
        _UC_Cadastrais.Tela_Pai = Me
        _UC_Cadastrais.IBGE_OK.DataContext = _Controlador_Cli_For.Controlador_Cidade_Cadastrais

        _UC_Adicionais = Me.Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Adicionais)()
        _UC_Adicionais.Tela_Pai = Me

        _UC_Saidas = Me.Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Saidas)()
        _UC_Saidas.Tela_Pai = Me

        _UC_Entrega = Me.Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Entrega)()
        _UC_Entrega.Tela_Pai = Me
        _UC_Entrega.IBGE_OK.DataContext = _Controlador_Cli_For.Controlador_Cidade_Entrega

        _UC_Efetuados = Me.Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Contatos_Efetuados)()
        _UC_Efetuados.Tela_Pai = Me

        _UC_Cobranca = Me.Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Cobranca)()
        _UC_Cobranca.Tela_Pai = Me
        _UC_Cobranca.IBGE_OK.DataContext = _Controlador_Cli_For.Controlador_Cidade_Cobranca

        _UC_Mala_Direta = Me.Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Mala_Direta)()
        _UC_Mala_Direta.Tela_Pai = Me

        _UC_Vendedores = Me.Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Vendedores)()
        _UC_Vendedores.Tela_Pai = Me

        _UC_Credito = Me.Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Credito)()
        _UC_Credito.Tela_Pai = Me

        _UC_NFe = Me.Slider_Menu.Retorna_UserControl(Of UC_Cli_For_NFe)()
        _UC_NFe.Tela_Pai = Me

        'ATENÇÃO: ATRIBUIR O DATACONTEXTO GERAL AO GRID_HOST (PRONTO)
        Me.Grid_Host.DataContext = _Controlador_Cli_For

        'ATRIBUIR O DATACONTEXTO PARA OS CONTROLES DE CONTATO
        _UC_Cadastrais.Lista_Contatos.DataContext = _Controlador_Cli_For.Controlador_Contatos

        ' Only the registration contact list and the completed-contacts grid get sub-controller
        ' contexts here; the other tabs inherit the general controller through Grid_Host.
        _UC_Efetuados.Grid_Conteudo.DataContext = _Controlador_Cli_For.Controlador_Efetuados

        'ATRIBUI O DATACONTEXTO AO DIRTYCHECKER
        Me.DChecker.Container = Me.Tela_Em_Si

        'COLOCA OS MENUS VISÍVEIS OU INVISÍVEIS, DE ACORDO COM AS PERMISSÕES DA CLASSE
        Configura_Menus_Visiveis()


    End Sub

    ''' <summary>
    ''' Only ever collapses tabs: a permitted tab keeps whatever visibility the XAML gives it, and
    ''' calling this again never shows a tab hidden before.
    ''' </summary>
    Private Sub Configura_Menus_Visiveis()

        With _Controlador_Cli_For.Controlador_Permissoes

            If .ABA_ADICIONAIS = False Then
                Me.Aba_Adicionais.Visibility = Windows.Visibility.Collapsed
            End If

            If .ABA_SAIDA = False Then
                Me.Aba_Saida.Visibility = Windows.Visibility.Collapsed
            End If

            If .ABA_VENDEDORES = False Then
                Me.Aba_Vendedores.Visibility = Windows.Visibility.Collapsed
            End If

            If .ABA_EFETUADOS = False Then
                Me.Aba_Efetuados.Visibility = Windows.Visibility.Collapsed
            End If

            If .ABA_ENTREGA = False Then
                Me.Aba_Entrega.Visibility = Windows.Visibility.Collapsed
            End If

            If .ABA_COBRANCA = False Then
                Me.Aba_Cobranca.Visibility = Windows.Visibility.Collapsed
            End If

            If .ABA_EMPRESARIAL = False Then
                Me.Aba_Empresarial.Visibility = Windows.Visibility.Collapsed
            End If

            If .ABA_CREDITO = False Then
                Me.Aba_Credito.Visibility = Windows.Visibility.Collapsed
            End If

            If .ABA_MALA_DIRETA = False Then
                Me.Aba_Mala_Direta.Visibility = Windows.Visibility.Collapsed
            End If

            If .ABA_NFE_CAD_CLI_FOR = False Then
                ' The NFe tab is governed by ABA_NFE_CAD_CLI_FOR rather than a flag named after
                ' the tab.
                Me.InvoiceTab.Visibility = Windows.Visibility.Collapsed
            End If

        End With
    End Sub

#End Region

#Region " Itens de Menu "

    ''' <summary>
    ''' Example: tab 0 with a loaded controller whose Linha.Ordem is 5 shows both icon sets; tab 2,
    ''' or Ordem 0, or no controller removes them.
    ''' </summary>
    Public Sub Selecionou_Menu()
        ' And and AndAlso share precedence and evaluate left to right, so Linha.Ordem is read only
        ' after the tab index and the non-Nothing controller check have both passed.
        If Me.Slider_Menu.SelectedIndex = 0 And Not Controlador_Cli_For Is Nothing AndAlso Controlador_Cli_For.Linha.Ordem <> 0 Then
            Coloca_Icones_Cadastrais()
            Coloca_Icones_Dt_Cadastro()
        Else
            Retira_Icones_Cadastrais()
            Retira_Icones_Dt_Cadastro()
        End If
    End Sub

    Public Sub Coloca_Icones_Cadastrais()
        ' Makes the icon visible before starting the opacity animation, so the fade-in actually
        ' appears on screen.
        Dim Anim_Frame As New Animacoes
        Me.Icone_Ultima_Compra.Visibility = Windows.Visibility.Visible
        Anim_Frame.Animar_Opacidade(Me.Icone_Ultima_Compra, -1.0, 1.0, 50, 50, Nothing)
    End Sub

    Public Sub Retira_Icones_Cadastrais()
        Dim Anim_Frame As New Animacoes
        ' The collapse right after starting the fade takes effect at once rather than waiting for
        ' the animation to finish.
        Anim_Frame.Animar_Opacidade(Me.Icone_Ultima_Compra, -1.0, 0, 50, 0, Nothing)
        Me.Icone_Ultima_Compra.Visibility = Windows.Visibility.Collapsed
    End Sub

#End Region

#Region " Controles "

    ''' <summary>
    ''' Storyboard triggers declared WithEvents so mouse enter and leave animations can be handled
    ''' in code.
    ''' </summary>
    Friend WithEvents OnMouseEnter2_BeginStoryboard1 As Global.System.Windows.Media.Animation.BeginStoryboard
    Friend WithEvents OnMouseLeave1_BeginStoryboard1 As Global.System.Windows.Media.Animation.BeginStoryboard

#End Region

End Class
