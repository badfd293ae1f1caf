' Partial WPF screen class, derived from a dockable screen base, that wires a search screen, a
' forecast control, a check-reading control and a correction screen to account entry. Three tab
' user controls are fetched lazily from Slider_Menu and cached. A bindable Controlador_Busca
' dependency property holds the search controller. On the first Loaded event it starts the dirty
' checker, moves keyboard focus into the menu, then loads default data through Controlador.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Ambiente.Recursos

Partial Public Class AccountEntryScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    '#####################################################################################################################
#Region "Variaveis"

    Private _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs

    Private _Tela_Busca As AccountsSearchScreen

    ''' <summary>
    ''' WithEvents lets methods in this class attach to this control's events with Handles clauses,
    ''' and they rebind whenever the field is reassigned.
    ''' </summary>
    Private WithEvents _Tela_Configuracao As UserControl

    Private WithEvents _UC_Contas_Previstas As PayableReceivableForecastControl

    Private WithEvents _UC_Contas_Pagar_Geral_Ler_Cheques As UC_Conas_Pagar_Geral_Ler_Cheques

    Private _Tela_Corrigir As Tela_Contas_Pagar_Receber_Lancamento_Correcao

    Private _Aguardar_Terminio_Escolha_Conta As Boolean

    Private _Tela_Acoplavel As Boolean
#End Region
    '#####################################################################################################################


    Public Shared ReadOnly Controlador_BuscaProperty As DependencyProperty = DependencyProperty.Register("Controlador_Busca", GetType(S9_Classes.Classe_Financeiro_Contas_Manutencao_Busca), GetType(AccountEntryScreen), New PropertyMetadata(Nothing))

    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    Public ReadOnly Property DChecker As S9_DirtyChecker.DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    Public ReadOnly Property UC_Geral As ContasPagarReceberLancamentoGeral
        Get
            ' Static locals in an instance property belong to each instance, so every screen keeps
            ' its own cached control. If Retorna_UserControl returns Nothing, the lookup runs
            ' again on the next access.
            Static _generalTabControl As ContasPagarReceberLancamentoGeral
            If _generalTabControl Is Nothing Then
                _generalTabControl = Slider_Menu.Retorna_UserControl(Of ContasPagarReceberLancamentoGeral)()
            End If
            Return _generalTabControl
        End Get
    End Property

    Public ReadOnly Property UC_Adicional As UC_Contas_Pagar_Receber_Lancamento_Adicionais
        Get
            Static _additionalsControl As UC_Contas_Pagar_Receber_Lancamento_Adicionais
            If _additionalsControl Is Nothing Then
                _additionalsControl = Slider_Menu.Retorna_UserControl(Of UC_Contas_Pagar_Receber_Lancamento_Adicionais)()
            End If
            Return _additionalsControl
        End Get
    End Property

    Public ReadOnly Property UC_Cobranca As UC_Contas_Receber_Lancamento_Cobranca_Info
        Get
            Static _collectionInfoControl As UC_Contas_Receber_Lancamento_Cobranca_Info
            If _collectionInfoControl Is Nothing Then
                _collectionInfoControl = Slider_Menu.Retorna_UserControl(Of UC_Contas_Receber_Lancamento_Cobranca_Info)()
            End If
            Return _collectionInfoControl
        End Get
    End Property

    Public ReadOnly Property Tela_Acoplavel As Boolean
        Get
            Return _Tela_Acoplavel
        End Get
    End Property

    ''' <summary>
    ''' This is the CLR wrapper for Controlador_BuscaProperty. WPF bindings and styles call SetValue
    ''' directly and skip this setter, so any logic added here would not run for bound values.
    ''' </summary>
    Public Property Controlador_Busca As S9_Classes.Classe_Financeiro_Contas_Manutencao_Busca
        Get
            Return CType(GetValue(Controlador_BuscaProperty), S9_Classes.Classe_Financeiro_Contas_Manutencao_Busca)
        End Get
        Set(value As S9_Classes.Classe_Financeiro_Contas_Manutencao_Busca)
            SetValue(Controlador_BuscaProperty, value)
        End Set
    End Property

    Private Sub Tela_Contas_Receber_Lancamento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded fires again whenever the control re-enters the visual tree, for example after
        ' re-docking. This per-instance flag makes the setup run only once.
        Static _hasLoaded As Boolean = False
        If _hasLoaded Then Return
        _hasLoaded = True
        _DChecker.Start()
        ' Focusing the menu first gives MoveFocus a known starting point, so Next lands on the
        ' first focusable element after it.
        Slider_Menu.Focus()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        Controlador.Carregar_Dados_Padrao()
    End Sub

End Class
