' Handles deleting and un-settling accounts, keyboard shortcuts, the close guard and popup
' callbacks for the payable/receivable entry screen, all working through the shared Controlador,
' which holds the selected row (Linha), its permissions and grouping data. Button handlers
' validate first (security query, permission flag, nonzero row Ordem), then open a Sim/Não Dialogo
' and subscribe its Dialogo_Concluido event to a confirmation handler, so the action runs only
' after the user answers. _DChecker tracks unsaved changes: its DirtyChanged event enables
' B_Gravar, and its confirmations guard closing the screen and F7/F8 row navigation. F7/F8 raise
' _Aguardar_Terminio_Escolha_Conta so that the next KeyUp reloads the chosen row through
' Atualizar_Item.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports Microsoft.Win32
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Mensagens_Padrao
Imports S9_Classes
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Seguranca
Imports S9_Recursos
Imports S9_Utilitarios_Dados

Partial Public Class AccountEntryScreen
    Inherits JaltaRioTela_Acoplavel

    Private Sub B_Apagar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar.Click

        ' The security key is chosen from Controlador.Tipo_RecPag: Pagar maps to
        ' "Lancamento_Contas_Pagar" and every other value to the receivable key. When the query
        ' returns False, the handler does nothing more.
        If (Consultar_Seguranca(
                Usuario_Atual.Instancia.Ordem,
                If(Controlador.Tipo_RecPag = Enumerador.Financeiro.Pagar_Receber.Pagar, "Lancamento_Contas_Pagar", "Lancamento_Contas_Receber"),
                Tipo_Funcao.Apagar,
                B_Apagar,
                "", True) _
        ) Then

            ' Checked after the screen-level security query, so a user who passes that query can
            ' still be refused by the employee permission flag.
            If Not Controlador.Permissoes.FIN_LANC_PERM_APAGAR_CONTA Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Esse funcionário não tem permissão para apagar contas.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            ' An Ordem of 0 is treated as no account selected.
            If Controlador.Linha.Ordem = 0 Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione uma conta para apagar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            Dim Frase As String = "Deseja realmente apagar essa conta?"
            ' Cancelled and returned states; a row in any other state gets the extra warning that
            ' deleting an effective account can disturb cash and reports.
            Dim Situacao() As Enumerador.Financeiro.Situacao_Conta = {
                Enumerador.Financeiro.Situacao_Conta.Cancelado,
                Enumerador.Financeiro.Situacao_Conta.Devolvido,
                Enumerador.Financeiro.Situacao_Conta.Vencido_Cancelado_Devolvido
            }
            ' Ler_Item turns the row's Situacao string into the enum. Despite its name, Contains
            ' is True when the state is NOT in the list; for example, a Cancelado row gets only
            ' the plain question.
            Dim Contains As Boolean = Not Situacao.Contains(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Situacao_Conta, String)(Controlador.Linha.Situacao, False))
            If Contains Then
                Frase = $"Essa conta está efetivada e poderá causar problemas em caixas e relatórios.{vbCrLf}{vbCrLf}{Frase}"
            End If

            ' The dialog does not block: this handler returns at once, and the deletion itself
            ' happens in OnDeleteConfirmed when the dialog completes.
            Dim Botao_Apagar As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar",
                Frase,
                New String(1) {"Sim", "Não"},
                New String(1) {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                False, "Não", Tamanhos_Dialogo_Modal.PEQUENO,
                Nothing, B_Apagar, False, "", True, False)

            AddHandler Botao_Apagar.Dialogo_Concluido, AddressOf OnDeleteConfirmed
        End If
    End Sub

    Private Sub B_Desefetivar_Click(sender As Object, e As RoutedEventArgs) Handles B_Desefetivar.Click

        If Controlador.Linha.Ordem = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione uma conta para desefetivar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, B_Desefetivar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Botao_Desefetivar As Dialogo
        ' A total above 1 means this account was received together with others, so the warning
        ' says undoing it cascades to the whole group and reverses the received amount. With 1 or
        ' fewer, only the simple question is shown.
        If Controlador.Total_Contas_Agrupadas > 1 Then

            Botao_Desefetivar = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção",
                "Esta conta foi recebida junto com outras contas. Ao desefetiva-la, as outras contas também serão desefetivadas e o valor recebido será estornado. Deseja continuar?",
                 New String(1) {"Sim", "Não"},
                 New String(1) {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                 False, "Não", Tamanhos_Dialogo_Modal.PEQUENO,
                 Nothing, B_Desefetivar, False, "", True, False)
        Else
            Botao_Desefetivar = New Dialogo(Tela_Raiz, Tela_Em_Si, "Desefetivar",
                "Deseja realmente desefetivar essa conta?",
                 New String(1) {"Sim", "Não"},
                 New String(1) {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                 False, "Não", Tamanhos_Dialogo_Modal.PEQUENO,
                 Nothing, B_Desefetivar, False, "", True, False)

        End If


        AddHandler Botao_Desefetivar.Dialogo_Concluido, AddressOf OnUnlockConfirmed
    End Sub
    ''' <summary>
    ''' Runs after the un-settle confirmation. The log entry is written before
    ''' Controlador.Desefetivar, so it is recorded even if that call then throws. On success,
    ''' B_Buscar_Click reruns the search so the grid shows the new state; failures become dialogs
    ''' anchored on B_Desefetivar.
    ''' </summary>
    Private Sub Desefetivar()

        Dim Exibir_Como As Control = B_Desefetivar

        Try
            ' The label switches between Fornecedor and Cliente by _Tela_Enum. The value is
            ' formatted with grouping and two decimals using the current culture's separators.
            Dim Descricao As String =
                "Desefetivou a conta. " &
                "Filial: " & Controlador.Detalhe_Filial.Valor_Chave & ". " &
                "Descrição: " & Controlador.Linha.Descricao & If(_Tela_Enum = Enumerador.Tela_Origem_Logs.Aba_Fornecedores, ". Fornecedor: ", ". Cliente: ") & Controlador.Detalhe_Cli_For.Valor_Chave & ". " &
                "Valor: " & Format(Controlador.Linha.Valor_Base, "###,###,##0.00")

            [Log].Escrever([Enum].Modulo.Financeiro,
                        If(_Tela_Enum = Enumerador.Tela_Origem_Logs.Aba_Fornecedores, [Enum].Telas.Financeiro_Contas_Pagar_Lancamento, [Enum].Telas.Financeiro_Contas_Receber_Lancamento),
                        [Enum].Acao_INTERMEDIARIO.Desefetivar_Conta, Descricao)

            Controlador.Desefetivar()
            B_Buscar_Click()

        Catch ex As Excecoes.Classe_Dados_JaltaRio_LINQ.Linha_Nao_Encontrada
            ' A missing row is reported with the same message as the no-selection guard in
            ' B_Desefetivar_Click.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione uma conta para desefetivar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, Exibir_Como, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, Exibir_Como, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, Exibir_Como, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub Tela_Contas_Pagar_Receber_Lancamento_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        ' The flag is set by F7/F8 navigation, so the newly selected row is loaded once, when the
        ' key is released.
        If _Aguardar_Terminio_Escolha_Conta Then
            _Aguardar_Terminio_Escolha_Conta = False
            Atualizar_Item()
        End If

    End Sub

    Private Sub Tela_Contas_Pagar_Receber_Lancamento_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        ' Any size change collapses the search panel.
        ToggleButton_Busca.IsChecked = False
    End Sub

    Private Sub Tela_Contas_Pagar_Receber_Lancamento_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Handled starts as True, and only Case Else resets it, so every listed key is consumed
        ' even when its action is disabled or exits early.
        e.Handled = True

        Select Case e.Key

            Case Key.F1
                Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                ' B_Gravar is enabled only while _DChecker reports unsaved changes, so F2 saves
                ' nothing on a clean form.
                If B_Gravar.IsEnabled Then B_Gravar.Gravar(False)

            Case Key.F3
                If ToggleButton_Busca.IsEnabled Then
                    ToggleButton_Busca.IsChecked = Not ToggleButton_Busca.IsChecked
                End If

            Case Key.F11
                If B_Buscar.IsEnabled Then B_Buscar_Click()

            Case Key.F5
                If B_Novo.IsEnabled Then B_Novo_Click()

            Case Key.F7
                If Not DataGrid_Resultados.IsEnabled Then Exit Sub
                If (DataGrid_Resultados.HasItems) Then
                    ' Two confirmations must both pass: discarding unsaved form changes, then
                    ' discarding the grid entry. Refusing either leaves the selection unchanged.
                    If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
                        If Not _DChecker.Confirma_Cancelar_Alteracoes(DataGrid_Resultados, Frase_Descartar_Lancamento, False) Then
                            Exit Sub
                        End If

                        _Aguardar_Terminio_Escolha_Conta = True

                        ' Moves to the previous row. With no selection it picks the first row, and
                        ' at index 0 it stays put.
                        If DataGrid_Resultados.SelectedItems.Count = 0 Then
                            DataGrid_Resultados.SelectedIndex = 0

                        ElseIf DataGrid_Resultados.SelectedIndex > 0 Then
                            DataGrid_Resultados.SelectedIndex -= 1
                        End If

                        DataGrid_Resultados.ScrollIntoView(DataGrid_Resultados.SelectedItem)
                    End If
                End If

            Case Key.F8
                If Not DataGrid_Resultados.IsEnabled Then Exit Sub
                If (DataGrid_Resultados.HasItems) Then
                    If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
                        If Not _DChecker.Confirma_Cancelar_Alteracoes(DataGrid_Resultados, Frase_Descartar_Lancamento, False) Then
                            Exit Sub
                        End If
                        _Aguardar_Terminio_Escolha_Conta = True

                        ' Moves to the next row. With no selection it picks the last row; for
                        ' example, with 5 items it stops at index 4.
                        If DataGrid_Resultados.SelectedItems.Count = 0 Then
                            DataGrid_Resultados.SelectedIndex = DataGrid_Resultados.Items.Count - 1

                        ElseIf DataGrid_Resultados.SelectedIndex < DataGrid_Resultados.Items.Count - 1 Then
                            DataGrid_Resultados.SelectedIndex += 1
                        End If

                        DataGrid_Resultados.ScrollIntoView(DataGrid_Resultados.SelectedItem)
                    End If
                End If

            Case Key.Escape
                ' When B_Voltar is visible, Esc goes back (if the button is enabled); otherwise
                ' Esc closes the screen, which passes through Botoes_Controle_Tela_Antes_Fechar.
                If B_Voltar.Visibility = Windows.Visibility.Visible Then
                    If B_Voltar.IsEnabled Then
                        B_Voltar_Click()
                    End If
                Else
                    If Tela_Raiz.IsEnabled Then Botoes_Controle_Tela.Fechar()
                End If

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As Object, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub _UC_Contas_Previstas_Fechou_Tela() Handles _UC_Contas_Previstas.Fechou_Tela

        ' BeginInvoke queues the focus change so it runs after the popup has finished closing.
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf FocusNewButton2), New Object() {})

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Cancels the close when the user declines to discard unsaved changes.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' While the screen is not docked, double-clicks on the control bar are swallowed.
        e.Handled = Not Acoplado
    End Sub

    Private Sub Tratar_Evento_Cartao_Bloqueado()
        ' Runs the message directly on the UI thread. From any other thread it marshals with
        ' Invoke, which waits for the UI thread to run ShowBlockedCardAlert.
        If Application.Current.Dispatcher.CheckAccess() Then
            Mostrar_Mensagem_Cartao_Bloqueado()
        Else
            Application.Current.Dispatcher.Invoke(New Action(AddressOf ShowBlockedCardAlert))
        End If
    End Sub

    Private Async Sub Mostrar_Mensagem_Cartao_Bloqueado()
        ' The dialog is anchored on the cheque-reading popup, so it appears over that popup rather
        ' than over this screen.
        Await Dialogo.ExibirAsync(_UC_Contas_Pagar_Geral_Ler_Cheques, Nothing, "Atenção", "Não é possível baixar essa conta pois o cartão foi bloqueado! Verifique o motivo no nosso site ou envie um email para suporte@empresa.example")
    End Sub

#Region "Logs"

    ''' <summary>
    ''' Writes a low-level Financeiro log entry tied to the current row's Ordem and Descricao and to
    ''' the current branch.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(
             Funcoes_Util_Dados.Modulo_Log.Financeiro,
             Tela_Enum,
             Tipo,
             Funcoes_Util_Dados.Nivel_Log.BAIXA,
             Descricao,
             Controlador.Linha.Ordem,
             0,
             Controlador.Linha.Descricao,
             Filial_Atual.Instancia.Ordem,
             0,
             False)
    End Sub

#End Region

    Private Sub B_Cheques_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Cheques.Click
        ' Each click creates a new popup and assigns it to the field, so the Fechou_Tela handler,
        ' bound through the Handles clause, follows the newest instance.
        _UC_Contas_Pagar_Geral_Ler_Cheques = New UC_Conas_Pagar_Geral_Ler_Cheques

        Exibir_Tela(
                _UC_Contas_Pagar_Geral_Ler_Cheques,
                Tela_Raiz, Tela_Em_Si,
                True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub _UC_Contas_Pagar_Geral_Ler_Cheques_Fechou_Tela() Handles _UC_Contas_Pagar_Geral_Ler_Cheques.Fechou_Tela
        ' Focus is restored through the dispatcher so it runs after the popup's close processing
        ' ends.
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf FocusChecksButton), New Object() {})
    End Sub
End Class
