' A dockable screen whose bindings resolve against a lazily created controller; it prints from a
' button or Ctrl+P, closes on Escape, and opens lookup dialogs for freight and transport details.
' Printing is awaited inside a handler that turns any exception into a modal warning dialog
' showing the exception message.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Ambiente

Public Class CollectionOrderReportScreen
    Inherits JaltaRioTela_Acoplavel

    Private _Controlador As Classe_Rel_Ordem_Coleta
    ''' <summary>
    ''' The controller is created on first read, so the constructor and both lookup handlers all
    ''' share the same instance.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Rel_Ordem_Coleta
        Get
            If _Controlador Is Nothing Then _Controlador = New Classe_Rel_Ordem_Coleta
            Return _Controlador
        End Get
    End Property

    Private Sub Tela_Rel_Ordem_Coleta_KeyDown(
                                              sender As Object,
                                              e As KeyEventArgs) _
                                              Handles Me.KeyDown

        ' Handled is set up front and reset to False for any key this screen does not act on, so
        ' plain P and other keys still reach the focused control.
        e.Handled = True

        ' Modifier state is read from the keyboard device at handling time, because
        ' KeyEventArgs.Key alone does not report whether Ctrl is held.
        Dim Ctrl_Pressionado As Boolean =
            (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) =
            ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl_Pressionado Then
                    ' The shortcut obeys the same enabled state as the button, so Ctrl+P does
                    ' nothing while printing is disabled.
                    If B_Imprimir.IsEnabled Then Imprimir()
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Imprimir.Click
        Imprimir()
    End Sub

    ''' <summary>
    ''' Async Sub cannot be awaited by its callers, so this Try is the only place where exceptions
    ''' from the print task are caught.
    ''' </summary>
    Private Async Sub Imprimir()
        Try
            Await _Btn_Imprimir_Click()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           ex.Message,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           Nothing,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)

        End Try
    End Sub

    ''' <summary>
    ''' DataContext is assigned after InitializeComponent, once the XAML elements exist, so their
    ''' bindings use the shared controller.
    ''' </summary>
    Sub New()

        ' Essa chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me.DataContext = Controlador
    End Sub

    ''' <summary>
    ''' The lookup for freight passes Chk_Apenas_Vendas in the fourth argument.
    ''' </summary>
    Private Sub Detalhe_Frete_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Detalhe_Frete.Clicou_Lupa
        Controlador.Detalhe_Frete.Selecionar(Tela_Raiz, Tela_Em_Si, "Frete - Busca",
                                            Chk_Apenas_Vendas,
                                            Nothing, "", Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                            New Thickness(10, 50, 10, 50),
                                            Nothing, False, False,
                                            Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                            Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Detalhe_Frete goes in the same fourth-argument slot that the freight lookup fills with
    ''' Chk_Apenas_Vendas.
    ''' </summary>
    Private Sub Detalhe_Transporte_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Detalhe_Transporte.Clicou_Lupa
        Controlador.Detalhe_Transportadora.Selecionar(Tela_Raiz, Tela_Em_Si, "Transporte - Busca",
                                                     Detalhe_Frete,
                                                     Nothing, "", Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                     New Thickness(10, 50, 10, 50),
                                                     Nothing, False, False,
                                                     Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                     Nothing, 0, True, True, True, "")
    End Sub
End Class
