''' <summary>
''' Small balloon that runs an action and shows how it ended. Iniciar shows it busy and raises Verifica_Sucesso,
''' where the screen does the work and sets Sucesso; the balloon then shows success or failure for a moment and
''' focuses Objeto_foco. A handler that sets Cancelar_Animacoes shows the result itself later (Exibir_Sucesso /
''' Exibir_Falha).
''' </summary>
Public Class JaltaRioBalaoAviso
    Inherits ContentControl

    Public Event Verifica_Sucesso(sender As Object, e As JaltaRioBalaoAviso_Verifica_SucessoEventArgs)

    Private ReadOnly _Simbolo As New TextBlock With {.FontWeight = FontWeights.Bold, .FontSize = 16, .Margin = New Thickness(4, 0, 4, 0), .VerticalAlignment = VerticalAlignment.Center}
    Private ReadOnly _Texto As New TextBlock With {.VerticalAlignment = VerticalAlignment.Center, .TextWrapping = TextWrapping.Wrap}
    Private ReadOnly _Relogio As New Threading.DispatcherTimer With {.Interval = TimeSpan.FromSeconds(2)}
    Private _Foco As Object

    Public Sub New()
        Visibility = Visibility.Collapsed
        Dim Painel As New StackPanel With {.Orientation = Orientation.Horizontal}
        Painel.Children.Add(_Simbolo)
        Painel.Children.Add(_Texto)
        Dim Balao As New Border With {.Child = Painel, .CornerRadius = New CornerRadius(6), .Padding = New Thickness(6, 3, 6, 3), .BorderThickness = New Thickness(1), .BorderBrush = Brushes.Gray, .Background = Brushes.LightYellow}
        MyBase.Content = Balao
        AddHandler _Relogio.Tick, AddressOf Relogio_Tick
    End Sub

    ''' <summary>The message of the balloon, under whichever name the screen set it.</summary>
    Private ReadOnly Property Texto_Atual As String
        Get
            Return If(Texto_Mensagem, If(Mensagem, If(Text, "")))
        End Get
    End Property

    ''' <summary>Runs the action: shows the balloon busy, asks Verifica_Sucesso, shows the result.</summary>
    Public Sub Iniciar()
        _Relogio.Stop()
        _Simbolo.Text = "…"
        _Simbolo.Foreground = Brushes.Gray
        _Texto.Text = Texto_Atual
        Visibility = Visibility.Visible
        Dim Args As New JaltaRioBalaoAviso_Verifica_SucessoEventArgs
        RaiseEvent Verifica_Sucesso(Me, Args)
        _Foco = Args.Objeto_foco
        If Args.Cancelar_Animacoes Then Return
        If Args.Sucesso Then
            Exibir_Sucesso()
        Else
            Exibir_Falha()
        End If
    End Sub

    ''' <summary>Shows that the action worked, then hides the balloon.</summary>
    Public Sub Exibir_Sucesso()
        Exibir_Resultado("✔", Brushes.Green)
    End Sub

    ''' <summary>Shows that the action failed, then hides the balloon.</summary>
    Public Sub Exibir_Falha()
        Exibir_Resultado("✖", Brushes.Red)
    End Sub

    Private Sub Exibir_Resultado(Simbolo As String, Cor As Brush)
        _Simbolo.Text = Simbolo
        _Simbolo.Foreground = Cor
        _Texto.Text = Texto_Atual
        Visibility = Visibility.Visible
        _Relogio.Stop()
        _Relogio.Start()
    End Sub

    Private Sub Relogio_Tick(sender As Object, e As EventArgs)
        _Relogio.Stop()
        Visibility = Visibility.Collapsed
        Dim Elemento = TryCast(_Foco, UIElement)
        _Foco = Nothing
        If Elemento IsNot Nothing Then Elemento.Focus()
    End Sub

    Public Shared ReadOnly AssociacaoProperty As DependencyProperty = DependencyProperty.Register("Associacao", GetType(Object), GetType(JaltaRioBalaoAviso))
    Public Property Associacao As Object
        Get
            Return GetValue(AssociacaoProperty)
        End Get
        Set(value As Object)
            SetValue(AssociacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Controle_RelativoProperty As DependencyProperty = DependencyProperty.Register("Controle_Relativo", GetType(Object), GetType(JaltaRioBalaoAviso))
    Public Property Controle_Relativo As Object
        Get
            Return GetValue(Controle_RelativoProperty)
        End Get
        Set(value As Object)
            SetValue(Controle_RelativoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_MensagemProperty As DependencyProperty = DependencyProperty.Register("Texto_Mensagem", GetType(String), GetType(JaltaRioBalaoAviso))
    Public Property Texto_Mensagem As String
        Get
            Return CStr(GetValue(Texto_MensagemProperty))
        End Get
        Set(value As String)
            SetValue(Texto_MensagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioBalaoAviso))
    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MensagemProperty As DependencyProperty = DependencyProperty.Register("Mensagem", GetType(String), GetType(JaltaRioBalaoAviso))
    Public Property Mensagem As String
        Get
            Return CStr(GetValue(MensagemProperty))
        End Get
        Set(value As String)
            SetValue(MensagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Posicao_RelativaProperty As DependencyProperty = DependencyProperty.Register("Posicao_Relativa", GetType(String), GetType(JaltaRioBalaoAviso))
    Public Property Posicao_Relativa As String
        Get
            Return CStr(GetValue(Posicao_RelativaProperty))
        End Get
        Set(value As String)
            SetValue(Posicao_RelativaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TipoProperty As DependencyProperty = DependencyProperty.Register("Tipo", GetType(String), GetType(JaltaRioBalaoAviso))
    Public Property Tipo As String
        Get
            Return CStr(GetValue(TipoProperty))
        End Get
        Set(value As String)
            SetValue(TipoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BotoesProperty As DependencyProperty = DependencyProperty.Register("Botoes", GetType(String), GetType(JaltaRioBalaoAviso))
    Public Property Botoes As String
        Get
            Return CStr(GetValue(BotoesProperty))
        End Get
        Set(value As String)
            SetValue(BotoesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_Botao_ConfirmaProperty As DependencyProperty = DependencyProperty.Register("Texto_Botao_Confirma", GetType(String), GetType(JaltaRioBalaoAviso))
    Public Property Texto_Botao_Confirma As String
        Get
            Return CStr(GetValue(Texto_Botao_ConfirmaProperty))
        End Get
        Set(value As String)
            SetValue(Texto_Botao_ConfirmaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_Botao_CancelaProperty As DependencyProperty = DependencyProperty.Register("Texto_Botao_Cancela", GetType(String), GetType(JaltaRioBalaoAviso))
    Public Property Texto_Botao_Cancela As String
        Get
            Return CStr(GetValue(Texto_Botao_CancelaProperty))
        End Get
        Set(value As String)
            SetValue(Texto_Botao_CancelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly VerticalOffsetProperty As DependencyProperty = DependencyProperty.Register("VerticalOffset", GetType(Double), GetType(JaltaRioBalaoAviso), New PropertyMetadata(0.0))
    Public Property VerticalOffset As Double
        Get
            Return CDbl(GetValue(VerticalOffsetProperty))
        End Get
        Set(value As Double)
            SetValue(VerticalOffsetProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HorizontalOffsetProperty As DependencyProperty = DependencyProperty.Register("HorizontalOffset", GetType(Double), GetType(JaltaRioBalaoAviso), New PropertyMetadata(0.0))
    Public Property HorizontalOffset As Double
        Get
            Return CDbl(GetValue(HorizontalOffsetProperty))
        End Get
        Set(value As Double)
            SetValue(HorizontalOffsetProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_SetaProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Seta", GetType(Double), GetType(JaltaRioBalaoAviso), New PropertyMetadata(0.0))
    Public Property Tamanho_Seta As Double
        Get
            Return CDbl(GetValue(Tamanho_SetaProperty))
        End Get
        Set(value As Double)
            SetValue(Tamanho_SetaProperty, value)
        End Set
    End Property

End Class
