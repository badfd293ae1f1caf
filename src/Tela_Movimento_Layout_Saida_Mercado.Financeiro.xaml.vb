' Validates an outgoing movement before it is saved, prepares the receipt/payment tab from the
' movement's totals, and refreshes the main window's counter of open outgoing movements.
' Validar_Movimento stops at the first failed rule by throwing, so the caller sees one message at
' a time. Prepara_Aba_Financeiro creates the receipt control on first use and stores it in
' _UC_Recebimento_Pagamento, which every later step reads. It then loads one account-information
' entry, sets which tabs are enabled, and finishes with the fiscal-document, permission and
' configuration checks. _Iniciado_Receber decides whether the save is part of receiving, which
' switches the permission and already-effectivated rules.
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged
    Implements ITela_Movimento
    Implements ITEF_Envio_Nota
    Implements ITela_Edicao_Local
    Implements ITela_Pai_Menu_Fiscal

#Region "Atributos"
#End Region

#Region "Gravar"

    ''' <summary>
    ''' Checks run in a fixed order and each failure throws; returning normally means the movement
    ''' may be saved.
    ''' </summary>
    Protected Sub Validar_Movimento()
        ' The same message is passed to the permission check and then thrown, so the user sees
        ' identical text either way; without _Iniciado_Receber the permission is not consulted at
        ' all.
        If _Iniciado_Receber AndAlso Not Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_RECEBER_VENDAS(True, "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para receber vendas.") Then 'Não validar permissão ao gravar sem financeiro
            Throw New Exception("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para receber vendas.")
        End If

        ' Only items not marked as deleted count, so a movement whose items were all removed is
        ' rejected here.
        If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count = 0 Then
            Throw New InvalidOperationException("Lance ao menos um produto ou serviço antes de gravar.")
        End If

        ' The release check reads Linha.Ordem of the chosen operation, so it runs only after
        ' Verificar_Operacao_Escolhida has confirmed an operation is chosen.
        Controlador_Movimento.Verificar_Operacao_Escolhida()
        Controlador_Movimento.Verificar_Operacao_Liberada_Funcionario(Controlador_Movimento.Controlador_Operacoes.Linha.Ordem)


        Dim Array_Tipos_Operacao_Entrada As String()
        ' In offline mode outside fiscal execution, pre-sale, vale-cupom and DAV operation types
        ' are refused; the test uses the operation's Tipo, not the movement's.
        If Ambiente.Banco_Dados.Base_OffLine AndAlso Not Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Array_Tipos_Operacao_Entrada = {Ler_Codigo(Enumerador.Operacao_Saida.Pre_Venda),
                                            Ler_Codigo(Enumerador.Operacao_Saida.Vale_Cupom),
                                            Ler_Codigo(Enumerador.Operacao_Saida.Venda_DAV)}
            If Array_Tipos_Operacao_Entrada.Contains(Controlador_Movimento.Controlador_Operacoes.Linha.Tipo) Then
                Throw New InvalidOperationException("Não será possível gravar saídas com Operação de DAV, DAV-OS e Pré-Venda quando estiver em modo offline.")
            End If
        End If

        'Não fode com o financeiro
        If Not _Iniciado_Receber Then
            ' Outside receiving, a movement with either stock or financial already effectivated
            ' cannot be changed; during receiving this rule is skipped so the financial part can
            ' proceed.
            If Controlador_Movimento.Linha.Efetivado_Estoque = True Or Controlador_Movimento.Linha.Efetivado_Financeiro = True Then
                Throw New InvalidOperationException("Essa " & Controlador_Movimento.Entrada_Saida_Minusculo & " já está efetivada e não é possível alterá-la.")
            End If
        End If

        ' The array is reused with different codes: loan (entry enum) and consignment (exit enum),
        ' compared against the movement's own Tipo_Operacao; either one without
        ' Data_Acerto_Emprestimo fails.
        Array_Tipos_Operacao_Entrada = {Ler_Codigo(Enumerador.Operacao_Entrada.Emprestimo),
                                        Ler_Codigo(Enumerador.Operacao_Saida.Consignado)}
        If Array_Tipos_Operacao_Entrada.Contains(Controlador_Movimento.Linha.Tipo_Operacao) AndAlso Not Controlador_Movimento.Linha.Data_Acerto_Emprestimo.HasValue Then
            Throw New Campo_Incorreto("Data Acerto de Empréstimo", Nothing)
        End If

        ' All three must hold: offline base, model 55 electronic invoice and home-delivery
        ' presence indicator.
        If Ambiente.Banco_Dados.Base_OffLine AndAlso
            Controlador_Movimento.Linha.Modelo_Nota = Ler_Codigo(Enumerador.Movimento.Tipo_Modelo_Nota.Nota_Fiscal_Modelo_55_Nota_Fiscal_Eletronica) AndAlso
            Controlador_Movimento.Linha.Indicador_Presencial = Ler_Codigo(Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.Para_Entrega_Domicilio) Then
            Throw New Campo_Incorreto("Indicador Presencial", "Não será possível utilizar o Indicador Presencial com entrega em domicílio quando estiver em modo offline.")
        End If

        ' When financial is effectivated on save but stock only on delivery, a delivery must
        ' already exist, otherwise stock would have no moment to be effectivated.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Financeiro = Ler_Codigo(Enumerador.Operacao_Momento_Efetiva_Financeiro.Ao_Gravar) AndAlso
            Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Estoque = Ler_Codigo(Enumerador.Operacao_Momento_Efetiva_Estoque.Ao_Entregar) AndAlso
            Not Controlador_Movimento.Controlador_Movimento_Entrega.Possui_Entrega() Then
            Throw New Campo_Incorreto("Dados Entrega", "A operação utilizada está configurada para efetivar o estoque ao entregar e a efetivação do financeiro ao gravar, será necessário escolher a forma de entrega antes de gravar.")
        End If

        ' Optional last step, controlled by configuration, that rechecks item stock right before
        ' saving.
        If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.REVERIFICA_ESTOQUE_AO_GRAVAR Then
            Controlador_Movimento_Tela_Saida.Controlador_Itens.Validar_Estoque_Itens()
        End If
    End Sub

#End Region

#Region "Financeiro"

    ''' <summary>
    ''' Can run again when the user returns to the tab, so each step either rebuilds its state or
    ''' only fills what is missing.
    ''' </summary>
    Protected Sub Prepara_Aba_Financeiro()
        ' Created lazily with the default cash register; every later line dereferences this field.
        If _UC_Recebimento_Pagamento Is Nothing Then
            Instanciar_Tela_Recebimento(Controlador_Movimento_Tela_Saida.Ordem_Caixa_Padrao)
        End If

        ' Editing is allowed only while the financial side is neither effectivated nor
        ' de-effectivated; the value also decides below whether a payment tab is auto-selected.
        _UC_Recebimento_Pagamento.Campos_Habilitados = Not (Controlador_Movimento.Linha.Efetivado_Financeiro Or Controlador_Movimento.Linha.Desefetivado_Financeiro)

        'Regras Consignado Entrada
        If Controlador_Movimento.Linha.Tipo_Operacao = Ler_Codigo(Enumerador.Operacao_Entrada.Consignado) Then
            ' For entry consignment, cash, cheque, card and client-credit tabs are disabled,
            ' leaving installments, where Conta_Prevista is forced on and its checkbox locked.
            _UC_Recebimento_Pagamento.Aba_Dinheiro.IsEnabled = False
            _UC_Recebimento_Pagamento.Aba_Cheques.IsEnabled = False
            _UC_Recebimento_Pagamento.Aba_Cartoes.IsEnabled = False
            _UC_Recebimento_Pagamento.Aba_Credito_Cliente.IsEnabled = False

            _UC_Recebimento_Pagamento.Controlador.Controlador_Parcelamento.Conta_Prevista = True
            CType(_UC_Recebimento_Pagamento.Aba_Parcelamento.UserControl, InstallmentScreen).Conta_Prevista.IsEnabled = False
        End If

        ' Whether new or reused, the list ends with exactly one entry after the Add below: on
        ' return the first entry is kept, the list cleared and the same object re-added with fresh
        ' values.
        Dim Informacoes_Contas As S9_Classes.Informacoes_Contas_Recebimento_Pagamento

        'Carrega os itens de movimento para transferência para o objetos de informações de contas, quando vazio nunca foi entrado na tela de financeiro
        If _UC_Recebimento_Pagamento.Controlador.Lista_Informacoes_Contas.Count = 0 Then
            'Cria o objeto de info de contas
            Informacoes_Contas = New Informacoes_Contas_Recebimento_Pagamento
        Else 'Caso contrário significa que já havia alterações e recebimentos e estamos retornando (valores podem ter sido alterados)
            'Recupera o objeto de informações de contas já existente
            Informacoes_Contas = _UC_Recebimento_Pagamento.Controlador.Lista_Informacoes_Contas.FirstOrDefault
            'Limpa a lista
            _UC_Recebimento_Pagamento.Controlador.Lista_Informacoes_Contas.Clear()
        End If

        ' The payment controller receives the database rows of the non-deleted items, refreshed on
        ' every visit so item changes are reflected.
        Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Lista_Itens_Movimento = Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Cast(Of Movimento_Item).Select(New Func(Of S9_Classes.Movimento_Item, View_Movimento_Prod_Serv)(Function(Item) Item.Linha_Banco_Dados)).ToList

        ' ICMS substitution and accessory expense are handed over separately from the account
        ' value.
        Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.ICMS_Substituicao_Referente_Saida = Controlador_Movimento.Linha.ICMS_Subst_Valor_Somado
        Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Despesa_Acessoria_Referente_Saida = Controlador_Movimento.Linha.Despesa_Acessoria

        'Insere o valor da conta
        Informacoes_Contas.Valor_Conta = Controlador_Movimento.Linha.Preco_Final_Somado
        ' Retention is the sum of COFINS, PIS, CSLL and IR; for example 3.00 + 0.65 + 1.00 + 1.50
        ' gives 6.15.
        Informacoes_Contas.Valor_Retencao = Controlador_Movimento.Linha.Retencao_COFINS +
                                       Controlador_Movimento.Linha.Retencao_PIS +
                                       Controlador_Movimento.Linha.Retencao_CSLL +
                                       Controlador_Movimento.Linha.IR_Valor
        Informacoes_Contas.Ordem_Cli_For = Controlador_Movimento.Linha.Ordem_Cli_For

        'Adicona as informações de contas a lista 
        _UC_Recebimento_Pagamento.Controlador.Lista_Informacoes_Contas.Add(Informacoes_Contas)


        'Seleciona a primeira forma de pagamento disponível apenas quando o usuário estiver efetuando entrada
        If _UC_Recebimento_Pagamento.Campos_Habilitados Then
            'Consignado: força seleção na aba de parcelamento.
            If Controlador_Movimento.Linha.Tipo_Operacao = Ler_Codigo(Enumerador.Operacao_Entrada.Consignado) Then
                ' The index is positional in Slider_Menu, so reordering its tabs changes which one
                ' this selects.
                _UC_Recebimento_Pagamento.Slider_Menu.SelectedIndex = 1
            Else
                _UC_Recebimento_Pagamento.Slider_Menu.Seleciona_Primeiro_Disponivel()
            End If
        End If


        'Aplica CliFor Informado na tela de movimento ao recebimento de pagamento
        If Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Salvar <> Controlador_Movimento.Controlador_Cli_For.Linha.Ordem Then
            ' Keeps the payment screen's client in step with the client chosen on the movement,
            ' writing only when they differ.
            Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Salvar = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem
        End If

        If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.DIGITAR_CLIENTE_EXIBIR_CONTAS_ATRASO Then
            If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.NAO_VENDER_PRAZO_CLIENTE_CONTAS_ATRASO OrElse
            Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.NAO_VENDER_CARTAO_CLIENTE_CONTAS_ATRASO Then
                'Executa apenas a primeira vez que carrega o recebimento de pagamento
                If Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas = 0 Then

                    'Recupera as contas em aberto em atraso deste cliente. Para não pesquisar no banco toda vez, a pesquisa é feita apenas quando carrega o controlador de CliFor pela primeira vez
                    Controlador_Movimento.Controlador_Cli_For.Carencia_Atraso = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PRAZO_DIAS_APOS_VENCIMENTO_CONSIDERAR_ATRASO
                    ' Zero doubles as "not loaded yet", so a client with no overdue accounts is
                    ' queried again on each visit.
                    Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas = Controlador_Movimento.Controlador_Cli_For.Query_Contas_Atrasadas.Count
                End If

                'A partir da segunda verificação, as contas em aberto já estarão carregadas e o valor estará no atributo
                If Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas > 0 And Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.NAO_VENDER_PRAZO_CLIENTE_CONTAS_ATRASO Then
                    'Caso exista conta em aberto vamos ocultar as abas de prazo e de cheque, permitindo apenas entre a vista
                    _UC_Recebimento_Pagamento.Exibe_Aba_Parcelamento = False
                    ' Only the installment-sales flag hides tabs here; the card flag alone
                    ' triggers the query above but hides nothing in this method.
                    _UC_Recebimento_Pagamento.Exibe_Aba_Cheque = False
                End If
            End If
        End If

        ' Copies reference numbers of attached fiscal documents into the payment controller.
        Verifica_Doc_Fiscais_Para_Financeiro()

        If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count > 0 Then
            ' With one distinct price table the division button is shown and that table stored;
            ' for example tables 3, 3, 3 give table 3, while 3 and 5 hide the button.
            If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Cast(Of Movimento_Item).Select(Function(Item) Item.Tabela_Preco).Distinct.Count = 1 Then
                _UC_Recebimento_Pagamento.Mostrar_Botao_Divisao_Tabela = True

                'Como só existe uma tabela de preço, ela deve ser recuperada
                Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Ordem_Tabela_Preco = Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Cast(Of Movimento_Item).Select(Function(Item) Item.Tabela_Preco).Distinct.First
            Else
                _UC_Recebimento_Pagamento.Mostrar_Botao_Divisao_Tabela = False
            End If
        Else
            _UC_Recebimento_Pagamento.Mostrar_Botao_Divisao_Tabela = False
        End If

        ' These three checks run last, after tabs and values are set, so they see the final state.
        Verificar_Permissao_Acesso_Formas_Pagamento()

        Validar_Configuracoes_Financeiro_Cli_For()

        Validar_Configuracoes_Financeiro_Tabela_Preco()
    End Sub

    ''' <summary>
    ''' Each type takes the first matching document; if both nota fiscal and nota fiscal 0s exist,
    ''' the 0s number is written second and ends in Nota, while the electronic one goes to Cupom.
    ''' </summary>
    Protected Sub Verifica_Doc_Fiscais_Para_Financeiro()
        ' Without fiscal documents, Nota and Cupom keep whatever values they already had.
        If Controlador_Movimento.Controlador_Documentos_Fiscais.Lista.Count = 0 Then Exit Sub

        ' OfType drops any list element that is not a Movimento_Documentos_Fiscais.
        Dim NFS As IEnumerable(Of Movimento_Documentos_Fiscais) = Controlador_Movimento.Controlador_Documentos_Fiscais.Lista.OfType(Of Movimento_Documentos_Fiscais)()

        Dim Tipo_Referencia_NOTA_FISCAL As String = Ler_Codigo(Enumerador.Movimento.Tipos_Modelos_Entrada.Nota_Fiscal)
        Dim Tipo_Referencia_NOTA_FISCAL_0S As String = Ler_Codigo(Enumerador.Movimento.Tipos_Modelos_Entrada.Nota_Fiscal_0s)
        Dim Tipo_Referencia_NOTA_FISCAL_ELETRONICA As String = Ler_Codigo(Enumerador.Movimento.Tipos_Modelos_Entrada.Nota_Fiscal_Eletronica)

        If NFS.Any(Function(NF) NF.Descricao_Modelo_Fiscal = Tipo_Referencia_NOTA_FISCAL) Then
            Dim NF_Referencia As S9_Classe_Dados.Movimento_Documentos_Fiscais = NFS.FirstOrDefault(Function(NF) NF.Descricao_Modelo_Fiscal = Tipo_Referencia_NOTA_FISCAL)
            _UC_Recebimento_Pagamento.Controlador.Nota = NF_Referencia.Numero
        End If

        If NFS.Any(Function(NF) NF.Descricao_Modelo_Fiscal = Tipo_Referencia_NOTA_FISCAL_0S) Then
            Dim NF_Referencia As S9_Classe_Dados.Movimento_Documentos_Fiscais = NFS.FirstOrDefault(Function(NF) NF.Descricao_Modelo_Fiscal = Tipo_Referencia_NOTA_FISCAL_0S)
            _UC_Recebimento_Pagamento.Controlador.Nota = NF_Referencia.Numero
        End If

        If NFS.Any(Function(NF) NF.Descricao_Modelo_Fiscal = Tipo_Referencia_NOTA_FISCAL_ELETRONICA) Then
            Dim NFE_Referencia As S9_Classe_Dados.Movimento_Documentos_Fiscais = NFS.FirstOrDefault(Function(NF) NF.Descricao_Modelo_Fiscal = Tipo_Referencia_NOTA_FISCAL_ELETRONICA)
            _UC_Recebimento_Pagamento.Controlador.Cupom = NFE_Referencia.Numero
        End If
    End Sub

    ''' <summary>
    ''' Skipped during fiscal execution; otherwise looks the counter up by property name on the main
    ''' window, so it works with any window type that exposes it.
    ''' </summary>
    Private Sub Atualiza_Saidas_Em_Aberto()
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then Exit Sub

        Dim Property_Info As Reflection.PropertyInfo = System.Windows.Application.Current.MainWindow.GetType.GetProperty("Verificador_Saidas_Em_Aberto")

        'Caso não possua a propriedade de Saidas em Aberto, não executa o método de atualização
        If (Property_Info Is Nothing) Then Exit Sub

        ' GetValue returns Object, converted implicitly; a property of another type would raise an
        ' invalid-cast error here.
        Dim Verificador_Saidas_Em_Aberto As Verificador_Saidas_Em_Aberto = Property_Info.GetValue(System.Windows.Application.Current.MainWindow)
        If (Verificador_Saidas_Em_Aberto Is Nothing) Then Exit Sub

        ' Runs only when the property exists and currently holds an instance; otherwise the method
        ' exits silently.
        Verificador_Saidas_Em_Aberto.Atualiza_Valor()
    End Sub

#End Region

End Class
