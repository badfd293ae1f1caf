' WPF user control for complementary boleto text: it binds to the parent screen's movement
' controller, raises Imprimiu with the typed text on print, and animates itself hidden on Escape
' or back.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes

Public Class UC_Movimento_Boleto_Texto_Complementar

#Region "Declaracoes"

    Private _Tela_Pai As ITela_Movimento

    Public Event Imprimiu(Texto As Object)

    Property Retorno_Foco As Control

    Dim Adicionando_Evento As Boolean
#End Region

    Public Sub New(ByVal Tela_Pai As ITela_Movimento)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        _Tela_Pai = Tela_Pai
        ' Bindings resolve against the parent's controller, so Tela_Pai must not be Nothing.
        Me.DataContext = Tela_Pai.Controlador_Movimento

    End Sub

    Private Sub UC_Movimento_Obs_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key

            Case Key.Escape

                ' Marking the key handled stops Escape from routing further up.
                e.Handled = True

                Call B_Voltar_Click()

        End Select

    End Sub

    Private Sub UC_Movimento_Obs_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The flag limits focusing the text box to the first Loaded.
        If Adicionando_Evento Then Exit Sub

        Adicionando_Evento = True

        Textbox_Texto.Focus()

    End Sub

#Region "Botões"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Retorno_Foco must be set before closing, since the callback focuses it.
        Call Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Retorno_Foco.Focus(), False, Nothing)

    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click

        RaiseEvent Imprimiu(Textbox_Texto.Text)
    End Sub

#End Region


End Class
