' Runs the debit-card tab of a cash movement screen. Adding opens an add-card screen built on a
' debit-only payment object, and withdrawing opens a card search screen seeded with the parent's
' filial and caixa. Results are written into the parent's Controlador_Aba_Cartao_Debito
' (Lista_Formas_Contas, Parcelas_Remover, Parcelas_Remover_Detalhes), and bindings are refreshed
' by hand with UpdateTarget. Every action reaches that controller through Tela_Pai. The add and
' withdraw buttons check a permission first. The caixa lookup refuses to open until a filial is
' chosen.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Recursos
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.JaltaRio
Imports JaltaRioControls

Public Class UC_Caixa_Movimento_Cartao_Debito_v2

#Region "Propriedades"

    ''' <summary>
    ''' The parent screen is found once and kept in a Static local, which VB keeps per instance. If
    ''' the lookup returns Nothing, for example before the control is in the visual tree, nothing is
    ''' cached and the next read tries again.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Caixa_Movimento_v2
        Get
            Static Tela_Encontrada As Tela_Caixa_Movimento_v2
            If Tela_Encontrada Is Nothing Then Tela_Encontrada = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Caixa_Movimento_v2)(Me, Nothing)
            Return Tela_Encontrada
        End Get
    End Property

    ''' <summary>
    ''' These are WithEvents fields so the Handles clauses below attach to whichever instance is
    ''' currently assigned. Each click replaces the instance, and the handlers follow the new one.
    ''' </summary>
    Private WithEvents _Tela_Lancar_Cartao As Tela_Caixa_Movimento_Adicionar_Cartao_v2
    Private WithEvents _Tela_Pesquisar_Cartao As Tela_Financeiro_Minha_Lista_Busca_Cartoes

#End Region

#Region "Eventos"


#Region "Adicionar"

#Region "Botões"

    Private Sub B_Adic_Cartao_Debito_Valor_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Adic_Cartao_Debito_Valor.Click
        If Tela_Pai IsNot Nothing Then
            ' Without the add permission, only a warning dialog naming the current user's Apelido
            ' is shown, and the add screen is not built.
            If Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_CARTAO_DEBITO_AD = False Then
                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para adicionar cartões de débito.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Adic_Cartao_Debito_Valor, Nothing, "", TextAlignment.Center, False, True, False)
            Else

                ' The payment is built as a receivable and locked to debit cards: credit and
                ' convenio cards are disallowed and the card type is fixed. The installment cap is
                ' set to 99.
                Dim CardPayment As New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(Enumerador.Financeiro.Pagar_Receber.A_Receber)

                CardPayment.Tipo_Conta = Enumerador.Financeiro.Tipos_Conta.Cart_o_de_D_bito

                CardPayment.Cartoes_Maxima_Parcelas = 99
                CardPayment.Permite_Cartao_Convenio = False
                CardPayment.Permite_Cartao_Credito = False
                CardPayment.Permite_Cartao_Debito = True
                CardPayment.Fixar_Tipo_Cartao = True

                ' The add screen gets a new collection built from the controller's current list
                ' rather than the controller's own collection object. The controller's property is
                ' only reassigned in the close handler.
                CardPayment.Lista_Formas_Contas = New Async.AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Controlador_Recebimento_Pagamento_Cartao.Lista_Formas_Contas)

                _Tela_Lancar_Cartao = New Tela_Caixa_Movimento_Adicionar_Cartao_v2(CardPayment, Tela_Pai.Tela_Raiz, Tela_Em_Si)

                ' Cancelou decides whether the edited list is written back to the controller. The
                ' property-changed notice, both binding refreshes and the focus call after it run
                ' whether or not the user cancelled.
                AddHandler _Tela_Lancar_Cartao.Fechou_Tela, Sub(Cancelou As Boolean)
                                                                If Cancelou = False Then Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Controlador_Recebimento_Pagamento_Cartao.Lista_Formas_Contas = New Async.AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(CardPayment.Lista_Formas_Contas)
                                                                Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Envia_Propriedade_Alterada("Valor_Adicionar")
                                                                ' UpdateTarget forces the field and the parent's
                                                                ' added-total display to re-read their bound values
                                                                ' after the controller changed.
                                                                Adic_Cartao_Debito_Valor.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateTarget()
                                                                Tela_Pai.Valor_Total_Adicionado.GetBindingExpression(JaltaRioTextBlockNumerico.ValorProperty).UpdateTarget()
                                                                B_Adic_Cartao_Debito_Valor.Focus()
                                                            End Sub

                Modulo_Animacoes.Exibir_Tela(_Tela_Lancar_Cartao, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            End If
        End If
    End Sub

#End Region

#End Region

#Region "Retirar"

#Region "Botões"

    Private Sub B_Ret_Cartao_Debito_Valor_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Ret_Cartao_Debito_Valor.Click
        If Tela_Pai IsNot Nothing Then
            ' The withdraw path has its own permission flag (the _RM one). Lacking it shows the
            ' same kind of warning, naming the user.
            If Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_CARTAO_DEBITO_RM = False Then
                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para retirar cartões de débito.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Ret_Cartao_Debito_Valor, Nothing, "", TextAlignment.Center, False, True, False)
            Else

                ' The search parameters are a receivable card search whose origin is the cash
                ' movement screen.
                Dim Parametros As New Classe_Financeiro_Contas_Cartoes(Enumerador.Financeiro.Pagar_Receber.A_Receber, Enumerador.Financeiro.Tela_De_Origem.Caixas_Movimento)

                ' Valor_Salvar is copied from the parent's filial while Desabilita_Buscas is True,
                ' and the flag is set back to False afterward. The caixa below uses the same
                ' bracketing.
                Parametros.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = True
                Parametros.Pesquisa_Filtro.Detalhe_Filial.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar
                Parametros.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = False

                ' Check_Caixa is turned on so the search also carries the parent's caixa.
                Parametros.Pesquisa_Filtro.Check_Caixa = True
                Parametros.Pesquisa_Filtro.Detalhe_Caixa.Desabilita_Buscas = True
                Parametros.Pesquisa_Filtro.Detalhe_Caixa.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Caixa.Valor_Salvar
                Parametros.Pesquisa_Filtro.Detalhe_Caixa.Desabilita_Buscas = False

                _Tela_Pesquisar_Cartao = New Tela_Financeiro_Minha_Lista_Busca_Cartoes(Parametros, Tela_Financeiro_Minha_Lista_Busca_Cartoes.Tipo_Tela_Busca_Cartao.Cartao_Debito)

                ' Installments chosen on an earlier visit are preloaded into Minha_Lista, so
                ' reopening the search starts from the previous selection.
                _Tela_Pesquisar_Cartao.Controlador.Minha_Lista.AddRange(Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Parcelas_Remover_Detalhes)

                ' Mostra_Esconde_Minha_Lista(False) is called only when something was preloaded.
                ' An empty list leaves the screen's default.
                If _Tela_Pesquisar_Cartao.Controlador.Minha_Lista.Count > 0 Then _Tela_Pesquisar_Cartao.Mostra_Esconde_Minha_Lista(False)

                Modulo_Animacoes.Exibir_Tela(_Tela_Pesquisar_Cartao, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' On confirmation, both Parcelas_Remover and Parcelas_Remover_Detalhes receive a fresh
    ''' ObservableCollection from the same selection, so the two start with the same items. The
    ''' retired total is refreshed after they are set.
    ''' </summary>
    Private Sub _Tela_Pesquisar_Cartao_Concluiu_Pesquisa(Parcelas As IEnumerable(Of IFinanceiro_Contas)) Handles _Tela_Pesquisar_Cartao.Entidades_Selecionadas
        Me.Ret_Cartao_Debito_Valor.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateTarget()
        Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Parcelas_Remover = Parcelas.ToObservableCollection
        Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Parcelas_Remover_Detalhes = Parcelas.ToObservableCollection
        Tela_Pai.Valor_Total_Retirado.GetBindingExpression(JaltaRioTextBlockNumerico.ValorProperty).UpdateTarget()
    End Sub

#End Region

#Region "Filiais"

    Private Sub Filial_Cartao_Debito_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Cartao_Debito.Clicou_Lupa
        ' The text already typed in the filial box is passed as the search term, with Nome and
        ' Código as the searchable columns. Caixa_Cartao_Debito and Filial_Cartao_Debito are
        ' passed as Control arguments.
        Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz,
                                                                                     Tela_Pai.Tela_Em_Si,
                                                                                     "Filiais - Busca",
                                                                                     CType(Caixa_Cartao_Debito, Control),
                                                                                     Nothing,
                                                                                     CType(Filial_Cartao_Debito, TextBox).Text,
                                                                                     Nothing, Nothing, Nothing, "",
                                                                                     {"Nome", "Código"}, Nothing,
                                                                                     New Thickness(200, 70, 200, 70),
                                                                                     CType(Filial_Cartao_Debito, Control),
                                                                                     False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Linear,
                                                                                     Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region "Caixas"

    Private Sub Caixa_Cartao_Debito_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Caixa_Cartao_Debito.Clicou_Lupa
        ' A caixa belongs to a filial, so the lookup requires Valor_Salvar to be neither Nothing
        ' nor 0. Either case puts the error text on the filial field and shows it in a dialog
        ' instead of opening the search.
        If Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Detalhe_Filial.Valor_Salvar Is Nothing OrElse Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Detalhe_Filial.Valor_Salvar = 0 Then
            Filial_Cartao_Debito.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", Filial_Cartao_Debito.Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Filial_Cartao_Debito, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            ' The search term comes from the sender's text, cast to TextBox. Apart from the title,
            ' this call mirrors the filial lookup's arguments.
            Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz,
                                                                                        Tela_Em_Si,
                                                                                        "Caixas - Busca",
                                                                                        CType(Caixa_Cartao_Debito, Control),
                                                                                        Nothing,
                                                                                        CType(sender, TextBox).Text,
                                                                                        Nothing, Nothing, Nothing, "",
                                                                                        {"Nome", "Código"}, Nothing,
                                                                                        New Thickness(200, 70, 200, 70),
                                                                                        CType(Caixa_Cartao_Debito, Control),
                                                                                        False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Linear,
                                                                                        Nothing, 0, True, True, True, "")
        End If
    End Sub

#End Region

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Closing the search with zero items in Lista_Selecionados replaces both removal lists with
    ''' empty collections, which also drops a selection preloaded from an earlier visit. Any
    ''' selection from Entidades_Selecionadas is kept as is. Focus returns to the withdraw button in
    ''' both cases.
    ''' </summary>
    Private Sub _Tela_Pesquisar_Cheques_Fechou_Tela() Handles _Tela_Pesquisar_Cartao.Fechou_Tela
        If _Tela_Pesquisar_Cartao.Controlador.Lista_Selecionados.Count = 0 Then
            Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Parcelas_Remover = New ObjectModel.ObservableCollection(Of IFinanceiro_Contas)
            Tela_Pai.Controlador.Controlador_Aba_Cartao_Debito.Parcelas_Remover_Detalhes = New ObjectModel.ObservableCollection(Of IFinanceiro_Contas)
        End If

        Me.B_Ret_Cartao_Debito_Valor.Focus()
    End Sub

#End Region

End Class
