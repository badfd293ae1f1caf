' A WPF screen shows one financial account record, found by a filter the constructor picks, and
' lets the user open linked client, branch, salesperson and other account records. The constructor
' builds a lambda over View_Financeiro_Contas_Detalhes from its flags. The Loaded handler then
' passes that lambda to the controller's Acha1, which fills the data the XAML binds to. Buttons
' and list selections open nested link screens over Tela_Em_Si through
' Modulo_Animacoes.Exibir_Tela, and each one's Fechou_Tela returns focus to B_Voltar. This screen
' raises its own Fechou_Tela after its hide animation, so a parent screen can react the same way.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports System.Data.Entity
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Controls

Partial Public Class Tela_Link_Financeiro_Contas

    ''' <summary>
    ''' Holds the loaded record (Linha) and is also the DataContext, so all bindings read from it.
    ''' </summary>
    Private _Controlador As Classe_Link_Financeiro_Contas
    Private _Ordem As Integer

    Private WithEvents _Tela_Cliente As Tela_Link_Cliente
    Private WithEvents _Tela_Filial As Tela_Link_Filial
    Private WithEvents _Tela_Funcionario As Tela_Link_Funcionario

    ''' <summary>
    ''' Same type as this screen, so links can nest to any depth; one field is reused, and
    ''' WithEvents follows only the most recently opened instance.
    ''' </summary>
    Private WithEvents _Tela_Link As Tela_Link_Financeiro_Contas
    ''' <summary>
    ''' Built once in the constructor and kept, so the lookup in Carregar_Conta needs no other
    ''' state.
    ''' </summary>
    Private _Pesquisa As Expressions.Expression(Of Func(Of View_Financeiro_Contas_Detalhes, Boolean))

    Public Event Fechou_Tela()

    Public Sub New(Ordem As Integer,
                   Optional Habilita_Botoes As Boolean = True,
                   Optional Utilizando_Ordem_Lancto_Bancario As Boolean = False,
                   Optional Utiliza_Renegociado_Agrupado As Boolean = False,
                   Optional Buscar_Ordem_Pai As Boolean = False)

        _Controlador = New Classe_Link_Financeiro_Contas

        InitializeComponent()

        ' The flags are checked in order: with both of the first two set, the filter uses
        ' Ordem_Lancamento_Bancario and the renegotiation flag is ignored.
        If Utilizando_Ordem_Lancto_Bancario Then
            _Pesquisa = Function(F) F.Ordem_Lancamento_Bancario = Ordem
        ElseIf Utiliza_Renegociado_Agrupado Then
            _Pesquisa = Function(F) F.Ordem_Renegociado_Agrupado = Ordem
        Else
            If Buscar_Ordem_Pai Then

                Dim Ordem_Pai = 0

                Using ctx As S9DbContext = Util.ContextoFactory.Conectar()

                    ' AsNoTracking gives a read-only lookup; when no row matches, FirstOrDefault
                    ' yields the default and CInt gives 0, so the filter becomes Ordem = 0.
                    Ordem_Pai = CInt(ctx.Set(Of Financeiro_Contas).AsNoTracking _
                        .Where(Function(Financeiro) Financeiro.Ordem = Ordem) _
                        .Select(Function(Financeiro) Financeiro.Ordem_Pai).FirstOrDefault)

                End Using

                ' The lambda captures the local Ordem_Pai, not the Ordem argument.
                _Pesquisa = Function(F) F.Ordem = Ordem_Pai
            Else
                _Pesquisa = Function(F) F.Ordem = Ordem
            End If
        End If

        _Ordem = Ordem

        _Controlador.Habilita_Botoes = Habilita_Botoes

        ' Set after InitializeComponent so the bindings resolve against the controller.
        Me.DataContext = _Controlador

    End Sub

    Private Sub Tela_Carregada() Handles Me.Loaded

        ' Focus inside the control lets key presses route to Tela_KeyDown.
        Borda_Foco.Focus()

        Carregar_Conta()

    End Sub

    ''' <summary>Reads the account the link points at (by the filter the constructor built) into the controller.</summary>
    Private Sub Carregar_Conta()
        _Controlador.Acha1(_Pesquisa)
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        ' Fechou_Tela is raised from the callback, so listeners run after the hide animation is
        ' started.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; every key except Escape is released again so normal input keeps
        ' routing.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click(Nothing, Nothing)
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub B_Cliente_Click(sender As Object, e As RoutedEventArgs) Handles B_Nome_Cliente.Click

        ' An order of 0 means no linked client, so no screen opens; the branch and salesperson
        ' buttons use the same guard.
        If _Controlador.Linha.Ordem_Cli_For = 0 Then Exit Sub

        _Tela_Cliente = New Tela_Link_Cliente(_Controlador.Linha.Ordem_Cli_For, True)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Cliente, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub B_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Nome_Filial.Click

        If _Controlador.Linha.Ordem_Filial = 0 Then Exit Sub

        _Tela_Filial = New Tela_Link_Filial(_Controlador.Linha.Ordem_Filial, True)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Filial, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub B_Nome_Vendedor_1_Click(sender As Object, e As RoutedEventArgs) Handles B_Nome_Vendedor_1.Click

        If _Controlador.Linha.Ordem_Vendedor1 = 0 Then Exit Sub

        _Tela_Funcionario = New Tela_Link_Funcionario(_Controlador.Linha.Ordem_Vendedor1, True)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Funcionario, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub B_Nome_Vendedor_2_Click(sender As Object, e As RoutedEventArgs) Handles B_Nome_Vendedor_2.Click

        If _Controlador.Linha.Ordem_Vendedor2 = 0 Then Exit Sub

        _Tela_Funcionario = New Tela_Link_Funcionario(_Controlador.Linha.Ordem_Vendedor2, True)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Funcionario, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' One handler serves all nested screens; closing any of them puts focus back on B_Voltar so
    ''' Escape still works.
    ''' </summary>
    Private Sub Sub_Tela_Fechou() Handles _Tela_Cliente.Fechou_Tela,
                                          _Tela_Filial.Fechou_Tela,
                                          _Tela_Funcionario.Fechou_Tela,
                                          _Tela_Link.Fechou_Tela

        B_Voltar.Focus()

    End Sub

    Private Sub Lista_Destino_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Lista_Destino.SelectionChanged

        ' Clearing the selection in the callback below fires this event again with no item; this
        ' guard skips that case.
        If Lista_Destino.SelectedItem Is Nothing Then Exit Sub

        Dim LinkParaFinanceiro = CType(e.AddedItems(0), View_Financeiro_Contas_Detalhes)

        ' Opens a nested account screen with the default filter (Ordem equals the chosen row's
        ' Ordem).
        _Tela_Link = New Tela_Link_Financeiro_Contas(LinkParaFinanceiro.Ordem, True, False, False, False)

        _Tela_Link.Borda_Externa.Style = CType(Me.Resources("Estilo_Borda_Externa_Config_Financeiro"), Style)
        _Tela_Link.Margin = New Thickness(10, 0, 0, 0)

        ' The callback clears the selection, so choosing the same row again raises
        ' SelectionChanged again.
        Modulo_Animacoes.Exibir_Tela(_Tela_Link, Tela_Raiz, Tela_Em_Si, True, 300, 0, True,
                            Sub() Lista_Destino.SelectedItem = Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Mirrors Lista_Destino_SelectionChanged for the origin list.
    ''' </summary>
    Private Sub Lista_Origem_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Lista_Origem.SelectionChanged

        If Lista_Origem.SelectedItem Is Nothing Then Exit Sub

        Dim LinkParaFinanceiro = CType(e.AddedItems(0), View_Financeiro_Contas_Detalhes)

        _Tela_Link = New Tela_Link_Financeiro_Contas(LinkParaFinanceiro.Ordem, True, False, False, False)

        _Tela_Link.Borda_Externa.Style = CType(Me.Resources("Estilo_Borda_Externa_Config_Financeiro"), Style)
        _Tela_Link.Margin = New Thickness(10, 0, 0, 0)

        Modulo_Animacoes.Exibir_Tela(_Tela_Link, Tela_Raiz, Tela_Em_Si, True, 300, 0, True,
                            Sub() Lista_Origem.SelectedItem = Nothing, Nothing, True, Nothing)

    End Sub

End Class
