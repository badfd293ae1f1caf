Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports S9_Funcoes.Animacoes

''' <summary>
''' Wait overlay: a turning ring with a message (Mensagem), a second line (Mensagem_Auxilixar) and an optional
''' progress bar (Progresso_Valor of Progresso_Maximo, described by Progresso_Texto). It is shown over a screen with
''' Modulo_Animacoes.Exibir_Tela (or Mostrar/Start here) and leaves with Ocultar/Fechar, which enable the
''' screen again; Fechado tells that it has left.
''' </summary>
Public Class Espera_Circular
    Inherits UserControl

    Public ReadOnly Property Mensagem As New TextBlock With {.FontSize = 14, .TextAlignment = TextAlignment.Center,
                                                               .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 10, 0, 0)}
    Public ReadOnly Property Mensagem_Auxilixar As New TextBlock With {.FontSize = 12, .TextAlignment = TextAlignment.Center,
                                                                         .TextWrapping = TextWrapping.Wrap, .Visibility = Visibility.Collapsed}
    Private ReadOnly _Barra As New ProgressBar With {.Height = 10, .Width = 220, .Margin = New Thickness(0, 10, 0, 0),
                                                     .Visibility = Visibility.Collapsed}
    Private ReadOnly _Texto_Progresso As New TextBlock With {.FontSize = 12, .TextAlignment = TextAlignment.Center,
                                                             .Visibility = Visibility.Collapsed}
    Private ReadOnly _Giro As New RotateTransform
    Private ReadOnly _Relogio As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(1)}
    Private _Inicio_Contagem As DateTime

    ''' <summary>True once the overlay has been closed.</summary>
    Public Property Fechado As Boolean

    ''' <summary>True while the overlay is shown (the screens also set it once their own display callback ran).</summary>
    Public Property Ativo As Boolean

    ''' <summary>Turns the ring (False stops it).</summary>
    Public Property Animar As Boolean = True

    ''' <summary>Format of the progress figures in Progresso_Texto ("N0" when empty).</summary>
    Public Property StringFormat As String = ""

    ''' <summary>Text under the progress bar: &amp;P is replaced by the value, &amp;MAX by the maximum and a run of % by the percentage.</summary>
    Public Property Progresso_Texto As String = ""

    Private _Progresso_Valor As Double
    Public Property Progresso_Valor As Double
        Get
            Return _Progresso_Valor
        End Get
        Set(value As Double)
            _Progresso_Valor = value
            Atualizar_Progresso()
        End Set
    End Property

    Private _Progresso_Maximo As Double
    Public Property Progresso_Maximo As Double
        Get
            Return _Progresso_Maximo
        End Get
        Set(value As Double)
            _Progresso_Maximo = value
            Atualizar_Progresso()
        End Set
    End Property

    Public Sub New()
        Background = New SolidColorBrush(Color.FromArgb(&HAA, &HFF, &HFF, &HFF))
        Dim Anel As New Ellipse With {.Width = 48, .Height = 48, .StrokeThickness = 6,
                                      .Stroke = New LinearGradientBrush(Colors.SteelBlue, Color.FromArgb(0, 70, 130, 180), 0),
                                      .RenderTransformOrigin = New Point(0.5, 0.5), .RenderTransform = _Giro}
        Dim Centro As New StackPanel With {.HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Center,
                                           .MaxWidth = 420}
        Centro.Children.Add(Anel)
        Centro.Children.Add(Mensagem)
        Centro.Children.Add(Mensagem_Auxilixar)
        Centro.Children.Add(_Barra)
        Centro.Children.Add(_Texto_Progresso)
        Content = Centro
        AddHandler _Relogio.Tick, Sub() Mensagem_Auxilixar.Text = (DateTime.Now - _Inicio_Contagem).ToString("hh\:mm\:ss")
        AddHandler Loaded, Sub() If Animar Then Girar()
        AddHandler Unloaded, Sub() Parar()
    End Sub

    ''' <summary>A wait that turns its ring or not (Animar) and covers what is under it with its pale background or not (Fundo).</summary>
    Public Sub New(Animar As Boolean, Fundo As Boolean)
        Me.New()
        Me.Animar = Animar
        If Not Fundo Then Background = Brushes.Transparent
    End Sub

    Private Sub Girar()
        _Giro.BeginAnimation(RotateTransform.AngleProperty,
                             New DoubleAnimation(0, 360, New Duration(TimeSpan.FromSeconds(1))) With {.RepeatBehavior = RepeatBehavior.Forever})
    End Sub

    ''' <summary>Stops the ring and the time count.</summary>
    Public Sub Parar()
        _Giro.BeginAnimation(RotateTransform.AngleProperty, Nothing)
        _Relogio.Stop()
    End Sub

    ''' <summary>Shows the time elapsed since now in the second line.</summary>
    Public Sub Iniciar_Contagem()
        _Inicio_Contagem = DateTime.Now
        Mensagem_Auxilixar.Text = "00:00:00"
        Mensagem_Auxilixar.Visibility = Visibility.Visible
        _Relogio.Start()
    End Sub

    Private Sub Atualizar_Progresso()
        Dim Com_Progresso As Boolean = _Progresso_Maximo > 0
        _Barra.Visibility = If(Com_Progresso, Visibility.Visible, Visibility.Collapsed)
        _Texto_Progresso.Visibility = If(Com_Progresso AndAlso Progresso_Texto <> "", Visibility.Visible, Visibility.Collapsed)
        If Not Com_Progresso Then Exit Sub
        _Barra.Maximum = _Progresso_Maximo
        _Barra.Value = Math.Min(_Progresso_Valor, _Progresso_Maximo)
        _Texto_Progresso.Text = Texto_Do_Progresso(Progresso_Texto, _Progresso_Valor, _Progresso_Maximo, StringFormat)
    End Sub

    ''' <summary>Fills a progress text: &amp;MAX gets the maximum, &amp;P the value and a run of % the percentage.</summary>
    Public Shared Function Texto_Do_Progresso(Modelo As String, Valor As Double, Maximo As Double, Formato As String) As String
        If String.IsNullOrEmpty(Modelo) Then Return ""
        Dim F As String = If(String.IsNullOrEmpty(Formato), "N0", Formato)
        Dim Percentual As Double = If(Maximo > 0, Valor / Maximo * 100, 0)
        Dim Texto As String = Modelo.Replace("&MAX", Maximo.ToString(F)).Replace("&P", Valor.ToString(F))
        Return System.Text.RegularExpressions.Regex.Replace(Texto, "%+", Percentual.ToString("N0") & "%")
    End Function

#Region "Exibir e ocultar"

    ''' <summary>Shows a new overlay over the screen (Tela_Raiz/Tela_Em_Si) after Atraso seconds of waiting.</summary>
    Public Shared Function Start(Tela As UIElement, Tela_Raiz As UIElement, Tela_Em_Si As UIElement,
                                 Optional Atraso_Segundos As Double = 0, Optional Mensagem As String = "") As Espera_Circular
        Dim Espera As New Espera_Circular
        Espera.Mensagem.Text = If(Mensagem, "")
        Espera._Ativo = True
        Modulo_Animacoes.Exibir_Tela(Espera, If(Tela_Raiz, Modulo_Animacoes.Localiza_Painel(Tela)), Tela_Em_Si, True, 300,
                                     CInt(Atraso_Segundos * 1000), False)
        Return Espera
    End Function

    ''' <summary>Shows the overlay over the screen Dono (or over the active window when none is given).</summary>
    Public Sub Mostrar(Optional Dono As UIElement = Nothing)
        Fechado = False
        _Ativo = True
        Modulo_Animacoes.Exibir_Sobre(Me, Dono)
    End Sub

    ''' <summary>
    ''' Shows a new overlay over the panel Dono (disabling it when Desabilitar), with its message, after Atraso ms, in
    ''' Tempo ms, of the size given (0: its own); Ocultar_Tela takes it away.
    ''' </summary>
    Public Shared Function Mostrar(Dono As UIElement, Desabilitar As Boolean, Optional Mensagem As String = "", Optional Mensagem_Auxiliar As String = "",
                                   Optional Tempo As Integer = 300, Optional Atraso As Integer = 0, Optional Escurecer As Boolean = True,
                                   Optional Largura As Double = 0, Optional Altura As Double = 0, Optional Margem As Thickness? = Nothing,
                                   Optional Espessura_Barras As Double = 0, Optional Quantidade_Barras As Integer = 0,
                                   Optional Estilo_Barras As String = "", Optional Estilo_Fundo As String = "", Optional Estilo_Borda As String = "") As Espera_Circular
        Dim Espera As New Espera_Circular
        Espera.Mensagem.Text = If(Mensagem, "")
        If Not String.IsNullOrEmpty(Mensagem_Auxiliar) Then
            Espera.Mensagem_Auxilixar.Text = Mensagem_Auxiliar
            Espera.Mensagem_Auxilixar.Visibility = Visibility.Visible
        End If
        If Largura > 0 Then Espera.Width = Largura
        If Altura > 0 Then Espera.Height = Altura
        Espera._Ativo = True
        Modulo_Animacoes.Exibir_Tela(Espera, Dono, If(Desabilitar, Dono, Nothing), Desabilitar, Tempo, Atraso, Escurecer, Nothing, Margem)
        Return Espera
    End Function

    Private Shared _Atual As Espera_Circular

    ''' <summary>Shows the screen's wait overlay over Tela_Raiz with Tela_Em_Si disabled (one at a time: a previous one leaves);
    ''' Mensagem_Esperar sets its message and the shared Ocultar takes it away.</summary>
    Public Shared Function Exibir(Tela_Raiz As UIElement, Optional Tela_Em_Si As UIElement = Nothing) As Espera_Circular
        Ocultar()
        _Atual = Modulo_Animacoes.Exibir_Espera("Aguarde...", Tela_Raiz, Tela_Em_Si)
        _Atual._Ativo = True
        Return _Atual
    End Function

    ''' <summary>Message of the overlay shown by the shared Exibir.</summary>
    Public Shared Property Mensagem_Esperar As String
        Get
            Return If(_Atual Is Nothing, "", _Atual.Mensagem.Text)
        End Get
        Set(value As String)
            If _Atual IsNot Nothing Then _Atual.Mensagem.Text = If(value, "")
        End Set
    End Property

    ''' <summary>Takes away the overlay shown by the shared Exibir, if any.</summary>
    Public Shared Sub Ocultar()
        If _Atual Is Nothing Then Exit Sub
        Dim Espera As Espera_Circular = _Atual
        _Atual = Nothing
        Espera.Ocultar(300)
    End Sub

    ''' <summary>Fades the overlay out, takes it out of the screen and enables the screen again.</summary>
    Public Sub Ocultar(Tempo As Integer, Optional Atraso As Integer = 0,
                       Optional CallBack As Opacidade_CallBack = Nothing, Optional Habilitar As Boolean = True)
        _Ativo = False
        Parar()
        Modulo_Animacoes.Ocultar_Tela(Me, Tempo, Atraso, Habilitar,
                                      Sub()
                                          Fechado = True
                                          If CallBack IsNot Nothing Then CallBack()
                                      End Sub)
    End Sub

    ''' <summary>Closes the overlay at once.</summary>
    Public Sub Fechar()
        _Ativo = False
        Parar()
        Modulo_Animacoes.Remover_Tela(Me)
        Fechado = True
    End Sub

#End Region

End Class
