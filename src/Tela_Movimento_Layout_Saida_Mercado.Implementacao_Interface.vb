' Prepares the outgoing sale screen. It either opens a start screen or fills a new movement with
' defaults from the movement configuration and the client record: operation, client, sellers,
' price table, note model and presence indicator. It then prepares the screen and sets the focus.
' The info click is blocked for exclusive clients of other sellers and otherwise opens either the
' counter-client editor or the full client editor. Verificar_Dados_Cliente decides whether client
' identification is still required. Carregar_Copia_Movimento swaps in another movement controller,
' rebinds the screen and creates the receipt/payment control only once, with options built from
' the same configuration.
Imports Xceed.Wpf.DataGrid.Converters
Imports System.Windows
Imports System.Windows.Threading
Imports Xceed.Wpf.Toolkit.Primitives
Imports Xceed.Wpf.DataGrid

Imports S9_Classes.Classe_Endereco
Imports S9_Classes.Classe_Produtos
Imports System.Windows.Resources
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports Xceed.Wpf.Toolkit
Imports GrapeCity.ActiveReports.Export.Pdf.Section

Imports S9_Classes.Fiscal.Pessoa
Imports S9_Classes.Fiscal.Pessoa.Consulta_CPF_CNPJ_Receita_WS

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel


    ''' <summary>
    ''' The start screen is used only when both the configuration flag and Usar_Tela_Inicio are on.
    ''' Otherwise a default sale is built here, then Prepara_Tela receives the seller, commissioned
    ''' and price-table values left in the controllers.
    ''' </summary>
    Public Sub Verificar_Necessidade_Tela_Inicio()
        'Implementar aqui uma regra de negócio que determina a mostragem de uma tela inicial ao usário.
        'Desta maneira cada tela modelo que não desejar uma tela inicial pode apenas não implementar a Interface ITela_Pai_Menu_Fiscal

        ' Se configuração para usar tela de inicio está habilitado e configuração programação que chama tela de inicio está habilitada chama tela de inicio
        If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.USAR_TELA_ENTRADA AndAlso Usar_Tela_Inicio Then
            Chama_Tela_Inicio()
        Else
            Dim _Ordem_Tabela_Preco As Integer

            'Inicializa criando um pedido de venda
            If Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO > 0 Then Me.Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Ordem(Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO, False)
            If Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO > 0 Then Me.Controlador_Movimento.Inicia_Cli_For(Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO)

            'Verifica vendedor padrão em cadastro de cliente
            'Verifica vendedor padrão em configuração de movimento

            Dim Ordem_Cli_For As Integer = Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO
            ' Seller 1 starts at the configured default; seller 2 has no configured default and
            ' can only come from the client record.
            Dim Ordem_Vendedor1 As Integer = Me.Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.ORDEM_VENDEDOR1_PADRAO
            Dim Ordem_Vendedor2 As Integer = 0

            ' With no default client, the client-record overrides below are skipped, so seller 1
            ' stays at the configured value.
            If Ordem_Cli_For > 0 Then

                Me.Controlador_Movimento.Inicia_Cli_For(Ordem_Cli_For)

                ' The client's seller replaces the default only when non-zero. For example, with
                ' configured seller 5: a client seller of 0 keeps 5, while a client seller of 8
                ' gives 8.
                If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor <> 0 Then
                    Ordem_Vendedor1 = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor
                End If

                If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2 <> 0 Then
                    Ordem_Vendedor2 = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2
                End If

            End If

            ' Lookups run only for positive orders. Otherwise each seller controller keeps the row
            ' it already holds, and that row's Ordem, Codigo and Apelido are what Prepara_Tela
            ' receives.
            If Ordem_Vendedor1 > 0 Then
                Me.Controlador_Movimento.Controlador_Vendedor_1.Acha1_Movimento_Ordem(Ordem_Vendedor1)
            End If

            If Ordem_Vendedor2 > 0 Then
                Me.Controlador_Movimento.Controlador_Vendedor_2.Acha1_Movimento_Ordem(Ordem_Vendedor2)
            End If

            'Verifica tabela padrão em cadastro de cliente
            'Verifica tabela padrão em configuração de movimento

            _Ordem_Tabela_Preco = Me.Controlador_Movimento.Configuracoes_Movimento.ORDEM_TABELA_PADRAO

            ' Reads whatever client row is current, even when no default client was started above.
            ' A non-zero table on the client replaces the configured default table.
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then
                _Ordem_Tabela_Preco = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco
            End If

            ' The same value is stored on the movement row and passed to Prepara_Tela, so both see
            ' one price table.
            Me.Controlador_Movimento.Linha.Ordem_Tabela_Preco = _Ordem_Tabela_Preco

            Me.Controlador_Movimento.Linha.Modelo_Nota = Me.Controlador_Movimento.Configuracoes_Movimento.MODELO_NOTA_PADRAO
            Me.Controlador_Movimento.Linha.Indicador_Presencial = Me.Controlador_Movimento.Configuracoes_Movimento.INDICADOR_PRESENCIAL_PADRAO

            ' These refreshes run only after Modelo_Nota and Indicador_Presencial have been given
            ' their configured defaults.
            Me.Controlador_Movimento.Atualiza_Modelo_Nota()
            Me.Controlador_Movimento.Atualiza_Indicador_Presencial()

            'chama tela apenas um pedido de venda padão .
            Prepara_Tela(Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem, Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo, Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido, _Ordem_Tabela_Preco, Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem, Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo, Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido, Controlador_Movimento.Controlador_Comissionado.Linha.Ordem, Controlador_Movimento.Controlador_Comissionado.Linha.Codigo, Controlador_Movimento.Controlador_Comissionado.Linha.Nome, Controlador_Movimento.Ordem_Caixa_Padrao)

            ' Runs after the screen is prepared. No dialog appears when the lookup returns an
            ' empty or null message.
            Verificar_Mensagem_Cidade_Estado_Cli_For()

            ' Focus goes to index 0 without the second option, and only on this default-sale path,
            ' not when the start screen is used.
            Setar_Foco(0, False)
        End If
    End Sub

    ''' <summary>
    ''' The permission gate applies only when the client is exclusive and the current user is not
    ''' its seller. The permission check receives the refusal text. On refusal, the same text is
    ''' shown in a dialog and the handler exits before any edit screen opens.
    ''' </summary>
    Protected Sub B_Informacao_NFCE_MouseUP(sender As Object, e As RoutedEventArgs) Handles Informacao_NFCE.MouseUp

        If Controlador_Movimento_Tela_Saida.Controlador_Cli_For.Linha.Vendedor_Exclusivo Then
            If Ambiente.Usuario_Atual.Instancia.Ordem <> Controlador_Movimento_Tela_Saida.Controlador_Cli_For.Linha.Ordem_Vendedor Then
                If Not Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_VER_INFORMACOES_CLIENTES_EXCLUSIVOS("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de clientes exclusivos de outros vendedores.") Then
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de clientes exclusivos de outros vendedores.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Retorna_Objeto_Foco_Aba_Atual, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                End If
            End If
        End If

        ' The full-address flag is reset on every click. It becomes True only for a non-presential
        ' sale when the NFC-e rule is enabled and the total is strictly above the limit. For
        ' example, with limit 200, a total of 250 sets it, but 200 does not.
        If Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then

            _Exibir_Endereco_Completo_Dados_Cliente_Balcao = False

            If Controlador_Movimento.Linha.Indicador_Presencial <> Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.Presencial) Then
                If S9_Ambiente.Ambiente.NFCe.NFCe_Enviar_Endereco_Valor_Total_Superior Then
                    If Controlador_Movimento.Linha.Preco_Final_Somado > S9_Ambiente.Ambiente.NFCe.NFCe_Valor_Condicao_Enviar_Endereco Then
                        _Exibir_Endereco_Completo_Dados_Cliente_Balcao = True
                    End If
                End If
            End If

            Edita_Cli_Balcao()

        Else
            Edita_Cli_For()

        End If

    End Sub

    ''' <summary>
    ''' Returns True when the client's identification still has to be collected, chosen by operation
    ''' type and configuration.
    ''' </summary>
    Protected Function Verificar_Dados_Cliente() As Boolean

        Dim Operacao As Enumerador.Operacao_Saida

        Operacao = Ex_Enumeradores.Ler_Item(Of Enumerador.Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao, False)

        ' Since AndAlso binds tighter than OrElse, this reads MOSTRAR_TELA_CLIENTE_PV OrElse
        ' (Nao_Importar_PV_Valor_Maior AndAlso total > Nao_Importar_PV_Valor). When it holds, the
        ' answer depends only on a blank document; when it does not, the checks below decide.
        If Ambiente.Fiscal.Geral.Executando_Fiscal AndAlso Operacao = Enumerador.Operacao_Saida.VENDAS_COM_ENTREGA_POSTERIOR_TEF Then

            If Controlador_Movimento.Configuracoes_Movimento.MOSTRAR_TELA_CLIENTE_PV OrElse Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor Then
                Return String.IsNullOrWhiteSpace(Controlador_Movimento.Linha.NFCE_Cupom_Documento_Cliente)
            End If

        End If

        ' For these two return operations, data is required unless both the document and the name
        ' are filled. A filled document with a blank name still returns True.
        If Operacao = Enumerador.Operacao_Saida.DEVOLUCAO_CONSIGNACAO Or Operacao = Enumerador.Operacao_Saida.DEVOLUCAO_AMOSTRA_GRATIS Then

            If Not String.IsNullOrWhiteSpace(Controlador_Movimento.Linha.NFCE_Cupom_Documento_Cliente) AndAlso Not String.IsNullOrWhiteSpace(Controlador_Movimento.Linha.NFCE_Cupom_Nome_Cliente) Then
                Return False
            Else
                Return True
            End If

        Else
            ' Every other operation requires data only when the client screen is enabled in
            ' configuration and the document is blank.
            Return Controlador_Movimento.Configuracoes_Movimento.MOSTRAR_TELA_CLIENTE AndAlso String.IsNullOrWhiteSpace(Controlador_Movimento.Linha.NFCE_Cupom_Documento_Cliente)
        End If

    End Function

    ''' <summary>
    ''' Looks up the city/state message configured for display on movements.
    ''' </summary>
    Private Sub Verificar_Mensagem_Cidade_Estado_Cli_For()

        Dim Mensagem As String = Controlador_Movimento.Pesquisar_Mensagem_Cidade_Estado(Enumerador.Mensagens_Cidade_Estado_Tipo_Exibicao.MOVIMENTO)

        If Not String.IsNullOrEmpty(Mensagem) Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Retorna_Objeto_Foco_Aba_Atual, Nothing, "", TextAlignment.Center, False, True, False)
        End If

    End Sub

#Region " Implementação da Interface "

    ''' <summary>
    ''' Search is allowed unconditionally on this screen.
    ''' </summary>
    Public Function Permite_Busca() As Boolean Implements ITela_Movimento.Permite_Busca
        Return True
    End Function

    ''' <summary>
    ''' The notifications are raised after the field is replaced, first for Controlador_Movimento on
    ''' the screen and then with an empty name on the new controller. Reassigning DataContext to Me
    ''' makes the screen's bindings read the new controller.
    ''' </summary>
    Public Sub Carregar_Copia_Movimento(Controlador_Novo_Movimento As Classe_Movimento)
        _Controlador_Movimento = Controlador_Novo_Movimento
        Envia_Propriedade_Alterada("Controlador_Movimento")
        Controlador_Movimento.Envia_Propriedade_Alterada("")

        Mostra_Oculta_Efetivacao()
        DataContext = Me
        ' The receipt control is built only the first time. Later copies reuse it, with the cash
        ' register and payment options taken when it was created.
        If _UC_Recebimento_Pagamento Is Nothing Then Instanciar_Tela_Recebimento(Controlador_Movimento_Tela_Saida.Ordem_Caixa_Padrao)
        Prepara_Aba_Financeiro()

        ' Email permissions are recreated on every copy, unlike the receipt control.
        _Permissoes_Email = New Classe_Movimento_Saidas_Permissoes_Email

    End Sub

#End Region

    ''' <summary>
    ''' Builds the receipt/payment control: caixa and client details are initialised before the
    ''' caixa ordering is saved, then each payment type is enabled from the movement configuration.
    ''' </summary>
    Private Sub Instanciar_Tela_Recebimento(Ordem_Caixa As Integer)

        _UC_Recebimento_Pagamento = New ReceiptPaymentScreen(Controlador_Movimento_Tela_Saida.Controlador_Formas_Recebimento_Pagamento, Nothing, Nothing)
        _UC_Recebimento_Pagamento.Padding = New Thickness(75, 100, 75, 100)
        _UC_Recebimento_Pagamento.Controlador.Inicializar_Detalhe_Caixa()
        _UC_Recebimento_Pagamento.Controlador.Inicializar_Detalhe_Cli_For()
        _UC_Recebimento_Pagamento.Controlador.Detalhe_Caixa.Valor_Salvar = Ordem_Caixa
        _UC_Recebimento_Pagamento.Permite_Resumo = False

        Dim Permite_Conta_Caderno As Boolean = True

        ' The True initialiser is always overwritten. Account-book payment needs the client's
        ' Tem_Conta as well as the configuration flag.
        Permite_Conta_Caderno = Controlador_Movimento.Controlador_Cli_For.Linha.Tem_Conta

        With _UC_Recebimento_Pagamento.Controlador.Configuracoes
            .Permite_Vale = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_VALE
            .Permite_Conta_Caderno = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CONTA_CLIENTE AndAlso Permite_Conta_Caderno
            .Permite_Boleto = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_BOLETO
            .Permite_Carne = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CARNE
            .Permite_Carteira = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CARTEIRA
            .Permite_Cheque = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CHEQUE
            .Permite_Cartao_Credito = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_CREDITO
            .Permite_Cartao_Debito = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_DEBITO
            .Permite_Cartao_Convenio = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_CONVENIO
            .Permite_Conta_Bancaria = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CONTA_BANCARIA
            .Permite_Credito = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CREDITO_ANTERIOR_CLIENTE

            ' These three settings are fixed here and do not depend on configuration.
            .Permite_Recebimento_Maior_Que_Total = True
            .Permite_Cheque_Cliente = False
            .Permite_Recebimento_Parcial = False

            .Parcelamento_Maxima_Parcelas = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PARCELAMENTO_QUANTIDADE_MAXIMA_PARCELAS
            .Parcelamento_Maxima_Dias = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PARCELAMENTO_QUANTIDADE_MAXIMA_DIAS

            .Parcelamento_Permite_Alterar_Tipo_Parcelamento = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PARCELAMENTO_PERMITE_ALTERAR_TIPO_PARCELAMENTO
            .Parcelamento_Permite_Alterar_Intervalo = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PARCELAMENTO_PERMITE_ALTERAR_INTERVALO_PADRAO
            .Parcelamento_Prazo = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PARCELAMENTO_PRAZO_PADRAO
            .Parcelamento_Tipo_Intervalo = Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Unidade_Medida_Intervalo, String)(Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PARCELAMENTO_TIPO_INTERVALO, False)
            .Parcelamento_Tipo_Parcelamento = Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Tipos_Conta, String)(Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PARCELAMENTO_TIPO_PARCELAMENTO, False)

            ' A configured maximum of 0 becomes 1 card instalment, while any other value is used
            ' as is. For example, 0 gives 1 and 6 gives 6.
            .Cartoes_Maxima_Parcelas = If(Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.QTDE_MAX_PARCELAS_CARTAO_CREDITO <> 0, Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.QTDE_MAX_PARCELAS_CARTAO_CREDITO, 1)

            .Cheques_Quantidade_Maxima = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.CHEQUES_QTDE_MAXIMA_CHEQUES
            .Cheques_Maxima_Dias = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.CHEQUES_PRAZO_MAXIMO_DIAS
            .Cheques_Permite_Alterar_Intervalo = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.CHEQUES_PERMITE_ALTERAR_INTERVALO_PADRAO
            .Cheques_Prazo = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.CHEQUES_PRAZO_PADRAO

            .Cheques_Tipo_Intervalo = Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Unidade_Medida_Intervalo, String)(Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.CHEQUES_TIPO_INTERVALO, False)
            ' Both change-related options also require Habilita_Corporate, so without it they are
            ' off whatever the configuration says.
            .Pergunta_Se_Troco_Transforma_Em_Credito = S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate AndAlso Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PERGUNTA_TRANSFROMAR_TROCO_EM_CREDITO
            .Nao_Permite_Troco_Forma_Pagamento_Diferente_Dinheiro = S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate AndAlso Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.NAO_PERMITIR_TROCO_FORMA_PAGAMENTO_DIF_DINHEIRO
            .Permite_Alterar_Caixa = Permite_Alterar_Caixa_Padrao


            ' Placed after the configuration assignments so that an offline database overrides
            ' them, turning off account-book payment, unidentified entries and prior credit.
            If S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine Then
                .Permite_Conta_Caderno = False
                .Permite_Lancamento_Nao_Identificado = False
                .Permite_Credito = False
            End If
        End With

        _UC_Recebimento_Pagamento.Exibe_Grid_Data_Quitacao = False
        ' Tab visibility is computed after the offline override. Debit alone shows the card tab,
        ' and boleto, carne and carteira all being off hides the instalment tab.
        _UC_Recebimento_Pagamento.Exibe_Aba_Cartao = _UC_Recebimento_Pagamento.Controlador.Configuracoes.Permite_Cartao_Credito OrElse _UC_Recebimento_Pagamento.Controlador.Configuracoes.Permite_Cartao_Convenio OrElse _UC_Recebimento_Pagamento.Controlador.Configuracoes.Permite_Cartao_Debito
        _UC_Recebimento_Pagamento.Exibe_Aba_Parcelamento = _UC_Recebimento_Pagamento.Controlador.Configuracoes.Permite_Boleto OrElse _UC_Recebimento_Pagamento.Controlador.Configuracoes.Permite_Carne OrElse _UC_Recebimento_Pagamento.Controlador.Configuracoes.Permite_Carteira
        _UC_Recebimento_Pagamento.Exibe_Aba_Cheque = _UC_Recebimento_Pagamento.Controlador.Configuracoes.Permite_Cheque

        ' Each call creates a new control, so this handler is attached to that instance's button.
        AddHandler _UC_Recebimento_Pagamento.Liberar_Alterar_Formas_Pgto.Click, AddressOf Verificar_Permissao_Acesso_Formas_Pagamento

        ' Runs last, after all settings above are in place, applying client-specific and
        ' price-table-specific adjustments.
        Validar_Configuracoes_Financeiro_Cli_For()
        Validar_Configuracoes_Financeiro_Tabela_Preco()

    End Sub

    ''' <summary>
    ''' Overridable factory for the product/service header. Instanciar_Tela_Prod_Serv calls it and
    ''' adds the result to Grid_Container_Cabecalho.
    ''' </summary>
    Protected Overridable Function Instanciar_UC_Prod_Serv_Cabecalho() As UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv
        Return New UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv(Me, Controlador_Movimento_Tela_Saida, Instanciar_Configuracoes_Prod_Serv_Cabecalho, False)
    End Function

    Private Sub Instanciar_Tela_Prod_Serv()
        _UC_Movimento_Prod_Serv_Cabecalho = Instanciar_UC_Prod_Serv_Cabecalho()
        Grid_Container_Cabecalho.Children.Add(_UC_Movimento_Prod_Serv_Cabecalho)
    End Sub

End Class
