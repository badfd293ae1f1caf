' WPF user control for the credit-card tab of a cash movement screen. It adds credit card entries,
' marks existing card installments for removal, and picks the branch and cash register for the
' tab. Both action buttons first check a permission on the parent screen's controller and show a
' warning dialog if it is missing; otherwise they open a modal screen. Adding works on a separate
' collection copied back only on a confirmed close, while removal stores the installments chosen
' in a card search into two controller collections that are cleared again if the search closes
' with nothing selected. Every handler reaches the controller through the lazily located parent
' screen.
Imports Xceed.Wpf.DataGrid
Imports S9_Funcoes.Modulo_Mensagens
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports System.Windows
Imports JaltaRio_Funcoes
Public Class UC_Caixa_Movimento_Cartao_Credito_v2

    Private _Tela_Pai As Tela_Caixa_Movimento_v2
    ''' <summary>
    ''' Found by walking up the visual tree from this control; the result is cached only once found,
    ''' so while the control is not inside that screen each access searches again and returns
    ''' Nothing, which is why the click handlers test it first.
    ''' </summary>
    Public ReadOnly Property Tela_Pai() As Tela_Caixa_Movimento_v2
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Caixa_Movimento_v2)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Not wired with Handles; its Fechou_Tela handler is attached with AddHandler each time a new
    ''' instance is created in the add handler.
    ''' </summary>
    Private WithEvents _Tela_Lancar_Cartao As Tela_Caixa_Movimento_Adicionar_Cartao_v2


    ''' <summary>
    ''' A new instance is assigned on each remove click; because the field is WithEvents, the
    ''' Handles clauses below move to that new instance automatically.
    ''' </summary>
    Private WithEvents _Tela_Pesquisar_Cartao As Tela_Financeiro_Minha_Lista_Busca_Cartoes

#Region "RETIRAR_CARTAO"


    Private Sub B_Adic_Cartao_Credito_Valor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adic_Cartao_Credito_Valor.Click

        If Tela_Pai IsNot Nothing Then

            If Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_CARTAO_CREDITO_AD = False Then


                Call Dialogo.Exibir(
                    Tela_Pai.Tela_Raiz, 
                    Tela_Pai.Tela_Em_Si, 
                    "Atenção", 
                    "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para adicionar cartões de crédito.",
                    Nothing, , , , Tamanhos_Dialogo_Modal.Um_Quarto, Nothing, B_Adic_Cartao_Credito_Valor)


            Else
                ' Configured to accept credit cards only, with the card type fixed and up to 99
                ' installments.
                Dim Cartao_Credito_Pagamento_Recebimento As New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(Enumerador.Financeiro.Pagar_Receber.Nulo)

                Cartao_Credito_Pagamento_Recebimento.Tipo_Conta = Enumerador.Financeiro.Tipos_Conta.Cart_o_de_Cr_dito
                Cartao_Credito_Pagamento_Recebimento.Cartoes_Maxima_Parcelas = 99

                ' Para cartão de crédito não pode ter cartão de convênio ou débito, apenas crédito.
                Cartao_Credito_Pagamento_Recebimento.Permite_Cartao_Convenio = False
                Cartao_Credito_Pagamento_Recebimento.Permite_Cartao_Credito = True
                Cartao_Credito_Pagamento_Recebimento.Permite_Cartao_Debito = False
                Cartao_Credito_Pagamento_Recebimento.Fixar_Tipo_Cartao = True

                ' The add screen gets its own collection built from the controller's list, so the
                ' controller's collection reference is untouched while the user edits.
                Cartao_Credito_Pagamento_Recebimento.Lista_Formas_Contas = New JaltaRio_Funcoes.JaltaRio.Async.AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Controlador_Recebimento_Pagamento_Cartao.Lista_Formas_Contas)


                Me._Tela_Lancar_Cartao = New Tela_Caixa_Movimento_Adicionar_Cartao_v2(Cartao_Credito_Pagamento_Recebimento, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)

                ' Runs when the add screen closes; only a confirmed close replaces the
                ' controller's list, but the refresh below runs on cancel too.
                AddHandler Me._Tela_Lancar_Cartao.Fechou_Tela, Sub(Cancelou As Boolean)
                                                                   If Cancelou = False Then
                                                                       Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Controlador_Recebimento_Pagamento_Cartao.Lista_Formas_Contas = New JaltaRio_Funcoes.JaltaRio.Async.AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Cartao_Credito_Pagamento_Recebimento.Lista_Formas_Contas)
                                                                   End If

                                                                   ' Raises a change notification for Valor_Adicionar,
                                                                   ' then UpdateTarget forces both numeric displays to
                                                                   ' reread their bound source values.
                                                                   Call Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Envia_Propriedade_Alterada("Valor_Adicionar")

                                                                   Me.Adic_Cartao_Credito_Valor.GetBindingExpression(JaltaRioControls.JaltaRioTextBoxNumerico.ValorProperty).UpdateTarget()
                                                                   Tela_Pai.Valor_Total_Adicionado.GetBindingExpression(JaltaRioControls.JaltaRioTextBlockNumerico.ValorProperty).UpdateTarget()

                                                                   ' Returns focus to the add button after the modal
                                                                   ' closes.
                                                                   Me.B_Adic_Cartao_Credito_Valor.Focus()

                                                               End Sub


                Call Modulo_Animacoes.Exibir_Tela(Me._Tela_Lancar_Cartao,
                                                 Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                 True)

            End If

        End If

    End Sub

    Private Sub B_Ret_Cartao_Credito_Valor_Click(sender As Object, e As RoutedEventArgs) Handles B_Ret_Cartao_Credito_Valor.Click

        If Tela_Pai IsNot Nothing Then

            If Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_CARTAO_CREDITO_RM = False Then

                Call Dialogo.Exibir(
                    Tela_Pai.Tela_Raiz,
                    Tela_Pai.Tela_Em_Si,
                    "Atenção",
                    "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para retirar cartões de crédito.",
                    Nothing, , , , Tamanhos_Dialogo_Modal.Um_Quarto, Nothing, B_Ret_Cartao_Credito_Valor)

            Else
                ' The search filter is preset to the parent controller's branch and cash register;
                ' each value is assigned with Desabilita_Buscas switched on and then back off, so
                ' the flag is false again by the time the filter reaches the search screen.
                Dim Filtro_Cartoes = New Classe_Financeiro_Contas_Cartoes(Enumerador.Financeiro.Pagar_Receber.Nulo, Enumerador.Financeiro.Tela_De_Origem.Caixa_Movimentacao)
                Filtro_Cartoes.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = True
                Filtro_Cartoes.Pesquisa_Filtro.Detalhe_Filial.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar
                Filtro_Cartoes.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = False

                ' Turns on the cash register part of the filter so the preset register is part of
                ' the search.
                Filtro_Cartoes.Pesquisa_Filtro.Check_Caixa = True

                Filtro_Cartoes.Pesquisa_Filtro.Detalhe_Caixa.Desabilita_Buscas = True
                Filtro_Cartoes.Pesquisa_Filtro.Detalhe_Caixa.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Caixa.Valor_Salvar
                Filtro_Cartoes.Pesquisa_Filtro.Detalhe_Caixa.Desabilita_Buscas = False

                Me._Tela_Pesquisar_Cartao = New Tela_Financeiro_Minha_Lista_Busca_Cartoes(Filtro_Cartoes, Tela_Financeiro_Minha_Lista_Busca_Cartoes.Tipo_Tela_Busca_Cartao.Cartao_Credito)

                ' Reopening the search pre-fills its list with the installments already marked for
                ' removal; Mostra_Esconde_Minha_Lista(False) is called only when that list is not
                ' empty.
                Me._Tela_Pesquisar_Cartao.Controlador.Minha_Lista.AddRange(Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Parcelas_Remover_Detalhes)

                If Me._Tela_Pesquisar_Cartao.Controlador.Minha_Lista.Count > 0 Then
                    Call Me._Tela_Pesquisar_Cartao.Mostra_Esconde_Minha_Lista(False)
                End If

                Call Modulo_Animacoes.Exibir_Tela(Me._Tela_Pesquisar_Cartao,
                                                 Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                 True)

            End If

        End If

    End Sub


    ''' <summary>
    ''' A confirmed selection replaces both removal collections with separate collections built from
    ''' the same sequence, then refreshes the total-removed display on the parent screen.
    ''' </summary>
    Private Sub _Tela_Pesquisar_Cartao_Concluiu_Pesquisa(Parcelas As IEnumerable(Of IFinanceiro_Contas)) Handles _Tela_Pesquisar_Cartao.Entidades_Selecionadas

        Me.Ret_Cartao_Credito_Valor.GetBindingExpression(JaltaRioControls.JaltaRioTextBoxNumerico.ValorProperty).UpdateTarget()

        Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Parcelas_Remover = JaltaRio_Funcoes.Observable.ToObservableCollection(Of IFinanceiro_Contas)(Parcelas)
        Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Parcelas_Remover_Detalhes = JaltaRio_Funcoes.Observable.ToObservableCollection(Of IFinanceiro_Contas)(Parcelas)

        Tela_Pai.Valor_Total_Retirado.GetBindingExpression(JaltaRioControls.JaltaRioTextBlockNumerico.ValorProperty).UpdateTarget()

    End Sub

    ''' <summary>
    ''' When the search closes with no selected items, both removal collections are reset to new
    ''' empty ones, so closing without a selection discards earlier removals; focus always returns
    ''' to the remove button.
    ''' </summary>
    Private Sub _Tela_Pesquisar_Cheques_Fechou_Tela() Handles _Tela_Pesquisar_Cartao.Fechou_Tela

        If Me._Tela_Pesquisar_Cartao.Controlador.Lista_Selecionados.Count = 0 Then

            Me.Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Parcelas_Remover = New ObjectModel.ObservableCollection(Of IFinanceiro_Contas)
            Me.Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Parcelas_Remover_Detalhes = New ObjectModel.ObservableCollection(Of IFinanceiro_Contas)

        End If

        Me.B_Ret_Cartao_Credito_Valor.Focus()

    End Sub

#End Region

#Region "FILIAL_CAIXA"

    ''' <summary>
    ''' Opens the branch lookup on the tab's Detalhe_Filial, seeded with the text typed in the field
    ''' and searching by the Nome and Código columns.
    ''' </summary>
    Private Sub Filial_Cartao_Credito_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Cartao_Credito.Clicou_Lupa


        Call Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, _
                                       "Filiais - Busca", Caixa_Cartao_Credito, , _
                                       Me.Filial_Cartao_Credito.Text, , , , , {"Nome", "Código"},
                                      , New Thickness(200, 70, 200, 70), Me.Filial_Cartao_Credito,
                                       False, False, , , , True)

    End Sub

    ''' <summary>
    ''' A cash register can only be chosen after a branch: Valor_Salvar being Nothing or 0 both
    ''' count as empty, for example 0 sets the field's error message, shows it in a dialog and stops
    ''' before any lookup.
    ''' </summary>
    Private Sub Caixa_Cartao_Credito_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Caixa_Cartao_Credito.Clicou_Lupa

        If Me.Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Detalhe_Filial.Valor_Salvar Is Nothing OrElse
           Me.Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Detalhe_Filial.Valor_Salvar = 0 Then

            Me.Filial_Cartao_Credito.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."

            Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Me.Filial_Cartao_Credito.Mensagem_Erro, , , , , Tamanhos_Dialogo_Modal.Um_Quarto, Nothing, Me.Filial_Cartao_Credito)

            Exit Sub

        End If

        ' Same lookup call as for the branch, but on the tab's Detalhe_Caixa and seeded with the
        ' cash register field's text.
        Call Tela_Pai.Controlador.Controlador_Aba_Cartao_Credito.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, _
                                       "Caixas - Busca", Caixa_Cartao_Credito, , _
                                       Me.Caixa_Cartao_Credito.Text, , , , , {"Nome", "Código"},
                                      , New Thickness(200, 70, 200, 70), Me.Caixa_Cartao_Credito,
                                       False, False, , , , True)

    End Sub


#End Region

End Class
