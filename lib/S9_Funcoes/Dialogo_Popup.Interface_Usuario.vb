Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Dialogo_Popup

    ''' <summary>
    ''' A popup dialog shown inside a screen: over Tela_Raiz, with Tela_Em_Si disabled while it is up, a title, a subtitle,
    ''' a body (Dialogo_Popup_Content or any element) and the button B_Confirmar, which closes it; Fechado tells it closed.
    ''' </summary>
    Public Class Interface_Usuario
        Inherits UserControl

        Public Event Fechado()

        Public ReadOnly Property B_Confirmar As New Button With {.Content = "OK", .MinWidth = 80, .IsDefault = True,
                                                                  .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 10, 0, 0)}
        Private ReadOnly _Titulo As New TextBlock With {.FontSize = 16, .FontWeight = FontWeights.Bold, .TextWrapping = TextWrapping.Wrap}
        Private ReadOnly _SubTitulo As New TextBlock With {.FontSize = 12, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 2, 0, 8)}
        Private ReadOnly _Corpo As New ContentControl
        Private _Aberto As Boolean

        Public Sub New()
            Dim Painel As New StackPanel With {.Margin = New Thickness(16)}
            Painel.Children.Add(_Titulo)
            Painel.Children.Add(_SubTitulo)
            Painel.Children.Add(_Corpo)
            Painel.Children.Add(B_Confirmar)
            Content = New Border With {.Background = Brushes.White, .BorderBrush = Brushes.Gray, .BorderThickness = New Thickness(1),
                                       .CornerRadius = New CornerRadius(4), .Child = Painel}
            HorizontalAlignment = HorizontalAlignment.Center
            VerticalAlignment = VerticalAlignment.Center
            AddHandler B_Confirmar.Click, Sub() Fechar()
        End Sub

        ''' <summary>Fills the dialog and shows it over Tela_Raiz (Altura/Largura: its size, 0 for its own; Estilo: the button's style key; Margem; Opacidade: of the dialog).</summary>
        Public Sub Popular(Tela_Raiz As UIElement, Tela_Em_Si As UIElement, Titulo As String, SubTitulo As String, Icone As Object,
                           Conteudo As UIElement, Optional Altura As Double = 0, Optional Texto_Confirmar As String = Nothing,
                           Optional Retorno_Foco As UIElement = Nothing, Optional Estilo As String = Nothing, Optional Margem As Object = Nothing,
                           Optional Largura As Double = 0, Optional Opacidade As Double = 1)
            _Titulo.Text = If(Titulo, "")
            _SubTitulo.Text = If(SubTitulo, "")
            _Corpo.Content = Conteudo
            If Not String.IsNullOrEmpty(Texto_Confirmar) Then B_Confirmar.Content = Texto_Confirmar
            If Altura > 0 Then MinHeight = Altura
            If Largura > 0 Then Width = Largura
            Opacity = Opacidade
            If TypeOf Margem Is Thickness Then Margin = CType(Margem, Thickness)
            Dim Estilo_Botao = If(String.IsNullOrEmpty(Estilo), Nothing, TryCast(TryFindResource(Estilo), Style))
            If Estilo_Botao IsNot Nothing AndAlso (Estilo_Botao.TargetType Is Nothing OrElse Estilo_Botao.TargetType.IsAssignableFrom(GetType(Button))) Then B_Confirmar.Style = Estilo_Botao
            If Retorno_Foco IsNot Nothing Then AddHandler Fechado, Sub() Retorno_Foco.Focus()
            _Aberto = True
            Modulo_Animacoes.Exibir_Tela(Me, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)
        End Sub

        ''' <summary>Closes the dialog, enables the screen again and raises Fechado (once).</summary>
        Public Sub Fechar()
            If Not _Aberto Then Exit Sub
            _Aberto = False
            Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True)
            RaiseEvent Fechado()
        End Sub

    End Class

End Namespace
