' A WPF user control for editing the returned IPI amount and percentage, and the observation, of
' one movement item through bindings to that item. The constructor records the item's observation
' so the clear action can put it back. The back action hides the control with an animation and
' then gives focus to the control it was opened from. F5 and Escape trigger these two buttons. The
' first Loaded event moves focus into the control.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes

Public Class UC_Movimento_Entrada_IPI_Devolvido

#Region " Propriedades "
    Dim _Retorno_Foco As Control
    ''' <summary>
    ''' Taken from the database row before any edit, so clearing brings back the text the screen
    ''' opened with.
    ''' </summary>
    Dim _Observacao_Inicial As String

    Private _Item As Movimento_Item

    '''<summary>
    ''' Item.
    ''' </summary>
    '''<remarks></remarks>
    Public Property Item() As Movimento_Item
        Get
            Return _Item
        End Get
        Set(ByVal value As Movimento_Item)
            _Item = value
        End Set
    End Property

    '''<summary>
    ''' Construtor.
    ''' </summary>
    '''<remarks></remarks>
    Sub New(ByVal Item As Movimento_Item, ByVal Retorno_Foco As Controls.Control)

        InitializeComponent()

        Me.Item = Item
        _Observacao_Inicial = Item.Linha_Banco_Dados.Observacao
        _Retorno_Foco = Retorno_Foco

        ' With the item as DataContext, the XAML bindings read and write the item's properties
        ' directly.
        Me.DataContext = Item

    End Sub

    Private Sub Button_Limpar_Click() Handles Button_Limpar.Click

        ' Restores the state at opening: the original observation, with the returned value and
        ' percentage set to 0.
        Item.Linha_Banco_Dados.Observacao = _Observacao_Inicial
        Item.Linha_Banco_Dados.IPI_Valor_Devolvido = 0
        Item.Linha_Banco_Dados.Percentual_Devolvido = 0

    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click

        ' The lambda passed here gives focus back to the control supplied at construction.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                       _Retorno_Foco.Focus()
                                                                   End Sub, False, Nothing)

    End Sub

    Private Sub UC_Movimento_Entrada_IPI_Devolvido_KeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front; only F5 and Escape keep it, and other keys are unmarked so they
        ' route on normally.
        e.Handled = True
        Select Case e.Key
            Case Input.Key.F5
                ' The IsEnabled check keeps the shortcut from running a disabled button's action.
                If Button_Limpar.IsEnabled Then
                    Button_Limpar.Focus()
                    Button_Limpar_Click()
                End If
            Case Input.Key.Escape
                If Button_Voltar.IsEnabled Then
                    Button_Voltar.Focus()
                    Button_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub UC_Movimento_Entrada_IPI_Devolvido_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so when Loaded fires again
        ' the focus move is skipped.
        Static _Vez As Boolean
        If _Vez Then
            Exit Sub
        End If
        _Vez = True
        MoveFocus(New Input.TraversalRequest(Windows.Input.FocusNavigationDirection.Next))
    End Sub

#End Region


End Class
