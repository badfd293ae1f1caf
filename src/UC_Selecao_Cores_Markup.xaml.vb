' Lets the user pick the color for one of five numbered lines in the markup report's color
' configuration. It is built with the parent screen, a position, and an initial color string that
' seeds the picker. Confirming writes the picked color as text into the COR_LINHA property
' matching the position and then runs the same close path as going back. Closing hides the control
' with Ocultar_Tela, refocuses the matching Selecionar button on the parent's UC_Cores, and raises
' Fechou_tela.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes

Public Class UC_Selecao_Cores_Markup

#Region "Campos"

    Private _Tela_Pai As Tela_Rel_Markup
    ''' <summary>
    ''' Chooses both the COR_LINHA property that is written and the Selecionar button that gets
    ''' focus. A value outside 1 to 5 saves nothing and skips Ocultar_Tela, but Fechou_tela is still
    ''' raised.
    ''' </summary>
    Private _Posicao_Na_Tela As Integer

#End Region

#Region "Construtores"

    Public Sub New(Tela_Pai As Tela_Rel_Markup, Posicao_Na_Tela As Integer, Cor_Inicial As String)

        InitializeComponent()

        _Tela_Pai = Tela_Pai
        _Posicao_Na_Tela = Posicao_Na_Tela

        ' ColorConverter throws for a string it cannot parse, so the caller must pass a valid
        ' color string.
        Color_Picker.Cor_Selecionada = System.Windows.Media.ColorConverter.ConvertFromString(Cor_Inicial)

    End Sub

#End Region

#Region "Eventos"

    Public Event Fechou_tela()

    Private Sub B_Selecionar_Cor_Click() Handles B_Selecionar_Cor.Click
        ' With no color selected, nothing is saved and the screen stays open.
        If Color_Picker.Cor_Selecionada = Nothing Then
            Exit Sub
        End If

        If _Posicao_Na_Tela = 1 Then
            _Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.COR_LINHA1 = Color_Picker.Cor_Selecionada.ToString
        End If

        If _Posicao_Na_Tela = 2 Then
            _Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.COR_LINHA2 = Color_Picker.Cor_Selecionada.ToString
        End If

        If _Posicao_Na_Tela = 3 Then
            _Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.COR_LINHA3 = Color_Picker.Cor_Selecionada.ToString
        End If

        If _Posicao_Na_Tela = 4 Then
            _Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.COR_LINHA4 = Color_Picker.Cor_Selecionada.ToString
        End If

        If _Posicao_Na_Tela = 5 Then
            _Tela_Pai.Controlador.Controlador_Classe_Markup_Relatorio_Cores_Configuracao.COR_LINHA5 = Color_Picker.Cor_Selecionada.ToString
        End If

        ' Reuses the back path, so a save also hides the control, refocuses the parent button and
        ' raises Fechou_tela.
        B_Voltar_Click()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        If _Posicao_Na_Tela = 1 Then
            Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.UC_Cores.Selecionar1.Focus(), False, Nothing)
        End If

        If _Posicao_Na_Tela = 2 Then
            Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.UC_Cores.Selecionar2.Focus(), False, Nothing)
        End If

        If _Posicao_Na_Tela = 3 Then
            Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.UC_Cores.Selecionar3.Focus(), False, Nothing)
        End If

        If _Posicao_Na_Tela = 4 Then
            Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.UC_Cores.Selecionar4.Focus(), False, Nothing)
        End If

        If _Posicao_Na_Tela = 5 Then
            Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.UC_Cores.Selecionar5.Focus(), False, Nothing)
        End If

        RaiseEvent Fechou_tela()
    End Sub

    Private Sub UC_Selecao_Cores_Markup_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Assumed handled up front. Case Else resets it, so keys other than F2 and Escape keep
        ' routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Selecionar_Cor.IsEnabled Then B_Selecionar_Cor_Click()
            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Color_Picker_KeyDown(sender As Object, e As KeyEventArgs) Handles Color_Picker.KeyDown
        UC_Selecao_Cores_Markup_KeyDown(sender, e)
    End Sub

    ''' <summary>
    ''' The Preview handler marks F2 and Escape as handled, so the bubbling KeyDown normally doesn't
    ''' run those actions a second time.
    ''' </summary>
    Private Sub Color_Picker_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Color_Picker.PreviewKeyDown
        UC_Selecao_Cores_Markup_KeyDown(sender, e)
    End Sub

    Private Sub Color_Picker_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles Color_Picker.PreviewMouseUp
        ' Moves focus off the picker after a mouse pick.
        B_Selecionar_Cor.Focus()
    End Sub

    Private Sub UC_Selecao_Cores_Markup_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A VB Static local in an instance method is kept per instance, so a repeated Loaded event
        ' doesn't steal focus again.
        Static Carregado As Boolean = False

        If Carregado Then Exit Sub

        Carregado = True
        B_Selecionar_Cor.Focus()

    End Sub

#End Region

End Class
