' Lists sales exit movements for a date range and opens a screen for entering shipping data on one
' of them. A search, started by the button or F11, first validates the form, then queries the
' movements over a connection and binds the result to the grid. Selecting rows enables the launch
' button, which passes this control and the chosen movement to a details control shown through the
' animation helper. The grid can also be printed. Tela_Pai must be set before dialogs or the
' details screen are shown, because both read its Tela_Raiz and Tela_Em_Si.
Imports System.Text.RegularExpressions.Regex
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Funcoes.Modulo_Conversoes
Imports S9_Funcoes
Imports S9_Recursos

Public Class UC_Envio_Avulso_Saidas_Vendas
    Public Property Tela_Pai As Tela_Envio_Avulson

#Region " Buscar Saidas"

    ''' <summary>
    ''' Validation failures stop the search before any connection is opened.
    ''' </summary>
    Public Async Sub Buscar_Saidas()

        '0. Declara Variável:
        Dim Msg_Erro = ""

        '1. Valida o Formulário:
        If Not Validar_Formulario(Msg_Erro, Grid_Conteudo) Then

            '1.1. Prepara Foco Antes de Sair:
            Dim Ctrl_Foco = Retornar_Proximo_Controle_Invalido(Grid_Conteudo)

            ' The focus change or dialog is queued on the dispatcher so it runs after the current
            ' handler returns; Ctrl_Foco is computed beforehand so the dialog can return focus to
            ' the first invalid control.
            Me.Dispatcher.InvokeAsync(Sub()
                                          If String.IsNullOrEmpty(Msg_Erro) Then
                                              B_Buscar.Focus()
                                          Else
                                              '1.2. Mostra Mensagem:
                                              Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Msg_Erro, , , False, , , , Ctrl_Foco)
                                          End If
                                      End Sub)

            '1.2. Sai da Procedure:
            Exit Sub

        End If

        ' The Using block disposes the connection even if the query throws.
        Using Conexao As New S9_BD_Dados.Conexao
            ' '1. Busca Movimento Selecionado (a date box left blank searches today)
            Dim Lista_Movimento = DAO_Movimentos.Buscar_Movimentos_V2(TM_Saida_Venda.TM_Saida_Venda, False,
                                                                      If(Data_Inicio.ObterValorData, Today), If(Data_Fim.ObterValorData, Today), , , True, , , Conexao)

            ' '2. Define Itemssource
            DataGrid_Saidas.ItemsSource = Lista_Movimento
        End Using

    End Sub

    Private Sub B_Buscar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Buscar.Click

        Buscar_Saidas()

    End Sub
#End Region

#Region " Imprimir Grid"

    Private Sub B_Exportar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Exportar.Click

        [DataGrid_Saidas].Imprimir("Verifica / Informa Dados de Envio das Vendas")

    End Sub

    Private Sub DataGrid_Saidas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles [DataGrid_Saidas].SelectionChanged

        ' Kept in step with the grid so the launch button can be used only while a row is
        ' selected.
        B_Lancar_Dados.IsEnabled = DataGrid_Saidas.SelectedItems.Count > 0
    End Sub

#End Region

#Region " Atalho Teclado "

    Private Sub UC_Envio_Avulso_Saidas_Vendas_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset for every key except F11, so other keys keep routing
        ' normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F11
                Buscar_Saidas()

            Case Else
                e.Handled = False

        End Select
    End Sub

#End Region

#Region " B_Lancar_Dados - Click"

    Private Sub B_Lancar_Dados_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Lancar_Dados.Click

        If DataGrid_Saidas.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos uma saída para lançar os dados de envio.",
                , , False, , , , B_Lancar_Dados)
            Exit Sub
        End If

        ' SelectedItem is the first selected row, so only one movement is opened even when several
        ' are selected; DirectCast throws if the row is not a Movimento_Envio_Avulso.
        Dim _Movimento_Envio_Avulso = DirectCast(DataGrid_Saidas.SelectedItem, S9_Classes.Movimento_Envio_Avulso)

        Dim _denv = New UC_Envio_Avulso_Saidas_Vendas_Dados_Envio(Me, _Movimento_Envio_Avulso)

        Modulo_Animacoes.Exibir_Tela(_denv, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True)


    End Sub


#End Region

End Class
