' Drives the sale screen's tab-switch checks and what happens after a save. Before the receipt tab
' opens, an invoice-type operation either sends the user to the customer credit screen or is
' blocked, and the simplified-exchange tab is checked against configuration, the database and
' permissions. After a successful save, Finalizou_Realiza_Gravacao builds an ordered chain of
' steps and runs it. Each step either calls Chamar_Proxima at once or waits for a dialog or screen
' to close before calling it, so the steps run one at a time. The offline-to-main sync can also be
' started by a mouse click.
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports TXTextControl
Imports System.Data.Entity
Imports System.ComponentModel.DataAnnotations
Imports S9_Classes
Imports S9_Recursos.Proprias.Cores
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Recursos
Imports System.Windows.Threading


Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements S9_Classes.ITEF_Envio_Nota

#Region "Dirty Checker"
#End Region

    ''' <summary>
    ''' Any check that fails shows its own dialog and sets Valido to False. The base class check
    ''' runs first, and no check here runs unless it passed.
    ''' </summary>
    Protected Overrides Function Validar_Troca_Aba(Aba As Abas_Movimento) As Boolean
        Dim Valido = MyBase.Validar_Troca_Aba(Aba)
        'Validação de troca de aba.
        If Valido AndAlso Aba = Abas_Movimento.Recebimento Then
            ' This applies to invoice issuance, electricity service and drinking-water service
            ' operations when no fiscal process is running. In this branch the switch to the
            ' receipt tab is always refused, and the user is sent to the credit screen instead.
            ' Other operation types fall through to the customer check below.
            If ((Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Emissao_de_Nota) OrElse
                Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Nota_Servico_de_Energia_Eletrica) OrElse
                Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.NOTA_SERVICO_DE_AGUA_POTAVEL)) AndAlso Not Ambiente.Fiscal.Geral.Executando_Fiscal
                ) Then

                ' An unsaved sale has no sequence number to put in the credit description, so it
                ' must be found or saved first.
                If Controlador_Movimento.Linha_Nova Then
                    Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False)
                    Valido = False
                ElseIf Controlador_Movimento.Linha.Ordem <> 0 AndAlso
                    Controlador_Movimento.Linha.Ordem_Credito_Cli_For <> 0 Then

                    ' A saved sale that already links a customer credit shows the credit amount,
                    ' taken from Valor_Sinal_Cliente with two decimals, and no second credit
                    ' screen opens.
                    Dim Texto_Cabecalho_Valor As String = String.Format("Já foi gerado um crédito de {0}.", FormatNumber(Controlador_Movimento.Valor_Sinal_Cliente, 2))

                    Exibir_Dialogo("Atenção", Texto_Cabecalho_Valor, Retorna_Objeto_Foco_Aba_Atual(), False)
                    Valido = False
                Else
                    ' The credit screen opens, and Valido stays False so the tab does not change
                    ' underneath it.
                    Inicializar_Tela_Lancamento_Credito_Cliente_Empresa()
                    Valido = False
                End If

            ElseIf Controlador_Movimento.Linha.Ordem_Cli_For = 0 Then
                ' A receipt needs a customer, so a sale with Ordem_Cli_For equal to 0 cannot open
                ' the receipt tab.
                Exibir_Dialogo("Atenção", "Essa saída não possui um cliente. Não será possível abrir a aba de recebimento.", Retorna_Objeto_Foco_Aba_Atual(), False)
                Valido = False
            End If
        End If
        If Valido AndAlso Aba = Abas_Movimento.Devolucao Then
            ' These checks run in order, and only the first failing one is reported: the exchange
            ' must be allowed, the entry operation must be set, that operation must not import
            ' XML, the chart of accounts must be set, and the user must have permission.
            If Controlador_Movimento.Configuracoes_Movimento.PERMITE_TROCA_SIMPLIFICADA = False Then
                Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir trocas simplificadas.", Retorna_Objeto_Foco_Aba_Atual(), False)
                Valido = False
            ElseIf Controlador_Movimento.Configuracoes_Movimento.OPERACAO_ENTRADA_TROCA_SIMPLIFICADA = 0 Then
                Exibir_Dialogo("Atenção", "O código da Operação de Entrada, a ser criada pela troca de mercadorias, não existe. Por favor, verifique na configuração da tela.", Retorna_Objeto_Foco_Aba_Atual(), False)
                Valido = False
            Else
                ' The configured entry operation is read from the database with a short-lived
                ' context that is disposed right after the Any query.
                Using DB = S9DbContext.Conectar_S9_Real()
                    If DB.Set(Of Operacoes)().Any(Function(O) O.Ordem = Controlador_Movimento.Configuracoes_Movimento.OPERACAO_ENTRADA_TROCA_SIMPLIFICADA AndAlso O.Importa_XML) Then
                        Exibir_Dialogo("Atenção", "A operação de devolução configurada para troca simplificada não pode permitir importação de XML. Favor corrigir.", Retorna_Objeto_Foco_Aba_Atual(), False)
                        Valido = False
                    End If
                End Using
                If Valido Then
                    ' The chart of accounts counts as missing if the setting is 0, or if its
                    ' detail value is Nothing or 0.
                    If Controlador_Movimento.Configuracoes_Movimento.PLANO_CONTAS_TROCA_SIMPLIFICADA = 0 OrElse
                                Controlador_Movimento.Configuracoes_Movimento.Detalhe_Plano_Conta_Troca_Simplificada.Valor_Salvar Is Nothing OrElse
                                Controlador_Movimento.Configuracoes_Movimento.Detalhe_Plano_Conta_Troca_Simplificada.Valor_Salvar = 0 Then
                        Exibir_Dialogo("Atenção", "O plano de contas configurado não existe. Por favor verifique na tela de configurações o plano de contas a ser utilizado na operação de entrada a criar na troca.", Retorna_Objeto_Foco_Aba_Atual(), False)
                        Valido = False
                    ElseIf Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_TROCA_SIMPLIFICADA("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para fazer troca simplificada.") Then
                        Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para fazer troca simplificada.", Retorna_Objeto_Foco_Aba_Atual(), False)
                        Valido = False
                    End If
                End If
            End If
        End If
        Return Valido
    End Function

    Private Sub Inicializar_Tela_Lancamento_Credito_Cliente_Empresa()
        ' The credit screen gets B_Gravar and this screen as its parent. Its Unloaded event is the
        ' only way the new credit comes back to the sale.
        Dim Tela_Credito As New Tela_Lanc_Credito_Orcamento_Tela_Saida(B_Gravar)
        Tela_Credito.Tela_Pai = Me

        AddHandler Tela_Credito.Unloaded, AddressOf Fechou_Tela_Credito

        ' Searches are disabled while the customer's order, code and name are copied from the
        ' sale, and then enabled again.
        Tela_Credito.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Tela_Credito.Controlador.Detalhe_Cli_For.Valor_Salvar = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem
        Tela_Credito.Controlador.Detalhe_Cli_For.Valor_Chave = Controlador_Movimento.Controlador_Cli_For.Linha.Codigo
        Tela_Credito.Controlador.Detalhe_Cli_For.Valor_Detalhe = Controlador_Movimento.Controlador_Cli_For.Linha.Nome
        Tela_Credito.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

        ' The credit date comes from the database server's clock, not the local machine's.
        Tela_Credito.Controlador.Linha.Data = Tela_Credito.Controlador.MSSQL_GetDate
        ' Both descriptions name the sale sequence, which is why an unsaved sale is refused
        ' earlier.
        Tela_Credito.Controlador.Linha.Descricao = "Referente à saída " & Controlador_Movimento.Linha.Sequencia
        Tela_Credito.Controlador.Linha.Descricao_Destino = "Referente à saída " & Controlador_Movimento.Linha.Sequencia
        Tela_Credito.Controlador.Acao_Valor_Movimentado = 1

        Tela_Credito.Padding = New Thickness(30, 45, 30, 45)


        Tela_Credito.Exibir_Tela_Fora_Menu(Tela_Raiz, Tela_Em_Si)
    End Sub



    ''' <summary>
    ''' When the credit screen closes having written the customer's credit, the sale keeps it as its
    ''' deposit (written with the sale); the focus goes back to the current tab.
    ''' </summary>
    Private Sub Fechou_Tela_Credito(sender As Object, e As RoutedEventArgs)
        ' If the credit screen's row has Ordem equal to 0, nothing was written, so the sale is
        ' left unchanged.
        Dim Tela_Credito = DirectCast(sender, Tela_Lanc_Credito_Orcamento_Tela_Saida)
        If Tela_Credito.Controlador.Linha.Ordem <> 0 Then
            Controlador_Movimento.Linha.Ordem_Credito_Cli_For = Tela_Credito.Controlador.Linha.Ordem
            ' Flagging the sale as changed means the linked credit order is stored on the next
            ' save.
            Controlador_Movimento.Movimento_Alterado = True
        End If
        Retorna_Objeto_Foco_Aba_Atual()?.Focus()
    End Sub

    ''' <summary>The focus goes to the product code field of the items.</summary>
    Public Sub Focar_Objeto_Codigo()
        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

#Region "Sincronismo"
    Private Sub Sincronizar_Base_Online_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Sincronizar_Base_Online.MouseUp
        Sincronizar_Saidas()
    End Sub

    ''' <summary>
    ''' Sends the sales still pending in the offline database to the main one (the sale controller's sync of the
    ''' pending rows, which the POS layout runs before each save too); what the sync could not do is shown.
    ''' </summary>
    Private Async Sub Sincronizar_Saidas()
        ' Retorno can be Nothing, and only the first message is shown, even when the sync returns
        ' several.
        Dim Retorno = Await Controlador_Movimento.Sincronizar_Gravar_Linhas_Pendentes_Base_Offline_Async()
        If Retorno?.Mensagens IsNot Nothing AndAlso Retorno.Mensagens.Any() Then
            Exibir_Dialogo("Atenção", Retorno.Mensagens.First().Mensagem, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
        End If
    End Sub
#End Region

#Region "Gravação"

#Region "Posterior a gravação"

    ''' <summary>
    ''' The warning is needed only when receipt methods changed on a sale whose financials are not
    ''' yet settled, and the user cannot save payment methods. The chain then waits for the dialog's
    ''' callback before going on.
    ''' </summary>
    Protected Sub Pos_Gravacao_Verifica_Permissao(e As Chamadas_Assincronas_Args)
        If Not Controlador_Movimento.Linha.Efetivado_Financeiro AndAlso
            Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Ocorreu_Alteracao AndAlso
            Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_GRAVAR_FORMA_PAGTO(False, Nothing) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "As formas de recebimento não foram gravadas pois o funcionário atual não possui permissão para isso.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Retorna_Objeto_Foco_Aba_Atual, New Dialogo.CallBack_Opcional(Sub() e.Chamar_Proxima()), "", System.Windows.TextAlignment.Center, False, True, False)
        Else
            e.Chamar_Proxima()
        End If
    End Sub

    ''' <summary>The post-save chain waiting while the tax burden notice is open.</summary>
    Private _Chamada_Aviso_Carga_Tributaria As Chamadas_Assincronas_Args

    ''' <summary>The tax burden notice closed: the post-save chain goes on.</summary>
    Private Sub Acao_Aviso_Carga_Tributária()
        ' The field is cleared before the chain goes on, so a second close event finds Nothing and
        ' cannot run the next step twice.
        Dim Chamada = _Chamada_Aviso_Carga_Tributaria
        _Chamada_Aviso_Carga_Tributaria = Nothing
        Chamada?.Chamar_Proxima()
    End Sub

    Protected Overridable Sub Pos_Gravacao_Aviso_Carga_Tributaria(e As Chamadas_Assincronas_Args)

        Dim W_Lista_Nao_Cadastrada As IEnumerable(Of String)
        Dim Texto As String
        Dim W_Tela As Tela_Aviso_Temporario_Funcionario

        ' The check runs only for plain sales, and only while the temporary notice for this origin
        ' is still enabled to show.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Venda) AndAlso
                Classe_Avisos_Temporarios_Funcionarios.Exibir_Funcao(Classe_Avisos_Temporarios_Funcionarios.Avisos_Funcoes.Veio_da_Saida) Then
            ' Verificação das carga tributárias
            W_Lista_Nao_Cadastrada = Me.Controlador_Movimento.Verificar_Itens_Sem_Carga_Tributaria

            Texto = "Alguns produtos lançados estão sem Carga Tributária configurada." & vbNewLine & "Verifique a aba Impostos no Cadastro de Produtos." & vbNewLine & vbNewLine

            Texto &= String.Join(vbNewLine, W_Lista_Nao_Cadastrada)

            ' When no product lacks a tax burden, the text built above is not used and the chain
            ' goes on at once.
            If W_Lista_Nao_Cadastrada.Count > 0 Then
                W_Tela = New Tela_Aviso_Temporario_Funcionario("Produtos sem Carga Tributária", Texto, Classe_Avisos_Temporarios_Funcionarios.Avisos_Funcoes.Veio_da_Saida, True)
                ' The chain is parked in the field before the notice is shown. The Return below
                ' means Chamar_Proxima runs only from the close handler.
                _Chamada_Aviso_Carga_Tributaria = e
                AddHandler W_Tela.Fechou, AddressOf Acao_Aviso_Carga_Tributária

                Modulo_Animacoes.Exibir_Tela(W_Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                Return
            End If
        End If
        e.Chamar_Proxima()
    End Sub

    Protected Overridable Sub Pos_Gravacao_Impressao_Ticket(e As Chamadas_Assincronas_Args)
        Dim Efetivado As Boolean = Controlador_Movimento.Linha.Efetivado_Financeiro

        ' The continuation is stored before any branch runs. The branches that print a ticket
        ' never call Chamar_Proxima here, so they leave the chain to go on through
        ' Acao_Apos_Ticket.
        Me.Acao_Apos_Ticket = New Dialogo.CallBack_Opcional(Sub() e.Chamar_Proxima())

        'Impressão TICKET
        If Efetivado = False AndAlso
            Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_AUTOMATICO_GRAVAR = True Then
            ' An unsettled sale uses the on-save settings, and a settled one uses the on-receipt
            ' settings. A fixed layout whose order is 0 falls back to letting the user choose a
            ' layout.
            If Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_GRAVAR_ESCOLHER = True OrElse
                        (Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_GRAVAR_FIXO AndAlso
                         Controlador_Movimento.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_GRAVAR = 0) Then
                Chamar_Imprimir_Ticket()

            ElseIf Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_GRAVAR_FIXO Then

                ' A refused permission shows a dialog and resumes the chain from its callback.
                ' Return stops the chain from being advanced twice.
                If Controlador_Movimento.Permissoes_Movimento.PODE_IMPRIMIR_TICKET("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.") = False Then
                    Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.", Retorna_Objeto_Foco_Aba_Atual, False, Sub() e.Chamar_Proxima())
                    Return
                Else
                    ' The fixed layout is looked up by its order in the configurable ticket list
                    ' and passed on as a one-item list, just as if the user had picked it.
                    Busca_Basico_Ticket_Selecionou_Entidade((New Layout_Impressao() {Controlador_Movimento.Configuracoes_Movimento.Lista_Layout_Configuravel_Ticket.FirstOrDefault(Function(L) L.Ordem = Controlador_Movimento.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_GRAVAR)}).ToList)
                End If
            Else
                e.Chamar_Proxima()
            End If

        ElseIf Efetivado AndAlso
            Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_AUTOMATICO_RECEBER = True Then

            If Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_RECEBER_ESCOLHER = True OrElse
                        (Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_RECEBER_FIXO AndAlso
                         Controlador_Movimento.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_RECEBER = 0) Then
                Chamar_Imprimir_Ticket()

            ElseIf Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_RECEBER_FIXO Then
                If Controlador_Movimento.Permissoes_Movimento.PODE_IMPRIMIR_TICKET("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.") = False Then
                    Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.", Retorna_Objeto_Foco_Aba_Atual, False, Sub() e.Chamar_Proxima())
                    Return
                Else
                    Busca_Basico_Ticket_Selecionou_Entidade((New Layout_Impressao() {Controlador_Movimento.Configuracoes_Movimento.Lista_Layout_Configuravel_Ticket.FirstOrDefault(Function(L) L.Ordem = Controlador_Movimento.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_RECEBER)}).ToList)
                End If
            Else
                e.Chamar_Proxima()
            End If

        Else
            e.Chamar_Proxima()

        End If

    End Sub

    Protected Overridable Sub Pos_Gravacao_Exibir_Tela_Atalho(e As Chamadas_Assincronas_Args)
        Dim Efetivado As Boolean = Controlador_Movimento.Linha.Efetivado_Financeiro
        ' The shortcut screen is shown in two cases. The first is when the moment is Sem_Exibir,
        ' the sale is settled and the screen is not cleared after receipt. The second is when the
        ' moment is Gravar and the sale is not settled. For example, with Gravar and a settled
        ' sale, no shortcut screen is shown and the chain goes on.
        If (Controlador_Movimento.Configuracoes_Movimento.MOMENTO_EXIBIR_TELA_ATALHO = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Configuracao.Saida.Momento_Exibir_Tela_Atalho.Sem_Exibir) AndAlso
            Efetivado <> False AndAlso
            Controlador_Movimento.Configuracoes_Movimento.LIMPAR_APOS_RECEBIMENTO = False) OrElse
            (Controlador_Movimento.Configuracoes_Movimento.MOMENTO_EXIBIR_TELA_ATALHO = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Configuracao.Saida.Momento_Exibir_Tela_Atalho.Gravar) AndAlso
            Not Efetivado) Then
            Exibir_Tela_Atalho()

            ' The handler is attached after Exibir_Tela_Atalho, so the chain goes on when that
            ' screen closes.
            AddHandler Tela_Atalho.Fechou_Tela, Sub() e.Chamar_Proxima()

        Else
            e.Chamar_Proxima()
        End If

    End Sub

    Protected Overridable Sub Pos_Gravacao_Chamar_Tela_Inicio(e As Chamadas_Assincronas_Args)
        Dim Efetivado As Boolean = Controlador_Movimento.Linha.Efetivado_Financeiro
        ' This step runs after the countdown step, so a settled sale with LIMPAR_APOS_RECEBIMENTO
        ' set is cleared here without a countdown.
        If Efetivado AndAlso
                        Controlador_Movimento.Configuracoes_Movimento.LIMPAR_APOS_RECEBIMENTO Then
            B_Limpar_MouseUp()
        End If
        e.Chamar_Proxima()

    End Sub

    Protected Overridable Sub Pos_Gravacao_Chamar_Tela_Limpar_Tela(e As Chamadas_Assincronas_Args)
        Dim Efetivado As Boolean = Controlador_Movimento.Linha.Efetivado_Financeiro
        Dim EfetivadoEstoque As Boolean? = Controlador_Movimento.Linha.Efetivado_Estoque
        Dim EfetivadoFinanceiro As Boolean?

        ' The result is Not (settled ? True : stock state). A settled sale gives False. An
        ' unsettled sale gives Not Efetivado_Estoque, so stock False gives True, stock True gives
        ' False, and stock Nothing stays Nothing.
        EfetivadoFinanceiro = If(Efetivado, True, EfetivadoEstoque)
        EfetivadoFinanceiro = Not EfetivadoFinanceiro

        ' The countdown shows only when MOSTRAR_CONTAGEM_REGRESSIVA is set and the value above is
        ' True. Nothing counts as False here.
        If If(Controlador_Movimento.Configuracoes_Movimento.MOSTRAR_CONTAGEM_REGRESSIVA, EfetivadoFinanceiro, False) Then
            Dim Tela_Contagem_Regressiva = New Tela_Contagem_Regressiva_Limpar_Movimento(Controlador_Movimento.Configuracoes_Movimento.QTDE_CONTAGEM_REGRESSIVA)

            AddHandler Tela_Contagem_Regressiva.Limite_Atingido,
                Sub()
                    ' When time runs out, the screen is cleared before the chain goes on, and
                    ' focus is then put back on the product code. Cancelling only goes on with the
                    ' chain.
                    Me.B_Limpar_MouseUp()
                    e.Chamar_Proxima()
                    Me.Focar_Objeto_Codigo()

                End Sub

            AddHandler Tela_Contagem_Regressiva.Cancelou,
                Sub()
                    e.Chamar_Proxima()
                End Sub


            Modulo_Animacoes.Exibir_Tela(Tela_Contagem_Regressiva, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Else
            e.Chamar_Proxima()
        End If
    End Sub

    Protected Sub Pos_Gravacao_Chamar_Tela_Nota_Referenciada(e As Chamadas_Assincronas_Args)

        ' This applies only to a note-return operation that has no referenced fiscal document
        ' linked yet, and whose operation allows a note. The chain then waits for the
        ' referenced-note screen's callback.
        If Controlador_Movimento.Linha.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Devolucao_de_Nota) AndAlso
                Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Ordem_Movimento = 0 Then
            If Controlador_Movimento.Controlador_Operacoes.Linha.Permite_Nota Then
                Chamar_Tela_Nota_Fiscal_Referenciada(Sub() e.Chamar_Proxima())
            Else
                e.Chamar_Proxima()
            End If
        Else
            e.Chamar_Proxima()
        End If
    End Sub
#End Region

    Protected Overridable Function Criar_Lista_Chamadas_Pos_Gravacao() As Lista_Chamadas_Assincronas

        ' The function's own name holds the result. The order of the Adicionar calls is the order
        ' in which the steps run.
        Criar_Lista_Chamadas_Pos_Gravacao = New Lista_Chamadas_Assincronas

        Criar_Lista_Chamadas_Pos_Gravacao.Adicionar(AddressOf Pos_Gravacao_Chamar_Tela_Nota_Referenciada)
        Criar_Lista_Chamadas_Pos_Gravacao.Adicionar(AddressOf Pos_Gravacao_Verifica_Permissao)
        Criar_Lista_Chamadas_Pos_Gravacao.Adicionar(AddressOf Pos_Gravacao_Aviso_Carga_Tributaria)
        Criar_Lista_Chamadas_Pos_Gravacao.Adicionar(AddressOf Pos_Gravacao_Impressao_Ticket)
        Criar_Lista_Chamadas_Pos_Gravacao.Adicionar(AddressOf Pos_Gravacao_Recibo)
        Criar_Lista_Chamadas_Pos_Gravacao.Adicionar(AddressOf Pos_Gravacao_Exibir_Tela_Atalho)
        Criar_Lista_Chamadas_Pos_Gravacao.Adicionar(AddressOf Pos_Gravacao_Chamar_Tela_Limpar_Tela)
        Criar_Lista_Chamadas_Pos_Gravacao.Adicionar(AddressOf Pos_Gravacao_Chamar_Tela_Inicio)
        ' The sync runs last. It takes no chain argument, so nothing is added after it.
        Criar_Lista_Chamadas_Pos_Gravacao.Adicionar(AddressOf Sincronizar_Saidas)

    End Function

    Protected Overrides Sub Finalizou_Realiza_Gravacao(Sucesso As Boolean)

        ' Access to payment methods is checked again whether or not the save worked.
        Verificar_Permissao_Acesso_Formas_Pagamento()

        If Sucesso Then
            Dim lista = Criar_Lista_Chamadas_Pos_Gravacao()
            lista.Executar()


        Else
            ' After a failed save, no chain runs and the receipt-after-save flag is reset.
            _Recibo_Apos_Gravar = False
        End If

        ' _DChecker_Dados_Nota_Consumidor is started again whatever the outcome, right after the
        ' chain has been started.
        _DChecker_Dados_Nota_Consumidor.Start()

    End Sub

#End Region

End Class
