' A WPF user control for the budget and deposit section of a service order maintenance screen,
' doing all of its work through the parent screen's controller. Budget edits are gated by the
' PODE_ALTERAR_INFORMACOES_ORCAMENTO permission: typed text is swallowed, checkbox changes are
' cancelled and value transfer is refused, each with a warning dialog. The deposit button opens a
' credit entry screen only for an order that is already saved and has no credit linked. When that
' screen unloads, the credit's Ordem is stored on the order row and the row is saved.
Imports S9_Utilitarios_Dados
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRioControls

Public Class UC_Movimento_Ordem_Servico_Manutencao_Orcamento_Sinal

    ''' <summary>
    ''' Set by the parent screen; every handler dereferences it without a null check, so it must be
    ''' assigned before any event can fire.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao

    Private Sub B_Sinal_Click(sender As Object, e As RoutedEventArgs) Handles B_Sinal.Click

        ' An Ordem of zero means the order row was never written; a nonzero Ordem_Credito_Cli_For
        ' means a credit is already linked, so an order gets at most one deposit.
        If Tela_Pai.Controlador.Linha.Ordem = 0 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_si_geral, "Atenção", "É necessário gravar uma OS antes.",, , , , ,, B_Sinal,,, TextAlignment.Center, False, True)

        ElseIf Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem_Credito_Cli_For <> 0 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_si_geral, "Atenção", "Já foi lançado um sinal para esta O.S.",, , , , ,, B_Sinal,,, TextAlignment.Center, False, True)

        Else

            Inicializar_Tela_Lancamento_Credito_Cliente_Empresa()

        End If

    End Sub

    Private Sub B_Valor_Total_Orcamento_Click(sender As Object, e As RoutedEventArgs) Handles B_Valor_Total_Orcamento.Click

        If Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_INFORMACOES_ORCAMENTO = False Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar as informações de orçamento.",,,,,,, B_Valor_Total_Orcamento)

        Else

            Tela_Pai.Controlador.Transferir_Valor_Para_Orcamento()

        End If

    End Sub

    Private Sub Campos_Orcamento_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Orcamento_Obs3.PreviewTextInput, Orcamento_Obs2.PreviewTextInput, Orcamento_Obs1.PreviewTextInput, Orcamento_Aprovado_Por.PreviewTextInput

        ' Input whose OriginalSource is a ContentPresenter passes even without permission; from
        ' any other source, marking the event handled stops the character from reaching the field.
        If Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_INFORMACOES_ORCAMENTO = False And e.OriginalSource.ToString <> "System.Windows.Controls.ContentPresenter" Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar as informações de orçamento.",,,,,,, e.OriginalSource)
            e.Handled = True

        End If

    End Sub

    Private Sub B_Informar_Entrega_Click(sender As Object, e As RoutedEventArgs) Handles B_Informar_Entrega.Click

        Tela_Pai.Insere_Tela_Informar_Entrega_OS()

    End Sub

    Private Sub Cliente_Contactado_Before_Checked(sender As Object, e As Before_Check_UnCheckedEventArgs) Handles Cliente_Contactado.Before_UnChecked, Cliente_Contactado.Before_Checked

        If Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_INFORMACOES_ORCAMENTO = False Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar as informações de orçamento.",,,,,,, Cliente_Contactado)

            ' Cancelar keeps the checkbox in its previous state, for both checking and unchecking.
            e.Cancelar = True

        End If

    End Sub

    Private Sub Orcamento_Aprovado_Before_Checked(sender As Object, e As Before_Check_UnCheckedEventArgs) Handles Orcamento_Aprovado.Before_UnChecked, Orcamento_Aprovado.Before_Checked

        If Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_INFORMACOES_ORCAMENTO = False Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar as informações de orçamento.",,,,,,, Orcamento_Aprovado)

            e.Cancelar = True

        End If

    End Sub

#Region "Crédito Cliente Empresa"

    Private Sub Inicializar_Tela_Lancamento_Credito_Cliente_Empresa()

        '-Exibe a tela para inserção, exclusão ou alteração dos créditos de clientes.

        Dim _Tela As New Tela_Lanc_Credito_Ordem_Servico(B_Sinal)

        ' Runs whenever the credit screen unloads, so the order is linked and saved only when the
        ' credit row ended with a nonzero Ordem.
        AddHandler _Tela.Unloaded, Sub()

                                       If _Tela.Controlador.Linha.Ordem <> 0 Then

                                           Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem_Credito_Cli_For = _Tela.Controlador.Linha.Ordem
                                           Tela_Pai.Controlador.Gravar_Linha()

                                       End If

                                       ' Focus goes to the parent's save button when it is
                                       ' enabled, otherwise back to the deposit button.
                                       If Tela_Pai.B_Gravar.IsEnabled = True Then

                                           Tela_Pai.B_Gravar.Focus()

                                       Else

                                           B_Sinal.Focus()

                                       End If

                                   End Sub

        ' Searches are switched off while the customer is copied from the order's own customer,
        ' then switched back on. Valor_Salvar gets the customer's Ordem, while the key and detail
        ' get its Codigo and Nome.
        _Tela.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True

        _Tela.Controlador.Detalhe_Cli_For.Valor_Salvar = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Ordem

        _Tela.Controlador.Detalhe_Cli_For.Valor_Chave = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Codigo
        _Tela.Controlador.Detalhe_Cli_For.Valor_Detalhe = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Nome

        _Tela.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

        ' The date comes from the database server, and both descriptions carry the order number.
        _Tela.Controlador.Linha.Data = _Tela.Controlador.MSSQL_GetDate
        _Tela.Controlador.Linha.Descricao = "Referente à OS " & Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Numero
        _Tela.Controlador.Linha.Descricao_Destino = "Referente à OS " & Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Numero

        _Tela.Controlador.Acao_Valor_Movimentado = 1
        _Tela.Controlador.Descricao_Ordem_Servico = True
        _Tela.Controlador.Numero_Ordem_Servico = Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Numero
        ' The unload handler is attached before the screen is shown, so its closing is always
        ' caught.
        _Tela.Exibir_Tela_Fora_Menu(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)

    End Sub

#End Region

End Class
