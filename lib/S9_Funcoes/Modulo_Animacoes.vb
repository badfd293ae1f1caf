Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports S9_Funcoes.Animacoes

''' <summary>
''' Shows and hides screens inside their owner. A nested screen, dialog or wait overlay is put over Tela_Raiz (the
''' owner's outer panel), covering it, while Tela_Em_Si (the owner's content) is disabled; hiding it takes it out
''' again and enables Tela_Em_Si once no other overlay holds it. Both fade (Tempo ms, after Atraso ms) and then run
''' the callback. Also the height/width animations the screens use to open and close their parts.
''' </summary>
Public Module Modulo_Animacoes

    ''' <summary>Opacity flag the billing screen uses to open its information panel only once.</summary>
    Public Property Transparencia_1 As Double

    Private Class Estado
        Public Painel As Panel
        Public Em_Si As UIElement
        Public Desabilitou As Boolean
        Public Fundo As UIElement
        Public Adicionado As Boolean
    End Class

    Private ReadOnly _Estados As New Dictionary(Of UIElement, Estado)
    Private ReadOnly _Bloqueios As New Dictionary(Of UIElement, Integer)
    Private _Camada As Integer = 1000

#Region "Exibir e ocultar telas"

    ''' <summary>
    ''' Shows Tela over Tela_Raiz. Desabilitar: Tela_Em_Si is disabled while Tela is up. Escurecer: a dark layer
    ''' covers the owner behind Tela. Margem: Tela's margin. Chanfro: Tela gets its shadow. Objeto_Foco_Inicial
    ''' gets the focus when Tela is up (else the first control of Tela, when Tela_Em_Si was disabled).
    ''' </summary>
    Public Sub Exibir_Tela(Optional Tela As UIElement = Nothing, Optional Tela_Raiz As UIElement = Nothing,
                           Optional Tela_Em_Si As UIElement = Nothing, Optional Desabilitar As Boolean = True,
                           Optional Tempo As Integer = 300, Optional Atraso As Integer = 0,
                           Optional Escurecer As Boolean = True, Optional CallBack As Opacidade_CallBack = Nothing,
                           Optional Margem As Thickness? = Nothing, Optional Chanfro As Boolean = True,
                           Optional Objeto_Foco_Inicial As Object = Nothing,
                           Optional Elemento As UIElement = Nothing, Optional Tela_Apresentar As UIElement = Nothing,
                           Optional Tela_Inserir As UIElement = Nothing, Optional Mostrar_Em As UIElement = Nothing,
                           Optional Tela_Conteudo As UIElement = Nothing, Optional Oculta_Quando As UIElement = Nothing,
                           Optional Desabilita_Tela As Object = Nothing, Optional DialogoModal As Object = Nothing,
                           Optional Habilita_Tela As Object = Nothing, Optional Aguarde_Carregar_Dados As Object = Nothing,
                           Optional Duracao_Animacao As Object = Nothing, Optional AnimacaoTempoTela As Object = Nothing,
                           Optional Duracao_Fade As Object = Nothing, Optional Delay_Animacao As Object = Nothing,
                           Optional Inicio_Zoom As Object = Nothing, Optional AnimacaoTempoTelaFechar As Object = Nothing,
                           Optional Overlay As Object = Nothing, Optional Transparencia As Object = Nothing,
                           Optional Efeito_Fade As Object = Nothing, Optional Efeito_Slide As Object = Nothing,
                           Optional Centraliza As Object = Nothing, Optional Usar_Cantos_Arredondados As Object = Nothing,
                           Optional FecharTelaTemp As Object = Nothing,
                           Optional Transicao As Tipos_Transicoes = Tipos_Transicoes.Fade,
                           Optional _Objeto_Foco_Inicial As Object = Nothing,
                           Optional Antes_Exibir As Opacidade_CallBack = Nothing,
                           Optional _Callback As Opacidade_CallBack = Nothing, Optional CallBack_Exibir_Final As Opacidade_CallBack = Nothing,
                           Optional Retorno_CallBack As Opacidade_CallBack = Nothing, Optional Evento_CallBack As Opacidade_CallBack = Nothing,
                           Optional CallBack_Opacidade As Opacidade_CallBack = Nothing, Optional CallBack_Carregar_Dados As Opacidade_CallBack = Nothing,
                           Optional CallBack_Concluido As Opacidade_CallBack = Nothing, Optional Finalizar_Animacao_Callback As Opacidade_CallBack = Nothing,
                           Optional DepoisDeCarregar As Opacidade_CallBack = Nothing, Optional CallBack_Depois As Opacidade_CallBack = Nothing,
                           Optional Callback_Finalizou As Opacidade_CallBack = Nothing)

        Dim Alvo As UIElement = If(Tela, If(Elemento, Tela_Apresentar))
        If Alvo Is Nothing Then Exit Sub
        Dim Raiz As UIElement = If(Tela_Raiz, If(Tela_Inserir, Mostrar_Em))
        Dim Em_Si As UIElement = If(Tela_Em_Si, If(Tela_Conteudo, Oculta_Quando))
        Dim Bloquear As Boolean = Logico(Desabilitar, Desabilita_Tela, DialogoModal, Aguarde_Carregar_Dados)
        Dim Duracao As Integer = Inteiro(Tempo, Duracao_Animacao, AnimacaoTempoTela, Duracao_Fade)
        Dim Espera As Integer = Inteiro(Atraso, Delay_Animacao, Inicio_Zoom)
        Dim Camada_Escura As Boolean = Logico(Escurecer, Overlay, Transparencia)
        If Transicao = Tipos_Transicoes.Nenhum OrElse (TypeOf Efeito_Fade Is Boolean AndAlso Not CBool(Efeito_Fade)) Then Duracao = 0
        Dim Ao_Final As Opacidade_CallBack = Primeira(CallBack, _Callback, CallBack_Exibir_Final, Retorno_CallBack, Evento_CallBack,
                                                      CallBack_Opacidade, CallBack_Carregar_Dados, CallBack_Concluido,
                                                      Finalizar_Animacao_Callback, DepoisDeCarregar, CallBack_Depois, Callback_Finalizou)
        Dim Foco As UIElement = TryCast(If(Objeto_Foco_Inicial, _Objeto_Foco_Inicial), UIElement)

        Dim FE As FrameworkElement = TryCast(Alvo, FrameworkElement)
        If FE IsNot Nothing Then
            If Margem.HasValue Then FE.Margin = Margem.Value
            If TypeOf Centraliza Is Boolean AndAlso CBool(Centraliza) Then
                FE.HorizontalAlignment = HorizontalAlignment.Center
                FE.VerticalAlignment = VerticalAlignment.Center
            End If
            If Logico(Chanfro, Usar_Cantos_Arredondados) AndAlso FE.Effect Is Nothing AndAlso Not TypeOf Alvo Is Dialogo Then
                FE.Effect = New DropShadowEffect With {.BlurRadius = 12, .ShadowDepth = 2, .Opacity = 0.35}
            End If
        End If
        If TypeOf Habilita_Tela Is Boolean AndAlso CBool(Habilita_Tela) Then Alvo.IsEnabled = True

        Colocar(Alvo, Raiz, Em_Si, Bloquear, Camada_Escura)
        If Antes_Exibir IsNot Nothing Then Antes_Exibir()

        Dim Deslizar As Boolean = TypeOf Efeito_Slide Is Boolean AndAlso CBool(Efeito_Slide)
        Animar_Entrada(Alvo, Duracao, Espera, Deslizar,
                       Sub()
                           If Foco IsNot Nothing Then
                               Foco.Focus()
                           ElseIf Bloquear AndAlso Not Alvo.IsKeyboardFocusWithin Then
                               Alvo.MoveFocus(New TraversalRequest(FocusNavigationDirection.First))
                           End If
                           If Ao_Final IsNot Nothing Then Ao_Final()
                       End Sub)
    End Sub

    ''' <summary>Exibir_Tela that completes when Tela is up.</summary>
    Public Function Exibir_TelaAsync(Tela As UIElement, Optional Tela_Raiz As UIElement = Nothing,
                                     Optional Tela_Em_Si As UIElement = Nothing, Optional Desabilitar As Boolean = True,
                                     Optional Tempo As Integer = 300, Optional Atraso As Integer = 0,
                                     Optional Escurecer As Boolean = True, Optional CallBack As Opacidade_CallBack = Nothing,
                                     Optional Chanfro As Boolean = True,
                                     Optional Objeto_Foco_Inicial As Object = Nothing,
                                     Optional Habilita_Tela As Object = Nothing, Optional Desabilita_Tela As Object = Nothing,
                                     Optional Duracao_Animacao As Object = Nothing, Optional Delay_Animacao As Object = Nothing,
                                     Optional Margem As Thickness? = Nothing) As Task
        Dim Fim As New TaskCompletionSource(Of Boolean)
        Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, Desabilitar, Tempo, Atraso, Escurecer,
                    Sub()
                        If CallBack IsNot Nothing Then CallBack()
                        Fim.TrySetResult(True)
                    End Sub, Margem, Chanfro, Objeto_Foco_Inicial,
                    Habilita_Tela:=Habilita_Tela, Desabilita_Tela:=Desabilita_Tela,
                    Duracao_Animacao:=Duracao_Animacao, Delay_Animacao:=Delay_Animacao)
        Return Fim.Task
    End Function

    ''' <summary>
    ''' Hides Tela: it fades out and is taken out of the panel it was put in by Exibir_Tela (an element of the
    ''' screen's own markup is only collapsed); Tela_Em_Si is enabled again when Habilitar and no other overlay
    ''' holds it. Animacao_Drop: Tela slides down while it fades. Foco gets the focus afterwards.
    ''' </summary>
    Public Sub Ocultar_Tela(Optional Tela As UIElement = Nothing, Optional Tempo As Integer = 300,
                            Optional Atraso As Integer = 0, Optional Habilitar As Boolean = True,
                            Optional CallBack As Opacidade_CallBack = Nothing, Optional Animacao_Drop As Boolean = False,
                            Optional Foco As Object = Nothing,
                            Optional Elemento As UIElement = Nothing, Optional Delay_Animacao As Object = Nothing,
                            Optional Remover_Elemento As Object = Nothing, Optional ProibirEventoMouse As Object = Nothing,
                            Optional Fundo_Logo As Object = Nothing,
                            Optional _Callback As Opacidade_CallBack = Nothing, Optional _Callback_Opacidade_Final As Opacidade_CallBack = Nothing,
                            Optional Animar_Opacidade As Opacidade_CallBack = Nothing, Optional Call_Back As Opacidade_CallBack = Nothing,
                            Optional CallBack_Concluido As Opacidade_CallBack = Nothing, Optional CallBack_Depois As Opacidade_CallBack = Nothing,
                            Optional Callback_Final As Opacidade_CallBack = Nothing, Optional CompleteCallBack As Opacidade_CallBack = Nothing,
                            Optional Completion_Method As Opacidade_CallBack = Nothing, Optional Evento_CallBack As Opacidade_CallBack = Nothing,
                            Optional Finalizar_Animacao_Callback As Opacidade_CallBack = Nothing, Optional OnComplete As Opacidade_CallBack = Nothing,
                            Optional Retorno_CallBack As Opacidade_CallBack = Nothing, Optional Terminou As Opacidade_CallBack = Nothing)

        Dim Alvo As UIElement = If(Tela, Elemento)
        Dim Ao_Final As Opacidade_CallBack = Primeira(CallBack, _Callback, _Callback_Opacidade_Final, Animar_Opacidade, Call_Back,
                                                      CallBack_Concluido, CallBack_Depois, Callback_Final, CompleteCallBack,
                                                      Completion_Method, Evento_CallBack, Finalizar_Animacao_Callback, OnComplete,
                                                      Retorno_CallBack, Terminou)
        Dim Elemento_Foco As UIElement = TryCast(Foco, UIElement)
        If Alvo Is Nothing Then
            If Ao_Final IsNot Nothing Then Ao_Final()
            Exit Sub
        End If
        Dim Espera As Integer = Inteiro(Atraso, Delay_Animacao)
        Dim Remover As Boolean = Not (TypeOf Remover_Elemento Is Boolean AndAlso Not CBool(Remover_Elemento))
        If TypeOf ProibirEventoMouse Is Boolean AndAlso CBool(ProibirEventoMouse) Then Alvo.IsHitTestVisible = False

        Animar_Saida(Alvo, Math.Max(0, Tempo), Espera, Animacao_Drop,
                     Sub()
                         Retirar(Alvo, Habilitar, Remover)
                         If Elemento_Foco IsNot Nothing Then Elemento_Foco.Focus()
                         If Ao_Final IsNot Nothing Then Ao_Final()
                     End Sub)
    End Sub

    ''' <summary>Ocultar_Tela that completes when Tela is gone.</summary>
    Public Function Ocultar_TelaAsync(Tela As UIElement, Optional Tempo As Integer = 300, Optional Atraso As Integer = 0,
                                      Optional Habilitar As Boolean = True, Optional Animacao_Drop As Boolean = False,
                                      Optional Foco As Object = Nothing, Optional Call_Back As Opacidade_CallBack = Nothing,
                                      Optional Delay_Animacao As Object = Nothing) As Task
        Dim Fim As New TaskCompletionSource(Of Boolean)
        Ocultar_Tela(Tela, Tempo, Atraso, Habilitar,
                     Sub()
                         If Call_Back IsNot Nothing Then Call_Back()
                         Fim.TrySetResult(True)
                     End Sub, Animacao_Drop, Foco, Delay_Animacao:=Delay_Animacao)
        Return Fim.Task
    End Function

    ''' <summary>Hides a child screen: RemoveUsingLayout takes it out of its panel, Ocultar only collapses it.</summary>
    Public Sub Ocultar_TelaFilha(Tela As UIElement, Optional Tempo As Integer = 300, Optional Atraso As Integer = 0,
                                 Optional Habilitar As Boolean = True,
                                 Optional Tipo As Tipo_Animacao = Tipo_Animacao.RemoveUsingLayout,
                                 Optional CallBack As Opacidade_CallBack = Nothing)
        If Tela Is Nothing Then Exit Sub
        Animar_Saida(Tela, Tempo, Atraso, False,
                     Sub()
                         Retirar(Tela, Habilitar, Tipo = Tipo_Animacao.RemoveUsingLayout)
                         If CallBack IsNot Nothing Then CallBack()
                     End Sub)
    End Sub

    ''' <summary>Takes an overlay out at once, without animation.</summary>
    Public Sub Remover_Tela(Tela As UIElement)
        If Tela Is Nothing Then Exit Sub
        Tela.BeginAnimation(UIElement.OpacityProperty, Nothing)
        Retirar(Tela, True, True)
    End Sub

    ''' <summary>Hides a wait overlay shown over Tela_Raiz and enables Tela_Em_Si.</summary>
    Public Sub Esconder_Tela(Tela As UIElement, Optional Tela_Raiz As UIElement = Nothing, Optional Tela_Em_Si As UIElement = Nothing,
                             Optional Tempo As Integer = 300)
        Ocultar_Tela(Tela, Tempo)
        If Tela_Em_Si IsNot Nothing AndAlso Not _Bloqueios.ContainsKey(Tela_Em_Si) Then Tela_Em_Si.IsEnabled = True
    End Sub

    ''' <summary>Shows a new wait overlay (Espera_Circular) over Tela_Raiz, with Tela_Em_Si disabled, and returns it.</summary>
    Public Function Exibir_Espera(Tela_Raiz As UIElement, Optional Tela_Em_Si As UIElement = Nothing,
                                  Optional Tempo As Integer = 300, Optional Atraso As Integer = 0,
                                  Optional Desabilitar As Boolean = True) As Espera_Circular
        Return Exibir_Espera("", Tela_Raiz, Tela_Em_Si, Tempo, Atraso, Desabilitar)
    End Function

    ''' <summary>Shows a new wait overlay with a message.</summary>
    Public Function Exibir_Espera(Mensagem As String, Tela_Raiz As UIElement, Optional Tela_Em_Si As UIElement = Nothing,
                                  Optional Tempo As Integer = 300, Optional Atraso As Integer = 0,
                                  Optional Desabilitar As Boolean = True) As Espera_Circular
        Dim Espera As New Espera_Circular
        Espera.Mensagem.Text = If(Mensagem, "")
        Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, Desabilitar, Tempo, Atraso, False)
        Return Espera
    End Function

    ''' <summary>Shows a new wait overlay over the screen and returns it.</summary>
    Public Function Exibir_Tela_Espera(Tela_Raiz As UIElement, Optional Tela_Em_Si As UIElement = Nothing,
                                       Optional Mensagem As String = "") As Espera_Circular
        Return Exibir_Espera(Mensagem, Tela_Raiz, Tela_Em_Si)
    End Function

    ''' <summary>Shows Tela over the screen Dono (its outer panel) or, without Dono, over the content of the active window.</summary>
    Public Sub Exibir_Sobre(Tela As UIElement, Optional Dono As UIElement = Nothing, Optional Tempo As Integer = 200)
        Dim Painel As Panel = Localiza_Painel(Dono)
        If Painel Is Nothing AndAlso Dono Is Nothing AndAlso Application.Current IsNot Nothing Then
            Dim Janela As Window = Application.Current.Windows.OfType(Of Window)().FirstOrDefault(Function(J) J.IsActive)
            If Janela Is Nothing Then Janela = Application.Current.MainWindow
            If Janela IsNot Nothing Then Painel = Localiza_Painel(Janela.Content)
        End If
        Exibir_Tela(Tela, Painel, Nothing, False, Tempo, 0, False)
    End Sub

#End Region

#Region "Altura e largura"

    ''' <summary>
    ''' Animates the height from Altura_Inicial (Nothing: the current height) to Altura_Final (Nothing: the height
    ''' the content asks for) in Tempo ms after Atraso ms, then runs Callback. Liberar_Altura_Largura: at the end
    ''' the height is freed (automatic) instead of staying at Altura_Final; _redimensionar says the same (the element
    ''' is sized again by its callback or its content).
    ''' </summary>
    Public Sub Animar_Altura(Elemento As FrameworkElement, Optional Altura_Inicial As Double? = Nothing,
                             Optional Altura_Final As Double? = Nothing, Optional Aceleracao As Double? = Nothing,
                             Optional Tempo As Double = 300, Optional Atraso As Double = 0,
                             Optional Callback As Opacidade_CallBack = Nothing, Optional Liberar_Altura_Largura As Boolean = False,
                             Optional Terminou As Opacidade_CallBack = Nothing, Optional Duracao As Object = Nothing,
                             Optional Tamanho_Final_CallBack As Opacidade_CallBack = Nothing, Optional _redimensionar As Boolean = False)
        If Elemento Is Nothing Then Exit Sub
        Animar_Medida(Elemento, FrameworkElement.HeightProperty, Altura_Inicial, Altura_Final, Aceleracao,
                      CInt(Inteiro(CInt(Tempo), Duracao)), CInt(Atraso), Primeira(Callback, Terminou, Tamanho_Final_CallBack), Liberar_Altura_Largura OrElse _redimensionar)
    End Sub

    ''' <summary>Animar_Altura for the width.</summary>
    Public Sub Animar_Largura(Elemento As FrameworkElement, Optional Largura_Inicial As Double? = Nothing,
                              Optional Largura_Final As Double? = Nothing, Optional Aceleracao As Double? = Nothing,
                              Optional Tempo As Double = 300, Optional Atraso As Double = 0,
                              Optional Callback As Opacidade_CallBack = Nothing, Optional Liberar_Altura_Largura As Boolean = False,
                              Optional Terminou As Opacidade_CallBack = Nothing, Optional Duracao As Object = Nothing,
                             Optional Tamanho_Final_CallBack As Opacidade_CallBack = Nothing, Optional _redimensionar As Boolean = False)
        If Elemento Is Nothing Then Exit Sub
        Animar_Medida(Elemento, FrameworkElement.WidthProperty, Largura_Inicial, Largura_Final, Aceleracao,
                      CInt(Inteiro(CInt(Tempo), Duracao)), CInt(Atraso), Primeira(Callback, Terminou, Tamanho_Final_CallBack), Liberar_Altura_Largura OrElse _redimensionar)
    End Sub

    ''' <summary>Animar_Altura from the current height to Altura_Final, as the report screens call it.</summary>
    Public Sub Animar_Altura(Elemento As FrameworkElement, Altura_Final As Double, Tempo As Double, Atraso As Double,
                             Callback As Opacidade_CallBack, Optional Liberar_Altura_Largura As Boolean = False)
        Animar_Altura(Elemento, Nothing, Altura_Final, Nothing, Tempo, Atraso, Callback, Liberar_Altura_Largura)
    End Sub

    ''' <summary>Animar_Largura from the current width to Largura_Final, as the report screens call it.</summary>
    Public Sub Animar_Largura(Elemento As FrameworkElement, Largura_Final As Double, Tempo As Double, Atraso As Double,
                              Callback As Opacidade_CallBack, Optional Liberar_Altura_Largura As Boolean = False)
        Animar_Largura(Elemento, Nothing, Largura_Final, Nothing, Tempo, Atraso, Callback, Liberar_Altura_Largura)
    End Sub

    ' The panels of a screen also animate as extensions (Grid_Lista.Animar_Altura(...)). They are declared for the panel
    ' types only: an extension on every element would capture the unqualified calls made inside a screen.

    <Extension>
    Public Sub Animar_Altura(Painel As Grid, Optional Altura_Inicial As Double? = Nothing, Optional Altura_Final As Double? = Nothing,
                             Optional Aceleracao As Double? = Nothing, Optional Tempo As Double = 300, Optional Atraso As Double = 0,
                             Optional Callback As Opacidade_CallBack = Nothing, Optional Liberar_Altura_Largura As Boolean = False)
        Animar_Altura(DirectCast(Painel, FrameworkElement), Altura_Inicial, Altura_Final, Aceleracao, Tempo, Atraso, Callback, Liberar_Altura_Largura)
    End Sub

    <Extension>
    Public Sub Animar_Largura(Painel As Grid, Optional Largura_Inicial As Double? = Nothing, Optional Largura_Final As Double? = Nothing,
                             Optional Aceleracao As Double? = Nothing, Optional Tempo As Double = 300, Optional Atraso As Double = 0,
                             Optional Callback As Opacidade_CallBack = Nothing, Optional Liberar_Altura_Largura As Boolean = False)
        Animar_Largura(DirectCast(Painel, FrameworkElement), Largura_Inicial, Largura_Final, Aceleracao, Tempo, Atraso, Callback, Liberar_Altura_Largura)
    End Sub

    <Extension>
    Public Sub Animar_Altura(Painel As StackPanel, Optional Altura_Inicial As Double? = Nothing, Optional Altura_Final As Double? = Nothing,
                             Optional Aceleracao As Double? = Nothing, Optional Tempo As Double = 300, Optional Atraso As Double = 0,
                             Optional Callback As Opacidade_CallBack = Nothing, Optional Liberar_Altura_Largura As Boolean = False)
        Animar_Altura(DirectCast(Painel, FrameworkElement), Altura_Inicial, Altura_Final, Aceleracao, Tempo, Atraso, Callback, Liberar_Altura_Largura)
    End Sub

    <Extension>
    Public Sub Animar_Largura(Painel As StackPanel, Optional Largura_Inicial As Double? = Nothing, Optional Largura_Final As Double? = Nothing,
                             Optional Aceleracao As Double? = Nothing, Optional Tempo As Double = 300, Optional Atraso As Double = 0,
                             Optional Callback As Opacidade_CallBack = Nothing, Optional Liberar_Altura_Largura As Boolean = False)
        Animar_Largura(DirectCast(Painel, FrameworkElement), Largura_Inicial, Largura_Final, Aceleracao, Tempo, Atraso, Callback, Liberar_Altura_Largura)
    End Sub

    Private Sub Animar_Medida(Elemento As FrameworkElement, Propriedade As DependencyProperty, Inicial As Double?, Final As Double?,
                              Aceleracao As Double?, Tempo As Integer, Atraso As Integer, Ao_Final As Opacidade_CallBack,
                              Liberar As Boolean)
        Dim Altura As Boolean = Propriedade Is FrameworkElement.HeightProperty
        Dim Atual As Double = If(Altura, Elemento.ActualHeight, Elemento.ActualWidth)
        Dim De As Double = If(Inicial, Atual)
        Dim Para As Double
        If Final.HasValue Then
            Para = Final.Value
        Else
            Elemento.Measure(New Size(If(Altura, Elemento.ActualWidth, Double.PositiveInfinity), If(Altura, Double.PositiveInfinity, Elemento.ActualHeight)))
            Para = If(Altura, Elemento.DesiredSize.Height, Elemento.DesiredSize.Width)
        End If
        Dim Animacao As New DoubleAnimation(De, Para, New Duration(TimeSpan.FromMilliseconds(Math.Max(0, Tempo)))) With {
            .BeginTime = TimeSpan.FromMilliseconds(Math.Max(0, Atraso))}
        If Aceleracao.HasValue AndAlso Aceleracao.Value > 0 AndAlso Aceleracao.Value <= 1 Then Animacao.DecelerationRatio = Aceleracao.Value
        AddHandler Animacao.Completed,
            Sub()
                Elemento.BeginAnimation(Propriedade, Nothing)
                Elemento.SetValue(Propriedade, If(Liberar, Double.NaN, Para))
                If Ao_Final IsNot Nothing Then Ao_Final()
            End Sub
        Elemento.BeginAnimation(Propriedade, Animacao)
    End Sub

#End Region

#Region "Telas dos módulos"

    ''' <summary>
    ''' Opens Filho as a screen of the module over the screen open in its menu (Tela_Aberta; when it is none, over the
    ''' screen that holds Pai), Pai disabled while it is up; with Animar_Depois_Pai_Pronto it fades in once Pai is
    ''' drawn. Opcoes: the further options of a module's opening (callbacks, titles ...), which this one leaves as
    ''' they are.
    ''' </summary>
    Public Sub Abrir_Tela_Modulo(Pai As UIElement, Filho As UIElement, Substituir As Boolean, Tela_Aberta As Object,
                                 Animar_Depois_Pai_Pronto As Boolean, ParamArray Opcoes() As Object)
        Dim Raiz As UIElement = If(TryCast(Tela_Aberta, UIElement), Raiz_Da_Tela(Pai))
        Exibir_Tela(Filho, Raiz, Pai, True, 300, If(Animar_Depois_Pai_Pronto, 100, 0))
    End Sub

    ''' <summary>
    ''' Opens Filho as a child tab of the module (over Abas, the module's tabs of child screens; when they are none,
    ''' over the screen that holds Pai), as Abrir_Tela_Modulo does.
    ''' </summary>
    Public Sub Abrir_Aba_Modulo(Pai As UIElement, Filho As UIElement, Substituir As Boolean, Abas As Object, Form_Filho_Aberto As Boolean,
                                Animar_Depois_Pai_Pronto As Boolean, ParamArray Opcoes() As Object)
        Abrir_Tela_Modulo(Pai, Filho, Substituir, Abas, Animar_Depois_Pai_Pronto)
    End Sub

    ''' <summary>The outermost panel of the screen (or window) that holds Elemento.</summary>
    Private Function Raiz_Da_Tela(Elemento As UIElement) As UIElement
        Dim Atual As DependencyObject = Elemento
        Dim Raiz As Panel = Nothing
        While Atual IsNot Nothing
            If TypeOf Atual Is Panel Then Raiz = DirectCast(Atual, Panel)
            Atual = If(TypeOf Atual Is Visual, VisualTreeHelper.GetParent(Atual), LogicalTreeHelper.GetParent(Atual))
        End While
        Return Raiz
    End Function

#End Region

#Region "Apoio"

    ''' <summary>The panel that hosts overlays of a screen: Tela_Raiz itself, or the panel inside it.</summary>
    Public Function Localiza_Painel(Raiz As Object) As Panel
        If TypeOf Raiz Is Panel Then Return DirectCast(Raiz, Panel)
        If TypeOf Raiz Is Decorator Then Return Localiza_Painel(DirectCast(Raiz, Decorator).Child)
        If TypeOf Raiz Is ContentControl Then Return Localiza_Painel(DirectCast(Raiz, ContentControl).Content)
        Return Nothing
    End Function

    Private Sub Colocar(Tela As UIElement, Raiz As UIElement, Em_Si As UIElement, Bloquear As Boolean, Escurecer As Boolean)
        Dim Anterior As Estado = Nothing
        If _Estados.TryGetValue(Tela, Anterior) Then Retirar(Tela, True, True)

        Dim Novo As New Estado With {.Em_Si = Em_Si}
        Dim Painel As Panel = Localiza_Painel(Raiz)
        If Painel Is Nothing AndAlso Raiz Is Nothing AndAlso Em_Si IsNot Nothing Then Painel = TryCast(VisualTreeHelper.GetParent(Em_Si), Panel)
        Dim Pai As DependencyObject = If(TypeOf Tela Is FrameworkElement, DirectCast(Tela, FrameworkElement).Parent, Nothing)

        If Painel IsNot Nothing AndAlso Pai IsNot Painel Then
            If TypeOf Pai Is Panel Then DirectCast(Pai, Panel).Children.Remove(Tela)
            _Camada += 2
            If Escurecer Then
                Dim Fundo As New Border With {.Background = New SolidColorBrush(Color.FromArgb(&H66, 0, 0, 0))}
                Cobrir(Painel, Fundo, _Camada - 1)
                Painel.Children.Add(Fundo)
                Novo.Fundo = Fundo
            End If
            Cobrir(Painel, Tela, _Camada)
            Painel.Children.Add(Tela)
            Novo.Adicionado = True
        End If
        Novo.Painel = If(Painel, TryCast(Pai, Panel))

        If Bloquear AndAlso Em_Si IsNot Nothing AndAlso Em_Si IsNot Tela Then
            Dim Quantos As Integer = 0
            _Bloqueios.TryGetValue(Em_Si, Quantos)
            _Bloqueios(Em_Si) = Quantos + 1
            Em_Si.IsEnabled = False
            Novo.Desabilitou = True
        End If
        _Estados(Tela) = Novo
        Tela.Visibility = Visibility.Visible
    End Sub

    Private Sub Cobrir(Painel As Panel, Elemento As UIElement, Camada As Integer)
        If TypeOf Painel Is Grid Then
            Dim G As Grid = DirectCast(Painel, Grid)
            Grid.SetRow(Elemento, 0)
            Grid.SetColumn(Elemento, 0)
            Grid.SetRowSpan(Elemento, Math.Max(1, G.RowDefinitions.Count))
            Grid.SetColumnSpan(Elemento, Math.Max(1, G.ColumnDefinitions.Count))
        ElseIf TypeOf Painel Is Canvas AndAlso TypeOf Elemento Is FrameworkElement Then
            Dim FE As FrameworkElement = DirectCast(Elemento, FrameworkElement)
            FE.Width = Painel.ActualWidth
            FE.Height = Painel.ActualHeight
        End If
        Panel.SetZIndex(Elemento, Camada)
    End Sub

    Private Sub Retirar(Tela As UIElement, Habilitar As Boolean, Remover As Boolean)
        Dim Atual As Estado = Nothing
        If _Estados.TryGetValue(Tela, Atual) Then
            _Estados.Remove(Tela)
            If Atual.Painel IsNot Nothing Then
                If Atual.Fundo IsNot Nothing Then Atual.Painel.Children.Remove(Atual.Fundo)
                If Atual.Adicionado AndAlso Remover Then Atual.Painel.Children.Remove(Tela)
            End If
            If Not (Atual.Adicionado AndAlso Remover) Then Tela.Visibility = Visibility.Collapsed
            If Atual.Desabilitou Then
                Dim Quantos As Integer = 0
                _Bloqueios.TryGetValue(Atual.Em_Si, Quantos)
                If Quantos <= 1 Then
                    _Bloqueios.Remove(Atual.Em_Si)
                    If Habilitar Then Atual.Em_Si.IsEnabled = True
                Else
                    _Bloqueios(Atual.Em_Si) = Quantos - 1
                End If
            End If
        Else
            Tela.Visibility = Visibility.Collapsed
        End If
        Tela.BeginAnimation(UIElement.OpacityProperty, Nothing)
        Tela.Opacity = 1
        Tela.IsHitTestVisible = True
    End Sub

    Private Sub Animar_Entrada(Tela As UIElement, Tempo As Integer, Atraso As Integer, Deslizar As Boolean, Ao_Final As Action)
        Tela.Visibility = Visibility.Visible
        Dim Animacao As New DoubleAnimation(0, 1, New Duration(TimeSpan.FromMilliseconds(Math.Max(0, Tempo)))) With {
            .BeginTime = TimeSpan.FromMilliseconds(Math.Max(0, Atraso))}
        AddHandler Animacao.Completed,
            Sub()
                Tela.BeginAnimation(UIElement.OpacityProperty, Nothing)
                Tela.Opacity = 1
                Ao_Final()
            End Sub
        If Deslizar Then
            Dim Deslocamento As New TranslateTransform(30, 0)
            Tela.RenderTransform = Deslocamento
            Deslocamento.BeginAnimation(TranslateTransform.XProperty, New DoubleAnimation(30, 0, Animacao.Duration) With {.BeginTime = Animacao.BeginTime})
        End If
        Tela.BeginAnimation(UIElement.OpacityProperty, Animacao)
    End Sub

    Private Sub Animar_Saida(Tela As UIElement, Tempo As Integer, Atraso As Integer, Descer As Boolean, Ao_Final As Action)
        Dim Animacao As New DoubleAnimation(Tela.Opacity, 0, New Duration(TimeSpan.FromMilliseconds(Math.Max(0, Tempo)))) With {
            .BeginTime = TimeSpan.FromMilliseconds(Math.Max(0, Atraso))}
        AddHandler Animacao.Completed, Sub() Ao_Final()
        If Descer Then
            Dim Deslocamento As New TranslateTransform(0, 0)
            Tela.RenderTransform = Deslocamento
            Deslocamento.BeginAnimation(TranslateTransform.YProperty, New DoubleAnimation(0, 30, Animacao.Duration) With {.BeginTime = Animacao.BeginTime})
        End If
        Tela.BeginAnimation(UIElement.OpacityProperty, Animacao)
    End Sub

    Private Function Primeira(ParamArray Funcoes() As Opacidade_CallBack) As Opacidade_CallBack
        For Each F As Opacidade_CallBack In Funcoes
            If F IsNot Nothing Then Return F
        Next
        Return Nothing
    End Function

    Private Function Logico(Padrao As Boolean, ParamArray Valores() As Object) As Boolean
        For Each V As Object In Valores
            If TypeOf V Is Boolean Then Return CBool(V)
        Next
        Return Padrao
    End Function

    Private Function Inteiro(Padrao As Integer, ParamArray Valores() As Object) As Integer
        For Each V As Object In Valores
            If V IsNot Nothing AndAlso IsNumeric(V) Then Return CInt(V)
        Next
        Return Padrao
    End Function

#End Region

End Module
