Imports System.Windows
Imports JaltaRio_Funcoes.Modulo_Visibilidade

''' <summary>
''' Members of the accounts search that its pieces call and none of the pieces in the build declares (the piece
''' holding the committed markup connector stays out): the wait spinner, the search events raised, focus moves,
''' the refresh of the situations offered, and each filter field's reaction when its checkbox shows or hides it.
''' </summary>
Partial Public Class AccountsSearchScreen

    Public ReadOnly Property Espera_Circular As S9_Funcoes.Espera_Circular
        Get
            Return _Espera_Circular
        End Get
    End Property

    ''' <summary>Shows each situation checkbox only when the screen allows that situation.</summary>
    Protected Overridable Sub Atualizar_Situacoes_Conta()
        SetVisibilidade_Atual(Valor_Situacoes_Em_Aberto, Permite_Em_Aberto)
        SetVisibilidade_Atual(Valor_Situacoes_Quitado, Permite_Quitado)
        SetVisibilidade_Atual(Valor_Situacoes_Cancelado, Permite_Cancelado)
        SetVisibilidade_Atual(Grid_Somente_Renegociado, Permite_Somente_Renegociados)
        SetVisibilidade_Atual(Valor_Situacoes_Devolvido, Permite_Devolvido)
        SetVisibilidade_Atual(Valor_Situacoes_Custodiado, Permite_Custodiado)
        SetVisibilidade_Atual(Valor_Situacoes_Depositado, Permite_Depositado)
        SetVisibilidade_Atual(Valor_Situacoes_Repassado, Permite_Repassado)
        SetVisibilidade_Atual(Valor_Situacoes_Descontado, Permite_Descontado)
        SetVisibilidade_Atual(Valor_Situacoes_Descontado_Baixado, Permite_Descontado_Baixado)
    End Sub

    ''' <summary>A search that found nothing: the spinner goes and the user is told.</summary>
    Private Sub HideCircularWaitAnimated()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 100, 0, True, AddressOf ShowNoRecordsDialog, False, Nothing)
    End Sub

    Private Sub ShowNoRecordsDialog()
        S9_Funcoes.Dialogo.Exibir(If(_Tela_Raiz_Pai, Tela_Raiz_Contas_Rec_Busca), Tela_Em_Si_Contas_Rec_Busca, "Atenção", "Nenhum registro encontrado.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,
                                  Nothing, Filial_Busca, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    Private Sub RaiseSearchCompleted()
        RaiseEvent Concluiu_Pesquisa()
    End Sub

    Private Sub RaiseSearchCancelled()
        RaiseEvent Cancelou_Pesquisa()
    End Sub

    Private Sub RunSearch()
        Controlador.Pesquisar(True, False)
    End Sub

    Private Sub FocusInstallmentGroup()
        Grupo_Parcelamentos.Focus()
    End Sub

    Private Sub FocusInstallmentGroupAlt()
        Grupo_Parcelamentos.Focus()
    End Sub

    Private Sub FocusSearchButton()
        B_Buscar_Contas_Rec_Busca.Focus()
    End Sub

    Private Sub FocusSearchButtonAlt()
        B_Buscar_Contas_Rec_Busca.Focus()
    End Sub

    Private Sub FocusCarneNumber()
        _Pesquisa_Carne.Numero.Focus()
    End Sub

    Private Sub FocusCarneNumberAlt()
        _Pesquisa_Carne.Numero.Focus()
    End Sub

    ''' <summary>The full customer search template shows photos; the other ones do not.</summary>
    Private Sub OnClientTemplateChanged(ByVal send As Object, ByVal Nome_Template As String)
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
    End Sub

    Private Sub OnSellerTemplateChanged(ByVal send As Object, ByVal Nome_Template As String)
        _Pesquisa_Vendedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
    End Sub

#Region "Grupos de contas"

    ''' <summary>Choosing a group of accounts marks every kind of account of it the screen allows.</summary>
    Private Sub Grupo_Parcelamentos_Checked()
        If _Marcando_Item Then Exit Sub
        _Marcando_Grupo = True
        Formas_Pagamento_Boleto.IsChecked = Permite_Formas_Pagamento_Boleto
        Formas_Pagamento_Carne.IsChecked = Permite_Formas_Pagamento_Carne
        Formas_Pagamento_Carteira.IsChecked = Permite_Formas_Pagamento_Carteira
        _Marcando_Grupo = False
    End Sub

    ''' <summary>Leaving a group unmarks its kinds of account.</summary>
    Private Sub Grupo_Parcelamentos_Unchecked()
        Formas_Pagamento_Boleto.IsChecked = False
        Formas_Pagamento_Carne.IsChecked = False
        Formas_Pagamento_Carteira.IsChecked = False
    End Sub

    ''' <summary>Marking one kind of account selects its group without marking the other kinds of it.</summary>
    Private Sub Forma_Pagamento_Parcelamentos_Checked()
        If _Marcando_Grupo Then Exit Sub
        _Marcando_Item = True
        Grupo_Parcelamentos.IsChecked = True
        _Marcando_Item = False
    End Sub

    Private Sub Grupo_Cartoes_Checked()
        If _Marcando_Item Then Exit Sub
        _Marcando_Grupo = True
        Formas_Pagamento_Cartao_Credito.IsChecked = Permite_Formas_Pagamento_Cartao_Credito
        Formas_Pagamento_Cartao_Debito.IsChecked = Permite_Formas_Pagamento_Cartao_Debito
        Formas_Pagamento_Convenio.IsChecked = Permite_Formas_Pagamento_Cartao_Convenio
        _Marcando_Grupo = False
    End Sub

    Private Sub Grupo_Cartoes_Unchecked()
        Formas_Pagamento_Cartao_Credito.IsChecked = False
        Formas_Pagamento_Cartao_Debito.IsChecked = False
        Formas_Pagamento_Convenio.IsChecked = False
    End Sub

    Private Sub Forma_Pagamento_Cartoes_Checked()
        If _Marcando_Grupo Then Exit Sub
        _Marcando_Item = True
        Grupo_Cartoes.IsChecked = True
        _Marcando_Item = False
    End Sub

    ''' <summary>The cheques group is a single kind of account: choosing it searches cheques.</summary>
    Private Sub Grupo_Cheques_Checked()
        Controlador.Pesquisa_Filtro.Tipo_Conta_Cheque = Permite_Formas_Pagamento_Cheque
    End Sub

#End Region

    Private Sub Cliente_Busca_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Cliente, Cliente_Busca)
    End Sub

    Private Sub Vendedor_Busca_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Vendedor, Vendedor_Busca)
    End Sub

    Private Sub Descricao_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Descricao, Descricao)
    End Sub

    Private Sub Caixa_Busca_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Caixa, Caixa_Busca)
    End Sub

    Private Sub Valor_Opcoes_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Valor, Valor_Opcoes)
    End Sub

    Private Sub Venc_Inicio_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Vencimento, Venc_Inicio)
    End Sub

    Private Sub Emissao_Inicio_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Emissao, Emissao_Inicio)
    End Sub

    Private Sub Rec_Inicio_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Recebimento, Rec_Inicio)
    End Sub

    Private Sub Nota_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Nota, Nota)
    End Sub

    Private Sub Cupom_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Cupom, Cupom)
    End Sub

    Private Sub Sequencia_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Sequencia, Sequencia)
    End Sub

    Private Sub Nosso_Numero_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Nosso_Numero, Nosso_Numero)
    End Sub

    Private Sub Numero_Cartao_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Numero_Cartao, Numero_Cartao)
    End Sub

    Private Sub Numero_Cheque_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Numero_Cheque, Numero_Cheque)
    End Sub

    Private Sub Parcela_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Parcela, Parcela)
    End Sub

    Private Sub Prot_De_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Data_Protestado, Prot_De)
    End Sub

    Private Sub Adm_Cartao_Busca_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Adm_Cartao, Adm_Cartao_Busca)
    End Sub

    Private Sub Bandeira_Busca_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Bandeira, Bandeira_Busca)
    End Sub

    Private Sub Cartao_Lote_IsVisibleChanged()
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Cartao_Lote, Cartao_Lote)
    End Sub

End Class
