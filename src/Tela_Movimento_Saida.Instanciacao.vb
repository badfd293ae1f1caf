' Supplies the outgoing-sale versions of the sub-screens and panels that the base movement screen
' creates through its overridable factory functions, and prepares the receipt/payment tab before
' it opens. Prepara_Aba_Financeiro confirms the exchanged products, shows an expired credit limit,
' and sets up the payment controller's return, credit, overdue-account, price-table and
' boleto-account state. Confirmou_Recebimento_Pagamento either sends the user back to the items
' tab or sets _Recibo_Apos_Gravar and starts the save. Pos_Gravacao_Recibo then reads and clears
' that flag to decide whether the receipt is shown before the asynchronous chain continues. The
' release button on the payment panel grants the payment-form permission through an employee
' password check.
Imports S9_Ambiente.Enumerador
Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes

Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements S9_Classes.ITEF_Envio_Nota

#Region "Campos"
    ''' <summary>
    ''' Replaced on each click of the release button in the payment panel. The Classe_Funcionarios
    ''' it returns reports its password result to Senha_Valida_Liberar_Alteracao_Forma_Pagamento.
    ''' </summary>
    Private Controle_Classes_Usuario_Atual As S9_Recursos.Controle_Classes
#End Region

#Region "Comportamento Tela Pai"
    ''' <summary>
    ''' Builds the receipt/payment panel on the movement's payment-form controller, with the cash
    ''' register given by Ordem_Caixa already selected. Both details are initialized before the
    ''' register value is assigned.
    ''' </summary>
    Protected Overrides Function Instanciar_UC_Movimento_Recebimento_Pagamento(Ordem_Caixa As Integer) As ReceiptPaymentScreen
        Dim _UC_Movimento_Recebimento_Pagamento = New ReceiptPaymentScreen(Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento, Tela_Raiz, Tela_Em_Si)
        _UC_Movimento_Recebimento_Pagamento.Controlador.Inicializar_Detalhe_Caixa()
        _UC_Movimento_Recebimento_Pagamento.Controlador.Inicializar_Detalhe_Cli_For()
        _UC_Movimento_Recebimento_Pagamento.Controlador.Detalhe_Caixa.Valor_Salvar = Ordem_Caixa

        Configurar_Controladores_UC_Recebimento_Pagamento(_UC_Movimento_Recebimento_Pagamento)

        ' Each click builds a new Controle_Classes and employee class, points its password prompt
        ' at Libera_Senha and subscribes before asking for validation, so the result always
        ' reaches the handler.
        AddHandler _UC_Movimento_Recebimento_Pagamento.Liberar_Alterar_Formas_Pgto.Click,
            Sub()
                Controle_Classes_Usuario_Atual = New S9_Recursos.Controle_Classes(S9_Recursos.Controle_Classes.Formatos_Identificacao.Usuario)
                Dim _Classe_Funcionario As S9_Classes.Classe_Funcionarios = CType(Controle_Classes_Usuario_Atual.Retorna_Classe("Funcionarios"), S9_Classes.Classe_Funcionarios)
                _Classe_Funcionario.Inicializar_Senha = S9_Funcoes.Tela.Libera_Senha
                AddHandler _Classe_Funcionario.Senha_Inicializada, AddressOf Senha_Valida_Liberar_Alteracao_Forma_Pagamento
                _Classe_Funcionario.Validar_Alterar_Forma_Recebimento_Pagamento_Agrupado()
            End Sub

        Return _UC_Movimento_Recebimento_Pagamento
    End Function

    ''' <summary>An employee with the right released the change of payment forms: it stays released for this screen.</summary>
    Private Sub Senha_Valida_Liberar_Alteracao_Forma_Pagamento(Liberado As Boolean, Ordem_Funcionario As Integer)
        ' When the release is refused, a dialog is shown and the permission is left as it was.
        If Not Liberado Then
            Exibir_Dialogo("Atenção", "A alteração das formas de pagamento não foi liberada.", Retorna_Objeto_Foco_Aba_Atual())
            Exit Sub
        End If
        ' Grants the permission in the movement's own permission set, then runs the same access
        ' check that Prepara_Aba_Financeiro uses, so the panel shows the new state without being
        ' reopened.
        Controlador_Movimento.Permissoes_Movimento.Liberar_Permissao("VENDAS_PODE_GRAVAR_FORMA_PAGTO")
        Verificar_Permissao_Acesso_Formas_Pagamento()
    End Sub

    Protected Overrides Function Instanciar_Tela_Busca(
        Controlador_Busca As S9_Classes.Classe_Movimento,
        Permite_Checkout As Boolean) As MovementSearchScreen
        ' Opens the search for outgoing movements. Permite_Checkout is passed through unchanged.
        Return New Tela_Movimento_Busca_Saida(Controlador_Busca, Tela_Raiz, Tela_Em_Si, Permite_Checkout)
    End Function

    Protected Overrides Function Instancia_Troca_Operacao() As OperationSwapControl
        Return New UC_Movimento_Troca_Operacao_Saida(Me)
    End Function

    Protected Overrides Function Instancia_Troca_Modelo_Nota() As UC_Movimento_Troca_Modelo_Nota
        Return New UC_Movimento_Troca_Modelo_Nota_Saida(Me)
    End Function

    ''' <summary>
    ''' Unlike the neighbouring factories, this one returns the base presence-indicator control
    ''' rather than an outgoing variant.
    ''' </summary>
    Protected Overrides Function Instancia_Troca_Indicador_Presencial() As UC_Movimento_Troca_Presencial
        Return New UC_Movimento_Troca_Presencial(Me)
    End Function

    ''' <summary>
    ''' Represena_Comissionado is passed straight to the outgoing client-swap control.
    ''' </summary>
    Protected Overrides Function Instancia_Troca_Cli_For(Optional Represena_Comissionado As Boolean = False) As CustomerSwapControl
        Return New UC_Movimento_Troca_Cliente_Saida(Me, Represena_Comissionado)
    End Function

    Protected Overrides Function Instancia_Troca_Tabela() As UC_Movimento_Troca_Tabela
        Return New UC_Movimento_Troca_Tabela_Saida(Me)
    End Function

    Protected Overrides Function Instanciar_Tela_Digita_Grade() As Tela_Digita_Grade
        ' The grade entry uses the client's state, the current operation, the sale's price table
        ' and the client's Simples Nacional flag. The literal arguments are passed as they stand.
        Return New Tela_Digita_Grade(
            Digita_Grade,
            Controlador_Movimento.Controlador_Cli_For.Linha.Estado,
            Controlador_Movimento.Controlador_Operacoes.Linha,
            "",
            Nothing,
            True,
            True,
            False,
            Controlador_Movimento.Linha.Ordem_Tabela_Preco,
            Controlador_Movimento.Controlador_Cli_For.Linha.Usar_Impostos_Simples_Nacional
                                                      )
    End Function

    Protected Overrides Function Instanciar_Tela_Despesas_Acessoarias() As Tela_Movimento_Despesas_Acessorias
        ' The expenses screen reuses the product search from the items header.
        Return New Tela_Movimento_Despesas_Acessorias(Me._UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, Me)
    End Function

    Protected Overrides Function Instanciar_Tela_Descontos() As UC_Movimento_Descontos_Acrescimos
        Return Modulo_Movimento_Saida.Instanciar_Tela_Descontos(Me, Controlador_Movimento)
    End Function

    ''' <summary>
    ''' After the configurations load, each property name of Configuracoes_Movimento, found by
    ''' reflection, is sent to Envia_Propriedade_Alterada, so anything bound to any of them reads
    ''' the new values.
    ''' </summary>
    Protected Sub Controlador_Configuracoes_Carregadas() Handles _Controlador_Movimento.Configuracoes_Carregadas
        For Each _Propriedade In Controlador_Movimento.Configuracoes_Movimento.GetType().GetProperties()
            Controlador_Movimento.Configuracoes_Movimento.Envia_Propriedade_Alterada(_Propriedade.Name)
        Next
    End Sub

    ''' <summary>
    ''' Empty hook. It runs after the configurations screen is created and before it is displayed,
    ''' so a subclass can adjust the screen.
    ''' </summary>
    Protected Overridable Sub Configura_Tela_Configuracoes(Tela As Tela_Saidas_Configuracoes)

    End Sub

    Public Overrides Sub Chama_Tela_Configuracoes(
        Container_Raiz As System.Windows.Controls.Grid,
        Container_Desabilitar As System.Windows.Controls.Grid)

        ' Without the VENDAS_SAIDAS permission, a dialog names the current user's Apelido and the
        ' method returns. No screen is created and nothing is logged.
        If Not S9_Classes.Classe_Permissoes_Telas_Configuracao.VENDAS_SAIDAS Then
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           "O funcionário '" & Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.")

            Exit Sub
        End If
        _Tela_Saidas_Configuracoes = New Tela_Saidas_Configuracoes(Me, Controlador_Movimento.Configuracoes_Movimento)

        Configura_Tela_Configuracoes(_Tela_Saidas_Configuracoes)

        Modulo_Animacoes.Exibir_Tela(_Tela_Saidas_Configuracoes,
                                     Container_Raiz,
                                     Container_Desabilitar)

        ' The log entry is written only after the screen is displayed.
        Grava_Log_V2(Util.Log.Enum.Acao_INTERMEDIARIO.Entrada_de_Mercadoria, "Abriu tela de configurações.")
    End Sub

    ''' <summary>
    ''' Async Sub, so callers cannot wait for it. When the panel is visible without an installment
    ''' plan, the confirmation only closes the keyboard, or it returns to the items tab and clears
    ''' the confirmed flag. Otherwise it starts the save.
    ''' </summary>
    Protected Overrides Async Sub Confirmou_Recebimento_Pagamento()
        'Sai da tela imdiatamente, o SELL  não valida campos da tela, apenas as colunas de parcelas.
        If _UC_Recebimento_Pagamento.Tela_Em_Si.Visibility = Windows.Visibility.Visible _
                    AndAlso _UC_Recebimento_Pagamento.Controlador.Parcelamento Is Nothing Then

            If _Teclado_Aberto Then
                'Verifica se teclado está aberto.
                Esconde_Teclado()
            Else
                Chama_Aba(_UC_Movimento_Prod_Serv)
                ' Cleared so that the next confirmation counts as the first one again.
                _Recebimento_Pagamento_Ja_Confirmado = False
            End If

            Exit Sub
        End If

        ' The receipt of the accounts the settlement writes follows the save (Pos_Gravacao_Recibo).
        _Recibo_Apos_Gravar = True
        ' Salvar_Itens_Contas runs the save button synchronously and returns a completed task, so
        ' this Await never yields.
        Await Salvar_Itens_Contas()

    End Sub

    ''' <summary>
    ''' After a confirmed receipt, the receipt of the accounts the sale's settlement wrote (CashWithdrawalGuard.ShowReceipt)
    ''' follows as OBRIGATORIEDADE_IMPRESSAO_RECIBO says: Imprimir opens it, Perguntar asks first; the chain goes on when
    ''' it closes.
    ''' </summary>
    Protected Sub Pos_Gravacao_Recibo(e As Chamadas_Assincronas_Args)
        ' A receipt is possible only when a confirmation requested it and the movement has its
        ' financial side carried out. The flag is cleared at once, so a later save that did not
        ' come from a confirmation never prints.
        Dim Recibo = _Recibo_Apos_Gravar AndAlso Controlador_Movimento.Linha.Efetivado_Financeiro
        _Recibo_Apos_Gravar = False
        Dim Obrigatoriedade = Controlador_Movimento.Configuracoes_Movimento.OBRIGATORIEDADE_IMPRESSAO_RECIBO
        ' Perguntar asks the user, and the receipt follows only on "Sim". Imprimir keeps the
        ' earlier decision. Any other code turns it off. Example: the flag is set and the setting
        ' is Perguntar, so the modal decides. The flag is clear and the setting is Perguntar, so
        ' the ElseIf applies and Recibo stays False.
        If Recibo AndAlso Obrigatoriedade = CStr(Ler_Codigo(Enumerador.Financeiro.Obrigatoriedade.Perguntar)) Then
            Recibo = Dialogo_Modal.Mostrar("Atenção", "Deseja imprimir o recibo agora?", Retorna_Objeto_Foco_Aba_Atual, {"Sim", "Não"},
                                           {"Estilo_Botao_Busca", "Estilo_Botao_Apagar"}, False, "Sim", Tamanhos_Dialogo_Modal.Medio) = "Sim"
        ElseIf Obrigatoriedade <> CStr(Ler_Codigo(Enumerador.Financeiro.Obrigatoriedade.Imprimir)) Then
            Recibo = False
        End If
        If Recibo Then
            ' The chain moves on only from AfterAction, so the next step waits until the receipt
            ' closes. Each branch calls Chamar_Proxima once.
            Dim Guarda As New CashWithdrawalGuard With {.Owner = Me, .AfterAction = Sub() e.Chamar_Proxima()}
            Guarda.ShowReceipt()
        Else
            e.Chamar_Proxima()
        End If
    End Sub

    ''' <summary>Whether the payment was already confirmed once since the receipt tab opened.</summary>
    Private _Recebimento_Pagamento_Ja_Confirmado As Boolean

    ''' <summary>Opens the tab of the panel given (the items or the receipt/payment).</summary>
    Private Sub Chama_Aba(Painel As Object)
        ' This is a reference comparison. Any object other than the payment panel opens the items
        ' tab.
        If Painel Is _UC_Recebimento_Pagamento Then
            Aumentar_Aba(Abas_Movimento.Recebimento)
        Else
            Aumentar_Aba(Abas_Movimento.Prod_Serv)
        End If
    End Sub

    ''' <summary>Writes the sale with its items and the accounts of its installments (as the save button).</summary>
    Private Function Salvar_Itens_Contas() As Task
        ' The save runs synchronously, through the same handler as the save button.
        B_Gravar_MouseUp()
        Return Task.CompletedTask
    End Function

    ''' <summary>The products given back in the Devolução tab are confirmed with the sale before it is written.</summary>
    Protected Overrides Sub Iniciou_Realiza_Gravacao()
        ' The exchange is confirmed at the start of the save, so returned products are part of
        ' what gets written.
        Controlador_Movimento.Confirmar_Troca()
    End Sub

    Protected Overrides Sub Prepara_Aba_Financeiro()
        ' The products given back in the Devolução tab count in the receipt, as the exchange's Confirmar makes them.
        Controlador_Movimento.Confirmar_Troca()
        ' The credit-limit notice exists only on the client detail panel, so none of this runs
        ' without one.
        If _Detalhe_Cliente IsNot Nothing Then
            If Controlador_Movimento.Verifica_Limite_Credito Then
                If Controlador_Movimento.Controlador_Cli_For.Linha.Limite_Credito_Validade.HasValue Then
                    ' The expiry date is compared with the database server's date. When it is
                    ' earlier, the panel shows "Data de Validade: " plus the date as dd/MM/yyyy,
                    ' and GoTo skips the clearing below.
                    If Controlador_Movimento.Controlador_Cli_For.Linha.Limite_Credito_Validade < Controlador_Movimento.MSSQL_GetDate Then
                        _Detalhe_Cliente.Limite_Credito_Vencido_Descricao = "Data de Validade: " & Format(_Controlador_Movimento.Controlador_Cli_For.Linha.Limite_Credito_Validade, "dd/MM/yyyy") & "."

                        _Detalhe_Cliente.Borda_Limite_Credito_Vencido.Visibility = Windows.Visibility.Visible

                        GoTo FIM
                    End If
                End If
            End If

            ' Reached when the limit is not checked, has no expiry date, or has not expired, so an
            ' earlier notice is removed.
            _Detalhe_Cliente.Limite_Credito_Vencido_Descricao = ""
            _Detalhe_Cliente.Borda_Limite_Credito_Vencido.Visibility = Windows.Visibility.Collapsed
        End If

FIM:

        ' The base preparation runs after the credit-limit display and before the outgoing payment
        ' settings below.
        MyBase.Prepara_Aba_Financeiro()

        ' Gerando_Devolucao is true when the operation's Tipo equals the Devolucao code as text.
        ' It is set before the credit controller is created with it and before the client's credit
        ' information loads.
        Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Gerando_Devolucao = Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = Ler_Codigo(Operacao_Saida.Devolucao).ToString()

        Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Instanciar_Controlador_Credito(Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Gerando_Devolucao)

        Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Carrega_Informacoes_Credito_Cli_For()

        If Controlador_Movimento.Configuracoes_Movimento.DIGITAR_CLIENTE_EXIBIR_CONTAS_ATRASO Then
            If (Controlador_Movimento.Configuracoes_Movimento.NAO_VENDER_PRAZO_CLIENTE_CONTAS_ATRASO _
                OrElse Controlador_Movimento.Configuracoes_Movimento.NAO_VENDER_CARTAO_CLIENTE_CONTAS_ATRASO) Then

                ' Overdue accounts are counted only when one of the two restrictions is on and the
                ' count is still 0, so a nonzero count from an earlier pass is kept. The grace
                ' days are set just before the query is counted.
                If Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas = 0 Then
                    Controlador_Movimento.Controlador_Cli_For.Carencia_Atraso = Controlador_Movimento.Configuracoes_Movimento.PRAZO_DIAS_APOS_VENCIMENTO_CONSIDERAR_ATRASO

                    Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas = Controlador_Movimento.Controlador_Cli_For.Query_Contas_Atrasadas.Count
                End If
            End If
        End If

        Verifica_Doc_Fiscais_Para_Financeiro()

        ' The table-split button appears only when the non-deleted items share exactly one price
        ' table. Example: tables 3, 3, 3 give one distinct value, so the button shows and 3 goes
        ' to the payment controller. Tables 3 and 5 give two values, so the button is hidden and
        ' the controller's table is left unchanged. No items also hides it.
        If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count > 0 AndAlso
            (From i As Movimento_Item In Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos
             Select i.Ordem_Tabela_Preco).Distinct.Count = 1 Then

            _UC_Recebimento_Pagamento.Mostrar_Botao_Divisao_Tabela = True

            Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Ordem_Tabela_Preco = (From i As Movimento_Item In Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos
                                                                                                 Select i.Ordem_Tabela_Preco).Distinct.First()
        Else
            _UC_Recebimento_Pagamento.Mostrar_Botao_Divisao_Tabela = False
        End If

        ' Access is checked first, then the client's and the price table's financial settings are
        ' validated, before the boleto account is chosen.
        Verificar_Permissao_Acesso_Formas_Pagamento()

        Validar_Configuracoes_Financeiro_Cli_For()

        Validar_Configuracoes_Financeiro_Tabela_Preco()

        ' The configured default bank account takes priority. The client's collection account from
        ' the database is used only when that option is off. With neither option set, the account
        ' is left unchanged.
        If Controlador_Movimento.Configuracoes_Movimento.RECEBIMENTO_BOLETO_USAR_CONTA_CONFIGURADA Then
            Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Controlador_Parcelamento.Detalhe_Conta_Bancaria.Valor_Salvar = Controlador_Movimento.Configuracoes_Movimento.ORDEM_CONTAS_BANCARIAS_PADRAO
        ElseIf Controlador_Movimento.Configuracoes_Movimento.RECEBIMENTO_BOLETO_USAR_CADASTRO_CLIENTE Then
            Dim Order As Integer = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem

            Using Banco_SHOP As S9_Classe_Dados.S9DbContext = S9_Classe_Dados.S9DbContext.Conectar(Banco_Dados.Conexao_Shop9, Banco_Dados.Caminho_ArqID)

                ' The detail is initialized before its value is set. FirstOrDefault yields the
                ' type's default when no client row matches, and the context is disposed when the
                ' Using block ends.
                Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Controlador_Parcelamento.Detalhe_Conta_Bancaria.Inicializar()
                Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Controlador_Parcelamento.Detalhe_Conta_Bancaria.Valor_Salvar =
                    (From C In Banco_SHOP.Set(Of S9_Classe_Dados.Cli_For)()
                     Where C.Ordem = Order
                     Select C.Ordem_Conta_Cobranca).FirstOrDefault()
            End Using

        End If

    End Sub

    ''' <summary>
    ''' Copies fiscal document numbers into the payment panel: self-service and SAT numbers go to
    ''' Nota, NFC-e numbers to Cupom. An empty list changes nothing. When both self-service and SAT
    ''' documents exist, the SAT check runs later, so its number wins. For each model, the first
    ''' matching document is used.
    ''' </summary>
    Protected Sub Verifica_Doc_Fiscais_Para_Financeiro()

        If Controlador_Movimento.Controlador_Documentos_Fiscais.Lista.Count = 0 Then Exit Sub

        ' OfType skips any list entry that is not a Movimento_Documentos_Fiscais.
        Dim _Lista_Documentos_Fiscais = Controlador_Movimento.Controlador_Documentos_Fiscais.Lista.OfType(Of Movimento_Documentos_Fiscais)()

        Dim _Modelos_Entrada_SELFSERVICO As String = Ler_Codigo(Enumerador.Movimento.Tipos_Modelos_Entrada.SelfServico)
        Dim _Modelos_Entrada_SAT As String = Ler_Codigo(Enumerador.Movimento.Tipos_Modelos_Entrada.SAT)
        Dim _Modelos_Entrada_NFC As String = Ler_Codigo(Enumerador.Movimento.Tipos_Modelos_Entrada.NFCe)

        If _Lista_Documentos_Fiscais.Any(Function(D) D.Movimento_Documento_Fiscal_Modelo.Codigo = _Modelos_Entrada_SELFSERVICO) Then
            Dim _Documento As Movimento_Documentos_Fiscais = _Lista_Documentos_Fiscais.FirstOrDefault(Function(D) D.Movimento_Documento_Fiscal_Modelo.Codigo = _Modelos_Entrada_SELFSERVICO)

            _UC_Recebimento_Pagamento.Controlador.Nota = _Documento.Numero
        End If

        If _Lista_Documentos_Fiscais.Any(Function(D) D.Movimento_Documento_Fiscal_Modelo.Codigo = _Modelos_Entrada_SAT) Then
            Dim _Documento As Movimento_Documentos_Fiscais = _Lista_Documentos_Fiscais.FirstOrDefault(Function(D) D.Movimento_Documento_Fiscal_Modelo.Codigo = _Modelos_Entrada_SAT)

            _UC_Recebimento_Pagamento.Controlador.Nota = _Documento.Numero
        End If

        If _Lista_Documentos_Fiscais.Any(Function(D) D.Movimento_Documento_Fiscal_Modelo.Codigo = _Modelos_Entrada_NFC) Then
            Dim _Documento As Movimento_Documentos_Fiscais = _Lista_Documentos_Fiscais.FirstOrDefault(Function(D) D.Movimento_Documento_Fiscal_Modelo.Codigo = _Modelos_Entrada_NFC)

            _UC_Recebimento_Pagamento.Controlador.Cupom = _Documento.Numero
        End If

    End Sub

    ''' <summary>
    ''' With the front-cash auto-advance preference on, waits 1.5 seconds after the NF-e is sent and
    ''' then selects cash as the payment form.
    ''' </summary>
    Protected Overrides Async Function Funcoes_Pos_Envio_NFe() As Task
        If Ambiente.Instancia.Preferencias_Frente_Caixa.AVANCAR_AUTOMATICAMENTE_SELECIONAR_FORMA_PAGAMENTO Then
            Await Task.Delay(1500)
            _UC_Recebimento_Pagamento.Forma_Dinheiro()
        End If
    End Function

#End Region

    ''' <summary>
    ''' Exits quietly when the controller, the client controller or the client row is missing.
    ''' </summary>
    Protected Overrides Sub Exibir_Mensagens_Cli_For()
        If Controlador_Movimento Is Nothing _
            OrElse Controlador_Movimento.Controlador_Cli_For Is Nothing _
            OrElse Controlador_Movimento.Controlador_Cli_For.Linha Is Nothing Then Exit Sub


        ' In VB a Nothing string equals "", so a client with no sale text gets no dialog. While
        ' the start panel is visible, focus returns to its add-client button.
        If Controlador_Movimento.Controlador_Cli_For.Linha.Texto_Venda <> "" Then
            Dim _Objeto_Foco As Object = Retorna_Objeto_Foco_Aba_Atual()

            If _UC_Movimento_Inicio IsNot Nothing AndAlso _UC_Movimento_Inicio.IsVisible Then
                _Objeto_Foco = _UC_Movimento_Inicio.Button_Adicionar_Cli_For
            End If

            Dialogo_Modal.Mostrar("Texto de Exibição",
                                  Controlador_Movimento.Controlador_Cli_For.Linha.Texto_Venda,
                                  _Objeto_Foco)
        End If

        ' The state message for clients is shown in its own modal after the sale text, and only
        ' when it is not empty.
        Dim _Mensagem As String = Controlador_Movimento.Pesquisar_Mensagem_Cidade_Estado(Mensagens_Cidade_Estado_Tipo_Exibicao.Clientes_Estado)

        If Not String.IsNullOrEmpty(_Mensagem) Then
            Dialogo_Modal.Mostrar("Atenção",
                                  _Mensagem,
                                  Retorna_Objeto_Foco_Aba_Atual())
        End If
    End Sub

    ''' <summary>
    ''' Searching is always allowed on the outgoing screen.
    ''' </summary>
    Public Overrides Function Permite_Busca() As Boolean

        Return True

    End Function

End Class
