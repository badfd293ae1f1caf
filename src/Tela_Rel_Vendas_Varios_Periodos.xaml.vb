' Sets up a dockable report screen whose bindings use a Classe_Vendas_Por_Periodo_Relatorio
' controller as data context. It takes its two user controls from Slider_Menu by type, puts focus
' on Text_Filial the first time the screen loads, and turns Ctrl+P into a print and Escape into a
' close.
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Excecao.Excecoes.Permissao
Imports S9_Funcoes
Imports System.Windows.Input
Imports System.Windows


Partial Public Class Tela_Rel_Vendas_Varios_Periodos
    Inherits JaltaRioTela_Acoplavel

#Region " Variaveis "

    Public WithEvents Controlador As New Classe_Vendas_Por_Periodo_Relatorio

    Private _UC_Rel_Vendas_Varios_Periodos_Geral As UC_Rel_Vendas_Varios_Periodos_Geral
    Private _UC_Vendas_Varios_Periodos_Selecoes As UC_Vendas_Varios_Periodos_Selecoes

    Private _Tela_Espera As Espera_Circular

#End Region

#Region " Ao Inicializar "

    Public Sub New()

        InitializeComponent()

        Me.DataContext = Controlador

        ' This runs after InitializeComponent, because Slider_Menu exists only once the XAML has
        ' been loaded.
        _UC_Rel_Vendas_Varios_Periodos_Geral = Slider_Menu.Retorna_UserControl(Of UC_Rel_Vendas_Varios_Periodos_Geral)()
        _UC_Vendas_Varios_Periodos_Selecoes = Slider_Menu.Retorna_UserControl(Of UC_Vendas_Varios_Periodos_Selecoes)()


    End Sub

    Private Sub Tela_Rel_Vendas_Por_Periodo_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' The Static flag limits the focus call to the first Loaded event, since WPF can raise
        ' Loaded again when the element re-enters the tree.
        Static flagLoad As Boolean = False
        If flagLoad Then Exit Sub
        flagLoad = True

        _UC_Rel_Vendas_Varios_Periodos_Geral.Text_Filial.Focus()

    End Sub

    Private Sub Tela_Rel_Vendas_Por_Periodo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Handled starts True and is reset to False for any key not consumed. Ctrl+P is handled
        ' even while btnImprimir is disabled, and Escape is always handled.
        e.Handled = True

        ' The bitwise And isolates the Control flag, so Ctrl+Shift+P still counts as Ctrl+P.
        Dim Ctrl_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl_Pressionado Then
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

End Class
