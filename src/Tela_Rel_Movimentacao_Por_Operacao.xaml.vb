' Report screen for movements by operation. The constructor takes three panels from the slider
' menu and binds the screen to one controller. Keyboard shortcuts give Ctrl+P for printing and
' Escape for closing. When the controller reports that its search has finished, the wait indicator
' is hidden and the controller's reports are opened.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Sync_Classes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Excecao.Excecoes
Imports S9_Funcoes.LogsUtils
Public Class Tela_Rel_Movimentacao_Por_Operacao
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' WithEvents is what lets the Pesquisa_Concluida handler below attach to this instance; the
    ''' same object becomes the DataContext.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Movimentacao_Por_Operacao_Relatorio

    Public ReadOnly Property UC_Tela_Rel_Movimentaca_Por_Operacao_Saida() As UC_Tela_Rel_Movimentaca_Por_Operacao_Saida

    Public ReadOnly Property UC_Tela_Rel_Movimentacao_Por_Operacao_Filtros() As UC_Tela_Rel_Movimentacao_Por_Operacao_Filtros

    Public ReadOnly Property UC_Tela_Rel_Movimventacao_Por_Operacao_Geral() As UC_Tela_Rel_Movimventacao_Por_Operacao_Geral


    Private Tela_Espera As New S9_Funcoes.Espera_Circular

#Region "Inicialização"

    Sub New()
        InitializeComponent()

        ' These read-only auto-properties can only be set here, so each panel is looked up once by
        ' type from Slider_Menu.
        UC_Tela_Rel_Movimentaca_Por_Operacao_Saida = Slider_Menu.Retorna_UserControl(Of UC_Tela_Rel_Movimentaca_Por_Operacao_Saida)()
        UC_Tela_Rel_Movimentacao_Por_Operacao_Filtros = Slider_Menu.Retorna_UserControl(Of UC_Tela_Rel_Movimentacao_Por_Operacao_Filtros)()
        UC_Tela_Rel_Movimventacao_Por_Operacao_Geral = Slider_Menu.Retorna_UserControl(Of UC_Tela_Rel_Movimventacao_Por_Operacao_Geral)()

        ' XAML bindings on this screen resolve against the controller.
        Me.DataContext = Controlador

    End Sub

#End Region

    Private Sub btnImprimir_Click() Handles BtnImprimir.Click


    End Sub

    'Controle Teclado
    Private Sub Tela_Movimentacao_Produtos_Relatorio_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and only branches that do nothing reset it, so other
        ' keys keep routing to child controls.
        e.Handled = True

        Dim Bool_Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Bool_Ctrl Then
                    If BtnImprimir.IsEnabled Then _Btn_Imprimir_Click()
                Else
                    ' A plain P still reaches text inputs.
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    'Bloqueia duplo click do botão acima do Slider Menu.
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub

    Private Sub Tela_Movimentacao_Produtos_Relatorio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again if the screen is re-attached, and this static flag limits focus
        ' movement to the first time.
        Static Bool_Carregado As Boolean = False

        If Bool_Carregado Then Exit Sub

        Bool_Carregado = True

        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' BeginInvoke runs the hide on the UI dispatcher, and opening the reports is passed to
        ' Ocultar_Tela as a callback.
        Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                     S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Controlador.Abrir_Relatorios(), False, Nothing)
                                                 End Sub))
    End Sub

End Class
