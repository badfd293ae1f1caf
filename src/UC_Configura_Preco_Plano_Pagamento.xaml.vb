' Provides a WPF control for editing the installments of a payment plan in a price configuration,
' passing all data work to the parent screen's division-table controller
' (Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao). Including an installment adds it
' and then starts a fresh entry row tied to the parent line's Ordem. Validation exceptions are
' mapped back to the offending field, which gets the error text and receives focus when the dialog
' closes. Removing and editing act on the grid selection, and removal runs only after a
' confirmation dialog. Tela_Pai must be set before any handler runs, since every handler reaches
' the controller, dialogs and the Gravar button through it.
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Excecao
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_Configura_Preco_Plano_Pagamento

#Region "Variaveis"
    ''' <summary>
    ''' Must be assigned by the parent screen before user events fire; no handler here checks it for
    ''' Nothing.
    ''' </summary>
    Public Property Tela_Pai As Tela_Configura_Preco
    Dim WithEvents _Dialogo_Apagar As Dialogo
    Dim _Espera_Circular As Espera_Circular

#End Region

#Region "Eventos"

    Private Sub B_Ajuda_Plano_Pagamento_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Plano_Pagamento.MouseUp
        ' A new popup is created only when none exists or the previous one is closed, so repeated
        ' clicks don't stack popups over the button.
        If _planHelpPopup Is Nothing OrElse _planHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechada Then
            _planHelpPopup = New Ajuda_Plano_Pagamento_Precos
            _planHelpPopup.Mostrar(Me, B_Ajuda_Plano_Pagamento)
        End If
    End Sub
    Dim _planHelpPopup As Ajuda_Plano_Pagamento_Precos

    ''' <summary>
    ''' Follows the same rule as the plan help button: a new popup is created only if none exists or
    ''' the last one is closed.
    ''' </summary>
    Private Sub B_Ajuda_Primeira_Parc_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Primeira_Parc.MouseUp
        If _firstInstallmentHelpPopup Is Nothing OrElse _firstInstallmentHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechada Then
            _firstInstallmentHelpPopup = New Ajuda_Primeira_Parc_Precos
            _firstInstallmentHelpPopup.Mostrar(Me, B_Ajuda_Primeira_Parc)
        End If

    End Sub
    Dim _firstInstallmentHelpPopup As Ajuda_Primeira_Parc_Precos

    Private Sub B_Incluir_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Incluir.Click
        ' Stays Nothing when an exception's field name matches no case below, so the dialog is
        ' then shown with no control to return focus to.
        Dim Controle As Control

        ' Copies the parent line's Ordem into the division row before Adiciona_Parcela, so the new
        ' installment belongs to the configuration line being edited.
        Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Linha.Ordem_Configuracao_Tabela = Tela_Pai.Controlador.Linha.Ordem
        Try
            ' Adiciona Parcelas
            Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Adiciona_Parcela()

            ' Adding an installment leaves unsaved changes, so Gravar is turned on here if it was
            ' off.
            If Tela_Pai.B_Gravar.IsEnabled = False Then Tela_Pai.B_Gravar.IsEnabled = True

            'Cria uma nova linha para cadastrar percentuais e agentes
            Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Nova_Linha(Tela_Pai.Controlador.Linha.Ordem)

            'Seta focus em Parcela, pois agora não funciona mais no Initialize controle vindo da CA
            Parcela.Focus()

        Catch ex As Excecoes.Validacao.Campo_Incorreto
            ' Each validation catch writes the message onto the matching field and passes that
            ' field to the dialog, so focus goes back there after the warning.
            If ex.Nome_Campo = "Percentual" Then
                Controle = Perc_Total
                Perc_Total.Mensagem_Erro = ex.Message
            End If
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, , , , , , , Controle)
        Catch ex As Excecoes.Validacao.Valor_Fora_Limites
            If ex.Campo = "Percentual" Then
                Controle = Perc_Total
                Perc_Total.Mensagem_Erro = ex.Message
            End If
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, , , , , , , Controle)
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Field names map to controls that don't share their names: "Intervalo" marks Qtde and
            ' "Perc. do Total" marks Perc_Total.
            Select Case ex.Nome_Campo
                Case "Parcela"
                    Controle = Parcela
                    Parcela.Mensagem_Erro = ex.Message
                Case "Tipo de Intervalo"
                    Controle = Tipo_Intervalo
                    Tipo_Intervalo.Mensagem_Erro = ex.Message
                Case "Intervalo"
                    Controle = Qtde
                    Qtde.Mensagem_Erro = ex.Message
                Case "Perc. do Total"
                    Controle = Perc_Total
                    Perc_Total.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, , , , , , , Controle)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, , , , , , , Controle)
        End Try

    End Sub

    Private Sub Tipo_Intervalo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Tipo_Intervalo.SelectionChanged
        ' Reads the interval type from the controller's row rather than from the combo box. "V"
        ' disables Qtde and sets it to 0. A missing row or a blank type leaves Qtde enabled.
        If Not Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Linha Is Nothing AndAlso Not String.IsNullOrWhiteSpace(Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Linha.Tipo_Intervalo) Then
            If Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Linha.Tipo_Intervalo <> "V" Then
                Qtde.IsEnabled = True
            Else
                Qtde.IsEnabled = False
                Qtde.Valor = 0
            End If
        Else
            Qtde.IsEnabled = True
        End If
    End Sub

    Private Sub PART_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Remover.Click

        ' Removal needs at least one selected row; the warning sends focus back to the remove
        ' button.
        If DataGrid_Lista.SelectedItems.Count = 0 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _
                                                      "Selecione ao menos uma parcela para remover.", , , , , , , PART_Remover)

            Exit Sub

        End If

        Dim _d As Dialogo
        Dim _Lista_Parcelas As List(Of View_Configuracoes_Tabelas_Divisao)

        'Força a carga do dirty checker
        Tela_Pai._DChecker.Forcar_Carregar(True)

        ' The selection is copied now, so the confirmation handler removes the rows that were
        ' selected when the dialog opened.
        _Lista_Parcelas = _
            (From _l As View_Configuracoes_Tabelas_Divisao _
             In DataGrid_Lista.SelectedItems _
             Select _l).ToList

        ' "Não" is the default answer, so confirming a removal takes an explicit choice of "Sim".
        _d = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção",
                         "Deseja realmente remover a(s) parcela(s) selecionada(s)?",
                         {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                         , "Não", , , Parcela, False)

        ' Removal happens only inside the completion handler. Retorno_Foco is set after the
        ' removal, so focus goes to Remover if rows are left and to Gravar if the list is now
        ' empty.
        AddHandler _d.Dialogo_Concluido, _
            Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)
                If d.Botao_Selecionado = "Sim" Then

                    'Marca os registros selecionados como eliminados
                    Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Remove_Plano_Pagamento(_Lista_Parcelas)

                    'Limpa os erros
                    Funcoes.Limpa_Mensagens_Erro(Me)

                    'Após remoção, se a lista tem registro, agenda o focus no botão remover,
                    'senão agenda o focus no botão Gravar
                    If Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Lista_Tem_Registros Then
                        d.Retorno_Foco = Me.PART_Remover
                    Else
                        d.Retorno_Foco = Me.Tela_Pai.B_Gravar
                    End If
                End If
            End Sub


    End Sub

    Private Sub PART_Editar_Click(sender As Object, e As RoutedEventArgs) Handles PART_Editar.Click
        ' Editing requires exactly one selected row: no selection and multiple selections each get
        ' their own warning.
        If DataGrid_Lista.SelectedItems.Count = 0 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _
                                                      "Selecione uma parcela para editar.", , , , , , , PART_Editar)

            Exit Sub
        ElseIf DataGrid_Lista.SelectedItems.Count > 1 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _
                                                      "Selecione apenas uma parcela para editar.", , , , , , , PART_Editar)

            Exit Sub

        End If

        ' Clears the equal-installments box before loading the row. Unchecking raises no Checked
        ' event, so this does not open the equal-installments entry.
        Check_Parc_Iguais.IsChecked = False

        Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Prepara_Linha_Edicao(
            DataGrid_Lista.SelectedItem)

    End Sub

    Private Sub DataGrid_Lista_Sorting(ByVal sender As Object,
         ByVal e As System.Windows.Controls.DataGridSortingEventArgs) Handles DataGrid_Lista.Sorting
        ' Setting Handled cancels the grid's built-in column sorting, so rows keep the order the
        ' controller supplies.
        e.Handled = True
    End Sub

    ''' <summary>Checking "Parcelas Iguais" opens the equal installments entry over the price table screen.</summary>
    Private Sub Check_Parc_Iguais_Checked(sender As Object, e As RoutedEventArgs) Handles Check_Parc_Iguais.Checked
        Tela_Pai.Abrir_Parcelas_Iguais()
    End Sub

    Private Sub B_Incluir_Autom_Click(sender As Object, e As RoutedEventArgs) Handles B_Incluir_Autom.Click
        ' Adding equal installments is delegated through Async_Gravar_Click, which hands this
        ' control's Dispatcher to the controller.
        Async_Gravar_Click()
    End Sub

    Private Sub Tipo_Intervalo_Primeira_SelectionChanged() Handles Tipo_Intervalo_Primeira.SelectionChanged
        ' A cleared selection (Nothing) leaves the interval controls as they are.
        If Tipo_Intervalo_Primeira.SelectedValue IsNot Nothing Then
            Select Case Tipo_Intervalo_Primeira.SelectedValue
                ' "V" zeroes and locks the first installment's interval and lets the user choose
                ' the type for the other installments. Any other type is copied to
                ' Tipo_Intervalo_Demais and locked there, so all installments share it.
                Case "V"
                    Me.Primeira_Parc_Intevalo.IsEnabled = False
                    Me.Primeira_Parc_Intevalo.Valor = 0
                    Me.Tipo_Intervalo_Demais.IsEnabled = True
                Case Else
                    Me.Primeira_Parc_Intevalo.IsEnabled = True
                    Me.Tipo_Intervalo_Demais.SelectedValue = Me.Tipo_Intervalo_Primeira.SelectedValue
                    Me.Tipo_Intervalo_Demais.IsEnabled = False
            End Select
        End If
    End Sub

    Private Sub Parcela_LostFocus(sender As Object, e As RoutedEventArgs) Handles Parcela.LostFocus
        ' 0 means no installment number has been entered, so the duplicate check is skipped.
        If Parcela.Valor = 0 Then Exit Sub

        Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Verifica_Parcela_Existente(Parcela.Valor)
    End Sub

    Private Async Sub Async_Gravar_Click()
        ' Passes this control's Dispatcher so the controller has the UI dispatcher when it adds
        ' the equal installments.
        Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao.Adiciona_Parcelas_Iguais(Me.Dispatcher)
    End Sub

#End Region
End Class
