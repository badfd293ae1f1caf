' Builds the product/service item header for the market sale layout. It hands the sale's settings
' and the parent's grids to the shared header base, then overrides the base's hooks for this
' layout: the search window, the lot and serial panels, reader key handling, and the price table,
' salespeople and commissioned person the next item starts with. Royalty-paying items arrive as
' events from the sale's item controller; the header adds or edits each one, then starts and seeds
' a fresh item line. The item check refuses new items once the sale is effected or its NF-e
' authorized.
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Input

Partial Public Class UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv
    Inherits UC_Movimento_Prod_Serv_Cabecalho

#Region "Botões Chamar Tela Principal e Tela Superior"

    ''' <summary>
    ''' Adicionar_Item below calls the connection check again, so an override of
    ''' Verifica_Conexao_Base_Dados runs twice on this path.
    ''' </summary>
    Private Async Sub Button_Adicionar_Telas_Click(sender As Object, e As RoutedEventArgs)
        Me.Verifica_Conexao_Base_Dados()
        Await Me.Adicionar_Item()
    End Sub

    Private Sub Button_Editar_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub Button_Excluir_Click(sender As Object, e As RoutedEventArgs)

    End Sub

#End Region

#Region "Adicionar Itens Produto Paga Royalt"

    ''' <summary>
    ''' Raised by the item controller held in the WithEvents field, which the constructor assigns.
    ''' </summary>
    Private Async Sub Adicionar_Item_Produto_Paga_Royalt(Item As Movimento_Item_Saida) Handles Controlador.Adicionar_Item_Produto_Paga_Royalt

        Try

            ' Numero_Linha 0 marks an item not yet on the list, so it is added and awaited. Any
            ' other number is an existing line, which is edited in place.
            If Item.Linha_Banco_Dados.Numero_Linha = 0 Then

                Await Controlador_Movimento.Adiciona_Prod_Serv(Item)

            Else

                Controlador_Movimento.Edita_Prod_Serv(Item)

            End If

            Me.Tela_Pai.Descer_Lista_Itens()

            ' These fields stay hidden until the next found product sets them again;
            ' Validar_ProdServ_Localizado recomputes VISUALIZAR_FCI.
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO1 = False
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO2 = False
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_CHECK_SERVICO_CONCLUIDO = False
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_FCI = False

            ' The price table is read before Nova_Linha replaces the current line, since the
            ' previous item's table would no longer be reachable afterwards.
            Dim Tabela_Preco As Integer = Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco

            Me.Controlador_Movimento.Controlador_Itens.Nova_Linha()

            ' A nonzero customer table wins. With a previous table of 2, a customer table of 0
            ' keeps 2, while a customer table of 5 gives 5.
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then

                Tabela_Preco = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco

            End If

            ' The new line starts with the sale's first and second salespeople and its
            ' commissioned person, each with order, code and name.
            Me.Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Tabela_Preco, Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem, Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem, Me.Controlador_Movimento.Controlador_Comissionado.Linha.Ordem, Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo, Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Nome, Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo, Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Nome, Me.Controlador_Movimento.Controlador_Comissionado.Linha.Codigo, Me.Controlador_Movimento.Controlador_Comissionado.Linha.Nome)

            ' This stores the time of day in milliseconds on the shared base, so 10:00:00 gives
            ' 36,000,000.
            MovementScreenBase.Momento_Fim = CInt(Now.TimeOfDay.TotalMilliseconds())

            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        Catch Exc As Exception

            ' Any failure from the add, edit or line reset is shown as a dialog, and steps after
            ' the failing one are not run.
            Me.Exibir_Dialogo("Atenção", Exc.Message, Nothing, False, Nothing, False)

        End Try

    End Sub

#End Region

#Region "Cabeçalho do layout mercado"

    ''' <summary>
    ''' This is Nothing when the parent is not a market layout, because the constructor uses
    ''' TryCast.
    ''' </summary>
    Private ReadOnly _Tela_Pai As Tela_Movimento_Layout_Saida_Mercado

    ''' <summary>The sale's items, whose royalty items the header adds.</summary>
    Private WithEvents Controlador As Classe_Movimento_Item_Saida_Tela_Saida

    ''' <summary>
    ''' The item header of the market layout: the movement screens' item header (product, quantity,
    ''' prices, lots and serials) over the layout's sale, with the sale screen's settings for
    ''' services, scale labels, stock display and joining equal items.
    ''' </summary>
    Public Sub New(ByVal Tela_Pai As ITela_Movimento, ByVal Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida, ByVal Controlador_Configuracoes_Prod_Serv_Cabecalho As Movimento_Prod_Serv_Cabecalho_Configuracoes, Optional ByVal Cancelar_Tecla_Edicao_Rapida As Boolean = False)
        ' Joining duplicate items is passed as on only when both the sale setting and the
        ' corporate flag are true.
        MyBase.New(Controlador_Movimento, Controlador_Configuracoes_Prod_Serv_Cabecalho, Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si,
                   Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS,
                   Controlador_Movimento.Configuracoes_Movimento.ETIQUETA_BALANCA_QTDE,
                   Controlador_Movimento.Permissoes_Movimento.VENDAS_MOSTRAR_ESTOQUE_LANCAR_PRODUTO,
                   Controlador_Movimento.Configuracoes_Movimento.UNIR_ITENS_DUPLICADOS And S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate,
                   Cancelar_Tecla_Edicao_Rapida)
        ' For any other ITela_Movimento this gives Nothing. Editar_Prod_Serv and the royalty
        ' handler both call through Tela_Pai, so they need a market layout parent.
        _Tela_Pai = TryCast(Tela_Pai, Tela_Movimento_Layout_Saida_Mercado)
        ' Assigning the WithEvents field connects the royalty handler to this item controller's
        ' event.
        Controlador = Controlador_Movimento.Controlador_Itens
    End Sub

    Public ReadOnly Property Tela_Pai As Tela_Movimento_Layout_Saida_Mercado
        Get
            Return _Tela_Pai
        End Get
    End Property

    Public Shadows ReadOnly Property Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida
        Get
            ' The cast relies on the base holding the sale controller given to the constructor,
            ' which is of this type.
            Return DirectCast(MyBase.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida)
        End Get
    End Property

    ''' <summary>The add button adds the item after the database connection was checked.</summary>
    Protected Overrides Function Adicionar_Item() As Task
        Verifica_Conexao_Base_Dados()
        Return MyBase.Adicionar_Item()
    End Function

    ''' <summary>The items are edited on the layout's list.</summary>
    Protected Overrides Sub Editar_Prod_Serv(Linha As Movimento_Item)
        Tela_Pai.Editar_Prod_Serv(Linha)
    End Sub

    Protected Overrides Function Instanciar_Tela_Busca_ProdServ() As Tela_Busca_ProdServ_Avancada
        Return New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Movimento, True, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento",
                                                "UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv", True, New UC_Texto_Adicional_Busca_Avancada_2, False)
    End Function

    Protected Overrides Sub Configura_Filtro_Prod_Serv(Tela_Busca As Tela_Busca_ProdServ_Avancada)
        ' Services can be found in the search only when the sale permits services.
        Tela_Busca.Controlador.Controlador_Filtro_Busca_Avancada.Permitir_Servico = Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS
    End Sub

    Protected Overrides Function Cria_Detalhe_Lote(Optional Retorno_Foco As Control = Nothing) As ProdServLoteDetail
        ' Without a focus target, focus returns to the add-item button. The CType gives both If
        ' operands the type Control.
        Return New UC_Detalhe_Prod_Serv_Lote_Saida(Controlador_Movimento.Configuracoes_Movimento, If(Retorno_Foco, CType(Button_Adicionar_Item, Control)))
    End Function

    Protected Overrides Function Cria_Detalhe_Serie(Movimento_Item As Movimento_Item, Optional Retorno_Foco As Control = Nothing) As UC_Detalhe_Prod_Serv_Serie
        ' The down arrow stays enabled in the serial panel unless BLOQUEIA_SETA_BAIXO_SERIE is
        ' set.
        Return New UC_Detalhe_Prod_Serv_Serie_Saida(Movimento_Item, If(Retorno_Foco, CType(Button_Adicionar_Item, Control)),
                                                    Not Controlador_Movimento.Configuracoes_Movimento.BLOQUEIA_SETA_BAIXO_SERIE, True)
    End Function

    ''' <summary>The product's exit text is shown when the product is found (Localiza_Produto).</summary>
    Protected Overrides Sub Exibir_Texto_Saida(Mensagem As String)
        ' A null or empty message shows no dialog.
        If Not String.IsNullOrEmpty(Mensagem) Then Exibir_Dialogo("Atenção", Mensagem, Busca_ProdServ)
    End Sub

    ''' <summary>The market layout takes no grid of sizes and colours (F4) in its header.</summary>
    Protected Overrides Sub Exibir_Digita_Grade()
    End Sub

    ''' <summary>With the reader set not to jump, the focus moves on and the key is taken.</summary>
    Protected Overrides Function Cancelar_KeyDown_Busca_ProdServ() As Boolean
        ' Returning False leaves the key to the base handling. True marks it as handled once focus
        ' has moved on.
        If Not Controlador_Movimento.Configuracoes_Movimento.LEITOR_NAO_PULAR Then Return False
        Busca_ProdServ.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        Return True
    End Function

    ''' <summary>The next item keeps the price table of the item entered when the items show their table.</summary>
    Protected Overrides Sub Retorna_Dados_Tabela_Preco(ByRef Ordem As Integer)
        ' With the table view off, Ordem keeps the value the caller passed in.
        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TABELA_PRECO Then
            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco
        End If
    End Sub

    ''' <summary>The next item's salesperson: the item's own when the items show it, else the sale's.</summary>
    Protected Overrides Sub Retorna_Dados_Vendedor1(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)
        ' The item's own salesperson counts only when it is shown and chosen, meaning Valor_Salvar
        ' is set. Otherwise the sale's salesperson is used when its Ordem is above 0, taking
        ' Apelido as the name. With neither, all three ByRef values stay as passed.
        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1 AndAlso
           Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar IsNot Nothing Then
            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor
            Codigo = CInt(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave)
            Nome = CStr(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe)
        ElseIf Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem > 0 Then
            Ordem = Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem
            Codigo = Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo
            Nome = Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido
        End If
    End Sub

    ''' <summary>
    ''' The second salesperson follows the same order: the item's own when shown and chosen, then
    ''' the sale's when its Ordem is above 0, otherwise the values passed in.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Vendedor2(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)
        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR2 AndAlso
           Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar IsNot Nothing Then
            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor2
            Codigo = CInt(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave)
            Nome = CStr(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe)
        ElseIf Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem > 0 Then
            Ordem = Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem
            Codigo = Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo
            Nome = Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido
        End If
    End Sub

    ''' <summary>
    ''' The commissioned person follows the same order, but the sale's person gives Nome rather than
    ''' Apelido.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Comissionado(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)
        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_COMISSIONADO AndAlso
           Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Salvar IsNot Nothing Then
            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Comissionado
            Codigo = CInt(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Chave)
            Nome = CStr(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Detalhe)
        ElseIf Controlador_Movimento.Controlador_Comissionado.Linha.Ordem > 0 Then
            Ordem = Controlador_Movimento.Controlador_Comissionado.Linha.Ordem
            Codigo = CInt(Controlador_Movimento.Controlador_Comissionado.Linha.Codigo)
            Nome = Controlador_Movimento.Controlador_Comissionado.Linha.Nome
        End If
    End Sub

    ''' <summary>A found service shows no FCI; a product shows it as the screen is set.</summary>
    Public Overrides Function Validar_ProdServ_Localizado(Item As Funcoes_Util_Dados.Retorno_Encontra_Produto) As Boolean
        ' A found service sets False whatever the setting is. A product sets True only while
        ' VISUALIZAR_PROD_SERV_FCI is on.
        Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_FCI =
            Item.Tipo <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Servico) AndAlso
            Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_FCI
        ' Every found product or service is accepted; the method only adjusts the FCI display.
        Return True
    End Function

    ''' <summary>
    ''' An item enters only a sale not yet effected, whose NF-e is not authorized; then the item
    ''' controller's checks.
    ''' </summary>
    Public Overrides Sub Validar_Item(Item As Movimento_Item)
        ' A null stock flag counts as not effected. The financial flag is a string compared with
        ' "True", ignoring case.
        If Controlador_Movimento.Linha.Efetivado_Estoque.GetValueOrDefault() OrElse
           String.Equals(Controlador_Movimento.Linha.Efetivado_Financeiro, "True", StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException("Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não será possível adicionar novos produtos/serviços.")
        End If
        ' Document "55" is the NF-e model. It counts as authorized once its authorization protocol
        ' is not blank.
        If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") AndAlso
           Not String.IsNullOrWhiteSpace(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao) Then
            Throw New InvalidOperationException("Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já teve a NF-e autorizada e não será possível adicionar novos produtos/serviços.")
        End If
        ' The item controller's checks run only after both sale checks pass.
        Controlador_Movimento.Controlador_Itens.Validar_Item(Item, True)
    End Sub

    ''' <summary>The fiscal header may always run Ctrl+A; this one only as its fiscal form says.</summary>
    Protected Overridable Function Nao_Pode_Executar_Ctrl_A_Fiscal() As Boolean
        ' Subclasses override this to refuse Ctrl+A; here it is never refused.
        Return False
    End Function

    ''' <summary>The fiscal header switches to the offline base here; this one keeps the main connection.</summary>
    Protected Overridable Sub Verifica_Conexao_Base_Dados()
    End Sub

#End Region

End Class
