' Drives the product/service entry header of the sale (outgoing movement) screen. It specialises
' the shared header base for sales. The constructor presets sellers and search behaviour and
' copies the sale's display settings into the header configuration. The overrides then decide
' which fields appear for a product or a service, where lots, series, FCI and product details are
' shown, which seller, commissioned person and price table a new line inherits, and which business
' rules stop an item from being added. Several overrides act on the current item row held by
' Controlador_Movimento.Controlador_Itens.Linha, so they assume the parent screen has already
' loaded that row.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Ambiente.Funcoes_Gerais

Public Class UC_Movimento_Prod_Serv_Cabecalho_Saida
    Inherits UC_Movimento_Prod_Serv_Cabecalho

#Region "Propriedades"

    ''' <summary>
    ''' Returns the base controller as the sale controller type so sale-only settings can be read.
    ''' The conversion runs on each access and throws if the base holds a controller of another
    ''' type.
    ''' </summary>
    Public Shadows ReadOnly Property Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida
        Get
            Return MyBase.Controlador_Movimento
        End Get
    End Property

    ''' <summary>
    ''' Set at the end of the constructor. Methods such as Retorna_Dados_Vendedor1, Localiza_Produto
    ''' and Validar_Item read the parent through this property, so it must be assigned before any of
    ''' them runs.
    ''' </summary>
    Private _Tela_Pai As Tela_Movimento_Saida
    Public Property Tela_Pai() As Tela_Movimento_Saida
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Movimento_Saida)
            _Tela_Pai = value
        End Set
    End Property

    Private _Detalhes_Tecnico1 As Classe_Codigo_Ordem

    Private _Detalhes_Tecnico2 As Classe_Codigo_Ordem
#End Region

#Region "Construtor"

    Public Sub New(Tela_Pai As Tela_Movimento_Saida,
                   Controlador_Configuracoes_Prod_Serv_Cabecalho As Movimento_Prod_Serv_Cabecalho_Configuracoes,
                   Container_Raiz As Grid,
                   Container_Desabilitar As Grid,
                   Optional ByVal Cancelar_Tecla_Edicao_Rapida As Boolean = False)

        ' The last Boolean passed to the base is True only when both the duplicate-merge setting
        ' and the Habilita_Corporate security flag are on. If either is off, duplicate items are
        ' not merged.
        MyBase.New(Tela_Pai.Controlador_Movimento, Controlador_Configuracoes_Prod_Serv_Cabecalho, Container_Raiz, Container_Desabilitar,
                   Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS,
                   Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.ETIQUETA_BALANCA_QTDE,
                   Tela_Pai.Controlador_Movimento.Permissoes_Movimento.VENDAS_MOSTRAR_ESTOQUE_LANCAR_PRODUTO,
                   Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.UNIR_ITENS_DUPLICADOS And
                   S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate,
                   Cancelar_Tecla_Edicao_Rapida)

        If JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of Enumerador.Movimento.Tipo_Modelo_Nota, String)(Tela_Pai.Controlador_Movimento.Linha.Modelo_Nota, False) = Enumerador.Movimento.Tipo_Modelo_Nota.NFCe Then
            'Controlador de lotes
        End If

        ' When the customer/supplier has a linked seller, that seller's order is preset on the
        ' current item as its first seller. The Vendedor field is locked only when that seller is
        ' exclusive. A customer with no linked seller (order 0) leaves the field as it is.
        If Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor <> 0 Then
            Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar = Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor
            Vendedor.IsEnabled = Not Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Vendedor_Exclusivo
        End If

        If Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2 <> 0 Then
            Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar = Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2
        End If

        ' The FCI field searches on repeated requests and ignores Enter for searching. Its lookup
        ' button is handled by FCI_Clicou_Lupa.
        FCI.Busca = True
        FCI.Buscas_Seguidas = True
        FCI.Busca_Ignora_Enter = True

        ' The same setting is passed to the series detail in Cria_Detalhe_Serie, so the header
        ' Serie field and the series screen follow one rule.
        Serie.Busca = Not Controlador_Movimento.Configuracoes_Movimento.BLOQUEIA_SETA_BAIXO_SERIE

        ' The parameter Tela_Pai hides the property inside this constructor, so the lines above
        ' read the parent through the argument. This assignment is what makes the property usable
        ' by later calls.
        Me.Tela_Pai = Tela_Pai

        ' Copies the sale's visibility settings into the header configuration. The header
        ' configuration is then later adjusted per item in Habilita_Desabilita_Campos_Tela and
        ' Habilita_Desabilita_FCI.
        Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_PEDIDO = Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_PEDIDO
        Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_ITEM_PEDIDO = Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_ITEM_PEDIDO
        Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_COMPLEMENTO = Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_COMPLEMENTO
        Controlador_Configuracoes_Prod_Serv_Cabecalho.MANTER_TECNICO1 = Controlador_Movimento.Configuracoes_Movimento.MANTER_TECNICO1
        Controlador_Configuracoes_Prod_Serv_Cabecalho.MANTER_TECNICO2 = Controlador_Movimento.Configuracoes_Movimento.MANTER_TECNICO2

    End Sub

#End Region

#Region "Override"

    Protected Overrides Async Function Adicionar_Item() As Task
        '30/07/2020
        Await MyBase.Adicionar_Item()
    End Function

    ''' <summary>
    ''' Returns False to stop the base from opening the Alt+L lot screen when lots are typed on each
    ''' product line. In that case it shows a notice instead. Returning True lets the base proceed.
    ''' </summary>
    Protected Overrides Function Exibir_Tela_Lotes_Alt_L() As Boolean
        If Controlador_Movimento.Configuracoes_Movimento.PRODUTO_LOTE_UM_POR_LINHA Then
            Exibir_Dialogo("Atenção", "A tela está configurada para lançar os lotes na própria linha de produtos.",
                    Lote,
                     False)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same rule as the lot check, for Alt+S and series typed on each product line.
    ''' </summary>
    Protected Overrides Function Exibir_Tela_Serie_Alt_S() As Boolean
        If Controlador_Movimento.Configuracoes_Movimento.PRODUTO_SERIE_UM_POR_LINHA Then
            Exibir_Dialogo("Atenção", "A tela está configurada para lançar as séries na própria linha de produtos.",
                Serie,
                 False)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Left empty so the base behaviour for this key does nothing on the sale screen.
    ''' </summary>
    Protected Overrides Sub Exibir_Digita_Grade()
        '30/07/2020 A tela de saída não tem 'F4'
    End Sub

    Protected Overrides Sub Configura_Filtro_Prod_Serv(Tela_Busca As Tela_Busca_ProdServ_Avancada)
        Tela_Busca.Controlador.Controlador_Filtro_Busca_Avancada.Permitir_Servico = Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS
    End Sub

    ''' <summary>
    ''' When the caller gives no focus target, focus returns to the add-item button after the lot
    ''' detail closes.
    ''' </summary>
    Protected Overrides Function Cria_Detalhe_Lote(Optional Retorno_Foco As Control = Nothing) As ProdServLoteDetail
        If Retorno_Foco Is Nothing Then
            Retorno_Foco = Button_Adicionar_Item
        End If
        Return New UC_Detalhe_Prod_Serv_Lote_Saida(Controlador_Movimento.Configuracoes_Movimento, Retorno_Foco)
    End Function

    Protected Overrides Function Cria_Detalhe_Serie(Movimento_Item As Movimento_Item, Optional Retorno_Foco As Control = Nothing) As UC_Detalhe_Prod_Serv_Serie
        If Retorno_Foco Is Nothing Then
            Retorno_Foco = Button_Adicionar_Item
        End If
        ' The third argument is the inverse of BLOQUEIA_SETA_BAIXO_SERIE, the same value used for
        ' Serie.Busca in the constructor.
        Return New UC_Detalhe_Prod_Serv_Serie_Saida(Movimento_Item, Retorno_Foco, Not Controlador_Movimento.Configuracoes_Movimento.BLOQUEIA_SETA_BAIXO_SERIE,
                                                    True)
    End Function

    ''' <summary>
    ''' Left empty so messages meant for that label are dropped on this screen.
    ''' </summary>
    Protected Overrides Sub Exibir_Texto_Saida(Mensagem As String)
        '30/07/2020 - O movimento não tem este label
    End Sub

    ''' <summary>
    ''' With LEITOR_NAO_PULAR on, focus moves to the next control and True tells the base to skip
    ''' its own key handling. Otherwise the base handles the key as usual.
    ''' </summary>
    Protected Overrides Function Cancelar_KeyDown_Busca_ProdServ() As Boolean
        If Controlador_Movimento.Configuracoes_Movimento.LEITOR_NAO_PULAR Then
            Busca_ProdServ.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The arguments are ByRef: the base passes its current values and receives the item row's
    ''' commissioned person. This happens only when that column is visible, the order differs and
    ''' the item detail holds a saved value. In every other case the caller's values stay unchanged.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Comissionado(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)
        '03/03/2020
        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_COMISSIONADO And
           Not Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Comissionado AndAlso
           Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Salvar IsNot Nothing Then

            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Comissionado
            Codigo = CInt(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Chave)
            Nome = CStr(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Detalhe)
        End If
    End Sub

    ''' <summary>
    ''' Example: with the price-table column visible, Ordem 0 and an item row whose
    ''' Ordem_Tabela_Preco is 4, Ordem becomes 4. With the column hidden, Ordem keeps whatever the
    ''' caller passed.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Tabela_Preco(ByRef Ordem As Integer)
        '03/03/2020
        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TABELA_PRECO And
           Not Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco Then

            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco
        End If

    End Sub

    ''' <summary>
    ''' The first branch runs when the item-level seller column is visible and the order differs
    ''' from the item row; it copies the item's saved seller. The second branch runs when the header
    ''' seller is visible and differs; it copies the header seller if its order is positive. Both
    ''' hidden falls to the third branch.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Vendedor1(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)

        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1 AndAlso
           Not Ordem = Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor Then

            'O movimento tem vendedor e o item não...
            If Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar IsNot Nothing Then
                Ordem = Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor
                Codigo = CInt(Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave)
                Nome = CStr(Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe)
            End If

        ElseIf Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_CABECALHO_VENDEDOR1 AndAlso
           Not Ordem = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem Then

            If Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem > 0 Then
                Ordem = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem
                Codigo = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo
                Nome = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido
            End If

        ElseIf Not Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1 AndAlso
               Not Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_CABECALHO_VENDEDOR1 Then

            'Como não pode alterar no produto e nem no cabeçalho, preciso transformar o Vendedor1 do cabeçalho em vendedor do item...
            If Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor <> 0 Then
                Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar = Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor
                ' Ordem, Codigo and Nome are read back from the detail right after Valor_Salvar is
                ' set. The key and name therefore come from whatever the detail resolves for that
                ' order.
                Ordem = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar
                Codigo = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave
                Nome = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe

            ElseIf Controlador_Movimento.Linha.Ordem_Vendedor1 > 0 Then
                Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar = Controlador_Movimento.Linha.Ordem_Vendedor1
                Ordem = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar
                Codigo = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave
                Nome = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe

            ElseIf Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR1_PADRAO > 0 Then
                Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar = Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR1_PADRAO
                Ordem = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar
                Codigo = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave
                Nome = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe

            ElseIf Controlador_Movimento.Controlador_Operador.Linha.Ordem > 0 Then
                Ordem = Controlador_Movimento.Controlador_Operador.Linha.Ordem
                Codigo = Controlador_Movimento.Controlador_Operador.Linha.Codigo
                Nome = Controlador_Movimento.Controlador_Operador.Linha.Nome

            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the Vendedor1 pattern: first the item row's saved second seller, then the header's
    ''' second seller when its order is positive. When neither column is visible and
    ''' ORDEM_VENDEDOR2_PADRAO is positive, that default is written to the item and returned.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Vendedor2(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)

        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR2 And
           Not Ordem = Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor2 Then

            'O movimento tem vendedor e o item não...
            If Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar IsNot Nothing Then
                Ordem = Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor2
                Codigo = CInt(Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave)
                Nome = CStr(Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe)
            End If

        ElseIf Not Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR2 And
               Not Ordem = Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem Then

            If Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem > 0 Then
                Ordem = Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem
                Codigo = Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo
                Nome = Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido
            End If

        ElseIf Not Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR2 AndAlso
               Not Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_CABECALHO_VENDEDOR2 AndAlso
               Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR2_PADRAO > 0 Then

            'Como não pode alterar no produto e nem no cabeçalho, preciso transformar o Vendedor2 do cabeçalho em vendedor do item...
            Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar = Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR2_PADRAO
            Ordem = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar
            Codigo = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave
            Nome = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe

        End If
    End Sub

    ''' <summary>
    ''' Never rejects a found product. It only reshapes the header for the found item's type before
    ''' the line is filled.
    ''' </summary>
    Public Overrides Function Validar_ProdServ_Localizado(Item As Funcoes_Util_Dados.Retorno_Encontra_Produto) As Boolean
        Habilita_Desabilita_Campos_Tela(Item.Tipo)
        Return True
    End Function

    ''' <summary>
    ''' Switches the header between service and product layout. It runs both when a product is found
    ''' and when an existing line is edited, so edited lines get the same field set as new ones.
    ''' </summary>
    Public Sub Habilita_Desabilita_Campos_Tela(Tipo As String)
        'A grade do serviço não permite macro... FT:7781
        If Tipo = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then
            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_FCI = False
            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_NUMERO_RECOPI = False

            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_CHECK_SERVICO_CONCLUIDO = True

            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO1 = Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TECNICO1
            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO2 = Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TECNICO2

            Controlador_Configuracoes_Prod_Serv_Cabecalho.ALTERA_PROD_SERV_PRECO_UNITARIO = Controlador_Movimento.Configuracoes_Movimento.ALTERA_PRECO_UNITARIO_SERVICOS

            'FT: 11099 Zera o número do RECOPI quando for serviço
            Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Numero_RECOPI = String.Empty

        Else
            ' For products, FCI visibility depends on the item's origin, and the technician fields
            ' and service check are hidden. The unit-price edit rule switches from
            ' ALTERA_PRECO_UNITARIO_SERVICOS to ALTERA_PRECO_UNITARIO.
            Habilita_Desabilita_FCI()

            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_CHECK_SERVICO_CONCLUIDO = False

            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_NUMERO_RECOPI = Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_RECOPI
            Controlador_Configuracoes_Prod_Serv_Cabecalho.ALTERA_PROD_SERV_PRECO_UNITARIO = Controlador_Movimento.Configuracoes_Movimento.ALTERA_PRECO_UNITARIO

            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO1 = False
            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO2 = False

        End If
    End Sub

    Protected Overrides Async Function Concluir_Adicionar(Adicionou_Na_Lista As Boolean, Linha_Edicao As Movimento_Item) As Task

        ' The item was written by Confirma_Prod_Serv, so the sale's finishing only keeps the technicians and prepares the
        ' next line; the base then gives it the screen's defaults (Retorna_Dados_*), clears the product box and goes back to adding.
        Await Concluir_Adicionar(True, DirectCast(Linha_Edicao, Movimento_Item_Saida))
        Await MyBase.Concluir_Adicionar(Adicionou_Na_Lista, Linha_Edicao)

    End Function

    Public Overrides Function Localiza_Produto() As Boolean

        ' The connection hook runs before the search, so the product lookup uses whichever
        ' connection the hook leaves active.
        Verifica_Conexao_Base_Dados()

        Dim Retorno = MyBase.Localiza_Produto()

        ' On a hit, details go to the parent's grid and a non-empty Texto_Saida from the product
        ' is shown as a modal notice. FCI visibility is then recalculated for the newly loaded
        ' item.
        If Retorno Then
            'O detalhe do produto é exibido na grade do movimento...
            'A tela de saída não tem separadamente a tela com os detalhes do produto...
            Tela_Pai.UC_Movimento_Prod_Serv.Exibe_Detalhes_Produto_Edicao()

            If Not String.IsNullOrEmpty(Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv.Linha.Texto_Saida) Then
                Dialogo_Modal.Mostrar("Atenção", Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv.Linha.Texto_Saida)
            End If

            Habilita_Desabilita_FCI()
        Else

            'Limpa o detalhe do produto...
            Tela_Pai.Detalhe_Prod_Serv.DataContext = Nothing
            Tela_Pai.Detalhe_Prod_Serv.Foto_Cabecalho.Source = Nothing

        End If

        Return Retorno

    End Function

    Public Sub Habilita_Desabilita_FCI()

        ' Collects the three "outras" origin codes as integers so they can be compared with the
        ' item row's Origem_Mercadoria.
        Dim Outras_Origens = {CInt(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Origem_Mercadoria.MERCADORIA_NAC_OUTRAS)),
                         CInt(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Origem_Mercadoria.MERCADORIA_IMPORTADA_ADQUIRIDA_MERCADO_INTERNO_OUTRAS)),
                         CInt(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Origem_Mercadoria.MERCADORIA_IMPORTADA_ADQUIRIDA_MERCADO_INTERNO_OUTRAS2))}

        ' FCI is offered only for those origins and only when FCI_Gerar_Calcular is off; the
        ' sale's VISUALIZAR_PROD_SERV_FCI setting then decides. Example: an item with one of these
        ' origins and FCI_Gerar_Calcular True keeps the field hidden.
        If Outras_Origens.Contains(Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Origem_Mercadoria) AndAlso
           Not Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.FCI_Gerar_Calcular Then

            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_FCI = Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_FCI

        Else
            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_FCI = False

        End If

    End Sub

    Protected Overrides Function Instanciar_Tela_Busca_ProdServ() As Tela_Busca_ProdServ_Avancada
        ' Builds an advanced search of the movement kind with the sale's style resource keys.
        ' Whether services may appear is applied separately in Configura_Filtro_Prod_Serv.
        Return New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Movimento,
                                                True,
                                                "Estilo_Borda_Externa_Movimento",
                                                "Estilo_Expander_Busca_Movimento",
                                                "Busca_ProdServ_Saida",
                                                True,
                                                New UC_Texto_Adicional_Busca_Avancada_2,
                                                False)
    End Function

    Public Overrides Sub Exibir_Tela_Busca_ProdServ()
        ' In fiscal mode without the main database connection, the system is flagged as using the
        ' offline base. The movement's controllers are then switched to the offline connection
        ' before the base opens the search, so the search runs against the offline data.
        If Ambiente.Fiscal.Geral.Executando_Fiscal AndAlso
           Not Controlador_Movimento.Existe_Conexao(Ambiente.Banco_Dados.Conexao_Shop9) Then
            Ambiente.Sistema.Instancia.Utilizando_Base_Offline = True
            Controlador_Movimento.Trocar_Conexao_Controladores(Ambiente.Banco_Dados.Conexao_Shop9_Offline)
        End If

        MyBase.Exibir_Tela_Busca_ProdServ()
    End Sub

    Private Sub FCI_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles FCI.Clicou_Lupa
        ' Opens the FCI picker for the current item. On selection, only the FCI value of the
        ' chosen entry is written to the item row; this cast throws if the picker hands back
        ' another FCI type.
        Dim Tela As New UC_Movimento_Saida_Buscar_FCI(Controlador_Movimento.Controlador_Itens.Linha, FCI)
        AddHandler Tela.Selecionou, Sub(Item As Prod_Serv_FCIBase)
                                        Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.FCI = DirectCast(Item, Prod_Serv_FCI).FCI
                                    End Sub
        Modulo_Animacoes.Exibir_Tela(Tela, Container_Raiz, Container_Desabilitar)
    End Sub

    ''' <summary>
    ''' Rejects a new line with Campo_Incorreto or InvalidOperationException, checked in this order:
    ''' the movement is already effected in stock or finance, or its stock-effect date is set; a
    ''' model 55 NF-e already has an authorisation protocol; the movement is from a consignment
    ''' settlement and the line is not being edited; the customer has overdue accounts; the lot has
    ''' expired.
    ''' </summary>
    Public Overrides Sub Validar_Item(Item As Movimento_Item)
        If Controlador_Movimento.Linha.Efetivado_Estoque Or Controlador_Movimento.Linha.Efetivado_Financeiro Or
           Controlador_Movimento.Linha.Data_Passou_Efetivacao_Estoque IsNot Nothing Then

            Throw New Campo_Incorreto("Efetivado", $"Esta {Controlador_Movimento.Entrada_Saida_Minusculo} já foi efetivada e não será possível adicionar novos produtos/serviços.")
        End If

        If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") AndAlso
           Not String.IsNullOrWhiteSpace(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao) Then

            Throw New Campo_Incorreto("NFe Autorizada", $"Esta {Controlador_Movimento.Entrada_Saida_Minusculo} já teve a NF-e autorizada e não será possível adicionar novos produtos/serviços.")
        End If

        If Tela_Pai.Controlador_Movimento.Operacao_Consignacao And
           Not Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Editando Then

            Throw New Campo_Incorreto("Efetivado", $"Esta {Controlador_Movimento.Entrada_Saida_Minusculo}  foi gerada por um acerto de consignação e não será possível adicionar novos produtos/serviços.")
        End If

        'Verifica se o cliente tem contas em atraso
        If Controlador_Movimento.Configuracoes_Movimento.DIGITAR_CLIENTE_EXIBIR_CONTAS_ATRASO AndAlso
           Controlador_Movimento.Configuracoes_Movimento.NAO_VENDER_AVISTA_PRAZO_CLIENTE_CONTAS_ATRASO Then

            ' Only for a movement not yet saved (Ordem 0) and a cached count of 0, the overdue
            ' accounts are queried again. A positive count is then kept and is not queried again
            ' on later items.
            If Controlador_Movimento.Linha.Ordem = 0 AndAlso
               Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas = 0 AndAlso
               Controlador_Movimento.Configuracoes_Movimento.NAO_VENDER_AVISTA_PRAZO_CLIENTE_CONTAS_ATRASO Then

                Controlador_Movimento.Controlador_Cli_For.Limpar_Query_Contas_Atrasadas()
                Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas = Controlador_Movimento.Controlador_Cli_For.Query_Contas_Atrasadas.Count
            End If

            If Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas > 0 Then
                Throw New InvalidOperationException("Essa tela está configurada para não permitir vendas para clientes com contas em atraso.")
            End If

        End If

        ' The expiry check compares the lot date with the time returned by MSSQL_GetDate. It
        ' applies only when lots are typed on each line and NAO_PERMITE_LOTE_VENCIDO is on.
        Dim Data_Hora_Atual = Controlador_Movimento.Configuracoes_Movimento.MSSQL_GetDate()

        If Controlador_Movimento.Configuracoes_Movimento.PRODUTO_LOTE_UM_POR_LINHA Then
            'Verifica se tem lote vencido
            If Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITE_LOTE_VENCIDO AndAlso
               Item.Data_Validade_Lote < Data_Hora_Atual Then
                Throw New InvalidOperationException("Este lote está vencido e a tela está configurada para não aceitar lotes vencidos.")

            End If
        End If

        ' The movement controller's own item validation runs after the screen rules. Editando is
        ' cleared only if every check passes, so a rejected line stays in edit mode.
        Controlador_Movimento.Controlador_Itens.Validar_Item(Item, True)

        Item.Editando = False

    End Sub

    Private Sub Qtde_LostFocus() Handles Qtde.LostFocus

        ' Returns early while no controller exists, since every later step reads it.
        If Controlador_Movimento Is Nothing Then Exit Sub

        Verifica_Conexao_Base_Dados()

        'Somente saída
        If Enumerador.Listas.Geral.Lista_Operacoes_Saida.Any(Function(F) F.Codigo.ToString = Controlador_Movimento.Controlador_Operacoes.Linha.Tipo) Then
            If Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv.Linha.Preco_Faixa_Qtde AndAlso Not Controlador_Movimento.Controlador_Itens.Linha.Alterou_Preco Then
                Controlador_Movimento.Controlador_Itens.Linha.Preco_Unitario = Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv.Busca_Um_Preco_Faixa_Qtde(Qtde.Valor)
            End If
        End If

    End Sub

    Private Sub Qtde_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Qtde.PreviewKeyDown

        ' Reads the Control modifier from the keyboard device rather than from the event, as a
        ' bitmask test.
        Dim Ctrl_Pressionado = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        If e.Key = Key.A Then
            ' The fiscal check runs for A with or without Ctrl. As written in this class it yields
            ' False, so it blocks only where a derived class overrides it. Plain A is not handled,
            ' so it reaches the quantity box as text.
            If Nao_Pode_Executar_Ctrl_A_Fiscal() Then Exit Sub

            If Ctrl_Pressionado Then

                If Not Controlador_Movimento.Configuracoes_Movimento.CTRL_A_AUMENTA_PRECO_UN Then Exit Sub
                ' Ctrl+A needs the CTRL_A_AUMENTA_PRECO_UN setting and a loaded product code.
                ' Handled is set only after both pass, so otherwise the box keeps its default
                ' Ctrl+A behaviour.
                If String.IsNullOrWhiteSpace(Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo_Completo) Then Exit Sub

                e.Handled = True

                Dim Altera_Preco As New ProductServicePriceIncreaseScreen
                ' The price dialog will not accept a price below the item's original unit price,
                ' and it uses the product's fractional price decimals. On close it sets the new
                ' price and marks the price as changed by hand, which Qtde_LostFocus then
                ' respects.
                Altera_Preco.Preco_Minimo = Controlador_Movimento.Controlador_Itens.Linha.Preco_Unitario_Original
                Altera_Preco.Casas_Decimais = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Preco_Fracionado_Casas_Decimais
                Altera_Preco.Objeto_Foco = Qtde
                AddHandler Altera_Preco.Fechou_Altera_Preco, Sub(Valor As Decimal)
                                                                 Controlador_Movimento.Controlador_Itens.Linha.Preco_Unitario = Valor
                                                                 Controlador_Movimento.Controlador_Itens.Linha.Alterou_Preco = True
                                                             End Sub
                Modulo_Animacoes.Exibir_Tela(Altera_Preco, Container_Raiz, Container_Desabilitar)
            End If

        ElseIf e.Key = Key.F1 Then
            If Ctrl_Pressionado Then

                e.Handled = True

                ' Ctrl+F1 asks the controller to weigh on the scale, then briefly shows and closes
                ' a zero-size, borderless, transparent window. Any exception from that window is
                ' swallowed, so it cannot undo or interrupt the weighing.
                Controlador_Movimento.Pesar_Balanca()

                Try
                    Dim Janela = New Window()
                    Janela.WindowStyle = WindowStyle.None
                    Janela.BorderThickness = New Thickness(0)
                    Janela.AllowsTransparency = True
                    Janela.Width = 0
                    Janela.Height = 0
                    Janela.Show()
                    Janela.Close()
                Catch ex As Exception
                    'Erro gerando bipe
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Read-only viewing always goes to the base. For editing, when the operation always effects
    ''' stock and takes lots on the expedition screen, a notice is shown instead of the lot screen.
    ''' Mostrar_Series applies the same rule to series.
    ''' </summary>
    Public Overrides Sub Mostrar_Lotes(Item_Atual As Movimento_Item, Somente_Leitura As Boolean, Optional Objeto_Foco As FrameworkElement = Nothing)
        '09/06/2021
        If Not Somente_Leitura AndAlso
           Tela_Pai.Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Estoque = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Momento_Efetiva_Estoque.Sempre) AndAlso
           Tela_Pai.Controlador_Movimento.Controlador_Operacoes.Linha.Lotes_Tela_Expedicao Then

            Exibir_Dialogo("Atenção",
                           "Essa operação está configurada para aceitar os lotes na tela de expedição.",
                           Tela_Pai.UC_Movimento_Prod_Serv.Button_Detalhe_Item)

        Else
            MyBase.Mostrar_Lotes(Item_Atual, Somente_Leitura, Objeto_Foco)

        End If

    End Sub

    Public Overrides Sub Mostrar_Series(Item_Atual As Movimento_Item, Somente_Leitura As Boolean, Optional Objeto_Foco As FrameworkElement = Nothing)
        '09/06/2021
        If Not Somente_Leitura AndAlso
           Tela_Pai.Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Estoque = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Momento_Efetiva_Estoque.Sempre) AndAlso
           Tela_Pai.Controlador_Movimento.Controlador_Operacoes.Linha.Series_Tela_Expedicao Then

            Exibir_Dialogo("Atenção",
                           "Essa operação está configurada para aceitar as séries na tela de expedição.",
                           Tela_Pai.UC_Movimento_Prod_Serv.Button_Detalhe_Item)

        Else
            MyBase.Mostrar_Series(Item_Atual, Somente_Leitura, Objeto_Foco)

        End If

    End Sub

    ''' <summary>
    ''' The parent grid edits the line first, then the header fields are reshaped for that line's
    ''' stored type, as Validar_ProdServ_Localizado does for new items.
    ''' </summary>
    Protected Overrides Sub Editar_Prod_Serv(Linha As Movimento_Item)

        'A grade é exibida no movimento pai
        Tela_Pai.UC_Movimento_Prod_Serv.Editar_Prod_Serv(Linha)

        'FT: 7781 - Suporte a macro
        Habilita_Desabilita_Campos_Tela(Linha.Linha_Banco_Dados.Tipo)
    End Sub

#End Region

#Region "Métodos"

    ''' <summary>
    ''' With no Return statement it yields False, so Ctrl+A is never blocked here. Derived classes
    ''' override it to add a fiscal restriction.
    ''' </summary>
    Protected Overridable Function Nao_Pode_Executar_Ctrl_A_Fiscal() As Boolean
        '08/05/2018

    End Function

    ''' <summary>
    ''' Left empty here. It is called before Localiza_Produto and when the quantity loses focus, so
    ''' a derived class can switch connections at those points.
    ''' </summary>
    Protected Overridable Sub Verifica_Conexao_Base_Dados()
        '16/04/2018 FT: 8850 - Verifica se alterou para a tela de saída offline
    End Sub

#End Region

End Class
