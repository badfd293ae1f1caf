' User control that closes through its parent screen: Escape or the back button calls the parent's
' Remove_Tela_Informacoes_Cli_For, and the back button gets focus on load.
Imports System.Windows.Controls

Public Class UC_Movimento_Ordem_Servico_Manutencao_Detalhes_Cli_For_Info : Inherits UserControl

#Region "Atributos"
    Private _Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao

#End Region

#Region "Get Set"
    ''' <summary>
    ''' The parent must assign this before the control can be closed, because the back handler calls
    ''' through it.
    ''' </summary>
    Public Property Tela_Pai() As Tela_Movimento_Ordem_Servico_Manutencao
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Movimento_Ordem_Servico_Manutencao)
            _Tela_Pai = value
        End Set
    End Property

#End Region

#Region "Construtores"
    Public Sub New()
        InitializeComponent()


    End Sub

#End Region

#Region "Tela"

    Private Sub UC_Movimento_Ordem_Servico_Manutencao_Detalhes_Cli_For_Info_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Windows.Input.Key.Escape Then
            B_Voltar_Click()
            ' Handled stops Escape from bubbling on to the parent's own key handling.
            e.Handled = True
        End If
    End Sub

    Private Sub UC_Movimento_Ordem_Servico_Manutencao_Detalhes_Cli_For_Info_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        B_Voltar.Focus()
    End Sub
#End Region

#Region "Botoes"

    ''' <summary>
    ''' Declared without parameters so the KeyDown handler can call it directly.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Tela_Pai.Remove_Tela_Informacoes_Cli_For()
    End Sub

#End Region

End Class
