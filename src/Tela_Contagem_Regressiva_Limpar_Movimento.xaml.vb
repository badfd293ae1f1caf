' Shows a countdown that ends in one of two ways: reaching zero, the clear button or F5 hides the
' control and raises Limite_Atingido, while the close button or Escape hides it and raises
' Cancelou. A timer started on the first Loaded calls Tick once per second. Tick moves onto the UI
' thread to decrement the bound Contagem_Regressiva property.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Classe_Dados

Public Class Tela_Contagem_Regressiva_Limpar_Movimento
    Inherits UserControl

    Public Sub New(Quantidade_Segundos As Integer)
        Me.InitializeComponent()

        ' The starting value for the bound display. A negative value is never decremented and
        ' never reaches zero, so only the buttons or keys can end the control.
        Contagem_Regressiva = Quantidade_Segundos

        ' Binding to itself lets the XAML read Contagem_Regressiva directly.
        Me.DataContext = Me
    End Sub

    Public Event Limite_Atingido()
    Public Event Cancelou()

    Private _Timer As Timers.Timer

    Public Shared ReadOnly Contagem_RegressivaProperty As DependencyProperty = DependencyProperty.Register("Contagem_Regressiva", GetType(Integer), GetType(Tela_Contagem_Regressiva_Limpar_Movimento), New PropertyMetadata(Nothing))

    Public Property Contagem_Regressiva() As Integer
        Get
            Return CInt(GetValue(Contagem_RegressivaProperty))
        End Get
        Set(ByVal value As Integer)
            SetValue(Contagem_RegressivaProperty, value)
        End Set
    End Property

    Private Sub Tick()
        ' Elapsed fires on a pool thread, so the dependency property is read and written only
        ' inside Invoke on the UI thread. Zero is checked before decrementing, so a start of 3
        ' shows 2, 1 and 0, then calls Limite on the fourth tick, about four seconds in.
        Application.Current.Dispatcher.Invoke(Sub()
                                                  If Contagem_Regressiva = 0 Then
                                                      Limite()
                                                  ElseIf Contagem_Regressiva > 0 Then
                                                      Contagem_Regressiva -= 1
                                                  End If
                                              End Sub)
    End Sub

    Private Sub Limite()
        ' Stopping first keeps further ticks from reaching Limite again while the control hides.
        _Timer.Stop()
        _Timer.Dispose()

        ' The event is raised from the callback given to Ocultar_Tela rather than directly, so
        ' listeners are notified through that helper.
        Ocultar_Tela(Me,
                     300,
                     0, ,
                     Sub() RaiseEvent Limite_Atingido(),
                     False)
    End Sub

    Private Sub B_Limpar_Click(sender As Object,
                               e As RoutedEventArgs) Handles B_Limpar.Click

        ' Clearing skips the rest of the countdown and takes the same path as reaching zero.
        Limite()
    End Sub

    Private Sub B_Fechar_Click(sender As Object,
                               e As RoutedEventArgs) Handles B_Fechar.Click
        ' The cancel path stops the timer, then hides the control and raises Cancelou instead of
        ' Limite_Atingido.
        _Timer.Stop()

        Ocultar_Tela(Me,
                     300,
                     0, ,
                     Sub() RaiseEvent Cancelou(),
                     False)
    End Sub

    Private Sub Tela_Contagem_Regressiva_Limpar_Movimento_KeyDown(sender As Object,
                                                                  e As KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key
            Case Key.F5
                Limite()
                ' Marking the key handled keeps it from bubbling to parent elements.
                e.Handled = True
            Case Key.Escape
                _Timer.Stop()

                Ocultar_Tela(Me,
                             300,
                             0, ,
                             Sub() RaiseEvent Cancelou(),
                             False)
                e.Handled = True
        End Select
    End Sub

    Private Sub Tela_Contagem_Regressiva_Limpar_Movimento_Loaded(sender As Object,
                                                                 e As RoutedEventArgs) Handles Me.Loaded
        ' The Static local keeps its value across calls on this instance, so a repeated Loaded
        ' does not create a second timer.
        Static Carregado As Boolean = False

        If Carregado Then Exit Sub

        Carregado = True

        _Timer = New Timers.Timer(1000)
        AddHandler _Timer.Elapsed,
            New Timers.ElapsedEventHandler(Sub()
                                               Tick()
                                           End Sub)
        ' Focus moves to the first focusable child so that F5 and Escape reach this control's
        ' KeyDown handler.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.First))
        _Timer.Start()
    End Sub

End Class
