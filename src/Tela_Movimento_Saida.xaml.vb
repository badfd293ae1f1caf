' Adapts the shared movement screen to outgoing movements, where the counterpart is a client and
' up to two sellers are attached. Adding or editing a client is gated by the user's sales
' permissions, and the client's city/state message is shown before the caller's callback
' continues. When a movement starts or is cleared, defaults are resolved in a fixed order:
' operation, then client, then sellers and price table, which the client may override, then note
' model and presence indicator. Prepara_Tela, Exibir_Telas_Apos_Iniciar_Movimento and
' _UC_Movimento_Prod_Serv.Configurar then run in that order. All steps read and write the shared
' Controlador_Movimento, its Linha and its sub-controllers, and the payment screen's options are
' copied from the same movement configuration.
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports TXTextControl
Imports System.ComponentModel.DataAnnotations
Imports System.Windows.Controls


Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase

    Implements S9_Classes.ITEF_Envio_Nota

#Region "Métodos Novos"

#End Region

#Region "Métodos Sobrescritos"

    ''' <summary>
    ''' Não existe equivalênte quando é uma Movimento de entrada
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Adicionar_Cli_For(Container_Raiz As Grid, Container_Desabilitar As Grid)
        ' The permission check receives the same refusal text that the dialog shows. When it
        ' returns False, a small modal dialog is shown and the routine exits, so the base client
        ' registration never starts.
        If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_CADASTRAR_NOVOS_CLIENTES("O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cadastrar novos clientes.") Then

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cadastrar novos clientes.", Nothing, Nothing, False, , S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, , UIElement:=Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        ' Reached only when the user may register clients, so the base class adds the client as
        ' usual.
        MyBase.Adicionar_Cli_For(Container_Raiz, Container_Desabilitar)
    End Sub

    ''' <summary>
    ''' A client marked Vendedor_Exclusivo whose seller order differs from the current user's Ordem
    ''' needs the extra permission; without it, a dialog is shown and nothing opens. The client's
    ''' own seller skips the check. Clients that pass are then routed either to the counter-client
    ''' editor or to the base editor.
    ''' </summary>
    Protected Overrides Sub Edita_Cli_For()
        If Controlador_Movimento.Controlador_Cli_For.Linha.Vendedor_Exclusivo Then
            If S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem <> Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor Then
                If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_VER_INFORMACOES_CLIENTES_EXCLUSIVOS("O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de clientes exclusivos de outros vendedores.") Then
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de clientes exclusivos de outros vendedores.", Nothing, Nothing, False, , S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, , UIElement:=Retorna_Objeto_Foco_Aba_Atual)
                    Exit Sub
                End If
            End If
        End If

        ' Counter clients (Cliente_Balcao) use their own editor instead of the normal client form.
        If Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then
            Edita_Cli_Balcao()
        Else
            MyBase.Edita_Cli_For()
        End If

    End Sub

    Private Sub Saidas_Cli_Detalhe3_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Saidas_Cli_Detalhe3.MouseUp
        ' With this setting off, the mouse-up does nothing and the debit panel never opens.
        If Controlador_Movimento.Configuracoes_Movimento.PERMITIR_VER_CONTAS_EM_ATRASO = False Then Exit Sub

        ' The panel gets the movement controller and the current tab's focus element, so focus can
        ' return there when it is shown through Exibir_Tela.
        Dim tela As New DebitWarningPanel(Controlador_Movimento, Retorna_Objeto_Foco_Aba_Atual())
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(tela, Tela_Raiz, Tela_Em_Si, True)
    End Sub

    Protected Overrides Sub Inicia_Rotina_Checkout_Movimento()
        MyBase.Inicia_Rotina_Checkout_Movimento()

        ' Started after the base checkout routine has run. This call has no Nothing test, so the
        ' field must already be assigned when checkout begins.
        _DChecker_Dados_Nota_Consumidor.Start()
    End Sub

    ''' <summary>
    ''' Opens the client detail control for the current movement, using the same pattern as the
    ''' debit panel but with no configuration check.
    ''' </summary>
    Private Sub Saidas_Cli_Detalhe1_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Saidas_Cli_Detalhe1.MouseUp
        Dim tela As New ScreenControl(Controlador_Movimento, Retorna_Objeto_Foco_Aba_Atual())
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(tela, Tela_Raiz, Tela_Em_Si, True)
    End Sub

    ''' <summary>
    ''' The callback runs exactly once on either path. If a dialog-type message exists, it runs only
    ''' after the dialog invokes its optional callback, so the caller's next step waits until the
    ''' user has seen the message. With no message (Nothing or empty), it runs at once.
    ''' </summary>
    Protected Overrides Sub Verificar_Mensagem_Cidade_Estado_Cli_For(Callback As System.Action)
        Dim Mensagem = Controlador_Movimento.Pesquisar_Mensagem_Cidade_Estado(S9_Ambiente.Enumerador.Mensagens_Cidade_Estado_Tipo_Exibicao.Dialogo)
        If Not String.IsNullOrEmpty(Mensagem) Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, , S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, , CallBack:=New S9_Funcoes.Dialogo.CallBack_Opcional(Sub()
                                                                                                                                                                                                             Callback.Invoke()
                                                                                                                                                                                                         End Sub))
        Else
            Callback.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' When configured and allowed by Usar_Tela_Inicio, control passes to the start screen and none
    ''' of the defaults below are applied.
    ''' </summary>
    Protected Overrides Sub Verificar_Necessidade_Tela_Inicio()
        If Controlador_Movimento.Configuracoes_Movimento.USAR_TELA_ENTRADA = True AndAlso Usar_Tela_Inicio Then
            Chama_Tela_Inicio()
            Exit Sub
        End If

        Aumentar_Aba(Abas_Movimento.Prod_Serv, False)

        ' Linha.Ordem = 0 marks a movement not yet saved, so the default operation is applied only
        ' to new movements. An existing movement keeps its own operation.
        If Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO > 0 And Controlador_Movimento.Linha.Ordem = 0 Then
            Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Ordem(Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO)
        End If

        If Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO > 0 And Controlador_Movimento.Linha.Ordem = 0 Then
            Controlador_Movimento.Inicia_Cli_For(Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO)
        End If

        ' Ordem_Cli_For stays 0 for existing movements, so the client-based seller overrides below
        ' apply only to new ones. An existing movement still gets the configured seller defaults
        ' looked up.
        Dim Ordem_Cli_For = 0
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Ordem_Cli_For = Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO
        End If

        Dim Ordem_Vendedor_1 As Integer
        Dim Ordem_Vendedor_2 As Integer

        Ordem_Vendedor_1 = Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR1_PADRAO
        Ordem_Vendedor_2 = Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR2_PADRAO

        If Ordem_Cli_For > 0 Then
            Controlador_Movimento.Inicia_Cli_For(Ordem_Cli_For)

            ' A nonzero seller on the client beats the configured default. Example: default seller
            ' 3 with client seller 7 gives seller 7; if the client's seller is 0, seller 3 stays.
            If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor <> 0 Then
                Ordem_Vendedor_1 = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor

            End If

            If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2 <> 0 Then
                Ordem_Vendedor_2 = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2
            End If
        End If

        ' Zero means no seller, so no lookup is made and Controlador_Vendedor_1 keeps whatever row
        ' it already holds.
        If Ordem_Vendedor_1 > 0 Then
            Controlador_Movimento.Controlador_Vendedor_1.Acha1_Movimento_Ordem(Ordem_Vendedor_1)
        End If

        If Ordem_Vendedor_2 > 0 Then
            Controlador_Movimento.Controlador_Vendedor_2.Acha1_Movimento_Ordem(Ordem_Vendedor_2)
        End If

        ' The client's price table wins over ORDEM_TABELA_PADRAO when it is nonzero. Example:
        ' default 2 with client table 5 gives 5.
        Dim Ordem_Tabela_Preco = Controlador_Movimento.Configuracoes_Movimento.ORDEM_TABELA_PADRAO
        If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then
            Ordem_Tabela_Preco = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco
        End If

        ' The movement row gets the table only when the header shows it, yet Prepara_Tela below
        ' always receives the resolved value.
        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_CABECALHO_TABELA_PRECO Then
            Controlador_Movimento.Linha.Ordem_Tabela_Preco = Ordem_Tabela_Preco
        End If

        ' Both defaults are assigned before either Atualiza_ call runs, so each refresh sees the
        ' final model and presence indicator.
        Controlador_Movimento.Linha.Modelo_Nota = Controlador_Movimento.Configuracoes_Movimento.MODELO_NOTA_PADRAO
        Controlador_Movimento.Linha.Indicador_Presencial = Controlador_Movimento.Configuracoes_Movimento.INDICADOR_PRESENCIAL_PADRAO

        Controlador_Movimento.Atualiza_Modelo_Nota()
        Controlador_Movimento.Atualiza_Indicador_Presencial()

        ' Seller and commissioned data are read after the lookups above, so they reflect the
        ' orders just resolved. CInt converts the commissioned Codigo, and this throws if the
        ' value cannot fit an Integer.
        Prepara_Tela(Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem,
                     Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo,
                     Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido,
                     Ordem_Tabela_Preco,
                     Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem,
                     Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo,
                     Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido,
                     Controlador_Movimento.Controlador_Comissionado.Linha.Ordem,
                     CInt(Controlador_Movimento.Controlador_Comissionado.Linha.Codigo),
                     Controlador_Movimento.Controlador_Comissionado.Linha.Nome,
                     Controlador_Movimento.Ordem_Caixa_Padrao)
        ' Post-start screens come after Prepara_Tela. The product/service control is configured
        ' last, with this screen as its owner.
        Exibir_Telas_Apos_Iniciar_Movimento()

        _UC_Movimento_Prod_Serv.Configurar(Me)

    End Sub

    ''' <summary>
    ''' Reapplies defaults after the movement is cleared, or hands off to the start screen when
    ''' CHAMAR_TELA_ENTRADA_LIMPAR is set. Unlike Verificar_Necessidade_Tela_Inicio, it does not
    ''' test Linha.Ordem. Each lookup is skipped when the controller already holds the wanted order,
    ''' so repeated clears do not reload the same rows.
    ''' </summary>
    Protected Overrides Sub Chama_Tela_Inicio_Limpar()
        If Controlador_Movimento.Configuracoes_Movimento.CHAMAR_TELA_ENTRADA_LIMPAR Then
            Chama_Tela_Inicio()
            Exit Sub
        End If

        Dim Ordem_Cli_For = 0


        ' Looked up only when a default exists and differs from the current operation.
        If Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO > 0 And Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO <> Controlador_Movimento.Controlador_Operacoes.Linha.Ordem Then
            Controlador_Movimento.Controlador_Operacoes.Acha1_Movimento_Ordem(Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO)
        End If

        ' Unlike the start routine, the default client is taken no matter what Linha.Ordem holds.
        Ordem_Cli_For = Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO


        Dim Ordem_Vendedor_1 As Integer
        Dim Ordem_Vendedor_2 As Integer

        Ordem_Vendedor_1 = Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR1_PADRAO
        Ordem_Vendedor_2 = Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR2_PADRAO

        If Ordem_Cli_For > 0 Then
            ' Inicia_Cli_For is skipped when the default client is already loaded, but that
            ' client's seller overrides below are still read.
            If Ordem_Cli_For <> Controlador_Movimento.Controlador_Cli_For.Linha.Ordem Then

                Controlador_Movimento.Inicia_Cli_For(Ordem_Cli_For)
            End If

            If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor <> 0 Then
                Ordem_Vendedor_1 = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor

            End If

            If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2 <> 0 Then
                Ordem_Vendedor_2 = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2

            End If
        End If

        ' Seller 1 falls back to _Ordem_Vendedor_Inicial when both the configuration and the
        ' client give 0. Example: config 0, client 0, initial 5 gives seller 5, which is loaded
        ' unless the row already holds 5.
        If Ordem_Vendedor_1 > 0 Then
            If Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem <> Ordem_Vendedor_1 Then

                Controlador_Movimento.Controlador_Vendedor_1.Acha1_Movimento_Ordem(Ordem_Vendedor_1)
            End If
        ElseIf _Ordem_Vendedor_Inicial > 0 Then
            If Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem <> _Ordem_Vendedor_Inicial Then
                Controlador_Movimento.Controlador_Vendedor_1.Acha1_Movimento_Ordem(_Ordem_Vendedor_Inicial)
            End If
        End If

        ' Seller 2 has no fallback. With 0, the current Controlador_Vendedor_2 row is kept.
        If Ordem_Vendedor_2 > 0 Then
            If Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem <> Ordem_Vendedor_2 Then
                Controlador_Movimento.Controlador_Vendedor_2.Acha1_Movimento_Ordem(Ordem_Vendedor_2)
            End If
        End If

        Dim Ordem_Tabela_Preco = Controlador_Movimento.Configuracoes_Movimento.ORDEM_TABELA_PADRAO
        If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then
            Ordem_Tabela_Preco = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco
        End If


        ' Written unconditionally here, unlike the start routine, which writes it only when
        ' VISUALIZAR_CABECALHO_TABELA_PRECO is set.
        Controlador_Movimento.Linha.Ordem_Tabela_Preco = Ordem_Tabela_Preco

        ' Item line defaults are reset from the resolved table and seller data so that items added
        ' after the clear start from them. The trailing arguments are fixed at 0 and an empty
        ' string.
        Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Controlador_Movimento.Linha.Ordem_Tabela_Preco,
                                                                           Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem,
                                                                           Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2,
                                                                           0,
                                                                           Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo,
                                                                           Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido,
                                                                           Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo,
                                                                           Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido,
                                                                           0, "")


        Controlador_Movimento.Linha.Modelo_Nota = Controlador_Movimento.Configuracoes_Movimento.MODELO_NOTA_PADRAO
        Controlador_Movimento.Linha.Indicador_Presencial = Controlador_Movimento.Configuracoes_Movimento.INDICADOR_PRESENCIAL_PADRAO

        Controlador_Movimento.Atualiza_Modelo_Nota()
        Controlador_Movimento.Atualiza_Indicador_Presencial()

        ' Called with the same argument layout as in Verificar_Necessidade_Tela_Inicio, so both
        ' paths end in the same screen state.
        Prepara_Tela(Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem,
                     Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo,
                     Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido,
                     Ordem_Tabela_Preco,
                     Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem,
                     Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo,
                     Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido,
                     Controlador_Movimento.Controlador_Comissionado.Linha.Ordem,
                     CInt(Controlador_Movimento.Controlador_Comissionado.Linha.Codigo),
                     Controlador_Movimento.Controlador_Comissionado.Linha.Nome,
                     Controlador_Movimento.Ordem_Caixa_Padrao)

        Exibir_Telas_Apos_Iniciar_Movimento()

        _UC_Movimento_Prod_Serv.Configurar(Me)
    End Sub

    Public Overrides Sub Prepara_Tela(Ordem_Vendedor_1 As Integer,
                                      Codigo_Vendedor_1 As Integer,
                                      Nome_Vendedor_1 As String,
                                      Ordem_Tabela_Preco As Integer,
                                      Ordem_Vendedor_2 As Integer,
                                      Codigo_Vendedor_2 As Integer,
                                      Nome_Vendedor_2 As String,
                                      Ordem_Comissionado As Integer,
                                      Codigo_Comissionado As Integer,
                                      Nome_Comissionado As String,
                                      Ordem_Caixa As Integer)
        ' The Nothing test lets this run even when the field has not been assigned. Start is
        ' called before the base preparation.
        If _DChecker_Dados_Nota_Consumidor IsNot Nothing Then
            _DChecker_Dados_Nota_Consumidor.Start()
        End If

        MyBase.Prepara_Tela(Ordem_Vendedor_1, Codigo_Vendedor_1, Nome_Vendedor_1, Ordem_Tabela_Preco, Ordem_Vendedor_2, Codigo_Vendedor_2, Nome_Vendedor_2, Ordem_Comissionado, Codigo_Comissionado, Nome_Comissionado, Ordem_Caixa)

        ' This runs after the base call, so it reads seller 1's order as it stands once the screen
        ' is prepared.
        If Controlador_Movimento.Configuracoes_Movimento.CONSIDERAR_LIMITE_DESCONTO = "V" Then
            'Caso a Cadastros_Empresa_Geral esteja configurado para Permissão ser Limitada pela "Vendedor" será setado a permissão retornada no Procedimento
            Controlador_Movimento.Permissoes_Movimento.Substitui_Permissao_Atraves_Vendedor(Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem)
        End If
    End Sub

#Region "EMAIL"

    ''' <summary>
    ''' Outgoing movements use their own email permission object in place of the base one.
    ''' </summary>
    Protected Overrides Function Instanciar_Permissoes_Email() As Permissoes_Email
        Return New Classe_Movimento_Saidas_Permissoes_Email()
    End Function

#End Region

#Region "D. Nota do Consumidor"
    ''' <summary>
    ''' The NFSe data screen shares the product search of the product/service header through
    ''' Busca_ProdServ, alongside the movement controller.
    ''' </summary>
    Protected Overrides Function Instanciar_Tela_Dados_NFSe() As Tela_Movimento_Dados_NFSe
        Return New Tela_Movimento_Dados_NFSe(Controlador_Movimento, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
    End Function

#End Region

#Region "Tela_Inicio"
    Protected Overrides Function Instanciar_Tela_Inicio(Tela_Pai As MovementScreenBase,
                                               Ordem_Operacao_Inicial As Integer,
                                               Ordem_Cli_For_Inicial As Long,
                                               Ordem_Vendedor_Inicial As Integer,
                                               Ordem_Tabela_Inicial As Integer,
                                               Ordem_Vendedor2_Inicial As Integer,
                                               Ordem_Comissionado_Inicial As Integer,
                                               Cod_Modelo_Nota As String,
                                               Cod_Indicador_Presencial As String) As MovimentoInicioControl
        ' DirectCast requires Tela_Pai to be a Tela_Movimento_Saida and throws
        ' InvalidCastException otherwise. Both seller arguments come from the configuration, so
        ' the Ordem_Vendedor_Inicial and Ordem_Vendedor2_Inicial parameters have no effect here.
        Return New UC_Movimento_Inicio_Saida(DirectCast(Tela_Pai, Tela_Movimento_Saida), Ordem_Operacao_Inicial,
                                     Ordem_Cli_For_Inicial,
                                     Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR1_PADRAO,
                                     Ordem_Tabela_Inicial,
                                     Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR2_PADRAO,
                                     Ordem_Comissionado_Inicial,
                                     Cod_Modelo_Nota,
                                     Cod_Indicador_Presencial)
    End Function

    Public Overrides Sub Atribui_Cli_For_Tela_Inicio(ByVal Cli_For As Cli_For)
        ' Passes only the client's Ordem and Codigo to the start control. A Nothing Cli_For raises
        ' NullReferenceException.
        Me.UC_Movimento_Inicio.Seta_Cliente(Cli_For.Ordem, Cli_For.Codigo)

    End Sub
#End Region

#Region "Receb_Pagto"
    Protected Overrides Function Instanciar_UC_Movimento_Prod_Serv() As UC_Movimento_Prod_Serv
        ' Supplies the outgoing variant of the product/service control, which the routines above
        ' configure through _UC_Movimento_Prod_Serv.Configurar.
        Return New UC_Movimento_Prod_Serv_Saida
    End Function

    ''' <summary>
    ''' Copies the movement configuration onto the payment screen's controller configuration. Some
    ''' values are then narrowed by the client, the corporate flag and the offline base, and tab
    ''' visibility is derived from the final flags.
    ''' </summary>
    Protected Overrides Sub Configurar_Controladores_UC_Recebimento_Pagamento(Tela As ReceiptPaymentScreen)
        'CONFIGURA AVISTA / GERA CREDITOS / DIVIDA E GERA LIMITE RESTANTE
        Dim Avista = True
        Dim Pode_Fazer_Conta As Boolean
        ' Captured before the With block so that account payment also needs the client's Tem_Conta
        ' flag.
        Pode_Fazer_Conta = Controlador_Movimento.Controlador_Cli_For.Linha.Tem_Conta
        Dim Cond_Pagto = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Condicional_de_Saída)) 'DEVE SER EQUIVALENTE A OPERAÇÃO DE CONDICINAL.

        With Tela.Controlador.Configuracoes
            .Permite_Vale = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_VALE
            ' Both conditions must hold. Example: the configuration allows client accounts but
            ' Tem_Conta is False, so account payment is off.
            .Permite_Conta_Caderno = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CONTA_CLIENTE = True AndAlso Pode_Fazer_Conta
            .Permite_Boleto = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_BOLETO
            .Permite_Carne = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CARNE
            .Permite_Carteira = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CARTEIRA
            .Permite_Cheque = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CHEQUE
            .Permite_Cartao_Credito = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_CREDITO
            .Permite_Cartao_Debito = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_DEBITO
            .Permite_Cartao_Convenio = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_CONVENIO
            .Permite_Conta_Bancaria = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CONTA_BANCARIA
            .Permite_Credito = Controlador_Movimento.Configuracoes_Movimento.TIPOS_RECEBIMENTO_POSSIVEIS_CREDITO_ANTERIOR_CLIENTE
            ' Client cheques and partial receipts are always disabled for outgoing movements,
            ' whatever the configuration says.
            .Permite_Cheque_Cliente = False
            .Permite_Recebimento_Parcial = False
            ' CInt rounds fractional values to the nearest integer, with ties going to the even
            ' one, and throws OverflowException outside the Integer range.
            .Parcelamento_Maxima_Parcelas = CInt(Controlador_Movimento.Configuracoes_Movimento.PARCELAMENTO_QUANTIDADE_MAXIMA_PARCELAS)
            .Parcelamento_Maxima_Dias = CInt(Controlador_Movimento.Configuracoes_Movimento.PARCELAMENTO_QUANTIDADE_MAXIMA_DIAS)
            .Parcelamento_Permite_Alterar_Tipo_Parcelamento = Controlador_Movimento.Configuracoes_Movimento.PARCELAMENTO_PERMITE_ALTERAR_TIPO_PARCELAMENTO
            .Parcelamento_Permite_Alterar_Intervalo = Controlador_Movimento.Configuracoes_Movimento.PARCELAMENTO_PERMITE_ALTERAR_INTERVALO_PADRAO
            .Parcelamento_Prazo = CInt(Controlador_Movimento.Configuracoes_Movimento.PARCELAMENTO_PRAZO_PADRAO)
            .Parcelamento_Tipo_Intervalo = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Unidade_Medida_Intervalo, String)(Controlador_Movimento.Configuracoes_Movimento.PARCELAMENTO_TIPO_INTERVALO, False)
            .Parcelamento_Tipo_Parcelamento = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Tipos_Conta, String)(Controlador_Movimento.Configuracoes_Movimento.PARCELAMENTO_TIPO_PARCELAMENTO, False)
            ' A configured 0 becomes 1, so card payments always allow at least one installment.
            ' Example: 0 gives 1, and 6 gives 6.
            .Cartoes_Maxima_Parcelas = If(Controlador_Movimento.Configuracoes_Movimento.QTDE_MAX_PARCELAS_CARTAO_CREDITO <> 0, Controlador_Movimento.Configuracoes_Movimento.QTDE_MAX_PARCELAS_CARTAO_CREDITO, 1)

            .Cheques_Quantidade_Maxima = Controlador_Movimento.Configuracoes_Movimento.CHEQUES_QTDE_MAXIMA_CHEQUES
            .Cheques_Maxima_Dias = Controlador_Movimento.Configuracoes_Movimento.CHEQUES_PRAZO_MAXIMO_DIAS
            .Cheques_Permite_Alterar_Intervalo = Controlador_Movimento.Configuracoes_Movimento.CHEQUES_PERMITE_ALTERAR_INTERVALO_PADRAO
            .Cheques_Prazo = Controlador_Movimento.Configuracoes_Movimento.CHEQUES_PRAZO_PADRAO
            .Cheques_Tipo_Intervalo = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Unidade_Medida_Intervalo, String)(Controlador_Movimento.Configuracoes_Movimento.CHEQUES_TIPO_INTERVALO, False)
            ' These three options need the Habilita_Corporate flag as well as their own setting.
            ' Without it they are False.
            .Pergunta_Se_Troco_Transforma_Em_Credito = S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = True AndAlso Controlador_Movimento.Configuracoes_Movimento.PERGUNTA_TRANSFROMAR_TROCO_EM_CREDITO
            .Nao_Permite_Troco_Forma_Pagamento_Diferente_Dinheiro = S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = True AndAlso Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITIR_TROCO_FORMA_PAGAMENTO_DIF_DINHEIRO
            .Permite_Alterar_Caixa = Permite_Alterar_Caixa_Padrao
            .Exibe_Pontos_Fidelidade = S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = True AndAlso Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_VER_PONTOS_FIDELIDADE(Nothing)

            'BASE OFFLINE POSSUI PROBLEMAS COM CONTA CORRENTE, PORTANTO NÃO DEVE RECEBER NESSA FORMA
            If S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine Then
                ' This block comes after the assignments above, so these False values overwrite
                ' whatever the configuration set.
                .Permite_Conta_Caderno = False
                .Permite_Lancamento_Nao_Identificado = False
                .Permite_Credito = False
            End If


            ' Set after the offline block, so to-term receipts for clients with overdue payments
            ' stay allowed in every case.
            .Permite_Rec_Prazo_Cliente_Atraso = True
        End With

        Tela.Exibe_Grid_Data_Quitacao = False
        ' Tabs follow the final flags. Example: only debit cards allowed gives the card tab shown,
        ' and with boleto, carnê and carteira all False the installment tab stays hidden.
        Tela.Exibe_Aba_Cartao = Tela.Controlador.Configuracoes.Permite_Cartao_Credito OrElse Tela.Controlador.Configuracoes.Permite_Cartao_Convenio OrElse Tela.Controlador.Configuracoes.Permite_Cartao_Debito
        Tela.Exibe_Aba_Parcelamento = Tela.Controlador.Configuracoes.Permite_Boleto OrElse Tela.Controlador.Configuracoes.Permite_Carne OrElse Tela.Controlador.Configuracoes.Permite_Carteira
        Tela.Exibe_Aba_Cheque = Tela.Controlador.Configuracoes.Permite_Cheque
        ' These checks run last, so they operate on the flags and tab visibility already set in
        ' this routine.
        Verificar_Permissao_Acesso_Formas_Pagamento()
        Validar_Configuracoes_Financeiro_Cli_For()

        Validar_Configuracoes_Financeiro_Tabela_Preco()

    End Sub

#End Region

#End Region

End Class
