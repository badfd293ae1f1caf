' Lets the user pick discounted or in-custody invoices and checks and return them, paying the
' amount back through a payment screen. Clicou_Executar_Acao validates the selection and primes
' the devolution controller. When the info screen (_Tela_Dev_Cheques) confirms, every account's
' fee is set aside in _Valores_Taxa_Contas. Processar_Devolucao_Descontados then builds and shows
' a ReceiptPaymentScreen set up from that controller, the user's permissions and the maintenance
' settings, and the devolution controller is cleared with a few values kept. Fees go back onto the
' accounts if confirming fails or the payment is cancelled, while a confirmed payment goes to the
' inherited Processar_Recebimento_Pagamento. The search filter and grid columns are narrowed to
' discounted and custodied titles.
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes

''' <summary>
''' Specialises the devolution list screen for discounted and custodied titles; the handlers below
''' share state through _Valores_Taxa_Contas, the inherited Controlador_Devolucao and whichever
''' _Formas_Recebimento was built last.
''' </summary>
Public Class Tela_Financeiro_Minha_Lista_Devolucao_Descontados
    Inherits Tela_Financeiro_Minha_Lista_Devolucao

#Region "  .: Exibições :."
    ''' <summary>
    ''' Text fragments handed to the base class for its removal wording; they speak of lines, and of
    ''' an invoice or check, so the same text fits both kinds of title.
    ''' </summary>
    Public Overrides ReadOnly Property Parte_Frase_Remover_Sem_Itens As String
        Get
            Return "uma fatura ou cheque"
        End Get
    End Property

    Public Overrides ReadOnly Property Parte_Frase_Tooltip_Remover As String
        Get
            Return "Remover linha da lista"
        End Get
    End Property

    Public Overrides ReadOnly Property Parte_Frase_Remover As String
        Get
            Return "a(s) linha(s) selecionada(s)"
        End Get
    End Property

    Public Overrides ReadOnly Property Parte_Frase_Remover_Todos As String
        Get
            Return "de linha"
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Fees taken off the accounts while the payment screen is open, keyed by account Ordem; e.g.
    ''' accounts 10 and 11 with fees 3.50 and 0 give {10: 3.50, 11: 0}, and both accounts sit at a
    ''' fee of 0 until the values are written back.
    ''' </summary>
    Dim _Valores_Taxa_Contas As New Dictionary(Of Integer, Decimal)

    ''' <summary>
    ''' The lambda passed to the base picks Valor_Base from each item; "Devolver" and the log origin
    ''' are also handed to the base unchanged.
    ''' </summary>
    Sub New(Controlador As Classe_Financeiro_Contas_Manutencao_Devolucoes_Descontados_v2)
        MyBase.New(S9_Ambiente.Enumerador.Tela_Origem_Logs.Financeiro_Contas_Devolucao_Descontados,
                   Controlador,
                   "Devolver",
                    Nothing,
                   Function(F) F.Valor_Base)
        ' Title and Corporate icon are set after the base constructor has run, so they override
        ' whatever the base set.
        Titulo_Tela = "Devolução de Faturas e Cheques Descontados"
        Mostra_Icone_Corporate = True
    End Sub
    ''' <summary>
    ''' Cancelling the info screen only clears the controller; no fee has been moved yet, since fees
    ''' are moved only in the Confirmou handler.
    ''' </summary>
    Private Sub Tela_Dev_Cheques_Cancelou() Handles _Tela_Dev_Cheques.Cancelou
        Controlador_Devolucao.Limpar_Campos()
    End Sub

    Private Sub Tela_Dev_Cheques_Confirmou() Handles _Tela_Dev_Cheques.Confirmou
        Try
            ' Each account's fee is moved into _Valores_Taxa_Contas and zeroed before the payment
            ' screen is built, so the payment works from the accounts without their fee.
            ' Dictionary.Add throws on a repeated Ordem, which the Catch below shows as a dialog.
            ' The dictionary is emptied at the start of Clicou_Executar_Acao, on payment cancel
            ' and, after the fees are put back, when this handler fails.
            Controlador_Devolucao.Lista_Cheques.ForEach(Sub(F As S9_Classe_Dados.IFinanceiro_Contas)
                                                            _Valores_Taxa_Contas.Add(F.Ordem, F.Valor_Taxa)
                                                            F.Valor_Taxa = 0
                                                        End Sub)
            ' The history text is read before the payment screen is built because Limpar_Campos
            ' below wipes it; it is written back at the end.
            Dim Descricao_Historico As String = Controlador_Devolucao.Descricao_Historico
            ' This reads interest, fee, supplier, cash box and chart-of-accounts values from
            ' Controlador_Devolucao, so it has to run before Limpar_Campos clears them.
            Processar_Devolucao_Descontados()

            ' Cash box key, detail and saved value are captured here so they survive the clear
            ' below.
            Dim Antigo_Valor_Chave = Controlador_Devolucao.Detalhe_Caixa.Valor_Chave
            Dim Antigo_Valor_Detalhe = Controlador_Devolucao.Detalhe_Caixa.Valor_Detalhe
            Dim Antigo_Valor_Salvar = Controlador_Devolucao.Detalhe_Caixa.Valor_Salvar
            Controlador_Devolucao.Detalhe_Caixa.Desabilita_Buscas = False

            ' Interest and fee amounts are captured for the same reason; they were already copied
            ' into the payment controller as Juros and Multa.
            Dim Antigo_Valor_Juros As Decimal = Controlador_Devolucao.Valor_Juros_Reais
            Dim Antigo_Valor_Taxa As Decimal = Controlador_Devolucao.Valor_Taxa_Reais

            ' Only interest, fee, cash box and history are put back after this clear, so the
            ' supplier and Detalhe_Plano_Contas3 stay cleared once they have been copied into the
            ' payment controller.
            Controlador_Devolucao.Limpar_Campos()

            Controlador_Devolucao.Valor_Juros_Reais = Antigo_Valor_Juros
            Controlador_Devolucao.Valor_Taxa_Reais = Antigo_Valor_Taxa

            Controlador_Devolucao.Detalhe_Caixa.Valor_Chave = Antigo_Valor_Chave
            Controlador_Devolucao.Detalhe_Caixa.Valor_Detalhe = Antigo_Valor_Detalhe
            Controlador_Devolucao.Detalhe_Caixa.Valor_Salvar = Antigo_Valor_Salvar
            Controlador_Devolucao.Descricao_Historico = Descricao_Historico
        Catch ex As Exception
            ' Only accounts whose Ordem reached the dictionary get a fee back; if the third Add
            ' throws, the first two accounts are restored and later accounts were never zeroed.
            For Each F As S9_Classe_Dados.IFinanceiro_Contas In Controlador_Devolucao.Lista_Cheques
                Dim Taxa As Decimal
                If _Valores_Taxa_Contas.TryGetValue(F.Ordem, Taxa) Then
                    F.Valor_Taxa = Taxa
                End If
            Next
            _Valores_Taxa_Contas.Clear()
            ' The exception text is shown as a warning dialog on Tela_Raiz and Tela_Em_Si, and the
            ' fees have already been restored by then.
            Dim Dialogo As New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Without the DEVOLUCAO_DUPLICATAS_CHEQUES permission, a dialog naming the current user's
    ''' Apelido is shown and the configuration screen is not opened.
    ''' </summary>
    Public Overrides Sub Clicou_Menu_Configurar()
        If Not Classe_Permissoes_Telas_Configuracao.DEVOLUCAO_DUPLICATAS_CHEQUES Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", Nothing, Nothing, False, "", 1, , MyBase.MenuItem_Opcoes)
            Exit Sub
        End If
        ' The configuration control works on Controlador_Dados.Configuracoes_Manutencao, the same
        ' settings Processar_Devolucao_Descontados later reads for check limits and intervals.
        Dim Tela As New UC_Financeiro_Configuracao_Devolucao_Faturas_Cheques_Descontados(Controlador_Dados.Configuracoes_Manutencao)
        ' Entry to the configuration screen is logged before the screen is shown.
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Financeiro, S9_Classe_Dados.Util.Log.[Enum].Telas.FIN_CONFIGURACOES_DEVOLUCAO_DE_FATURAS_E_CHEQUES_DESCONTADOS_INFO, S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.ENTROU)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300)
    End Sub

    ''' <summary>
    ''' Builds a fresh payment controller and screen on each call, fills them from the devolution
    ''' controller, shows the payment screen, wires its result events, and then hides the info
    ''' screen.
    ''' </summary>
    Private Sub Processar_Devolucao_Descontados()
        ' The returned titles are paid out, so the controller is built in Pagar mode with
        ' Devolucao_Recebimento as its origin.
        Dim Controlador_Devolucao_Descontados As New Classe_Formas_Recebimento_Pagamento_v2(Enumerador.Financeiro.Pagar_Receber.Pagar, Enumerador.Financeiro.Tela_De_Origem.Devolucao_Recebimento)
        _Formas_Recebimento = New ReceiptPaymentScreen(Controlador_Devolucao_Descontados)

        ' The accounts enter the payment with their fees already zeroed by the caller, so the fee
        ' is not part of the amounts inserted here.
        Controlador_Devolucao_Descontados.Insere_Conta_Forma_Pagamento(Controlador_Devolucao.Lista_Cheques)
        Configura_Recebimento_Pagamento(Controlador.Lista_Selecionados)

        ' With several titles selected, the supplier is copied from the devolution controller,
        ' with Desabilita_Buscas set to True while its three values are written and back to False
        ' afterwards.
        If Controlador.Lista_Selecionados.Count > 1 Then
            Controlador_Devolucao_Descontados.Detalhe_Cli_For.Desabilita_Buscas = True
            Controlador_Devolucao_Descontados.Detalhe_Cli_For.Valor_Salvar = Controlador_Devolucao.Detalhe_Cli_For.Valor_Salvar
            Controlador_Devolucao_Descontados.Detalhe_Cli_For.Valor_Chave = Controlador_Devolucao.Detalhe_Cli_For.Valor_Chave
            Controlador_Devolucao_Descontados.Detalhe_Cli_For.Valor_Detalhe = Controlador_Devolucao.Detalhe_Cli_For.Valor_Detalhe
            Controlador_Devolucao_Descontados.Detalhe_Cli_For.Desabilita_Buscas = False
        Else
            ' With a single title, only the saved value is set, taken from that title's
            ' Ordem_Fornecedor_Custodia_Desconto.
            Controlador_Devolucao_Descontados.Detalhe_Cli_For.Valor_Salvar = Controlador.Lista_Selecionados.FirstOrDefault.Ordem_Fornecedor_Custodia_Desconto
        End If
        ' Cash box order of preference: the user's default cash box for the current branch, then
        ' the one chosen on the devolution controller, then the environment's current cash box.
        Dim Funcionario_Caixa_Favorito As New S9_Classes.Classe_Funcionarios_Caixas_Padrao
        ' When a default cash box exists, its own Permite_Alterar flag decides whether the user
        ' may change it.
        If Funcionario_Caixa_Favorito.Acha1(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem) Then
            Controlador_Devolucao_Descontados.Detalhe_Caixa.Valor_Salvar = Funcionario_Caixa_Favorito.Linha.Ordem_Caixa
            Controlador_Devolucao_Descontados.Configuracoes.Permite_Alterar_Caixa = Funcionario_Caixa_Favorito.Linha.Permite_Alterar
        Else
            If Not Controlador_Devolucao.Detalhe_Caixa.Valor_Salvar Is Nothing Then
                Controlador_Devolucao_Descontados.Detalhe_Caixa.Desabilita_Buscas = True
                Controlador_Devolucao_Descontados.Detalhe_Caixa.Valor_Salvar = Controlador_Devolucao.Detalhe_Caixa.Valor_Salvar
                Controlador_Devolucao_Descontados.Detalhe_Caixa.Valor_Chave = Controlador_Devolucao.Detalhe_Caixa.Valor_Chave
                Controlador_Devolucao_Descontados.Detalhe_Caixa.Valor_Detalhe = Controlador_Devolucao.Detalhe_Caixa.Valor_Detalhe
                Controlador_Devolucao_Descontados.Detalhe_Caixa.Desabilita_Buscas = False

                ' The copied cash box may be changed unless the action type is
                ' Efetivo_Transferido.
                Controlador_Devolucao_Descontados.Configuracoes.Permite_Alterar_Caixa = Controlador_Devolucao.Tipo_Acao <> Enumerador.Financeiro.Tipos_De_Conta_Grupo.Efetivo_Transferido
            ElseIf S9_Ambiente.Ambiente.Caixa_Atual.Ordem <> 0 Then
                Controlador_Devolucao_Descontados.Detalhe_Caixa.Desabilita_Buscas = True
                Controlador_Devolucao_Descontados.Detalhe_Caixa.Valor_Salvar = S9_Ambiente.Ambiente.Caixa_Atual.Ordem
                Controlador_Devolucao_Descontados.Detalhe_Caixa.Valor_Detalhe = S9_Ambiente.Ambiente.Caixa_Atual.Nome
                ' The cash box Codigo is converted with CInt before it becomes the key; text that
                ' cannot convert raises into the caller's Catch.
                Controlador_Devolucao_Descontados.Detalhe_Caixa.Valor_Chave = CInt(S9_Ambiente.Ambiente.Caixa_Atual.Codigo)
                Controlador_Devolucao_Descontados.Detalhe_Caixa.Desabilita_Buscas = False
                Controlador_Devolucao_Descontados.Configuracoes.Permite_Alterar_Caixa = Controlador_Devolucao.Tipo_Acao <> Enumerador.Financeiro.Tipos_De_Conta_Grupo.Efetivo_Transferido
            End If
        End If

        ' One permission, FIN_DEVOLUCAO_FATURAS_PAGAR_PARCELADO, switches instalments, boleto,
        ' carteira and carnê together.
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Parcelamento = Controlador_Devolucao.Permissoes.FIN_DEVOLUCAO_FATURAS_PAGAR_PARCELADO
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Boleto = Controlador_Devolucao.Permissoes.FIN_DEVOLUCAO_FATURAS_PAGAR_PARCELADO
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Carteira = Controlador_Devolucao.Permissoes.FIN_DEVOLUCAO_FATURAS_PAGAR_PARCELADO
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Carne = Controlador_Devolucao.Permissoes.FIN_DEVOLUCAO_FATURAS_PAGAR_PARCELADO

        ' Company check and post-dated check share the company-check permission; credit, client
        ' check and bank debit each have their own.
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Cheque = Controlador_Devolucao.Permissoes.FIN_DEVOLUCAO_FATURAS_PAGAR_CHEQUE_EMPRESA
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Cheque_Pre = Controlador_Devolucao.Permissoes.FIN_DEVOLUCAO_FATURAS_PAGAR_CHEQUE_EMPRESA
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Credito = Controlador_Devolucao.Permissoes.FIN_DEVOLUCAO_FATURAS_PAGAR_CREDITO_EMPRESA
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Cheque_Cliente = Controlador_Devolucao.Permissoes.FIN_DEVOLUCAO_FATURAS_PAGAR_CHEQUE_CLIENTE
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Conta_Bancaria = Controlador_Devolucao.Permissoes.FIN_DEVOLUCAO_FATURAS_PAGAR_DEBITO_CONTA

        ' The chart-of-accounts entry is copied with searches disabled during the copy, the same
        ' pattern used for the supplier.
        Controlador_Devolucao_Descontados.Detalhe_Plano_Contas3.Desabilita_Buscas = True
        Controlador_Devolucao_Descontados.Detalhe_Plano_Contas3.Valor_Salvar = Controlador_Devolucao.Detalhe_Plano_Contas3.Valor_Salvar
        Controlador_Devolucao_Descontados.Detalhe_Plano_Contas3.Valor_Chave = Controlador_Devolucao.Detalhe_Plano_Contas3.Valor_Chave
        Controlador_Devolucao_Descontados.Detalhe_Plano_Contas3.Valor_Detalhe = Controlador_Devolucao.Detalhe_Plano_Contas3.Valor_Detalhe
        Controlador_Devolucao_Descontados.Detalhe_Plano_Contas3.Desabilita_Buscas = False

        ' Decimal.Round with no mode rounds half to even, e.g. 12.345 gives 12.34 and 12.355 gives
        ' 12.36; the fee amount becomes the payment's Multa.
        Controlador_Devolucao_Descontados.Juros = Decimal.Round(Controlador_Devolucao.Valor_Juros_Reais, 2)
        Controlador_Devolucao_Descontados.Multa = Decimal.Round(Controlador_Devolucao.Valor_Taxa_Reais, 2)

        ' Discount changes, partial payment, overpayment and several payment forms are turned off,
        ' so the payment must match the returned total.
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Alterar_Desconto = False
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Conta_Caderno = False
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Recebimento_Parcial = False
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Troca_Produto = False
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Vale = False
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Recebimento_Maior_Que_Total = False
        Controlador_Devolucao_Descontados.Configuracoes.Permite_Pagamento_Maior_Que_Total = False

        ' Convert.ToInt32 raises on a value it cannot convert; raised here, it reaches the Catch
        ' in Tela_Dev_Cheques_Confirmou, which restores the fees.
        Controlador_Devolucao_Descontados.Configuracoes.Cheques_Permite_Alterar_Intervalo = Controlador_Dados.Configuracoes_Manutencao.CHEQUES_PERMITE_ALTERAR_INTERVALO_PADRAO
        Controlador_Devolucao_Descontados.Configuracoes.Cheques_Quantidade_Maxima = Convert.ToInt32(Controlador_Dados.Configuracoes_Manutencao.CHEQUES_QUANTIDADE_MAXIMA_CHEQUES)
        Controlador_Devolucao_Descontados.Configuracoes.Cheques_Maxima_Dias = Convert.ToInt32(Controlador_Dados.Configuracoes_Manutencao.CHEQUES_QUANTIDADE_MAXIMA_DIAS)
        ' The stored interval type is mapped to an Unidade_Medida_Intervalo value through
        ' Ex_Enumeradores.Ler_Item.
        Controlador_Devolucao_Descontados.Configuracoes.Cheques_Tipo_Intervalo = Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Unidade_Medida_Intervalo, String)(Controlador_Dados.Configuracoes_Manutencao.CHEQUES_TIPO_INTERVALO_PADRAO)
        Controlador_Devolucao_Descontados.Configuracoes.Cheques_Prazo = Convert.ToInt32(Controlador_Dados.Configuracoes_Manutencao.CHEQUES_PRAZO_PADRAO)

        ' Percentage caps for discount, interest and fine on the payment screen.
        Controlador_Devolucao_Descontados.Configuracoes.Limite_Percentual_Desconto = 99.9
        Controlador_Devolucao_Descontados.Configuracoes.Limite_Percentual_Juros = 999.9
        Controlador_Devolucao_Descontados.Configuracoes.Limite_Percentual_Multa = 999.9

        ' Change footer and settlement-date grid are hidden; Exibe_Info_Cliente is then announced
        ' as changed so anything bound to it reads it again.
        _Formas_Recebimento.Exibe_Troco_Rodape = False
        _Formas_Recebimento.Exibe_Grid_Data_Quitacao = False
        _Formas_Recebimento.Envia_Propriedade_Alterada("Exibe_Info_Cliente")

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Formas_Recebimento, Tela_Raiz, Tela_Em_Si, True, 300)

        ' Handlers are attached to the new screen instance made in this call, so each opening has
        ' its own pair.
        AddHandler _Formas_Recebimento.Confirmou, AddressOf Processar_Recebimento_Pagamento
        ' A cancelled payment writes the fees back by Ordem onto Controlador.Lista_Selecionados; a
        ' stored Ordem with no matching selected account is skipped.
        AddHandler _Formas_Recebimento.Cancelou, Sub()
                                                     For Each Taxa In _Valores_Taxa_Contas
                                                         Dim Conta = Controlador.Lista_Selecionados.FirstOrDefault(Function(F) F.Ordem = Taxa.Key)
                                                         If Not Conta Is Nothing Then
                                                             Conta.Valor_Taxa = Taxa.Value
                                                         End If
                                                     Next
                                                     _Valores_Taxa_Contas.Clear()
                                                 End Sub
        ' Once the info screen has finished hiding, an empty filtered list starts a new search,
        ' and focus always moves to B_Nova_Busca.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Tela_Dev_Cheques, 300, , , Sub()
                                                                                  If Controlador.Lista_Filtrada.Count = 0 Then
                                                                                      B_Nova_Busca_Click()
                                                                                  End If
                                                                                  B_Nova_Busca.Focus()
                                                                              End Sub)

    End Sub

    ''' <summary>
    ''' Fixes the search to discounted and custodied titles and strips filter fields and the
    ''' credit-card account type.
    ''' </summary>
    Protected Overrides Sub Configurar_Filtro(Filtro_Busca As AccountsSearchScreen)
        Filtro_Busca.Permite_Forma_Grupo_Cartoes = False
        Filtro_Busca.Exibir_Situacoes = False
        ' With the situations hidden, the search takes the titles this screen returns: discounted and still open
        ' (not written off), or in custody.
        Filtro_Busca.Controlador.Pesquisa_Filtro.Situacao_Descontado = True
        Filtro_Busca.Controlador.Pesquisa_Filtro.Situacao_Custodiado = True
        With Filtro_Busca.Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes
            ' These fields are removed from the filter panel; Cliente_Fornecedor is among them,
            ' and in Corporate mode it comes back as a fixed option below.
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Nota_Fiscal)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Caixa)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Tamanho)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Cor)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Status_Conciliacao)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Numero_Processamento)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Programador)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Aux_Num_Int)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Nota)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Cliente_Fornecedor)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Fornecedor)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Maquineta)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Codigo_Barras)

            .Tipos_Remover.Add(Enumerador.Financeiro.Tipos_De_Conta_Grupo.Cartao_Credito)

            ' The filter and account types are refreshed only after both removal lists are filled,
            ' so the removals take effect.
            .Atualiza_Filtro_Pesquisa()
            .Atualiza_Tipos_De_Conta()
        End With
        ' In Corporate mode, searching requires a custody supplier, matching the supplier taken
        ' from the selected titles when the payment is built.
        If S9_Ambiente.Ambiente.Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.CORPORATE Then
            Filtro_Busca.Adiciona_Opcoes_Fixas(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Cliente_Fornecedor)
            Filtro_Busca.Controlador.Pesquisa_Filtro.Por_Fornecedor_Custodia_Obrigatorio = True
        End If
    End Sub
    ''' <summary>
    ''' Validates the selection, runs the base action, then primes the devolution controller and
    ''' info screen for this kind of devolution; any exception is shown as a dialog.
    ''' </summary>
    Public Overrides Sub Clicou_Executar_Acao()
        Try

            ' Leftover fees from a payment that was confirmed are dropped here, since only the
            ' cancel and failure paths clear the dictionary.
            _Valores_Taxa_Contas.Clear()
            Controlador_Devolucao.Validar_Corporate()
            ' Every selected title must have the DESCONTADO or EM_CUSTODIA code; e.g. one
            ' discounted title plus one open title shows the warning and nothing else runs. An
            ' empty selection passes this check.
            If Controlador.Lista_Selecionados.Where(Function(F)
                                                         Return F.Situacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Situacao_Conta.DESCONTADO) AndAlso
                                                                                                   F.Situacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Situacao_Conta.EM_CUSTODIA)
                                                     End Function).Any Then
                Dim Dialogo As New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Você deve escolher apenas contas Descontadas ou Custodiadas.")
                Exit Sub
            End If
            MyBase.Clicou_Executar_Acao()
            ' If the base left _Tela_Dev_Cheques unset, nothing more is prepared.
            If _Tela_Dev_Cheques Is Nothing Then Exit Sub
            ' The total is the sum of the selected titles; interest and fee start at 0 on each run
            ' and are filled in on the info screen before Confirmou reads them.
            Controlador_Devolucao.Valor_Total = Controlador.Valor_Somatoria_Lista_Selecionados
            Controlador_Devolucao.Valor_Juros_Reais = 0
            Controlador_Devolucao.Valor_Taxa_Reais = 0
            _Tela_Dev_Cheques.Titulo_Tela = "Devolução de Faturas e Cheques - Informações"
            _Tela_Dev_Cheques.Exibir_Contas_Bancarias = False
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the columns to collapse and those to make visible from whether the search filter is
    ''' set to checks, then renames the received value and date headers in both grids.
    ''' </summary>
    Protected Overrides Sub Alterar_Visibilidade_Colunas()

        Dim Colunas_Ocultar_Dev_Faturas As List(Of Integer) = Nothing
        Dim Colunas_Ocultar_Dev_Cheques As List(Of Integer) = Nothing


        ' For checks, the interest columns (desagio, subtotal, correction, interest, fine, reason,
        ' charges) are made visible, and invoice-only columns are collapsed.
        If Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cheque Then
            Colunas_Ocultar_Dev_Faturas = New List(Of Integer)(New Integer() {Enumerador.Financeiro.Colunas_Juros.DESAGIO,
                                                                          Enumerador.Financeiro.Colunas_Juros.SUBTOTAL,
                                                                          Enumerador.Financeiro.Colunas_Juros.VALOR_CORRECAO,
                                                                          Enumerador.Financeiro.Colunas_Juros.VALOR_JUROS,
                                                                          Enumerador.Financeiro.Colunas_Juros.VALOR_MULTA,
                                                                          Enumerador.Financeiro.Colunas_Juros.MOTIVO,
                                                                          Enumerador.Financeiro.Colunas_Juros.VALOR_ENCARGOS_JUROS_REAIS})

            Colunas_Ocultar_Dev_Cheques = New List(Of Integer)(New Integer() {Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.FATURA_DUP,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.BOLETO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.DESCRITIVO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.NOTA_FISCAL,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.VENDEDOR,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.VALOR_DEV_REC,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.DATA_DEV_REC,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.CONTA_NUM_DOC,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.GRUPO_NUMERO_CHEQUE,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.PARC_NP_OR,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.HISTORICO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.SITUACAO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.PARCELAMENTO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.DESCONTO_TOTAL,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.DESCONTO_PERCENTUAL_VALOR})
        Else
            ' For other types, only document number and check group number are made visible, and
            ' the interest columns join the collapsed set.
            Colunas_Ocultar_Dev_Faturas = New List(Of Integer)(New Integer() {Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.CONTA_NUM_DOC, Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.GRUPO_NUMERO_CHEQUE})

            Colunas_Ocultar_Dev_Cheques = New List(Of Integer)(New Integer() {Enumerador.Financeiro.Colunas_Juros.DESAGIO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.FATURA_DUP,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.BOLETO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.DESCRITIVO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.NOTA_FISCAL,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.VENDEDOR,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.VALOR_DEV_REC,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.DATA_DEV_REC,
                                                                              Enumerador.Financeiro.Colunas_Juros.SUBTOTAL,
                                                                              Enumerador.Financeiro.Colunas_Juros.VALOR_CORRECAO,
                                                                              Enumerador.Financeiro.Colunas_Juros.VALOR_JUROS,
                                                                              Enumerador.Financeiro.Colunas_Juros.VALOR_MULTA,
                                                                              Enumerador.Financeiro.Colunas_Juros.MOTIVO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.PARC_NP_OR,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.HISTORICO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.SITUACAO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.PARCELAMENTO,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.DESCONTO_TOTAL,
                                                                              Enumerador.Financeiro.Colunas_Juros.VALOR_ENCARGOS_JUROS_REAIS,
                                                                              Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.DESCONTO_PERCENTUAL_VALOR})

        End If

        ' Columns are found by Tag, which holds the enumerator value; the same headers are set in
        ' the filtered grid and in the user's list.
        Dim Col_Rec_Lista_Filtrada = DataGrid_Lista_Filtrada.Columns.FirstOrDefault(Function(F As JaltarioDataGridColumn) F.Tag = Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.VALOR_DEV_REC)
        Col_Rec_Lista_Filtrada.Header = "Valor Rec"

        Dim Col_Data_Lista_Filtrada = DataGrid_Lista_Filtrada.Columns.FirstOrDefault(Function(F As JaltarioDataGridColumn) F.Tag = Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.DATA_DEV_REC)
        Col_Data_Lista_Filtrada.Header = "Data Rec"

        Dim Col_Rec_Minha_Lista = DataGrid_Minha_Lista.Columns.FirstOrDefault(Function(F As JaltarioDataGridColumn) F.Tag = Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.VALOR_DEV_REC)
        Col_Rec_Minha_Lista.Header = "Valor Rec"

        Dim Col_Data_Minha_Lista = DataGrid_Minha_Lista.Columns.FirstOrDefault(Function(F As JaltarioDataGridColumn) F.Tag = Enumerador.Financeiro.Colunas_Minha_Lista_Manutencao.DATA_DEV_REC)
        Col_Data_Minha_Lista.Header = "Data Rec"

        ' Collapsing runs before the visible pass, so a Tag that appears in both lists ends up
        ' visible; within each grid only the first column with a matching Tag is changed.
        If Not Colunas_Ocultar_Dev_Cheques Is Nothing Then
            For Each Coluna In Colunas_Ocultar_Dev_Cheques
                For Each C As JaltarioDataGridColumn In DataGrid_Lista_Filtrada.Columns
                    If C.Tag = Coluna Then
                        C.Visibility = System.Windows.Visibility.Collapsed
                        Exit For
                    End If
                Next
                For Each C As JaltarioDataGridColumn In DataGrid_Minha_Lista.Columns
                    If C.Tag = Coluna Then
                        C.Visibility = System.Windows.Visibility.Collapsed
                        Exit For
                    End If
                Next
            Next
        End If

        If Not Colunas_Ocultar_Dev_Faturas Is Nothing Then
            For Each Coluna In Colunas_Ocultar_Dev_Faturas
                For Each C As JaltarioDataGridColumn In DataGrid_Lista_Filtrada.Columns
                    If C.Tag = Coluna Then
                        C.Visibility = System.Windows.Visibility.Visible
                        Exit For
                    End If
                Next
                For Each C As JaltarioDataGridColumn In DataGrid_Minha_Lista.Columns
                    If C.Tag = Coluna Then
                        C.Visibility = System.Windows.Visibility.Visible
                        Exit For
                    End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Help popup kept between clicks so that its Situacao can be checked.
    ''' </summary>
    Private _ajudaDevolucaoCheques As Ajuda_Devolucao_Cheques

    Public Overrides Sub Clicou_Help_Tela()
        ' A new popup is made only when none exists or the last one is Fechado; clicks while it is
        ' open do nothing.
        If _ajudaDevolucaoCheques Is Nothing OrElse _ajudaDevolucaoCheques.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _ajudaDevolucaoCheques = New Ajuda_Devolucao_Cheques
            _ajudaDevolucaoCheques.Mostrar(Me, B_Ajuda)
        End If
    End Sub
End Class
