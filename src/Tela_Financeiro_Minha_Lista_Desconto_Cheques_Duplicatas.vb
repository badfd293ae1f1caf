' Configures a discount screen for cheques and invoices on top of the generic "Minha Lista"
' maintenance screen. The user builds a list, and B_Adicionar_Click keeps cheques and other
' account types from being mixed in it. Clicou_Executar_Acao then validates the selection, resets
' the discount values in Controlador_Dados and opens a CustodyDiscountControl. When that control
' confirms, the chosen client and chart-of-accounts details are carried into a new
' ReceiptPaymentScreen with most payment options turned off. Confirming that screen awaits
' Controlador_Dados.Receber; on success the list is cleared and a print prompt follows, and on
' failure a fresh receipt screen is built. Controlador_Dados, _Tela_Desconto and
' _Formas_Recebimento are the state shared across these steps.
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Partial Public Class Tela_Financeiro_Minha_Lista_Desconto_Cheques_Duplicatas
    Inherits Tela_Financeiro_Minha_Lista_Manutencao

#Region " Variaveis Globais "

    ''' <summary>
    ''' Replaced with a new instance on every accepted Executar click; since it is WithEvents, the
    ''' Handles clauses below follow each new instance, so only the latest discount control raises
    ''' Confirmou or Cancelou here.
    ''' </summary>
    Private WithEvents _Tela_Desconto As CustodyDiscountControl
    ''' <summary>
    ''' Typed reference to the controller given to the constructor; every step reads and writes the
    ''' discount values, simulator and receipt controller through it.
    ''' </summary>
    Private _Controlador_Dados As Classe_Financeiro_Contas_Manutencao_Desconto_Cheques_Duplicatas_v2
    Public Property Controlador_Dados() As Classe_Financeiro_Contas_Manutencao_Desconto_Cheques_Duplicatas_v2
        Get
            Return _Controlador_Dados
        End Get
        Set(ByVal value As Classe_Financeiro_Contas_Manutencao_Desconto_Cheques_Duplicatas_v2)
            _Controlador_Dados = value
        End Set
    End Property

#End Region

#Region " Sobreposições "

    ''' <summary>
    ''' Phrase fragments the base screen takes for its remove prompts and tooltip, worded for grid
    ''' rows.
    ''' </summary>
    Public Overrides ReadOnly Property Parte_Frase_Remover() As String
        Get
            Return "a(s) linha(s) selecionada(s)"
        End Get
    End Property
    Public Overrides ReadOnly Property Parte_Frase_Tooltip_Remover() As String
        Get
            Return "Remover linha da lista"
        End Get
    End Property
    Public Overrides ReadOnly Property Parte_Frase_Remover_Sem_Itens() As String
        Get
            Return "uma linha"
        End Get
    End Property
    Public Overrides ReadOnly Property Parte_Frase_Remover_Todos() As String
        Get
            Return "de linhas"
        End Get
    End Property

#End Region

#Region "Construtor"

    ''' <summary>
    ''' Controlador goes to the base constructor and is also kept typed in Controlador_Dados, so
    ''' discount-only members can be reached without casting.
    ''' </summary>
    Public Sub New(ByVal Controlador As Classe_Financeiro_Contas_Manutencao_Desconto_Cheques_Duplicatas_v2)
        MyBase.New(Enumerador.Tela_Origem_Logs.Financeiro_Minha_Lista_Desconto_Cheques_Duplicatas,
                   Controlador,
                   "Descontar",
                   Nothing,
                   Nothing,
                   Nothing,
                   Nothing)

        ' No help or cancel button on this screen, and the corporate icon is shown.
        Me.Disponibilidade_Help_Tela = False
        Me.Disponibilidade_Botao_Cancelar = False
        Me.Mostra_Icone_Corporate = True
        Me.Controlador_Dados = Controlador

        Me.Titulo_Tela = "Desconto de Faturas e Cheques"

    End Sub

#End Region

#Region " Pagamento / Recebimento "

    ''' <summary>
    ''' Runs after the base configuration so these settings win. It turns off the settlement-date
    ''' grid, summary, change footer, partial receipt, overpayment and every payment type but bank
    ''' account. It is called from _Tela_Desconto_Confirmou once _Formas_Recebimento holds the new
    ''' screen, so it acts on that instance.
    ''' </summary>
    Protected Overrides Sub Configura_Recebimento_Pagamento(ByVal Lista_Selecionada As ObjectModel.ObservableCollection(Of IFinanceiro_Contas))
        MyBase.Configura_Recebimento_Pagamento(Lista_Selecionada)

        Me._Formas_Recebimento.Exibe_Grid_Data_Quitacao = False

        Me._Formas_Recebimento.Permite_Resumo = False
        Me._Formas_Recebimento.Exibe_Troco_Rodape = False

        Me._Formas_Recebimento.Controlador.Configuracoes.Pergunta_Se_Troco_Transforma_Em_Credito = False

        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Recebimento_Parcial = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Pagamento_Maior_Que_Total = False

        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Vale = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Cheque = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Conta_Caderno = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Lancamento_Nao_Identificado = False
        ' Bank account is the only option in this block left to a permission; every other Permite_
        ' flag here is forced False.
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Conta_Bancaria = Me.Controlador_Dados.Permissoes.PERMITE_CONTA_BANCARIA
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Troca_Produto = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Cheque_Cliente = False


        Me._Formas_Recebimento.Exibe_Aba_Cheque = False
        Me._Formas_Recebimento.Exibe_Aba_Cartao = False
        Me._Formas_Recebimento.Exibe_Aba_Credito = False
        Me._Formas_Recebimento.Exibe_Aba_Parcelamento = False
    End Sub

#End Region

#Region " Busca "

    ''' <summary>
    ''' Only accounts that are open or returned can be searched for, and the card account group is
    ''' removed from the type list.
    ''' </summary>
    Protected Overrides Sub Configurar_Filtro(ByVal Filtro_Busca As AccountsSearchScreen)

        With Filtro_Busca
            .Permite_Devolvido = True
            .Permite_Em_Aberto = True
            .Permite_Descontado = False
            .Permite_Cancelado = False
            .Permite_Custodiado = False
            .Permite_Depositado = False
            .Permite_Descontado_Baixado = False
            .Permite_Forma_Grupo_Cartoes = False
            .Permite_Formas_Pagamento_Cartao_Credito = False
            .Permite_Quitado = False
            .Permite_Repassado = False
            .Permite_Somente_Renegociados = False
            .Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Tipos_Remover.Add(Enumerador.Financeiro.Tipos_De_Conta_Grupo.Cartao)
            ' Comes after the Add, so the refresh is made with the card group already in
            ' Tipos_Remover.
            .Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Atualiza_Tipos_De_Conta()
            ' Only for the credit version: the receivables filter options are added, a bank is
            ' required and the cash check is cleared.
            If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Vers_Credito Then
                .Adiciona_Opcoes_Fixas(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Itens_Tela_Contas_A_Receber)
                .Controlador.Pesquisa_Filtro.Por_Banco_Obrigatorio = True
                .Controlador.Pesquisa_Filtro.Check_Caixa = False
            End If
        End With

    End Sub

#End Region

#Region "Eventos"

#Region " Clique em Botoes "

    ''' <summary>
    ''' Checks run in order and the first failure shows a dialog and stops: corporate validation, an
    ''' empty selection, a situation other than open or returned, and then the two Custodia-only
    ''' rules. Only after all of these are the discount values reset and the discount control
    ''' opened.
    ''' </summary>
    Public Overrides Sub Clicou_Executar_Acao()

        Dim Tipo_Desconto As Enumerador.Financeiro.Tipos_De_Conta_Grupo

        Try
            Me.Controlador_Dados.Validar_Corporate()
            ' An empty selection stops here, before any controller value is reset.
            If (Me.Controlador.Lista_Selecionados.Count = 0) Then
                Dialogo.Exibir(Me.Tela_Raiz,
                               Me.Tela_Em_Si,
                               "Atenção",
                               "Selecione ao menos uma fatura ou cheque para fazer a baixa.",
                               Botao_Focado:=Me.B_Receber)
            Else
                ' Situacao holds a code as text, compared as the column holds it. Every
                ' selected account must be Em_Aberto or Devolvido, and one other value blocks the
                ' whole action.
                If Not Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2.Abertas_Ou_Devolvidas(Me.Controlador.Lista_Selecionados) Then

                    Dialogo.Exibir(Me.Tela_Raiz,
                                   Me.Tela_Em_Si,
                                   "Atenção",
                                   "Selecione somente contas com a situação 'Em Aberto' ou 'Devolvido'.",
                                   Botao_Focado:=Me.B_Receber)
                Else
                    ' From the Custodia origin only these four type codes may be discounted. One
                    ' selected account with any other Tipo_Conta makes the Count 1 or more, shows
                    ' the dialog and leaves without touching the controller.
                    If (Me.Controlador_Dados.Tela_Origem = Enumerador.Financeiro.Tela_De_Origem.Custodia) Then
                        If (Me.Controlador.Lista_Selecionados.Where(Function(F) Not {Classe_Financeiro_Contas_Filtros_v2.Codigo(Enumerador.Financeiro.Tipos_Conta.Cheque),
                                                                                      Classe_Financeiro_Contas_Filtros_v2.Codigo(Enumerador.Financeiro.Tipos_Conta.Duplicata),
                                                                                      Classe_Financeiro_Contas_Filtros_v2.Codigo(Enumerador.Financeiro.Tipos_Conta.Carnê),
                                                                                      Classe_Financeiro_Contas_Filtros_v2.Codigo(Enumerador.Financeiro.Tipos_Conta.Carteira)}.Contains(F.Tipo_Conta)).Count > 0) Then
                            Dialogo.Exibir(Me.Tela_Raiz,
                                           Me.Tela_Em_Si,
                                           "Atenção",
                                           "Selecione somente contas do tipo 'Cheque', 'Carteira', 'Boleto' e 'Carnê'.",
                                           Botao_Focado:=Me.B_Receber)
                            Exit Sub
                        End If
                    End If

                    ' Custodia only: an account is blocked when its due date is on or before the
                    ' user's selected date. With the selected date on the 10th, a title due on the
                    ' 10th is refused and one due on the 11th passes.
                    If Me.Controlador_Dados.Tela_Origem = Enumerador.Financeiro.Tela_De_Origem.Custodia AndAlso Me.Controlador.Lista_Selecionados.Any(Function(F) F.Data_Vencimento <= Ambiente.Sistema.Instancia.Data_Selecionada_Usuario) Then
                        Dialogo.Exibir(Me.Tela_Raiz,
                                       Me.Tela_Em_Si,
                                       "Atenção",
                                       "Não é possível selecionar contas já vencidas ou com vencimento na data atual.",
                                       Botao_Focado:=Me.B_Receber)
                        Exit Sub
                    End If
                    ' Each new discount begins from the sum of the selection with both fee fields
                    ' at zero, so figures from an earlier discount do not carry over.
                    Me.Controlador_Dados.Valor_Total = Me.Controlador.Valor_Somatoria_Lista_Selecionados
                    Me.Controlador_Dados.Valor_Taxa_Reais = 0
                    Me.Controlador_Dados.Valor_Taxa_Porcentagem = 0

                    ' The simulator is cleared before Informar_Contas below, so it holds only the
                    ' current selection.
                    Me.Controlador_Dados.Simulador.Limpar_Propriedades()

                    Me.Controlador_Dados.Detalhe_Cli_For.Inicializar()
                    Me.Controlador_Dados.Detalhe_Conta_Bancaria.Inicializar()
                    Me.Controlador_Dados.Detalhe_Plano_Contas3_Conta_Pagar.Inicializar()

                    ' Zeroed here; _Tela_Desconto_Confirmou later overwrites it with the client
                    ' chosen on the discount control.
                    Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Salvar = 0
                    Me.Controlador_Dados.Simulador.Informar_Contas(Me.Controlador.Lista_Selecionados)

                    'alterado para colocar a opcao de Desconto de Faturas / Cheques
                    'contas agrupadas ou nao
                    Tipo_Desconto = If(Me.Filtro_Busca.Grupo_Parcelamentos.IsChecked,
                                       Enumerador.Financeiro.Tipos_De_Conta_Grupo.Duplicata,
                                       Enumerador.Financeiro.Tipos_De_Conta_Grupo.Cheque)
                    ' A checked parcel-grouping box gives Duplicata and an unchecked one gives
                    ' Cheque; Tipo_Acao is set before the control is built from Controlador_Dados.
                    Me.Controlador_Dados.Tipo_Acao = Tipo_Desconto

                    ' A new control is built on every run, and the WithEvents field moves the
                    ' Confirmou and Cancelou handlers to it.
                    Me._Tela_Desconto = New CustodyDiscountControl(Me.Controlador_Dados, "", "", "", "", True)
                    Exibir_Tela(Me._Tela_Desconto, Tela_Raiz, Tela_Em_Si)

                    ' The history text is set after the control is shown, and the two branches
                    ' cover both values Tipo_Desconto can hold here.
                    If Tipo_Desconto = Enumerador.Financeiro.Tipos_De_Conta_Grupo.Duplicata Then
                        Me.Controlador_Dados.Descricao_Historico = "Desconto de faturas."
                    ElseIf Tipo_Desconto = Enumerador.Financeiro.Tipos_De_Conta_Grupo.Cheque Then
                        Me.Controlador_Dados.Descricao_Historico = "Desconto de cheques."
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception in the Try, including one thrown by Validar_Corporate, ends in this
            ' message dialog with nothing further done.
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for the receipt screen's Confirmou; it is attached both when the screen is built in
    ''' _Tela_Desconto_Confirmou and to every replacement screen made below.
    ''' </summary>
    Private Async Sub Formas_Recebimento_Pagamento_Confirmou()

        Dim Lista_Relatorio As ObjectModel.ObservableCollection(Of IFinanceiro_Contas)

        Dim Recebeu_Titulos As Boolean


        ' Built from the selection before Receber and Limpar_Minha_Lista run; this collection, not
        ' the selection, is what the print prompt passes to the report.
        Lista_Relatorio = ToObservableCollection(Of IFinanceiro_Contas)(CType(Me.Controlador.Lista_Selecionados, System.Collections.IList))

        ' Abrir_Modal_Senha is the negation of Senha_Esta_Bloqueada_Tempo_Aba_Financeiro, so the
        ' password modal is requested only when that flag is False.
        Recebeu_Titulos = Await Me.Controlador_Dados.Receber(clientes_Select:=Me.Controlador.Lista_Selecionados,
                                                             Abrir_Modal_Senha:=(Not Ambiente.Toolkit.Senha_Esta_Bloqueada_Tempo_Aba_Financeiro))

        ' True clears the list and asks about printing. False keeps the selection and puts a new
        ' receipt screen over the same Formas_Recebimento_Pagamento.
        If Recebeu_Titulos Then

            Me.Limpar_Minha_Lista()
            Verifica_Configuracao(Lista_Relatorio)
        Else
            Me._Formas_Recebimento = New ReceiptPaymentScreen(Me.Controlador_Dados.Formas_Recebimento_Pagamento,
                                                              Nothing,
                                                              Nothing)
            Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Pagamento_Maior_Que_Total = False
            Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Recebimento_Maior_Que_Total = False
            ' Attached to the new instance, so confirming the retry screen runs this method again;
            ' this repeats until Receber returns True.
            AddHandler Me._Formas_Recebimento.Confirmou, AddressOf Formas_Recebimento_Pagamento_Confirmou


            Me._Formas_Recebimento.Focus()
        End If


    End Sub

    ''' <summary>
    ''' The print prompt is the last step after a successful receipt, and the base completion step
    ''' runs whichever button is chosen.
    ''' </summary>
    Private Sub Verifica_Configuracao(Lista_Relatorio As ObjectModel.ObservableCollection(Of IFinanceiro_Contas))

        Dim Dialogo_Impressao As Dialogo

        Dialogo_Impressao = New Dialogo(Me.Tela_Raiz,
                                        Me.Tela_Em_Si,
                                        "Atenção",
                                        "Deseja imprimir a relação de cheques e faturas?",
                                        {"Sim", "Não"},
                                        {"Estilo_Botao_Busca", "Estilo_Botao_Apagar"},
                                        False,
                                        "Sim",
                                        Tamanhos_Dialogo_Modal.Medio,
                                        Nothing,
                                        Nothing,
                                        False,
                                        "",
                                        True,
                                        False)
        AddHandler Dialogo_Impressao.Dialogo_Concluido,
                           Sub(ByVal Dlg As Dialogo,
                               ByVal DC_e As Dialogo_Concluido_EventArgs)
                               ' The check compares against button text, so it must match the
                               ' "Sim" label passed in the button array above.
                               If Dlg.Botao_Selecionado = "Sim" Then
                                   Abrir_Relatorio_Parcelas_Cheques_Descontados(Lista_Relatorio)
                               End If
                               ' Runs after the report for "Sim" and on its own for "Não".
                               MyBase.Verifica_Configuracao_Apos_Concluir()
                           End Sub

    End Sub

    ''' <summary>
    ''' Without the discount configuration permission only a message appears; with it the opening is
    ''' logged and then the configuration screen is shown.
    ''' </summary>
    Public Overrides Sub Clicou_Menu_Configurar()

        Dim Tela_Configuracao As UC_Financeiro_Configuracao_Desconto_Faturas_Cheques

        If Not Classe_Permissoes_Telas_Configuracao.DESCONTO_DUPLICATAS_CHEQUES Then
            Dialogo.Exibir(Me.Tela_Raiz,
                           Me.Tela_Em_Si,
                           "Atenção",
                           "O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para abrir a tela de configurações.",
                           Botao_Focado:=Me.MenuItem_Opcoes)
        Else
            Tela_Configuracao = New UC_Financeiro_Configuracao_Desconto_Faturas_Cheques(Me.Controlador_Dados.Configuracoes_Manutencao)
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Financeiro,
                                                  S9_Classe_Dados.Util.Log.[Enum].Telas.Financeiro_Configuracao_Desconto_Faturas_Cheques,
                                                  S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.Abrir)
            Exibir_Tela(Tela_Configuracao, Tela_Raiz, Tela_Em_Si)
        End If

    End Sub


    Private Sub _Tela_Desconto_Confirmou() Handles _Tela_Desconto.Confirmou
        ' Each discount is settled anew, with only its own titles and the charges as its discount: a second discount on
        ' the screen, or this one confirmed again, carries nothing of an earlier settlement.
        Me.Controlador_Dados.Preparar_Recebimento(Me.Controlador.Lista_Selecionados)

        ' The client's save value, key and detail chosen on the discount control are copied into
        ' the receipt controller's client detail. Desabilita_Buscas is set True for the copy and
        ' False after it, as is done again for the chart of accounts below.
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Desabilita_Buscas = True
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Salvar = Me.Controlador_Dados.Detalhe_Cli_For.Valor_Salvar
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Chave = Me.Controlador_Dados.Detalhe_Cli_For.Valor_Chave
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Detalhe = Me.Controlador_Dados.Detalhe_Cli_For.Valor_Detalhe
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Desabilita_Buscas = False

        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Plano_Contas3.Desabilita_Buscas = True
        ' The payable chart-of-accounts detail from the discount step becomes the receipt's
        ' Detalhe_Plano_Contas3.
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Plano_Contas3.Valor_Salvar = Me.Controlador_Dados.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Salvar
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Plano_Contas3.Valor_Chave = Me.Controlador_Dados.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Chave
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Plano_Contas3.Valor_Detalhe = Me.Controlador_Dados.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Detalhe
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Plano_Contas3.Desabilita_Buscas = False

        ' A new receipt screen is built on every confirm. The flags set next come before
        ' Configura_Recebimento_Pagamento, which sets some of them again.
        Me._Formas_Recebimento = New ReceiptPaymentScreen(Me.Controlador_Dados.Formas_Recebimento_Pagamento,
                                                          Nothing,
                                                          Nothing)
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Alterar_Desconto = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Conta_Caderno = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Recebimento_Parcial = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Troca_Produto = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Vale = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Credito = False


        Me._Formas_Recebimento.Envia_Propriedade_Alterada("Exibe_Info_Cliente")
        Me.Configura_Recebimento_Pagamento(Me.Controlador.Lista_Selecionados)

        ' Set after Configura_Recebimento_Pagamento and its base call, so overpayment in either
        ' direction stays off whatever those calls set.
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Pagamento_Maior_Que_Total = False
        Me._Formas_Recebimento.Controlador.Configuracoes.Permite_Recebimento_Maior_Que_Total = False
        AddHandler Me._Formas_Recebimento.Confirmou, AddressOf Formas_Recebimento_Pagamento_Confirmou

        Exibir_Tela(Me._Formas_Recebimento, Tela_Raiz, Tela_Em_Si)
    End Sub

    ''' <summary>
    ''' Clears the controller's properties, hides the discount control and, when the fade ends,
    ''' returns focus to B_Receber.
    ''' </summary>
    Private Sub Tela_Desconto_Cancelou() Handles _Tela_Desconto.Cancelou
        Me.Controlador_Dados.Limpar_Propriedades()
        Ocultar_Tela(_Tela_Desconto,
                     Animar_Opacidade:=Sub()
                                           Me.B_Receber.Focus()
                                       End Sub)
    End Sub

#End Region

#End Region

#Region " Overrides Tela Manutencao "

    ''' <summary>
    ''' Works on Lista_Filtrada_Selecionados, the search-grid selection, not on Lista_Selecionados,
    ''' which Executar uses.
    ''' </summary>
    Protected Overrides Sub B_Adicionar_Click()

        If (Me.Controlador.Lista_Filtrada_Selecionados.Count = 0) Then
            Dialogo.Exibir(Me.Tela_Raiz,
                           Me.Tela_Em_Si,
                           "Atenção",
                           "Selecione ao menos um registro para incluir na lista.")
        Else
            If (Me.Controlador.Minha_Lista.Count > 0) Then
                ' The type of the first item in Minha_Lista is compared with the first selected
                ' item of Lista_Filtrada. Cheques and non-cheques cannot be mixed, and an empty
                ' Minha_Lista skips the check.
                If (((Me.Controlador.Minha_Lista.First.Tipo_Conta = Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Cheque)) And (Me.Controlador.Lista_Filtrada_Selecionados.First.Tipo_Conta <> Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Cheque))) OrElse _
                    ((Me.Controlador.Minha_Lista.First.Tipo_Conta <> Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Cheque)) And (Me.Controlador.Lista_Filtrada_Selecionados.First.Tipo_Conta = Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Cheque)))) Then
                    Dialogo.Exibir(Me.Tela_Raiz,
                                   Me.Tela_Em_Si,
                                   "Atenção",
                                   "Apenas um tipo de conta pode ser adicionado à 'Minha Lista'.")
                Else
                    ' Types are compared only as cheque or not cheque: a Duplicata first in the
                    ' list and a Carnê first in the selection both count as non-cheque and are
                    ' passed to the base.
                    MyBase.B_Adicionar_Click()
                End If
            Else
                MyBase.B_Adicionar_Click()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each grid must have a column with Tag 16: FirstOrDefault returns Nothing otherwise, and
    ''' setting Header on it throws.
    ''' </summary>
    Protected Overrides Sub Alterar_Visibilidade_Colunas()

        Me.DataGrid_Lista_Filtrada.Columns.FirstOrDefault(Function(col As JaltarioDataGridColumn) col.Tag = 16).Header = "Valor Rec. Pag."
        Me.DataGrid_Minha_Lista.Columns.FirstOrDefault(Function(col As JaltarioDataGridColumn) col.Tag = 16).Header = "Valor Rec. Pag."

        ' These 15 tags are collapsed in both grids, and columns not listed keep whatever
        ' visibility they already had.
        Dim Codigo_Visivel As List(Of Integer) = New List(Of Integer)(New Integer() {9, 10, 11, 12, 14, 16, 17, 25, 26, 27, 28, 32, 34, 35, 36})

        If (Codigo_Visivel IsNot Nothing) Then

            For Each Codigo In Codigo_Visivel
                ' Exit For stops at the first column carrying the tag, so in each grid only that
                ' first match is collapsed.
                For Each ColunaListaFiltrada As JaltarioDataGridColumn In Me.DataGrid_Lista_Filtrada.Columns
                    If (ColunaListaFiltrada.Tag = Codigo) Then
                        ColunaListaFiltrada.Visibility = System.Windows.Visibility.Collapsed
                        Exit For
                    End If
                Next
                For Each ColunaListaFiltrada As JaltarioDataGridColumn In Me.DataGrid_Minha_Lista.Columns
                    If (ColunaListaFiltrada.Tag = Codigo) Then
                        ColunaListaFiltrada.Visibility = System.Windows.Visibility.Collapsed
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub

#End Region

End Class
