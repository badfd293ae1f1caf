' Drives the convênio card section of the cash movement screen, adding or withdrawing convênio
' card parcels through the parent screen's controller. The parent screen is found once through the
' visual tree and cached, and every action reads and writes state on its
' Controlador_Aba_Cartao_Convenio. Adding opens a card entry screen limited to convênio cards and
' writes its form list back to the controller only when the screen closes without cancelling.
' Withdrawing opens a card search filtered to the parent's filial and caixa, preloaded with
' parcels chosen earlier, and stores the new selection in the controller. The filial and caixa
' lookups fill the section's own filters, and the caixa lookup requires a filial first.
Imports System.Windows
Imports System.Collections.ObjectModel
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.JaltaRio.Async
Imports JaltaRioControls

Public Class UC_Caixa_Movimento_Cartao_Convenio_v2
  Inherits System.Windows.Controls.UserControl

  ''' <summary>
  ''' Walks up the visual tree on first access and caches the result; it stays Nothing while the
  ''' control is not hosted in a Tela_Caixa_Movimento_v2, which is why both button handlers exit
  ''' early on Nothing.
  ''' </summary>
  Public ReadOnly Property Tela_Pai As Tela_Caixa_Movimento_v2
    Get
      If _Tela_Pai Is Nothing Then
        _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Caixa_Movimento_v2)(Me, Nothing)
      End If

      Return _Tela_Pai
    End Get
  End Property
  Dim _Tela_Pai As Tela_Caixa_Movimento_v2

  Private WithEvents _Tela_Lancar_Cartao As Tela_Caixa_Movimento_Adicionar_Cartao_v2
  ''' <summary>
  ''' The Handles clauses below follow whatever instance is assigned to this field, so each new
  ''' search screen created on a click receives the selection and close handlers.
  ''' </summary>
  Private WithEvents _Tela_Pesquisar_Cartao As Tela_Financeiro_Minha_Lista_Busca_Cartoes


  Private Sub B_Adic_Cartao_Convenio_Valor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adic_Cartao_Convenio_Valor.Click
    If Tela_Pai Is Nothing Then Exit Sub

    ' The permission check runs before anything is built; without the permission the user sees a
    ' dialog naming the current user and nothing opens.
    If Not Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_CARTAO_CONVENIO_AD Then
      Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para adicionar cartões de convênio.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Adic_Cartao_Convenio_Valor, Nothing, "", TextAlignment.Center, False, True, False)
      Exit Sub
    End If

    ' Builds an empty parcel for the Pagar direction and allows only convênio cards, with the card
    ' type fixed so the entry screen cannot switch to credit or debit.
    Dim Cartao_Add As New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(Enumerador.Financeiro.Pagar_Receber.Pagar)
    Cartao_Add.Tipo_Conta = Enumerador.Financeiro.Tipos_Conta.Cart_o_de_Conv_nio
    ' Valor máximo de parcelas no cartão de convênio é 99
    Cartao_Add.Cartoes_Maxima_Parcelas = 99
    Cartao_Add.Permite_Cartao_Convenio = True
    Cartao_Add.Permite_Cartao_Credito = False
    Cartao_Add.Permite_Cartao_Debito = False
    Cartao_Add.Fixar_Tipo_Cartao = True
    ' A new collection built from the controller's current list is handed to the entry screen, and
    ' the controller's list is replaced only in the close handler.
    Cartao_Add.Lista_Formas_Contas = New AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Controlador_Recebimento_Pagamento_Cartao.Lista_Formas_Contas)

    _Tela_Lancar_Cartao = New Tela_Caixa_Movimento_Adicionar_Cartao_v2(Cartao_Add, Tela_Pai.Tela_Raiz, Tela_Em_Si)
    ' The handler is attached to the new screen instance on every click, so each opened screen has
    ' exactly one close handler.
    AddHandler _Tela_Lancar_Cartao.Fechou_Tela, Sub(Cancelou As Boolean)
                                                  ' When the screen is cancelled the controller keeps
                                                  ' its previous list, so edits made on the entry
                                                  ' screen are dropped.
                                                  If Not (Cancelou) Then
                                                    Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Controlador_Recebimento_Pagamento_Cartao.Lista_Formas_Contas = New AsyncObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Cartao_Add.Lista_Formas_Contas)
                                                  End If

                                                  ' These refreshes run whether or not the user
                                                  ' cancelled, so the add field and the parent's added
                                                  ' total always re-read their bound source after the
                                                  ' screen closes.
                                                  Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Envia_Propriedade_Alterada("Valor_Adicionar")
                                                  Adic_Cartao_Convenio_Valor.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateTarget()
                                                  Tela_Pai.Valor_Total_Adicionado.GetBindingExpression(JaltaRioTextBlockNumerico.ValorProperty).UpdateTarget()

                                                  B_Adic_Cartao_Convenio_Valor.Focus()
                                                End Sub
    Modulo_Animacoes.Exibir_Tela(_Tela_Lancar_Cartao, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
  End Sub

  Private Sub B_Ret_Cartao_Convenio_Valor_Click(sender As Object, e As RoutedEventArgs) Handles B_Ret_Cartao_Convenio_Valor.Click
    If Me.Tela_Pai Is Nothing Then Exit Sub

    If Not Me.Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_CARTAO_CONVENIO_RM Then
      Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para retirar cartões de convênio.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Ret_Cartao_Convenio_Valor, Nothing, "", TextAlignment.Center, False, True, False)
      Exit Sub
    End If

    ' The search object is built for the Pagar direction with Caixa as its origin.
    Dim Detalhes_Cartoes As New Classe_Financeiro_Contas_Cartoes(Enumerador.Financeiro.Pagar_Receber.Pagar, Enumerador.Financeiro.Tela_De_Origem.Caixa)

    With Detalhes_Cartoes.Pesquisa_Filtro
      ' Searches are disabled only while Valor_Salvar is copied from the parent and re-enabled
      ' right after, for both filial and caixa.
      .Detalhe_Filial.Desabilita_Buscas = True
      .Detalhe_Filial.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Filial.Valor_Salvar
      .Detalhe_Filial.Desabilita_Buscas = False

      .Check_Caixa = True
      .Detalhe_Caixa.Desabilita_Buscas = True
      .Detalhe_Caixa.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Caixa.Valor_Salvar
      .Detalhe_Caixa.Desabilita_Buscas = False
    End With

    _Tela_Pesquisar_Cartao = New Tela_Financeiro_Minha_Lista_Busca_Cartoes(Detalhes_Cartoes, Tela_Financeiro_Minha_Lista_Busca_Cartoes.Tipo_Tela_Busca_Cartao.Cartao_Convenio)

    ' Parcels chosen in an earlier search are preloaded into Minha_Lista so reopening keeps that
    ' selection, and Mostra_Esconde_Minha_Lista(False) is called only when the list has items.
    Observable.AddRange(_Tela_Pesquisar_Cartao.Controlador.Minha_Lista, Me.Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Parcelas_Remover_Detalhes)

    If _Tela_Pesquisar_Cartao.Controlador.Minha_Lista.Count > 0 Then
      _Tela_Pesquisar_Cartao.Mostra_Esconde_Minha_Lista(False)
    End If

    Modulo_Animacoes.Exibir_Tela(_Tela_Pesquisar_Cartao, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
  End Sub

  Private Sub _Tela_Pesquisar_Cartao_Concluiu_Pesquisa(Parcelas As IEnumerable(Of IFinanceiro_Contas)) Handles _Tela_Pesquisar_Cartao.Entidades_Selecionadas
    Ret_Cartao_Convenio_Valor.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateTarget()

    ' Each property gets its own collection built from the same selection, and
    ' Parcelas_Remover_Detalhes is what the next search preloads.
    Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Parcelas_Remover = Observable.ToObservableCollection(Parcelas)
    Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Parcelas_Remover_Detalhes = Observable.ToObservableCollection(Parcelas)
    Tela_Pai.Valor_Total_Retirado.GetBindingExpression(JaltaRioTextBlockNumerico.ValorProperty).UpdateTarget()
  End Sub

  Private Sub _Tela_Pesquisar_Cheques_Fechou_Tela() Handles _Tela_Pesquisar_Cartao.Fechou_Tela
    ' Closing with nothing selected resets both lists to empty collections, which clears any
    ' withdrawal chosen before.
    If _Tela_Pesquisar_Cartao.Controlador.Lista_Selecionados.Count = 0 Then
      Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Parcelas_Remover = New ObservableCollection(Of IFinanceiro_Contas)
      Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Parcelas_Remover_Detalhes = New ObservableCollection(Of IFinanceiro_Contas)
    End If

    Me.B_Ret_Cartao_Convenio_Valor.Focus()
  End Sub

  Private Sub Filial_Cartao_Convenio_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Cartao_Convenio.Clicou_Lupa
    ' Opens the filial search seeded with the text typed in the filial field, with fixed margins
    ' and Nome and Código as the displayed columns.
    Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Caixa_Cartao_Convenio, Nothing, Filial_Cartao_Convenio.Text, Nothing, Nothing, Nothing, "", New String() {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Filial_Cartao_Convenio)
  End Sub

  Private Sub Caixa_Cartao_Convenio_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Caixa_Cartao_Convenio.Clicou_Lupa
    ' A filial of Nothing or 0 counts as unset; the message is stored on the filial field, shown
    ' in a dialog, and the caixa search does not open.
    If Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Detalhe_Filial.Valor_Salvar Is Nothing OrElse Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Detalhe_Filial.Valor_Salvar = 0 Then
      Filial_Cartao_Convenio.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
      Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Filial_Cartao_Convenio.Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Filial_Cartao_Convenio, Nothing, "", TextAlignment.Center, False, True, False)
      Exit Sub
    End If

    Tela_Pai.Controlador.Controlador_Aba_Cartao_Convenio.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", Caixa_Cartao_Convenio, Nothing, Caixa_Cartao_Convenio.Text, Nothing, Nothing, Nothing, "", New String() {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Caixa_Cartao_Convenio)
  End Sub

End Class
