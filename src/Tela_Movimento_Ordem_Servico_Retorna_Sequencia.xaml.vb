' A small WPF prompt for a sequence number that reports back to its host only through events:
' Concluido carries Sequencia_Digitada on confirmation, Fechar signals cancellation. The control
' is its own DataContext, so data bindings resolve against its properties. Confirmation comes from
' the OK button, from F12 anywhere in the control, or from Enter in the text box once it holds a
' numeric value; Escape or the cancel button raises Fechar.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Excecao
Imports S9_Recursos
Imports S9_Funcoes
Imports S9_Ambiente

Public Class Tela_Movimento_Ordem_Servico_Retorna_Sequencia

#Region "Eventos"
    Public Event Concluido(ByVal Sequencia As Integer)
    Public Event Fechar()
#End Region

#Region "Propriedades"

    Private _Sequencia_Digitada As Integer = 0
    Public Property Sequencia_Digitada() As Integer
        Get
            Return _Sequencia_Digitada
        End Get
        Set(ByVal Value As Integer)
            _Sequencia_Digitada = Value
        End Set
    End Property

#End Region

#Region "Construtores"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Me.DataContext = Me


    End Sub

#End Region

#Region "Funções básicas da Tela"

#Region "Funções"

    Private Sub B_OK_Click() Handles B_OK.Click
        ' Raises the property value, not the text box text.
        RaiseEvent Concluido(Me.Sequencia_Digitada)
    End Sub

    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        RaiseEvent Fechar()
    End Sub

#End Region

#Region "Tela"
    Private Sub Tela_Movimento_Ordem_Servico_Retorna_Sequencia_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset for other keys, so only F12 and Escape stop routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F12
                B_OK.Focus()
                B_OK_Click()
            Case Key.Escape
                B_Cancelar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Movimento_Ordem_Servico_Retorna_Sequencia_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Texto_Sequencia_OS.Focus()
    End Sub

    Private Sub Texto_Sequencia_OS_KeyDown(sender As Object, e As KeyEventArgs) Handles Texto_Sequencia_OS.KeyDown
        ' Enter is ignored unless the text is non-blank and numeric.
        If Texto_Sequencia_OS.Text.Trim.Length > 0 And IsNumeric(Texto_Sequencia_OS.Text) Then
            If e.Key = Key.Enter Then
                B_OK.Focus()
                B_OK_Click()
            End If
        End If
    End Sub

#End Region

#End Region

End Class
