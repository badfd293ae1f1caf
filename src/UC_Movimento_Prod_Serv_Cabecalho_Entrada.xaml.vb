' This control adapts the shared product/service header of a movement screen to entry movements.
' The constructor takes its settings from the parent screen's movement controller. Overridden
' hooks then refuse items on restricted entries, copy the current item's commissioned, seller and
' price-table data back to the caller, and fill the FCI fields after a product is found. The
' add-product button opens a product registration screen through the nested helper classes. After
' a save, they ask whether to go back and put the saved product's code into the search field.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Partial Public Class UC_Movimento_Prod_Serv_Cabecalho_Entrada
    Inherits UC_Movimento_Prod_Serv_Cabecalho

#Region "Declaração de Variáveis"
    ''' <summary>
    ''' Parent entry screen. Many overrides reach its item list control, its containers and its menu
    ''' through this field, so the constructor must set it.
    ''' </summary>
    Private _Tela_Pai As Tela_Movimento_Entrada
#End Region

#Region "Propriedades"
    Public Property Tela_Pai As Tela_Movimento_Entrada
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal Value As Tela_Movimento_Entrada)
            _Tela_Pai = Value
        End Set
    End Property

    ''' <summary>
    ''' Método reescrito retornando o controlador de movimento específico de entrada.
    ''' </summary>
    Public Shadows ReadOnly Property Controlador_Movimento_Entrada() As Classe_Movimento_Entrada_Tela_Entrada
        Get
            ' DirectCast throws InvalidCastException if the parent supplied a movement controller
            ' of any other class.
            Return DirectCast(Controlador_Movimento, Classe_Movimento_Entrada_Tela_Entrada)
        End Get
    End Property
#End Region

#Region "Construtor"
    Public Sub New(Tela_Pai As Tela_Movimento_Entrada, _
                   ByVal Controlador_Configuracoes_Prod_Serv_Cabecalho As Movimento_Prod_Serv_Cabecalho_Configuracoes, _
                   ByVal Container_Raiz As Grid, _
                   ByVal Container_Desabilitar As Grid)
        ' The parent's controller and settings are handed to the base. Duplicate items are merged
        ' only when both the movement setting and the corporate security flag are True: True And
        ' False gives False.
        MyBase.New(Tela_Pai.Controlador_Movimento,
                   Controlador_Configuracoes_Prod_Serv_Cabecalho,
                   Container_Raiz,
                   Container_Desabilitar,
                   Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS,
                   0,
                   Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_QTDE_ESTOQUE,
                   Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.UNIR_ITENS_DUPLICADOS And Ambiente.Seguranca.Habilita_Corporate,
                   False
                   )

        Me.Tela_Pai = Tela_Pai

        ' When the header configuration has VISUALIZAR_PROD_SERV_CAIXAS_COM set, the unit price
        ' cannot be typed in this header.
        If Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_CAIXAS_COM Then
            Me.Preco_Un.IsEnabled = False
        End If

        'Não pode buscar por ser um campo de digitação
        Me.Serie.Busca = False
        Me.Lote.Busca = False
    End Sub

#End Region

#Region "Funções (Sob Rescrita)"
    Protected Overrides Sub Editar_Prod_Serv(ByVal Linha As Movimento_Item)
        ' Editing a line is delegated to the parent's item list control instead of being done in
        ' the header.
        Tela_Pai.UC_Movimento_Prod_Serv.Editar_Prod_Serv(Linha)
    End Sub

    ''' <summary>
    ''' Left empty, so the advanced search opens with no extra filter on entries.
    ''' </summary>
    Protected Overrides Sub Configura_Filtro_Prod_Serv(ByVal Tela_Busca As Tela_Busca_ProdServ_Avancada)
    End Sub

    Protected Overrides Function Cria_Detalhe_Lote(Optional ByVal Retorno_Foco As Control = Nothing) As ProdServLoteDetail
        ' When no return target is given, focus goes back to the add-item button after the lot
        ' detail.
        Return New UC_Detalhe_Prod_Serv_Lote_Entrada(If(Retorno_Foco Is Nothing, Button_Adicionar_Item, Retorno_Foco))
    End Function

    ''' <summary>
    ''' Vai criar detalhe de série NA ENTRADA.
    ''' </summary>
    Protected Overrides Function Cria_Detalhe_Serie(Movimento_Item As Movimento_Item,
                                                    Optional ByVal Retorno_Foco As Control = Nothing) As UC_Detalhe_Prod_Serv_Serie
        ' The item must really be a Movimento_Item_Entrada; any other item makes DirectCast throw.
        Return New UC_Detalhe_Prod_Serv_Serie_Entrada(DirectCast(Movimento_Item, Movimento_Item_Entrada), If(Retorno_Foco Is Nothing, Button_Adicionar_Item, Retorno_Foco))
    End Function

    ''' <summary>
    ''' Returning False blocks the lot screen. In that case the notice is shown first and focus is
    ''' sent to the Lote field, where lots are typed when the one-lot-per-line setting is on.
    ''' </summary>
    Protected Overrides Function Exibir_Tela_Lotes_Alt_L() As Boolean
        If Controlador_Movimento.Configuracoes_Movimento.PRODUTO_LOTE_UM_POR_LINHA Then
            Dialogo.Exibir(Container_Raiz,
                           Container_Desabilitar,
                           "Atenção",
                           "A tela está configurada para lançar os lotes na própria linha de produtos.",
                           TextAlignment:=TextAlignment.Center, Foco_Objeto:=Lote, EntradaEhSaida:=True)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same rule as for lots. With one series per line, the notice sends focus to the Serie field
    ''' and the series screen is not allowed.
    ''' </summary>
    Protected Overrides Function Exibir_Tela_Serie_Alt_S() As Boolean
        If Controlador_Movimento.Configuracoes_Movimento.PRODUTO_SERIE_UM_POR_LINHA Then
            Dialogo.Exibir(Container_Raiz,
                           Container_Desabilitar,
                           "Atenção",
                           "A tela está configurada para lançar as séries na própria linha de produtos.",
                           TextAlignment:=TextAlignment.Center, Foco_Objeto:=Serie, EntradaEhSaida:=True)

            Return False

        End If
        Return True
    End Function

    ''' <summary>
    ''' Left empty, so exit messages are not displayed on an entry header.
    ''' </summary>
    Protected Overrides Sub Exibir_Texto_Saida(ByVal Mensagem As String)
    End Sub

    Protected Overrides Sub Retorna_Dados_Comissionado(ByRef Ordem As Int32, ByRef Codigo As Int32, ByRef Nome As String)
        ' And binds tighter than Or, so the test reads: Movimenta_Comissao Or (S_Processa_Servico
        ' And Ordem differs), and then a saved commissioned value must exist. Example:
        ' Movimenta_Comissao False, S_Processa_Servico True, Ordem equal to the stored one, so
        ' nothing changes. With Movimenta_Comissao True, the Ordem check is ignored.
        If (Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Comissao _
        Or Controlador_Movimento.Controlador_Operacoes.Linha.S_Processa_Servico _
        And Ordem <> Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Comissionado) _
        AndAlso Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Salvar IsNot Nothing Then

            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Comissionado
            ' CInt and CStr throw if the detail's key or text cannot be converted. The three ByRef
            ' arguments are overwritten together from the current item line.
            Codigo = CInt(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Chave)
            Nome = CStr(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Detalhe)
        End If
    End Sub

    Protected Overrides Sub Retorna_Dados_Tabela_Preco(ByRef Ordem As Int32)
        ' Only when the price table is visible does the caller's Ordem get replaced by the current
        ' line's stored price table. Both sides of And are always evaluated.
        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TABELA_PRECO And
        Ordem <> Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco Then

            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco
        End If
    End Sub

    Protected Overrides Sub Retorna_Dados_Vendedor1(ByRef Ordem As Int32, ByRef Codigo As Int32, ByRef Nome As String)
        ' Same precedence as the commissioned check. With Movimenta_Comissao True, the first
        ' seller is copied whenever a value is saved, even if Ordem already matches.
        If (Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Comissao _
       Or Controlador_Movimento.Controlador_Operacoes.Linha.S_Processa_Servico _
       And Ordem <> Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor) _
       AndAlso Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar IsNot Nothing Then

            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor
            Codigo = CInt(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave)
            Nome = CStr(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe)
        End If
    End Sub

    Protected Overrides Sub Retorna_Dados_Vendedor2(ByRef Ordem As Int32, ByRef Codigo As Int32, ByRef Nome As String)
        ' Second seller, under the same rule as the first seller but using Ordem_Vendedor2 and
        ' Detalhe_Vendedor2.
        If (Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Comissao _
       Or Controlador_Movimento.Controlador_Operacoes.Linha.S_Processa_Servico _
       And Ordem <> Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor2) _
       AndAlso Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar IsNot Nothing Then

            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor2
            Codigo = CInt(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave)
            Nome = CStr(Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe)
        End If
    End Sub

    ''' <summary>
    ''' The checks run in order and the first failure throws. Editando lets an existing item pass
    ''' the XML-import and consignment checks, but not the exchange or finalized checks. When a
    ''' check throws, Editando keeps its value.
    ''' </summary>
    Public Overrides Sub Validar_Item(Item As Movimento_Item)
        'não pode editar a entrada criada através da troca simplificada
        If Controlador_Movimento_Entrada.Entrada_Geraada_Atraves_Troca_Simplificada() Then
            Throw New Exception("Não é possível adicionar item nesta devolução. Favor usar a tela de troca simplificada.")
        End If

        ' Only new items are refused on an XML import, so lines already imported can still be
        ' edited.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Importa_XML AndAlso Not Item.Editando Then Throw New Exception("Não é possível adicionar item nesta importação de XML.")


        ' An entry finalized in stock or in finance refuses both new and edited items.
        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Throw New Excecoes.Validacao.Campo_Incorreto("Efetivado", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não será possível adicionar novos produtos/serviços.")
        End If

        ' Consignment-settlement entries refuse new items only. Both operands of And are
        ' evaluated.
        If Tela_Pai.Controlador_Movimento.Operacao_Consignacao And Not Item.Editando Then
            Throw New Excecoes.Validacao.Campo_Incorreto("Efetivado", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & "  foi gerada por um acerto de consignação e não será possível adicionar novos produtos/serviços.")
        End If

        ' Item-level validation by the controller runs only after every header rule above has
        ' passed.
        Controlador_Movimento.Controlador_Itens.Validar_Item(Item, True)

        ' Cleared after a successful validation, so the next item is treated as new unless it is
        ' marked as being edited again.
        Item.Editando = False
    End Sub

    ''' <summary>
    ''' This always returns True. Its only effect is to set whether the RECOPI number is shown:
    ''' types other than Outros follow the movement setting, and Outros always hides it.
    ''' </summary>
    Public Overrides Function Validar_ProdServ_Localizado(Item As Funcoes_Util_Dados.Retorno_Encontra_Produto) As Boolean

        If Item.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Outros) Then

            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_NUMERO_RECOPI = Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_RECOPI

        Else

            Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_NUMERO_RECOPI = False

        End If

        Return True
    End Function

    Public Overrides Function Localiza_Produto() As Boolean
        ' The base lookup runs first. The FCI and discount steps below run only when it finds the
        ' product.
        Dim Retorno As Boolean = MyBase.Localiza_Produto()

        If Retorno Then
            'Valida FCI
            Tela_Pai.UC_Movimento_Prod_Serv.Exibe_Detalhes_Produto_Edicao()

            ' Only these three post-importation origins make FCI data relevant to the line.
            Dim Origens_Mercadoria As Int32() = {Ex_Enumeradores.Ler_Codigo(Enumerador.Origem_Mercadoria.Mercadoria_Pos_Importacao_CE),
                                                 Ex_Enumeradores.Ler_Codigo(Enumerador.Origem_Mercadoria.Mercadoria_Pos_Importacao_Adicao_de_CE),
                                                 Ex_Enumeradores.Ler_Codigo(Enumerador.Origem_Mercadoria.Mercadoria_Pos_Importacao_PI)}
            If Origens_Mercadoria.Contains(Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Origem_Mercadoria) Then
                ' When the line is not set to generate or calculate FCI, the field is shown. If a
                ' recent FCI record is found for the product, its code and percentage are copied
                ' in; if none is found, the line keeps whatever values it had.
                If Not Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.FCI_Gerar_Calcular Then
                    Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_FCI = True
                    If Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv_FCI.Acha1_FCI_Recente(Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Prod_Serv) Then
                        Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.FCI = Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv_FCI.Linha.FCI
                        Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.FCI_Perc_Importado = Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv_FCI.Linha.Percentual
                    End If
                Else
                    ' When FCI is generated or calculated, the field is hidden and the stored code
                    ' and percentage are reset to empty and zero.
                    Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_FCI = False
                    Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.FCI = String.Empty
                    Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.FCI_Perc_Importado = Decimal.Zero
                End If
            Else
                ' For other origins the field is only hidden. Any FCI values already on the line
                ' are left unchanged.
                Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_FCI = False
            End If

            'Verifica o desconto percentual para manter o mesmo digitado na linha anterior
            If DirectCast(Controlador_Movimento.Configuracoes_Movimento, Classe_Configuracoes_Tela_Entrada).MANTER_DESCONTO_PERC Then
                ' The kept percentage is applied only when the customer/supplier has no discount
                ' of its own (0). A non-zero party discount leaves the line's discount alone.
                If Controlador_Movimento.Controlador_Cli_For.Linha.Desconto = 0 Then
                    Controlador_Movimento.Controlador_Itens.Linha.Desconto_Percentual = Desconto_Perc_Mantido
                End If
            End If
        End If
        Return Retorno
    End Function

#End Region

#Region "Funções"
    ''' <summary>
    ''' Percentage that Localiza_Produto copies into each newly found item under
    ''' MANTER_DESCONTO_PERC. It is held per header instance and starts at zero.
    ''' </summary>
    Dim Desconto_Perc_Mantido As Decimal = 0
    ''' <summary>
    ''' Verifica se o produto tem preço promocional vigente na filial atual.
    ''' Se tiver, exibe uma mensagem informativa com os preços promocionais utilizados.
    ''' </summary>
    Private Sub Verificar_Preco_Promocional(Ordem_Prod_Serv As Integer)
        Using Db = Util.ContextoFactory.Conectar
            ' Promotions are joined to their price table to get its name. Both date bounds are
            ' inclusive against the user-selected date: a promotion running from day 1 to day 10
            ' still applies on day 10. Only the current branch's promotions are kept.
            Dim Promocao_Prod_Servs = From Promocao In Db.Set(Of Prod_Serv_Promocao)
                            Join Tabela In Db.Set(Of Tabelas_Preco) On Promocao.Ordem_Tabela_Preco Equals Tabela.Ordem
                            Where Promocao.Ordem_Prod_Serv = Ordem_Prod_Serv And
                                   Promocao.Data_Inicial <= Ambiente.Sistema.Instancia.Data_Selecionada_Usuario And
                                   Promocao.Data_Final >= Ambiente.Sistema.Instancia.Data_Selecionada_Usuario And
                                   Promocao.Ordem_Filial = CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem Select New With {.Preco = Promocao.Preco,
                                                                                                                    .Nome = Tabela.Nome}
            ' ToArray runs the query once, so Any, Count and the message below all use the same
            ' results without querying again.
            Dim Promocoes = Promocao_Prod_Servs.ToArray

            If Promocoes.Any Then
                Dim Tituloo As String
                ' The title is singular for exactly one promotion and plural for two or more.
                If Promocoes.Count = 1 Then
                    Tituloo = "Este produto está utilizando o seguinte preço promocional:"
                Else
                    Tituloo = "Este produto está utilizando os seguintes preços promocionais:"
                End If
                ' Each promotion gets its own line. The format uses the current culture's
                ' separators, so 1234.5 is shown as 1,234.50 or 1.234,50 before the table name.
                Dim Mensagem = Tituloo & vbCrLf & vbCrLf & String.Join(vbCrLf, (From Promocao In Promocoes Select String.Format("R$ {0:#,###,##0.00} - {1}", Promocao.Preco, Promocao.Nome)))
                Dialogo_Modal.Mostrar("Atenção", Mensagem)
            End If
        End Using

    End Sub
#End Region

#Region "Eventos"
    Protected Overrides Function Cancelar_KeyDown_Busca_ProdServ() As Boolean
        ' With LEITOR_NAO_PULAR set, focus moves to the next control and True is returned to
        ' report the key as handled here. Otherwise the base handling is kept.
        If Controlador_Movimento.Configuracoes_Movimento.LEITOR_NAO_PULAR Then
            Busca_ProdServ.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Left empty, so the grid typing screen is never shown on an entry header.
    ''' </summary>
    Protected Overrides Sub Exibir_Digita_Grade()

    End Sub

    Private Sub Botao_Adicionar_Prod_Serv_Click() Handles Botao_Adicionar_Prod_Serv.Click
        ' The helper holds the product screen and this header for the event handlers. If the
        ' security check fails, it is dropped without any screen being opened.
        Dim Cadastro As New ProdServRegistration()
        Cadastro.OwnerControl = Me
        'Validar para ver se o usuário pode abrir a tela de produto.
        If S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Prod_Serv", Seguranca.Classe_Segurancas.Tipo_Funcao.Inclusao, Busca_ProdServ, "", True) Then
            Cadastro.ProdServScreen = New Tela_ProdServ_Tela_Entrada()
            ' Both handlers are attached before the screen is shown, so a save or close made right
            ' away is still handled.
            AddHandler Cadastro.ProdServScreen.Gravou_Prod, AddressOf Cadastro.OnProdServSaved
            AddHandler Cadastro.ProdServScreen.Fechou_Tela, AddressOf Cadastro.Tela_ProdServ_Fechou_Tela
            Cadastro.ProdServScreen.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Windows.Visibility.Collapsed, False, Windows.Visibility.Visible, New Thickness(5), True, Tela_Pai.Menu_Pai)
            ' The size is set after Exibir_Sem_Tela_Busca has displayed the screen.
            Cadastro.ProdServScreen.Height = 532
            Cadastro.ProdServScreen.Width = 940
        End If
    End Sub

    Protected Overrides Sub Antes_Adiciona_Prod_Serv(Linha As Movimento_Item)
        ' The base preparation runs first. The parent's item list then scrolls down, presumably to
        ' the line being added.
        MyBase.Antes_Adiciona_Prod_Serv(Linha)

        Tela_Pai.UC_Movimento_Prod_Serv.Descer_Lista_Itens()
    End Sub
#End Region

#Region "Função Overrided"
    Protected Overrides Function Instanciar_Tela_Busca_ProdServ() As Tela_Busca_ProdServ_Avancada
        ' Builds the advanced search in entry mode, with style keys specific to movement screens
        ' and a UC_Texto_Adicional_Busca_Avancada_2 as its additional content.
        Return New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Entrada, True, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", "Busca_ProdServ_Entrada", True, New UC_Texto_Adicional_Busca_Avancada_2, False)
    End Function
#End Region

#Region "Classes"
    Partial Friend Class ProdServRegistration
        ''' <summary>
        ''' The event handlers receive no reference to the header, so they reach both the product
        ''' screen and the header through these two fields.
        ''' </summary>
        Public ProdServScreen As Tela_ProdServ_Tela_Entrada
        Public OwnerControl As UC_Movimento_Prod_Serv_Cabecalho_Entrada

        ''' <summary>The product screen closes and the focus goes back to the entry's product field.</summary>
        Public Sub Tela_ProdServ_Fechou_Tela()
            ' The hide goes through Modulo_Animacoes with 300 and 0 as its timing arguments. The
            ' refocus is passed in as a lambda, not called directly.
            Modulo_Animacoes.Ocultar_Tela(ProdServScreen, 300, 0, True, Sub() OwnerControl.Busca_ProdServ.Focus(), False, Nothing)
        End Sub

        Public Sub OnProdServSaved(Prod_Serv As Prod_Serv)
            ' A new context is created for each save, so each deferred prompt keeps the product
            ' from its own save.
            Dim Contexto As New SavedProdServContext()
            Contexto.SavedProdServ = Prod_Serv
            Contexto.Registration = Me
            ' BeginInvoke at Render priority queues the prompt on the header's dispatcher instead
            ' of opening it inside the save event handler.
            OwnerControl.Dispatcher.BeginInvoke(New UiCallback(AddressOf Contexto.ShowReturnPrompt), System.Windows.Threading.DispatcherPriority.Render)
        End Sub

        Partial Friend Class SavedProdServContext
            Public SavedProdServ As Prod_Serv
            Public Registration As ProdServRegistration

            Public Sub ShowReturnPrompt()
                ' The dialog is placed over the product screen's own containers, not over the
                ' entry, with the buttons Sim and Não.
                Dim Dialogo_Retorno As New Dialogo(Registration.ProdServScreen.Tela_Raiz,
                                                   Registration.ProdServScreen.Tela_Em_Si,
                                                   "Atenção",
                                                   "Deseja retornar para a tela anterior?",
                                                   New String() {"Sim", "Não"},
                                                   New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                   False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
                ' The user's answer is handled only in Dialogo_Retorno_Concluido. Nothing else
                ' reads this dialog's result.
                AddHandler Dialogo_Retorno.Dialogo_Concluido, AddressOf Dialogo_Retorno_Concluido
            End Sub

            ''' <summary>
            ''' "Sim" goes back to the entry: the product screen closes and the product just saved
            ''' comes into the product field.
            ''' </summary>
            Private Sub Dialogo_Retorno_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs)
                ' Any answer other than Sim returns early and leaves the product screen open.
                If Dialogo.Botao_Selecionado <> "Sim" Then Exit Sub
                Registration.Tela_ProdServ_Fechou_Tela()
                ' The screen is closed first, then the saved product's Codigo is written into the
                ' header's search field as plain text.
                Registration.OwnerControl.Busca_ProdServ.Text = SavedProdServ.Codigo
            End Sub
        End Class
    End Class
#End Region

End Class
