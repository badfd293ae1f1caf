' Provides a WPF child panel of a movement screen whose buttons each ask the parent screen to
' change one setting: client, operation, note model, price table, either seller, commissioned
' party, presential flag or observations. Function keys F2 through F10 mirror those buttons, and
' Escape mirrors B_Voltar, which hides the panel and sends focus back to the element supplied at
' construction. The parent must be given to the constructor, because every button handler calls it
' directly.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Input
Imports S9_Telas.Tela_Movimento
Imports System.ComponentModel
Imports System.Windows.Threading

Public Class Tela_Movimento_Atalho_Troca

    Implements ITela_Filha_Movimento

    Private _Tela_Pai As ITela_Movimento
    Public Property Tela_Pai() As ITela_Movimento Implements ITela_Filha_Movimento.Tela_Pai
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As ITela_Movimento)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the focus target passed to the constructor and is read only when B_Voltar hides the
    ''' panel; the Retorno_Foco property returns B_Voltar instead.
    ''' </summary>
    Private _Retorno_Foco As FrameworkElement

    Public ReadOnly Property Grid_Raiz() As System.Windows.Controls.Grid Implements ITela_Filha_Movimento.Grid_Raiz
        Get
            Return Tela_Raiz
        End Get
    End Property

    Public ReadOnly Property Grid_Em_Si() As System.Windows.Controls.Grid Implements ITela_Filha_Movimento.Grid_Em_Si
        Get
            Return Tela_Em_Si
        End Get
    End Property

    Public ReadOnly Property Retorno_Foco() As System.Windows.FrameworkElement Implements ITela_Filha_Movimento.Retorno_Foco
        Get
            Return B_Voltar
        End Get
    End Property

    ''' <summary>
    ''' Asks WPF which element lies to the right of this panel and falls back to B_Voltar when there
    ''' is none, so the caller always gets an element.
    ''' </summary>
    Public Function Predict_Focus() As DependencyObject Implements ITela_Filha_Movimento.Predict_Focus
        Dim Tipo_Apontado As Control
        Tipo_Apontado = Me.PredictFocus(FocusNavigationDirection.Right)
        If Tipo_Apontado Is Nothing Then
            Tipo_Apontado = B_Voltar
        End If
        Return Tipo_Apontado
    End Function

#Region "Inicialização & Instânciação"

    Public Sub New(ByVal Tela_Pai As ITela_Movimento, ByVal Retorno_Foco As FrameworkElement, ByVal Ignorar_Configuracoes_Cabecalho As Boolean)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' An empty-path binding replaces whatever IsEnabled binding the XAML gave each Button in
        ' Container_Botoes; children that are not Buttons keep theirs.
        If Ignorar_Configuracoes_Cabecalho Then
            For Each Controle As FrameworkElement In Me.Container_Botoes.Children
                If TypeOf Controle Is Button Then
                    Controle.SetBinding(IsEnabledProperty, "")
                End If
            Next
        End If

        ' No handler checks Tela_Pai for Nothing, so it must be set here before any button or
        ' shortcut is used.
        Me.Tela_Pai = Tela_Pai
        _Retorno_Foco = Retorno_Foco

    End Sub

    ''' <summary>
    ''' Each time the panel becomes enabled, focus goes to Trocar_Cliente.
    ''' </summary>
    Private Sub Tela_Movimento_Atalho_Troca_IsEnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsEnabledChanged
        If Me.IsEnabled Then
            Me.Trocar_Cliente.Focus()
        End If
    End Sub

#End Region

#Region "Escopos de teclas"

    Private Sub Tela_Saidas_V2_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front so mapped keys do not bubble to the parent; Case Else clears it.
        ' A mapped key is consumed even when its button is hidden or disabled.
        e.Handled = True

        ' With Alt held, or for F10, WPF reports Key.System and puts the real key in SystemKey, so
        ' F10 still reaches its case.
        Dim Tecla_Pressionada As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        Select Case Tecla_Pressionada

            Case Key.F2
                ' Each shortcut requires its button to be visible and enabled, so the keyboard can
                ' do only what a click could do.
                If Trocar_Cliente.Visibility = Windows.Visibility.Visible AndAlso Trocar_Cliente.IsEnabled Then Trocar_Cliente_Click()

            Case Key.F3
                If Trocar_Operacao.Visibility = Windows.Visibility.Visible AndAlso Trocar_Operacao.IsEnabled Then Trocar_Operacao_Click()

            Case Key.F4
                If Trocar_Modelo_Nota.Visibility = Windows.Visibility.Visible AndAlso Trocar_Modelo_Nota.IsEnabled Then Trocar_Modelo_Nota_Click()

            Case Key.F5
                If Trocar_Tabela_Preco.Visibility = Windows.Visibility.Visible AndAlso Trocar_Tabela_Preco.IsEnabled Then Trocar_Tabela_Preco_Click()

            Case Key.F6
                If Trocar_Vendedor_1.Visibility = Windows.Visibility.Visible AndAlso Trocar_Vendedor_1.IsEnabled Then Trocar_Vendedor_1_Click()

            Case Key.F7
                If Trocar_Vendedor_2.Visibility = Windows.Visibility.Visible AndAlso Trocar_Vendedor_2.IsEnabled Then Trocar_Vendedor_2_Click()

            Case Key.F8
                If Trocar_Comissionado.Visibility = Windows.Visibility.Visible AndAlso Trocar_Comissionado.IsEnabled Then Trocar_Comissionado_Click()

            Case Key.F9
                If Trocar_Presencial.Visibility = Windows.Visibility.Visible AndAlso Trocar_Presencial.IsEnabled Then Trocar_Presencial_Click()

            Case Key.F10
                If Trocar_Observacoes.Visibility = Windows.Visibility.Visible AndAlso Trocar_Observacoes.IsEnabled Then Trocar_Observacoes_Click()

            Case Key.Escape
                If B_Voltar.Visibility = Windows.Visibility.Visible AndAlso B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

#End Region

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Hides the panel through the shared animation helper, passing 300 and the stored focus
        ' target.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, , , , , _Retorno_Foco)
    End Sub

    Private Sub Trocar_Cliente_Click() Handles Trocar_Cliente.Click
        Tela_Pai.Trocar_Cliente()
    End Sub

    Private Sub Trocar_Comissionado_Click() Handles Trocar_Comissionado.Click
        Tela_Pai.Trocar_Comissionado()
    End Sub
    
    Private Sub Trocar_Modelo_Nota_Click() Handles Trocar_Modelo_Nota.Click
        Tela_Pai.Trocar_Modelo_Nota()
    End Sub
    
    Private Sub Trocar_Operacao_Click() Handles Trocar_Operacao.Click
        Tela_Pai.Trocar_Operacao()
    End Sub
    
    Private Sub Trocar_Tabela_Preco_Click() Handles Trocar_Tabela_Preco.Click
        ' The parent method here is Trocar_Tabela, not a name matching the button.
        Tela_Pai.Trocar_Tabela()
    End Sub
    
    Private Sub Trocar_Vendedor_1_Click() Handles Trocar_Vendedor_1.Click
        Tela_Pai.Trocar_Vendedor1()
    End Sub
    
    Private Sub Trocar_Vendedor_2_Click() Handles Trocar_Vendedor_2.Click
        Tela_Pai.Trocar_Vendedor2()
    End Sub

    Private Sub Trocar_Presencial_Click() Handles Trocar_Presencial.Click
        Tela_Pai.Trocar_Presencial()
    End Sub

    Private Sub Trocar_Observacoes_Click() Handles Trocar_Observacoes.Click
        Tela_Pai.Trocar_Observacoes()
    End Sub

    Private Sub Tela_Movimento_Atalho_Troca_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Moves focus to the first focusable element in tab order once the panel is loaded.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

End Class
