' Gates the actions of the outgoing-movement (sale) screen before they run: swapping client,
' seller or price table, saving, opening the receipt panel, printing, reopening a reservation,
' cash withdrawal and undoing a movement's postings. Most checks read the movement controller's
' configuration, permissions and current row. A blocked action either shows a dialog and returns
' False, or throws a validation exception that stops the save. Validar_Movimento runs the base
' validation first, adds sale rules and ends with an optional stock recheck through
' Verifica_Estoque_Movimento. Undoing always goes through Desefetivar, which the button and
' Verifica_Desefetivacao_Movimento both call with different flags.
Imports GrapeCity.ActiveReports
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports System.Drawing.Printing
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Excecao
Imports S9_Classe_Dados.Util
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements S9_Classes.ITEF_Envio_Nota


    ''' <summary>
    ''' Branches are tested in order and only the first match shows its dialog and returns False.
    ''' Texto_Troca is the enum's readable name, with "[Cli_For]" replaced by "Cliente" for client
    ''' swaps, and it only appears in the transfer message. The transfer rule blocks every swap type
    ''' when a billing sale is linked to a transfer.
    ''' </summary>
    Protected Overrides Function Validar_Momento_Troca(Tipo As Tipo_Troca, Retorno_Foco As Control) As Boolean
        Dim Texto_Troca = Ex_Enumeradores.Ler_Nome(Tipo)
        If Tipo = Tipo_Troca.Cli_For Then Texto_Troca = Texto_Troca.Replace("[Cli_For]", "Cliente")
        If Tipo = Tipo_Troca.Vendedor1 AndAlso Me.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_VENDEDOR1_PADRAO = False Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração do Vendedor.", Nothing, False, Nothing)
            Return False
        ElseIf Tipo = Tipo_Troca.Vendedor2 AndAlso Me.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_VENDEDOR2_PADRAO = False Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração do Vendedor.", Nothing, False, Nothing)
            Return False
        ElseIf Me.Controlador_Movimento.Linha.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.VENDA_PRODUTO_FATURAMENTO) _
            AndAlso Me.Controlador_Movimento.Linha.NMovimento_Transferencias IsNot Nothing Then
            Exibir_Dialogo("Atenção", "Não é possível trocar " & Texto_Troca & " desta transferência. Favor usar a tela de Transferência entre Filiais.", Me.Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Return False
        ElseIf Tipo = Tipo_Troca.Tabela AndAlso Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then
            Exibir_Dialogo("Atenção", "Tabela obrigatória para esse cliente. Não será possível trocar.", Retorno_Foco, False, Nothing)
            Return False
        ElseIf Tipo = Tipo_Troca.Tabela AndAlso Controlador_Movimento.Configuracoes_Movimento.ALTERA_TABELA_COM_PRODUTO = False _
            AndAlso Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count > 0 Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir troca de tabela com itens já lançados.", Retorno_Foco, False, Nothing)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns silently when everything passes; any failure is raised as an exception, so the first
    ''' broken rule ends validation.
    ''' </summary>
    Protected Overrides Sub Validar_Movimento()


        ' The receive permission is checked only when the screen was started in receiving mode,
        ' and a denial throws before the base validation runs.
        If Me._Iniciado_Receber Then
            If Me.Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_RECEBER_VENDAS(True, "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para receber vendas.") = False Then
                Throw New Exception("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para receber vendas.")
            End If
        End If

        MyBase.Validar_Movimento()

        ' In offline mode an NFC-e cannot use the home-delivery presence indicator; other note
        ' models and indicators pass.
        If Ambiente.Banco_Dados.Base_OffLine Then
            If Me.Controlador_Movimento.Linha.Modelo_Nota = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Modelo_Nota.NFC_e) Then
                If Me.Controlador_Movimento.Linha.Indicador_Presencial = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.Entrega_Em_Domicilio) Then
                    Throw New Excecoes.Validacao.Campo_Incorreto("Indicador Presencial", "Não será possível utilizar o Indicador Presencial com entrega em domicílio quando estiver em modo offline.")
                End If
            End If
        End If


        ' An operation that posts financials at save but stock at delivery needs a delivery choice
        ' on the movement before it can be saved.
        If Me.Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Financeiro = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Momento_Efetiva_Financeiro.AO_GRAVAR) AndAlso
            Me.Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Estoque = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Momento_Efetiva_Estoque.NA_ENTREGA) AndAlso
            Me.Controlador_Movimento.Controlador_Movimento_Entrega.Possui_Entrega = False Then
            Throw New Excecoes.Validacao.Campo_Incorreto("Dados Entrega", "A operação utilizada está configurada para efetivar o estoque ao entregar e a efetivação do financeiro ao gravar, será necessário escolher a forma de entrega antes de gravar.")

        End If

        ' Service note, service coupon and reserved operations need at least one non-deleted
        ' product item; a movement with only services throws, naming the operation from its enum.
        If New String() {Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.NOTA_SERVICO_MODELO_24),
            Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.CUPOM_SERVICO_MODELO_24),
            Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.RESERVADO)}.Contains(Me.Controlador_Movimento.Linha.Tipo_Operacao) AndAlso Me.Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos.Count = 0 Then
            Throw New InvalidOperationException(Ex_Enumeradores.Ler_Nome(Ex_Enumeradores.Ler_Item(Of Enumerador.Operacao_Saida, String)(Me.Controlador_Movimento.Linha.Tipo_Operacao, False)) & " não pode possuir apenas serviços.")
        End If

        ' With the recheck setting off, validation ends here. Otherwise stock is rechecked only
        ' when the operation moves stock.
        If Me.Controlador_Movimento.Configuracoes_Movimento.REVERIFICA_ESTOQUE_AO_GRAVAR = False Then Exit Sub

        If Me.Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Estoque = True Then
            Me.Verifica_Estoque_Movimento()
        End If

    End Sub


    ''' <summary>
    ''' Also exposed through ITEF_Envio_Nota, so the note-sending flow runs the same item stock
    ''' check as the save.
    ''' </summary>
    Public Sub Verifica_Estoque_Movimento() Implements S9_Classes.ITEF_Envio_Nota.Verifica_Estoque_Movimento
        Me.Controlador_Movimento.Controlador_Itens.Validar_Estoque_Itens()
    End Sub

    ''' <summary>
    ''' The first call creates the receipt/payment control. Later calls reuse it, give it the
    ''' movement's current payment-forms controller and reset its cashier and client details. Only
    ''' this reuse branch applies the default cashier: Ordem_Caixa 0 with default 3 saves 3, while 5
    ''' stays 5.
    ''' </summary>
    Protected Overrides Sub Chamar_Instanciar_Recebimento_Pagamento(Ordem_Caixa As Integer)
        If Me._UC_Recebimento_Pagamento Is Nothing Then
            Me._UC_Recebimento_Pagamento = Me.Instanciar_UC_Movimento_Recebimento_Pagamento(Ordem_Caixa)
        Else
            Me._UC_Recebimento_Pagamento.Substituir_Controlador(Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento)
            Me._UC_Recebimento_Pagamento.Controlador.Inicializar_Detalhe_Caixa()
            Me._UC_Recebimento_Pagamento.Controlador.Inicializar_Detalhe_Cli_For()

            If Ordem_Caixa = 0 And Me.Controlador_Movimento.Ordem_Caixa_Padrao <> 0 Then
                Ordem_Caixa = Me.Controlador_Movimento.Ordem_Caixa_Padrao
            End If
            Me._UC_Recebimento_Pagamento.Controlador.Detalhe_Caixa.Valor_Salvar = Ordem_Caixa

            Me.Configurar_Controladores_UC_Recebimento_Pagamento(Me._UC_Recebimento_Pagamento)
        End If
    End Sub

    ''' <summary>
    ''' Both financial checks hand the receipt control held in _UC_Recebimento_Pagamento and the
    ''' movement controller to Modulo_Movimento_Saida.
    ''' </summary>
    Protected Sub Validar_Configuracoes_Financeiro_Cli_For()
        Modulo_Movimento_Saida.Validar_Configuracoes_Financeiro_Cli_For(_UC_Recebimento_Pagamento, Controlador_Movimento)
    End Sub

    Protected Overrides Sub Validar_Configuracoes_Financeiro_Tabela_Preco()
        Modulo_Movimento_Saida.Validar_Configuracoes_Financeiro_Tabela_Preco(_UC_Recebimento_Pagamento, Controlador_Movimento)
    End Sub
#Region "Desefetivar"
    ''' <summary>
    ''' Async Sub, so callers return before the undo finishes. Carregar_Handler passes straight to
    ''' the controller: the button sends True, the automatic check sends False.
    ''' </summary>
    Private Async Sub Desefetivar(Carregar_Handler As Boolean)

        Await Me.Controlador_Movimento.Desefetivar_Movimento(Carregar_Handler)
    End Sub

    Private Sub B_Desefetivar_Movimento_MouseUp(sender As Object, e As RoutedEventArgs) Handles Desefetivar_Movimento.MouseUp
        Desefetivar(True)
    End Sub
#End Region
#Region "Verifica Desefetivacao Movimento"
    Public Overrides Sub Verifica_Desefetivacao_Movimento()
        ' The undo runs only when the cancel-NF-e-on-undo setting is on and stock or financials
        ' are already posted; otherwise nothing happens.
        If Me.Controlador_Movimento.Configuracoes_Movimento.CANCELAR_NFE_DESEFETIVAR_SAIDA = True _
            AndAlso (Me.Controlador_Movimento.Linha.Efetivado_Estoque = True OrElse Me.Controlador_Movimento.Linha.Efetivado_Financeiro = True) Then
            Desefetivar(False)
        End If

    End Sub
#End Region
    Public Overrides Sub Configurar_Tela_Despacho(Tela As Tela_Folha_Despacho)
        ' The Argox temperature setting is converted to Int32, while the margins are copied
        ' unchanged.
        Tela.Controlador.Temperatura_Argox = Convert.ToInt32(Me.Controlador_Movimento.Configuracoes_Movimento.TEMPERATURA_DESPACHO_ARGOX)
        Tela.Controlador.Margem_Esquerda = Me.Controlador_Movimento.Configuracoes_Movimento.DESPACHO_ARGOX_MARGEM_ESQUERDA
        Tela.Controlador.Margem_Superior = Me.Controlador_Movimento.Configuracoes_Movimento.DESPACHO_ARGOX_MARGEM_SUPERIOR
    End Sub



    ''' <summary>
    ''' A failed note-model swap opens a screen listing each error from the exception, placed beside
    ''' the swap button.
    ''' </summary>
    Private Sub _UC_Troca_Modelo_Nota_Falha_Troca(Ex As Excecoes.Movimento.Troca_Operacao_Falhou) Handles _UC_Troca_Modelo_Nota.Falha_Troca
        Dim Rel = New Tela_Movimento_Erro_Troca_Modelo_Nota_Saida(Me, Ex.Lista_Erros)
        Rel.Mostrar(Me, Me.B_Trocar_Modelo_Nota_Saida)
    End Sub

    Protected Overrides Sub Edita_Cli_For(Callback As Action)

        ' The access permission is checked only outside fiscal mode. A denial exits without
        ' calling the base method, so Callback never runs.
        If Ambiente.Fiscal.Geral.Executando_Fiscal = False Then
            If Me.Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_ACESSAR_DADOS_BASICOS_CLIENTE("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para acessar a tela de dados básicos do cliente.") = False Then

                Exit Sub
            End If
        End If
        MyBase.Edita_Cli_For(Callback)
    End Sub

    ''' <summary>
    ''' The screen is read-only whenever the edit permission for the client's basic data is denied.
    ''' </summary>
    Protected Overrides Function Verifica_Somente_Leitura() As Boolean
        If Me.Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_EDITAR_DADOS_BASICOS_CLIENTE("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para editar a tela de dados básicos do cliente.") = False Then
            Return True
        Else

            Return False
        End If
    End Function
#Region "Sangria"
    Private Sub B_Sangria_MouseUp() Handles Sangria.MouseUp
        ' Cashier order 0 means the session has no cashier, so the withdrawal is refused.
        If Ambiente.Caixa_Atual.Ordem = 0 Then
            Dim TextBox As IInputElement = FocusManager.GetFocusedElement(Me)
            Me.Exibir_Dialogo("Atenção", "Para usar a sangria, é necessário entrar no sistema informando um caixa.", Me.Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        ' The withdrawal screen is marked as opened from sales, bound to the current branch and
        ' cashier, docked into the parent menu and then logged.
        Dim Tela = New Tela_Caixa_Sangria_v2(Enumerador.Financeiro.Tela_De_Origem.Venda, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Caixa_Atual.Ordem)
        Tela.Configurar(Me.Menu_Pai, Me.Item_Anterior, "Sangria do Caixa", False)
        Me.Menu_Pai.Acoplar(Tela)
        Me.Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Aba, "Abriu Tela de Sangria", False, False)
    End Sub
#End Region

    Protected Overrides Sub Chamar_Proxima_Aba()
        ' With address confirmation on, the next tab is always Entrega instead of the base class's
        ' next tab.
        If Me.Controlador_Movimento.Configuracoes_Movimento.CONFIRMAR_ENDERECO_ENTREGA Then
            Me.Aumentar_Aba(Abas_Movimento.Entrega, False)

        Else
            MyBase.Chamar_Proxima_Aba()
        End If
    End Sub

    Protected Overrides Sub Mostrar_Endereco_Entrega()
        If Me.Controlador_Movimento.Configuracoes_Movimento.CONFIRMAR_ENDERECO_ENTREGA Then Me.Aumentar_Aba(Abas_Movimento.Entrega, False)
    End Sub

    ''' <summary>The sale's invoices print from its receivables (Modulo_Movimento_Saida).</summary>
    Protected Overrides Sub Emitir_Faturas()
        Modulo_Movimento_Saida.Emitir_Faturas(Me, Controlador_Movimento)
    End Sub

    Protected Overrides Function Permitir_Impressao() As Boolean

        ' Printing is blocked only when this setting is on and either the financial or the stock
        ' undo flag is set.
        If Me.Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITE_IMPRIMIR_APOS_DESEFETIVAR Then
            If Me.Controlador_Movimento.Linha.Desefetivado_Financeiro = True _
                OrElse Me.Controlador_Movimento.Linha.Desefetivado_Estoque = True Then

                Me.Exibir_Dialogo("Atenção", "Não é permitido imprimir com " & Me.Controlador_Movimento.Entrada_Saida_Minusculo & " desefetivada.", Me.Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub B_Abrir_Reserva_MouseUp(sender As Object, e As RoutedEventArgs) Handles Abrir_Reserva.MouseUp

        ' Checks in order: unsaved movement, operation not a reservation, stock not yet posted (an
        ' unconfirmed reservation) and permission. The first failure shows its dialog.
        If Me.Controlador_Movimento.Linha_Nova = True Then
            Me.Exibir_Dialogo("Atenção", "Encontre ou grave uma reserva.", Me.Retorna_Objeto_Foco_Aba_Atual, False, Nothing)

        ElseIf Me.Controlador_Movimento.Controlador_Operacoes.Linha.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.RESERVADO) Then
            Me.Exibir_Dialogo("Atenção", "Esta operação não é uma reserva.", Me.Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        ElseIf Me.Controlador_Movimento.Linha?.Efetivado_Estoque = False Then
            Me.Exibir_Dialogo("Atenção", "Esta reserva ainda não foi confirmada e não será possível abri-la.", Me.Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        ElseIf Me.Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_RESERVA_MERCADORIA("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir reserva.") = False Then
            Me.Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir reserva.", Me.Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        Else
            ' On success the event is logged and a message asks for a new operation type,
            ' returning focus to the product search.
            Me.Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Aba, "Abriu Reserva", True, True)
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "A reserva foi aberta. Agora escolha o novo tipo de operação.",
                                      Foco_Retorno:=Me._UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
        End If
    End Sub

End Class
