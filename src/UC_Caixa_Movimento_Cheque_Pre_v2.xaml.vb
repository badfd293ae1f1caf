' A WPF user control for the pre-dated cheque tab of the cash-movement screen. The add button
' opens a cheque dialog, and the remove button opens a cheque search screen. Both write their
' results into the parent screen's Controlador_Aba_Cheque_Pre. The three lupa handlers open lookup
' dialogs for bank account, branch and cash register. All state goes through Tela_Pai, which is
' found in the visual tree on first use. After each change, the parent's total fields are
' refreshed by hand so the displayed sums follow the controller.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.JaltaRio.Async
Imports JaltaRioControls

Public Class UC_Caixa_Movimento_Cheque_Pre_v2

#Region " Atributos "

    ''' <summary>
    ''' Cache for the parent screen, filled lazily by the Tela_Pai getter or set directly.
    ''' </summary>
    Private _Tela_Pai As Tela_Caixa_Movimento_v2

    ''' <summary>
    ''' Declared WithEvents so the Entidades_Selecionadas and Fechou_Tela handlers below follow
    ''' whichever search screen is assigned here. A new screen is assigned on every removal click.
    ''' </summary>
    Private WithEvents _Tela_Pesquisar_Cheques As Tela_Financeiro_Minha_Lista_Busca_Cheques

#Region " Atributos Comuns "

#End Region

#End Region

#Region " Propriedades "

#Region " Propriedades Comuns "

    Public Property Tela_Pai As Tela_Caixa_Movimento_v2
        Get
            ' If the control is not yet inside a Tela_Caixa_Movimento_v2, the lookup yields
            ' Nothing and is retried on the next read. That is why callers check for Nothing
            ' first.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Caixa_Movimento_v2)(Me)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Caixa_Movimento_v2)
            _Tela_Pai = value
        End Set
    End Property

#End Region

#End Region

#Region " Construtores "

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

    End Sub

#End Region

#Region " Métodos Públicos "

#End Region

#Region " Métodos Compartilhados "

#End Region

#Region " Métodos Privados "

    Private Sub B_Adic_Cheque_Valor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adic_Cheque_Valor.Click
        If Tela_Pai IsNot Nothing Then
            ' The permission is checked before anything is built. Without it, the user gets a
            ' dialog and nothing else happens.
            If Not Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_CHEQUE_PRE_AD Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Usuario_Atual.Instancia.Apelido & "' não tem permissão para adicionar cheques pré.", , , , , , , B_Adic_Cheque_Valor)
                Exit Sub
            End If
            Tela_Pai.DChecker.Forcar_Carregar()
            Dim _Cheque As New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Pagar_Receber.Receber, False)
            _Cheque.Tipo_Conta = Tipos_Conta.Cheque_Pre
            _Cheque.Cheques_Aceitar_Apenas_Pre_Datados = True
            ' The dialog's cheque gets a new collection built from the controller's current
            ' account list. The controller's list is only replaced when the dialog closes without
            ' cancelling.
            _Cheque.Lista_Formas_Contas = New AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Controlador_Recebimento_Pagamento_Cheque.Lista_Formas_Contas)
            Dim _Tela As New Tela_Caixa_Movimento_Adicionar_Cheque_v2(_Cheque, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, Tela_Pai.Menu_Pai)
            ' This handler runs on both confirm and cancel. Only the list replacement depends on
            ' Cancelou; the refresh steps and the refocus always run.
            AddHandler _Tela.Fechou_Tela, Sub(Cancelou As Boolean)
                                              If Not Cancelou Then
                                                  Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Controlador_Recebimento_Pagamento_Cheque.Lista_Formas_Contas = New AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(_Cheque.Lista_Formas_Contas)
                                              End If
                                              ' A change for Valor_Adicionar is signalled, and
                                              ' both total text blocks re-read their bindings.
                                              ' This keeps the added and removed totals current
                                              ' even if the list instance did not change.
                                              Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Envia_Propriedade_Alterada("Valor_Adicionar")
                                              Tela_Pai.Valor_Total_Adicionado.GetBindingExpression(JaltaRioTextBlockNumerico.ValorProperty).UpdateTarget()
                                              Tela_Pai.Valor_Total_Retirado.GetBindingExpression(JaltaRioTextBlockNumerico.ValorProperty).UpdateTarget()
                                              B_Adic_Cheque_Valor.Focus()
                                          End Sub
            Modulo_Animacoes.Exibir_Tela(_Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)
        End If
    End Sub

    Private Sub B_Ret_Cheque_Valor_Click(sender As Object, e As RoutedEventArgs) Handles B_Ret_Cheque_Valor.Click
        If Tela_Pai IsNot Nothing Then
            If Not Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_CHEQUE_PRE_RM Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Usuario_Atual.Instancia.Apelido & "' não tem permissão para retirar cheques pré.", , , , , , , B_Ret_Cheque_Valor)
                Exit Sub
            End If
            Tela_Pai.DChecker.Forcar_Carregar()

            ' The search filter is preset to the parent's branch and cash register. Each
            ' Valor_Salvar is assigned while Desabilita_Buscas is True and then switched back to
            ' False.
            Dim _Conta_Aba_Cheque As New Classe_Financeiro_Contas_v2(Pagar_Receber.Receber, Tela_De_Origem.FIN_Caixa_Movimentacao)
            _Conta_Aba_Cheque.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = True
            _Conta_Aba_Cheque.Pesquisa_Filtro.Detalhe_Filial.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar
            _Conta_Aba_Cheque.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = False
            _Conta_Aba_Cheque.Pesquisa_Filtro.Check_Caixa = True
            _Conta_Aba_Cheque.Pesquisa_Filtro.Detalhe_Caixa.Desabilita_Buscas = True
            _Conta_Aba_Cheque.Pesquisa_Filtro.Detalhe_Caixa.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Caixa.Valor_Salvar
            _Conta_Aba_Cheque.Pesquisa_Filtro.Detalhe_Caixa.Desabilita_Buscas = False

            _Tela_Pesquisar_Cheques = New Tela_Financeiro_Minha_Lista_Busca_Cheques_Caixa(_Conta_Aba_Cheque, Tela_Financeiro_Minha_Lista_Busca_Cheques.Tipo_Tela_Busca_Cheque.Cheque_Pre)
            ' Together with Check_Caixa above, this keeps the search on the current branch and
            ' cash register.
            _Tela_Pesquisar_Cheques.Mostrar_Todas_Filiais_Caixas = False

            ' Cheques already chosen for removal are preloaded into the search screen's list.
            ' Reopening the screen therefore starts from the previous choice.
            _Tela_Pesquisar_Cheques.Controlador.Minha_Lista.AddRange(Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Parcelas_Remover_Detalhes)

            ' Mostra_Esconde_Minha_Lista(False) is called only when at least one cheque was
            ' preloaded.
            If _Tela_Pesquisar_Cheques.Controlador.Minha_Lista.Count > 0 Then
                _Tela_Pesquisar_Cheques.Mostra_Esconde_Minha_Lista(False)
            End If

            Modulo_Animacoes.Exibir_Tela(_Tela_Pesquisar_Cheques, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)
        End If
    End Sub

    Private Sub Conta_Aba_Cheque_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Conta_Aba_Cheque.Clicou_Lupa
        ' This opens the bank-account lookup using the typed text as the initial search, with name
        ' and code as the search columns.
        Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Detalhe_Conta_Bancaria.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Contas Bancárias - Busca", Consolidado_Cheque, Nothing, Conta_Aba_Cheque.Text, Nothing, Nothing, Nothing, "", New String() {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Conta_Aba_Cheque)
    End Sub

    Private Sub Filial_Aba_Cheque_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Aba_Cheque.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Caixa_Aba_Cheque, Nothing, Filial_Aba_Cheque.Text, Nothing, Nothing, Nothing, "", New String() {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Filial_Aba_Cheque)
    End Sub

    Private Sub Caixa_Aba_Cheque_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Caixa_Aba_Cheque.Clicou_Lupa
        ' The register lookup needs a branch. With none chosen, the branch field gets an error
        ' message, the same text is shown in a dialog, and no lookup opens.
        If IsNothing(Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Detalhe_Filial.Valor_Salvar) Then
            Filial_Aba_Cheque.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Filial_Aba_Cheque.Mensagem_Erro, , , , , , , Filial_Aba_Cheque)
            Exit Sub
        End If
        Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", Caixa_Aba_Cheque, Nothing, Caixa_Aba_Cheque.Text, Nothing, Nothing, Nothing, "", New String() {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Caixa_Aba_Cheque)
    End Sub

    Private Sub Combo_Opcao_Retirada_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Opcao_Retirada.SelectionChanged
        ' Changing the removal option clears the warnings and errors on all three fields, so
        ' messages from the previous option do not linger.
        Filial_Aba_Cheque.Mensagem_Atencao = ""
        Filial_Aba_Cheque.Mensagem_Erro = ""
        Caixa_Aba_Cheque.Mensagem_Atencao = ""
        Caixa_Aba_Cheque.Mensagem_Erro = ""
        Conta_Aba_Cheque.Mensagem_Atencao = ""
        Conta_Aba_Cheque.Mensagem_Erro = ""
    End Sub

    ''' <summary>
    ''' Both removal lists are rebuilt from the same selection. For example, picking 3 cheques
    ''' leaves 3 entries in each. Only the removed total is refreshed here.
    ''' </summary>
    Private Sub _Tela_Pesquisar_Cheques_Entidades_Selecionadas(Parcelas As IEnumerable(Of IFinanceiro_Contas)) Handles _Tela_Pesquisar_Cheques.Entidades_Selecionadas
        Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Parcelas_Remover = Observable.ToObservableCollection(Parcelas)
        Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Parcelas_Remover_Detalhes = Observable.ToObservableCollection(Parcelas)
        Tela_Pai.Valor_Total_Retirado.GetBindingExpression(JaltaRioTextBlockNumerico.ValorProperty).UpdateTarget()
    End Sub

    Private Sub _Tela_Pesquisar_Cheques_Fechou_Tela() Handles _Tela_Pesquisar_Cheques.Fechou_Tela
        ' Closing with nothing selected resets both removal lists to empty. For example, if 2
        ' cheques were chosen earlier and the screen is then closed with zero selected, both lists
        ' end up with 0 entries.
        If _Tela_Pesquisar_Cheques.Controlador.Lista_Selecionados.Count = 0 Then
            Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Parcelas_Remover = New ObjectModel.ObservableCollection(Of IFinanceiro_Contas)
            Tela_Pai.Controlador.Controlador_Aba_Cheque_Pre.Parcelas_Remover_Detalhes = New ObjectModel.ObservableCollection(Of IFinanceiro_Contas)
        End If
        B_Ret_Cheque_Valor.Focus()
    End Sub

#End Region

End Class
