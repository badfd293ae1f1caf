' Supports the outgoing-operations section of the client/supplier screen. The lookup buttons open
' search popups through the parent screen's controller, and the first load fills the price-table
' list. A button shows credit used against credit still available. Every handler goes through
' Tela_Pai, so it must be set first. Guarda_Dados_Persistentes saves the codes of pinned
' operations, and Retorna_Dados_Persistentes later writes them back as key values, so the save
' must come first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes
Public Class UC_Cli_For_Saidas
    Dim _G_Operacao_Saida As Integer ' Guarda o valor entre passagens de linhas
    Dim _G_Operacao_Entrada As Integer ' Guarda o valor entre passagens de linhas

    Dim _Tela_Pai As Tela_Cli_For
    Public Property Tela_Pai() As Tela_Cli_For
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Cli_For)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub Busca_Operacao_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Operacao.Clicou_Lupa
        Tela_Pai.Controlador_Cli_For.Detalhe_Op_Saida.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Operações de Saída - Busca", Busca_Operacao, Nothing, CType(Busca_Operacao, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub UC_Cli_For_Saidas_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Static keeps the flag per instance across calls, so the list is filled only on the first
        ' Loaded even if the event fires again.
        Static DadosCarregados As Boolean
        If Not DadosCarregados Then
            DadosCarregados = True

            Tab_Preco_Obrig.ItemsSource = Funcoes.Dados.Retorna_Tabelas_Preco(True, True, False, True, S9_Ambiente.Enumerador.Local_Tabela_Preco.Todos, False)

        End If
    End Sub

    Private Sub Busca_Operacao_Entrada_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Operacao_Entrada.Clicou_Lupa
        Tela_Pai.Controlador_Cli_For.Detalhe_Op_Entrada.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Operações de Entrada - Busca", Busca_Operacao_Entrada, Nothing, CType(Busca_Operacao_Entrada, TextBox).Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Keeps the last popup so a later click can tell whether it is still open.
    ''' </summary>
    Dim SI As UC_Cli_For_Saidas_Saldo_Disponivel

    Private Sub Mostra_Credito_Utilizado_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Mostra_Credito_Utilizado.Click
        Dim _Saldo_Utilizado As Decimal = S9_Classes.Classe_Financeiro_Contas_v2.Limite_Credito_Utilizado_Cli_For(Tela_Pai.Controlador_Cli_For.Linha.Ordem)

        ' A new popup opens only if none exists or the last one closed, so repeated clicks do not
        ' stack popups.
        If SI Is Nothing OrElse SI.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            ' Available is limit minus used: limit 1000 and used 300 gives 700, and it goes
            ' negative when usage exceeds the limit.
            SI = New UC_Cli_For_Saidas_Saldo_Disponivel(_Saldo_Utilizado, Tela_Pai.Controlador_Cli_For.Linha.Limite_Credito - _Saldo_Utilizado)
            SI.Mostrar(Me, Mostra_Credito_Utilizado)
        End If

    End Sub


    Public Sub Guarda_Dados_Persistentes()

        ' Val reads only the leading number, so "15abc" gives 15 and empty or non-numeric text
        ' gives 0.
        If Operacao_Padrao_Saida.Pinado Then _G_Operacao_Saida = Val(CType(Busca_Operacao, TextBox).Text)

        If Operacao_Padrao_Entrada.Pinado Then _G_Operacao_Entrada = Val(CType(Busca_Operacao_Entrada, TextBox).Text)

    End Sub

    Public Sub Retorna_Dados_Persistentes()

        ' Unpinned operations keep their current key.
        If Operacao_Padrao_Saida.Pinado Then Tela_Pai.Controlador_Cli_For.Detalhe_Op_Saida.Valor_Chave = Val(_G_Operacao_Saida)

        If Operacao_Padrao_Entrada.Pinado Then Tela_Pai.Controlador_Cli_For.Detalhe_Op_Entrada.Valor_Chave = Val(_G_Operacao_Entrada)

    End Sub

End Class
