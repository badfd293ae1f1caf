' Displays one record, found by its order number, through a Classe_Link_Conta_Caderno controller
' that becomes the DataContext once the screen has loaded. The client and branch buttons open
' nested link screens for the record's related orders. When either nested screen raises
' Fechou_Tela, focus returns to B_Voltar. Closing runs a hide animation and raises this screen's
' own Fechou_Tela from that animation's callback, so the owner reacts through the event.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes

Public Class Tela_Link_Conta_Caderno

    Private _Controlador As New Classe_Link_Conta_Caderno

    Dim _Ordem As Int32

#Region " Gera Tela "
    Public Event Fechou_Tela()

    ''' <summary>
    ''' Only stores the order and the button flag; the record is searched later, in Tela_Carregada,
    ''' so the controller holds no row before Loaded fires.
    ''' </summary>
    Public Sub New(Ordem As Int32, Optional Habilita_Botoes As Boolean = True)

        Me.InitializeComponent()

        _Ordem = Ordem

        _Controlador.Habilita_Botoes = Habilita_Botoes

    End Sub

    Private Sub Tela_Carregada() Handles Me.Loaded

        ' The search runs before DataContext is assigned, so the bindings first read the
        ' controller after the row for _Ordem has been sought.
        _Controlador.Acha1(Function(F) F.Ordem = _Ordem)

        Me.DataContext = _Controlador

    End Sub

    Private WithEvents _Tela_Cliente As Tela_Link_Cliente

    Private Sub B_Cliente_Click(sender As Object, e As RoutedEventArgs) Handles B_Nome_Cliente.Click

        ' A zero order is treated as no linked client, so the button does nothing.
        If _Controlador.Linha.Ordem_Cli_For = 0 Then Exit Sub

        _Tela_Cliente = New Tela_Link_Cliente(_Controlador.Linha.Ordem_Cli_For)

        Modulo_Animacoes.Exibir_Tela(_Tela_Cliente, Tela_Raiz, Tela_Em_Si, , , , , , , , _Tela_Cliente.B_Voltar)

    End Sub

    Private WithEvents _Tela_Filial As Tela_Link_Filial

    Private Sub B_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Nome_Filial.Click
        If _Controlador.Linha.Ordem_Filial = 0 Then Exit Sub


        _Tela_Filial = New Tela_Link_Filial(_Controlador.Linha.Ordem_Filial)

        Modulo_Animacoes.Exibir_Tela(_Tela_Filial, Tela_Raiz, Tela_Em_Si, , , , , , , , _Tela_Filial.B_Voltar)

    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        ' The close event is raised from the animation callback, so listeners hear it when the
        ' hide animation calls back rather than on the click itself.
        Dim Sub_Fechar_Tela As New Animacoes.Opacidade_CallBack(Sub() RaiseEvent Fechou_Tela())

        Modulo_Animacoes.Ocultar_Tela(Me, , , , Sub_Fechar_Tela)

    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset in Case Else, so only Escape stops routing; Escape is
        ' still swallowed while B_Voltar is disabled.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click(Nothing, Nothing)
            Case Else ' Se não foi as chaves que tratam, deixa para quem chamou
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Closing either nested screen puts keyboard focus back on this screen's B_Voltar.
    ''' </summary>
    Private Sub Sub_Tela_Fechou() Handles _Tela_Cliente.Fechou_Tela, _Tela_Filial.Fechou_Tela

        B_Voltar.Focus()

    End Sub
#End Region


End Class
