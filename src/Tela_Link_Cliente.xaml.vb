' Shows one client record loaded through Classe_Link_Cliente and lets the user close the screen.
' The order number from the constructor is kept in _Ordem and loaded when the screen fires Loaded.
' Carregar_Ordem can also load a record directly. Either way the controller fills itself through
' Acha1 and is then bound as DataContext. Closing by button or ESC runs the hide animation, then
' raises Fechou_Tela.
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Windows.Controls
Imports S9_Funcoes

Public Class Tela_Link_Cliente

    WithEvents _Controlador As New Classe_Link_Cliente()
    ''' <summary>
    ''' Zero means no record is loaded on Loaded, as with the parameterless constructor.
    ''' </summary>
    Dim _Ordem As Integer

#Region "Fechou Tela"
    Public Event Fechou_Tela()
#End Region

#Region "Construtores"
    Public Sub New(ByVal Ordem As Integer, Optional ByVal Habilita_Botoes As Boolean = True)
        InitializeComponent()
        Grid_Foco.Focus()
        _Ordem = Ordem
        _Controlador.Habilita_Botoes = Habilita_Botoes
    End Sub
    Public Sub New() 'utilizado somente para carregamento de telas via codigo!
        InitializeComponent()
    End Sub
#End Region

#Region "Espera circular"
    Private Sub Inicia_Espera_Circular()
    End Sub
    Private Sub Oculta_Espera_Circular()
    End Sub
#End Region

    Private Sub Tela_Carregada() Handles Me.Loaded
        Inicia_Espera_Circular()
        Grid_Foco.Focus()
        ' Screens built with Ordem 0 stay empty until Carregar_Ordem is called.
        If _Ordem <> 0 Then
            Carregar_Ordem(_Ordem)
        End If
    End Sub

    Public Sub Carregar_Ordem(ByVal Ordem As Integer)
        _Ordem = Ordem
        _Controlador.Acha1(_Ordem)
        ' DataContext is set after Acha1 so the bindings read the record just found.
        Me.DataContext = _Controlador
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key

            Case Windows.Input.Key.Escape 'Se apertar ESC..

                ' Escape is marked handled even when the button is disabled, so the key stops
                ' here.
                If B_Voltar.IsEnabled Then B_Voltar_Click(Nothing, Nothing)
                e.Handled = True

            Case Else

        End Select

    End Sub

    Private Sub Controlador_Pesquisas_Concluidas() Handles _Controlador.Pesquisas_Concluidas
        Oculta_Espera_Circular()
    End Sub

End Class
