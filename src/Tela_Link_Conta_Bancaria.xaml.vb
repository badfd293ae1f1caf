' Shows one bank transaction record through Classe_Link_Lancamentos_Bancarios. The constructor
' turns the incoming number into a transaction order, either directly or through one of four
' controller lookups. Loaded then queries that order and binds the controller. From the shown row,
' one button opens the linked financial account screen and another opens the bank account data
' screen, each nested inside Tela_Raiz and Tela_Em_Si. When the financial screen closes, focus
' comes back here.
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Windows.Controls
Imports S9_Funcoes

Public Class Tela_Link_Conta_Bancaria

    Dim _Controlador As New Classe_Link_Lancamentos_Bancarios
    Private _Ordem As Integer

    WithEvents _Tela_Financeiro As Tela_Link_Financeiro_Contas

#Region "Fechou Tela"
    Public Event Fechou_Tela()
#End Region

    Public Sub New(ByVal Ordem As Integer, Optional ByVal Habilita_Botoes As Boolean = True, Optional ByVal Utilizando_Financeiro_Contas As Boolean = False, Optional ByVal Utiliza_Financeiro_Renegociado_Agrupado As Boolean = False, Optional ByVal Utiliza_Financeiro_Ordem_Pai As Boolean = False, Optional ByVal Utiliza_Financeiro_Relacao As Boolean = False)
        InitializeComponent()

        ' Flags are tested in order and only the first true one counts. If both
        ' Utilizando_Financeiro_Contas and Utiliza_Financeiro_Relacao are true, only the
        ' financeiro contas lookup runs. If none is true, Ordem is taken as the transaction order.
        If Utilizando_Financeiro_Contas Then
            _Ordem = _Controlador.Retorna_Ordem_Lancamento_Pelo_Financeiro(Ordem)
        ElseIf Utiliza_Financeiro_Renegociado_Agrupado Then
            _Ordem = _Controlador.Retorna_Ordem_Lancamento_Pelo_Financeiro_Renegociado_Agrupado(Ordem)
        ElseIf Utiliza_Financeiro_Ordem_Pai Then
            _Ordem = _Controlador.Retorna_Ordem_Lancamento_Pelo_Financeiro_Ordem_Pai(Ordem)
        ElseIf Utiliza_Financeiro_Relacao Then
            _Ordem = _Controlador.Retorna_Ordem_Lancamento_Pelo_Financeiro_Relacao(Ordem)
        Else
            _Ordem = Ordem
        End If

        _Controlador.Habilita_Botoes = Habilita_Botoes
    End Sub

    Private Sub Tela_Carregada() Handles Me.Loaded

        ' The predicate reads _Ordem, which the constructor resolved, to pick the single
        ' transaction to show.
        _Controlador.Acha1(Function(F) F.Ordem = _Ordem, Nothing, True)

        Me.DataContext = _Controlador

    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Handled starts as true and is reset for every other key, so Escape alone is consumed.
        e.Handled = True

        Select Case e.Key

            Case Windows.Input.Key.Escape 'Se apertar ESC..

                If B_Voltar.IsEnabled Then B_Voltar_Click(Nothing, Nothing)

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub B_Gerou_Conta_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Gerou_Conta.Click

        ' Uses the currently loaded row. When no financial record matches, the result is not above
        ' zero and nothing opens.
        Dim Ordem_Financeiro = _Controlador.Retorna_Ordem_Financeiro_Pelo_Lancamento(_Controlador.Linha.Ordem)

        If Ordem_Financeiro > 0 Then

            ' Kept in a WithEvents field so its Fechou_Tela reaches Sub_Tela_Fechou.
            _Tela_Financeiro = New Tela_Link_Financeiro_Contas(Ordem_Financeiro, True, False, False, False)

            _Tela_Financeiro.Width = CDbl("600")
            _Tela_Financeiro.Height = CDbl("520")

            Modulo_Animacoes.Exibir_Tela(_Tela_Financeiro, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, _Tela_Financeiro.B_Voltar)

        End If

    End Sub

    Private Sub Sub_Tela_Fechou() Handles _Tela_Financeiro.Fechou_Tela
        ' Focus returns to this screen's Voltar button so ESC works here again.
        B_Voltar.Focus()
    End Sub

    Private Sub B_Link_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Link.Click

        Dim Tela_Dados_Conta_Bancaria As Tela_Link_Dados_Conta_Bancaria

        ' Held only in a local variable, so this screen does not handle its Fechou_Tela.
        Tela_Dados_Conta_Bancaria = New Tela_Link_Dados_Conta_Bancaria(_Controlador.Linha.Ordem_Conta_Bancaria)
        Modulo_Animacoes.Exibir_Tela(Tela_Dados_Conta_Bancaria, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

End Class
