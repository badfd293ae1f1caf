' Lets the user choose recipients for an email mail merge: the window's DataContext is a lazily
' created Classe_Mala_Direta_Selecao controller, and five user controls taken from Slider_Menu
' each get this window as Tela_Pai. Selection is started by B_Selecionar or F2, both of which call
' Carregar_Tela. F1 opens help, Escape closes the window when Botoes_Controle_Tela is enabled, and
' Grava_Log writes log entries tagged with Tela_Enum and the current branch.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Data.Entity
Imports S9_Ambiente
Imports JaltaRioControls
Imports JaltaRioControls.Extensoes
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Public Class Tela_MalaDireta_Email_Selecao
    'Enum de origem, para gravação dos logs:
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Mala_Direta_Email_Selecao
    'Controle:
    Private WithEvents _Controlador_MalaDireta_Selecao As Classe_Mala_Direta_Selecao
    Public ReadOnly Property Controlador_MalaDireta_Selecao() As Classe_Mala_Direta_Selecao
        Get
            ' The controller is created on first read and reused afterwards, so the constructor's
            ' DataContext assignment and any later caller share one instance.
            If _Controlador_MalaDireta_Selecao Is Nothing Then
                _Controlador_MalaDireta_Selecao = New Classe_Mala_Direta_Selecao
            End If
            Return _Controlador_MalaDireta_Selecao
        End Get
    End Property
    'Pesquisa:
    Private WithEvents _Pesquisa_Produtos As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    'UC
    Private _UC_MalaDireta_Selecao_Geral As UC_MalaDireta_Email_Selecao_Geral
    Private _UC_MalaDireta_Selecao_Contatos As UC_MalaDireta_Email_Selecao_Contatos
    Private _UC_MalaDireta_Selecao_Compras As UC_MalaDireta_Email_Selecao_Compras
    Private _UC_MalaDireta_Selecao_Produtos As UC_MalaDireta_Email_Selecao_Produtos
    Private _UC_MalaDireta_Selecao_Tipo_Produtos As UC_MalaDireta_Email_Selecao_Tipo_Produtos
    'UC

#Region "[INICIALIZACAO DA TELA]"
    Public Sub New()
        MyBase.New


        Me.InitializeComponent()
        ' Runs after InitializeComponent, so the controls declared in the XAML already exist when
        ' the controller becomes their data source.
        Me.DataContext = Controlador_MalaDireta_Selecao

        ' Each user control is fetched from Slider_Menu by its type and then immediately given
        ' this window as Tela_Pai, before the constructor returns.
        _UC_MalaDireta_Selecao_Geral = Slider_Menu.Retorna_UserControl(Of UC_MalaDireta_Email_Selecao_Geral)
        _UC_MalaDireta_Selecao_Geral.Tela_Pai = Me
        _UC_MalaDireta_Selecao_Contatos = Slider_Menu.Retorna_UserControl(Of UC_MalaDireta_Email_Selecao_Contatos)
        _UC_MalaDireta_Selecao_Contatos.Tela_Pai = Me
        _UC_MalaDireta_Selecao_Compras = Slider_Menu.Retorna_UserControl(Of UC_MalaDireta_Email_Selecao_Compras)
        _UC_MalaDireta_Selecao_Compras.Tela_Pai = Me
        _UC_MalaDireta_Selecao_Produtos = Slider_Menu.Retorna_UserControl(Of UC_MalaDireta_Email_Selecao_Produtos)
        _UC_MalaDireta_Selecao_Produtos.Tela_Pai = Me
        _UC_MalaDireta_Selecao_Tipo_Produtos = Slider_Menu.Retorna_UserControl(Of UC_MalaDireta_Email_Selecao_Tipo_Produtos)
        _UC_MalaDireta_Selecao_Tipo_Produtos.Tela_Pai = Me
    End Sub
#End Region

#Region "[AJUDA/LOG]"
    Private _helpPopup As Ajuda_Selecionar_MalaDireta_Email
    Private Sub B_Ajuda_Selecionar_MalaDireta_Email_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Selecionar_MalaDireta_Email.MouseDown

        ' A new popup is built only when none exists or the last one reports Fechado, so clicking
        ' again while help is open does not stack popups.
        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _helpPopup = New Ajuda_Selecionar_MalaDireta_Email
            _helpPopup.Mostrar(Me, B_Ajuda_Selecionar_MalaDireta_Email, Nothing)
        End If

    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log, Detalhe As String)
        ' Every entry from this window uses Modulo_Log.Telas, Nivel_Log.Alto and the current
        ' branch's Ordem, with the remaining numeric arguments fixed at zero and the last flag at
        ' False.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Telas, Tela_Enum, Tipo,
                             Funcoes_Util_Dados.Nivel_Log.Alto, Descricao, 0, 0, Detalhe, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub
#End Region

#Region "[Botões]"

    Private Sub B_Selecionar_Click() Handles B_Selecionar.Click
        Carregar_Tela()
    End Sub

#End Region

#Region "[COMANDOS TECLADO]"

    Private Sub Tela_MalaDireta_Email_Selecao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front, and Case Else clears the flag, so only F1, F2 and
        ' Escape stop routing here.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.F2 'Salvar
                ' F2 follows the button's enabled state, so it cannot start a selection while the
                ' button is disabled.
                If B_Selecionar.IsEnabled Then
                    B_Selecionar_Click()
                End If
            Case Key.Escape 'Fechar
                If Botoes_Controle_Tela.IsEnabled Then
                    Me.Fechar(False)
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

    Private Sub Tela_MalaDireta_Email_Selecao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across calls on the same window, so focus moves to the
        ' next element only on the first Loaded event.
        Static _focusMoved As Boolean = False
        If _focusMoved Then Exit Sub
        _focusMoved = True
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub
End Class
