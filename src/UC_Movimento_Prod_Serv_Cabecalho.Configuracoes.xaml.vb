Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

''' <summary>
''' The item header of the movement screens (sale, purchase, service order, transfer, exchange):
''' the product is typed or searched, then quantity and price, and the item is added to the
''' movement (Controlador_Movimento.Controlador_Itens). Each screen's header derives from it and
''' gives what differs (the search screen, the lot and series panels, the defaults of a new item,
''' the checks of the found product and of the item).
''' </summary>
Partial Public MustInherit Class UC_Movimento_Prod_Serv_Cabecalho

    ''' <summary>
    ''' What the header shows and lets change, set by the screen that creates it (from its
    ''' settings) and changed while items are entered.
    ''' </summary>
    Public Class Movimento_Prod_Serv_Cabecalho_Configuracoes
        Inherits JaltaRio_Classe_Dados.BindableBase

        Private _TEXTO_LABEL_PROD_SERV As String = "PRODUTO / SERVIÇO"
        Public Property TEXTO_LABEL_PROD_SERV As String
            Get
                Return _TEXTO_LABEL_PROD_SERV
            End Get
            Set(value As String)
                SetProperty(_TEXTO_LABEL_PROD_SERV, value)
            End Set
        End Property

        Private _CASAS_DECIMAIS_VALOR_UNITARIO As Decimal = 2
        Public Property CASAS_DECIMAIS_VALOR_UNITARIO As Decimal
            Get
                Return _CASAS_DECIMAIS_VALOR_UNITARIO
            End Get
            Set(value As Decimal)
                SetProperty(_CASAS_DECIMAIS_VALOR_UNITARIO, value)
            End Set
        End Property

        Private _ALTERA_PROD_SERV_PRECO_UNITARIO As Boolean = True
        Public Property ALTERA_PROD_SERV_PRECO_UNITARIO As Boolean
            Get
                Return _ALTERA_PROD_SERV_PRECO_UNITARIO
            End Get
            Set(value As Boolean)
                SetProperty(_ALTERA_PROD_SERV_PRECO_UNITARIO, value)
            End Set
        End Property

        Private _HABILITA_TABELA_PRECO As Boolean = True
        Public Property HABILITA_TABELA_PRECO As Boolean
            Get
                Return _HABILITA_TABELA_PRECO
            End Get
            Set(value As Boolean)
                SetProperty(_HABILITA_TABELA_PRECO, value)
            End Set
        End Property

        Private _Permite_Alterar_Desconto As Boolean = True
        Public Property Permite_Alterar_Desconto As Boolean
            Get
                Return _Permite_Alterar_Desconto
            End Get
            Set(value As Boolean)
                SetProperty(_Permite_Alterar_Desconto, value)
            End Set
        End Property

        Private _PRODUTO_SERIE_UM_POR_LINHA As Boolean
        Public Property PRODUTO_SERIE_UM_POR_LINHA As Boolean
            Get
                Return _PRODUTO_SERIE_UM_POR_LINHA
            End Get
            Set(value As Boolean)
                SetProperty(_PRODUTO_SERIE_UM_POR_LINHA, value)
            End Set
        End Property

        Private _PRODUTO_LOTE_UM_POR_LINHA As Boolean
        Public Property PRODUTO_LOTE_UM_POR_LINHA As Boolean
            Get
                Return _PRODUTO_LOTE_UM_POR_LINHA
            End Get
            Set(value As Boolean)
                SetProperty(_PRODUTO_LOTE_UM_POR_LINHA, value)
            End Set
        End Property

        Private _MANTER_TECNICO1 As Boolean
        Public Property MANTER_TECNICO1 As Boolean
            Get
                Return _MANTER_TECNICO1
            End Get
            Set(value As Boolean)
                SetProperty(_MANTER_TECNICO1, value)
            End Set
        End Property

        Private _MANTER_TECNICO2 As Boolean
        Public Property MANTER_TECNICO2 As Boolean
            Get
                Return _MANTER_TECNICO2
            End Get
            Set(value As Boolean)
                SetProperty(_MANTER_TECNICO2, value)
            End Set
        End Property

        Private _VISUALIZAR_FCI As Boolean
        Public Property VISUALIZAR_FCI As Boolean
            Get
                Return _VISUALIZAR_FCI
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_FCI, value)
            End Set
        End Property

        Private _VISUALIZAR_NUMERO_RECOPI As Boolean
        Public Property VISUALIZAR_NUMERO_RECOPI As Boolean
            Get
                Return _VISUALIZAR_NUMERO_RECOPI
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_NUMERO_RECOPI, value)
            End Set
        End Property

        Private _VISUALIZAR_CHECK_SERVICO_CONCLUIDO As Boolean
        Public Property VISUALIZAR_CHECK_SERVICO_CONCLUIDO As Boolean
            Get
                Return _VISUALIZAR_CHECK_SERVICO_CONCLUIDO
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_CHECK_SERVICO_CONCLUIDO, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_TABELA_PRECO As Boolean = True
        Public Property VISUALIZAR_PROD_SERV_TABELA_PRECO As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_TABELA_PRECO
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_TABELA_PRECO, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_VENDEDOR1 As Boolean = True
        Public Property VISUALIZAR_PROD_SERV_VENDEDOR1 As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_VENDEDOR1
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_VENDEDOR1, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_VENDEDOR2 As Boolean = True
        Public Property VISUALIZAR_PROD_SERV_VENDEDOR2 As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_VENDEDOR2
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_VENDEDOR2, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_TECNICO1 As Boolean
        Public Property VISUALIZAR_PROD_SERV_TECNICO1 As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_TECNICO1
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_TECNICO1, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_TECNICO2 As Boolean
        Public Property VISUALIZAR_PROD_SERV_TECNICO2 As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_TECNICO2
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_TECNICO2, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_COMISSIONADO As Boolean
        Public Property VISUALIZAR_PROD_SERV_COMISSIONADO As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_COMISSIONADO
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_COMISSIONADO, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_PRECO_UNITARIO As Boolean = True
        Public Property VISUALIZAR_PROD_SERV_PRECO_UNITARIO As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_PRECO_UNITARIO
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_PRECO_UNITARIO, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_PRECO_TOTAL As Boolean = True
        Public Property VISUALIZAR_PROD_SERV_PRECO_TOTAL As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_PRECO_TOTAL
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_PRECO_TOTAL, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_PRECO_FINAL As Boolean
        Public Property VISUALIZAR_PROD_SERV_PRECO_FINAL As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_PRECO_FINAL
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_PRECO_FINAL, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_DESCONTO_PERC As Boolean
        Public Property VISUALIZAR_PROD_SERV_DESCONTO_PERC As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_DESCONTO_PERC
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_DESCONTO_PERC, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_DESCONTO_VALOR As Boolean
        Public Property VISUALIZAR_PROD_SERV_DESCONTO_VALOR As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_DESCONTO_VALOR
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_DESCONTO_VALOR, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_ACRESCIMO_PERC As Boolean
        Public Property VISUALIZAR_PROD_SERV_ACRESCIMO_PERC As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_ACRESCIMO_PERC
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_ACRESCIMO_PERC, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_ACRESCIMO_VALOR As Boolean
        Public Property VISUALIZAR_PROD_SERV_ACRESCIMO_VALOR As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_ACRESCIMO_VALOR
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_ACRESCIMO_VALOR, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_ETIQUETA As Boolean
        Public Property VISUALIZAR_PROD_SERV_ETIQUETA As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_ETIQUETA
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_ETIQUETA, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_PERC_ICMS As Boolean
        Public Property VISUALIZAR_PROD_SERV_PERC_ICMS As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_PERC_ICMS
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_PERC_ICMS, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_PERC_IPI As Boolean
        Public Property VISUALIZAR_PROD_SERV_PERC_IPI As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_PERC_IPI
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_PERC_IPI, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_CAIXAS_COM As Boolean
        Public Property VISUALIZAR_PROD_SERV_CAIXAS_COM As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_CAIXAS_COM
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_CAIXAS_COM, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_PEDIDO As Boolean
        Public Property VISUALIZAR_PROD_SERV_PEDIDO As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_PEDIDO
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_PEDIDO, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_ITEM_PEDIDO As Boolean
        Public Property VISUALIZAR_PROD_SERV_ITEM_PEDIDO As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_ITEM_PEDIDO
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_ITEM_PEDIDO, value)
            End Set
        End Property

        Private _VISUALIZAR_PROD_SERV_COMPLEMENTO As Boolean
        Public Property VISUALIZAR_PROD_SERV_COMPLEMENTO As Boolean
            Get
                Return _VISUALIZAR_PROD_SERV_COMPLEMENTO
            End Get
            Set(value As Boolean)
                SetProperty(_VISUALIZAR_PROD_SERV_COMPLEMENTO, value)
            End Set
        End Property

    End Class

#Region "Construtor e propriedades"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>Raised when a product is found, with its key, so the screen shows its photo.</summary>
    Public Event Mostrar_Foto_Prod_Serv(Ordem_Prod_Serv As Integer)

    Private ReadOnly _Controlador_Movimento As Classe_Movimento
    Private ReadOnly _Controlador_Configuracoes As Movimento_Prod_Serv_Cabecalho_Configuracoes
    Private ReadOnly _Container_Raiz As Grid
    Private ReadOnly _Container_Desabilitar As Grid

    ''' <summary>Services may be entered (in the service order's header: only services).</summary>
    Protected _Permite_Servico As Boolean
    ''' <summary>True while the product search screen is open.</summary>
    Protected _Localizando As Boolean
    ''' <summary>The text and page of the last product search, reopened when the search keeps them.</summary>
    Protected _Ultima_Busca As String = ""
    Protected _Ultima_Pagina As Integer
    ''' <summary>The text Localiza_Produto last looked up, and for which item (leaving the box does not look it up again).</summary>
    Private _Texto_Localizado As String
    Private _Item_Localizado As Movimento_Item

    ''' <summary>A scale label's code carries the quantity (not the price) of the item.</summary>
    Protected ReadOnly _Etiqueta_Balanca_Qtde As Boolean
    ''' <summary>The stock of the found product is shown while the item is entered.</summary>
    Protected ReadOnly _Mostrar_Estoque As Boolean
    ''' <summary>An item equal to one already entered adds to that one's quantity.</summary>
    Protected ReadOnly _Unir_Itens_Iguais As Boolean
    ''' <summary>Enter in the product field does not jump straight to adding the item.</summary>
    Protected ReadOnly _Cancelar_Tecla_Edicao_Rapida As Boolean

    Protected Sub New(Controlador_Movimento As Classe_Movimento,
                      Controlador_Configuracoes As Movimento_Prod_Serv_Cabecalho_Configuracoes,
                      Container_Raiz As Grid,
                      Container_Desabilitar As Grid,
                      Permite_Servico As Boolean,
                      Etiqueta_Balanca_Qtde As Boolean,
                      Mostrar_Estoque As Boolean,
                      Unir_Itens_Iguais As Boolean,
                      Cancelar_Tecla_Edicao_Rapida As Boolean)
        InitializeComponent()
        _Controlador_Movimento = Controlador_Movimento
        _Controlador_Configuracoes = If(Controlador_Configuracoes, New Movimento_Prod_Serv_Cabecalho_Configuracoes)
        _Container_Raiz = Container_Raiz
        _Container_Desabilitar = Container_Desabilitar
        _Permite_Servico = Permite_Servico
        _Etiqueta_Balanca_Qtde = Etiqueta_Balanca_Qtde
        _Mostrar_Estoque = Mostrar_Estoque
        _Unir_Itens_Iguais = Unir_Itens_Iguais
        _Cancelar_Tecla_Edicao_Rapida = Cancelar_Tecla_Edicao_Rapida

        ' The fields are bound to the item being entered.
        DataContext = Controlador_Movimento.Controlador_Itens
        Aplicar_Configuracoes()
        AddHandler _Controlador_Configuracoes.PropertyChanged, Sub() Aplicar_Configuracoes()
    End Sub

    Public ReadOnly Property Controlador_Movimento As Classe_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    Public ReadOnly Property Controlador_Configuracoes_Prod_Serv_Cabecalho As Movimento_Prod_Serv_Cabecalho_Configuracoes
        Get
            Return _Controlador_Configuracoes
        End Get
    End Property

    ''' <summary>The screen's root, where dialogs and panels open.</summary>
    Public ReadOnly Property Container_Raiz As Grid
        Get
            Return _Container_Raiz
        End Get
    End Property

    ''' <summary>The part of the screen disabled while a dialog or panel is open.</summary>
    Public ReadOnly Property Container_Desabilitar As Grid
        Get
            Return _Container_Desabilitar
        End Get
    End Property

    ''' <summary>Shows the settings on the fields: the product label, which fields show and which may change.</summary>
    Private Sub Aplicar_Configuracoes()
        With _Controlador_Configuracoes
            Label_ProdServ.Text = .TEXTO_LABEL_PROD_SERV
            FCI.Visibility = If(.VISUALIZAR_FCI, Visibility.Visible, Visibility.Collapsed)
            Tabela_Por_Linha.Visibility = If(.VISUALIZAR_PROD_SERV_TABELA_PRECO, Visibility.Visible, Visibility.Collapsed)
            Tabela_Por_Linha.IsEnabled = .HABILITA_TABELA_PRECO
            Vendedor.Visibility = If(.VISUALIZAR_PROD_SERV_VENDEDOR1, Visibility.Visible, Visibility.Collapsed)
            Vendedor2.Visibility = If(.VISUALIZAR_PROD_SERV_VENDEDOR2, Visibility.Visible, Visibility.Collapsed)
            Preco_Total.Visibility = If(.VISUALIZAR_PROD_SERV_PRECO_TOTAL, Visibility.Visible, Visibility.Collapsed)
            Preco_Un.Visibility = If(.VISUALIZAR_PROD_SERV_PRECO_UNITARIO, Visibility.Visible, Visibility.Collapsed)
            Preco_Un.IsEnabled = .ALTERA_PROD_SERV_PRECO_UNITARIO
            Lote.Visibility = If(.PRODUTO_LOTE_UM_POR_LINHA, Visibility.Visible, Visibility.Collapsed)
            Serie.Visibility = If(.PRODUTO_SERIE_UM_POR_LINHA, Visibility.Visible, Visibility.Collapsed)
        End With
    End Sub

    Protected Sub Envia_Propriedade_Alterada(Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
    End Sub

    ''' <summary>A dialog over the screen; focus goes back to Retorno_Foco and Callback runs when it closes.</summary>
    Public Sub Exibir_Dialogo(Titulo As String, Mensagem As String,
                              Optional Retorno_Foco As UIElement = Nothing,
                              Optional Dialogo_Erro As Boolean = False,
                              Optional Callback As Dialogo.CallBack_Opcional = Nothing,
                              Optional Alerta As Boolean = False)
        Dialogo.Exibir(Container_Raiz, Container_Desabilitar, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                       Retorno_Foco, Callback, "", TextAlignment.Center, Dialogo_Erro, True, Alerta)
    End Sub

#End Region

#Region "O que cada cabeçalho define"

    ''' <summary>Opens the item of the list chosen for editing.</summary>
    Protected MustOverride Sub Editar_Prod_Serv(Linha As Movimento_Item)
    ''' <summary>The product search screen of the header.</summary>
    Protected MustOverride Function Instanciar_Tela_Busca_ProdServ() As Tela_Busca_ProdServ_Avancada
    ''' <summary>Restricts the search to what the screen may enter.</summary>
    Protected MustOverride Sub Configura_Filtro_Prod_Serv(Tela_Busca As Tela_Busca_ProdServ_Avancada)
    Protected MustOverride Function Cria_Detalhe_Lote(Optional Retorno_Foco As Control = Nothing) As ProdServLoteDetail
    Protected MustOverride Function Cria_Detalhe_Serie(Movimento_Item As Movimento_Item, Optional Retorno_Foco As Control = Nothing) As UC_Detalhe_Prod_Serv_Serie
    ''' <summary>Shows the text the product's register gives for its exit.</summary>
    Protected MustOverride Sub Exibir_Texto_Saida(Mensagem As String)
    ''' <summary>Opens the typing of a grade product's colour and size.</summary>
    Protected MustOverride Sub Exibir_Digita_Grade()
    ''' <summary>True when the screen handled the key itself (the header then ignores it).</summary>
    Protected MustOverride Function Cancelar_KeyDown_Busca_ProdServ() As Boolean
    ''' <summary>The defaults a new item takes.</summary>
    Protected MustOverride Sub Retorna_Dados_Tabela_Preco(ByRef Ordem As Integer)
    Protected MustOverride Sub Retorna_Dados_Vendedor1(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)
    Protected MustOverride Sub Retorna_Dados_Vendedor2(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)
    Protected MustOverride Sub Retorna_Dados_Comissionado(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)
    ''' <summary>False refuses the found product (the screen says why).</summary>
    Public MustOverride Function Validar_ProdServ_Localizado(Item As Funcoes_Util_Dados.Retorno_Encontra_Produto) As Boolean
    ''' <summary>The screen's checks of the item before it is added (throws on a refusal).</summary>
    Public MustOverride Sub Validar_Item(Item As Movimento_Item)

#End Region

#Region "Produto"

    ''' <summary>
    ''' Finds the product of the code typed in Busca_ProdServ and makes it the item's: a grade
    ''' product named without colour and size opens the grade typing; an unknown code, or one the
    ''' screen refuses, leaves the item without product. True when the item got its product.
    ''' </summary>
    Public Overridable Function Localiza_Produto() As Boolean
        Dim Item = Controlador_Movimento.Controlador_Itens.Linha
        Busca_ProdServ.Mensagem_Erro = ""
        If String.IsNullOrWhiteSpace(Busca_ProdServ.Text) Then Return False
        _Texto_Localizado = Busca_ProdServ.Text : _Item_Localizado = Item

        Dim Encontrado As Funcoes_Util_Dados.Retorno_Encontra_Produto
        Try
            Encontrado = Funcoes_Util_Dados.Encontra_Produto(Busca_ProdServ.Text, Controlador_Movimento.Linha.Ordem_Filial, True)
        Catch ex As Excecoes.Movimento.Codigo_Incompleto_Grade
            Exibir_Digita_Grade()
            Return False
        End Try

        If Not Encontrado.Existe Then
            Busca_ProdServ.Mensagem_Erro = "Produto/serviço não encontrado."
            Return False
        End If
        If Not Validar_ProdServ_Localizado(Encontrado) Then Return False
        If Not Item.Acha_Produto(Encontrado.Codigo) Then
            Busca_ProdServ.Mensagem_Erro = "Produto/serviço não encontrado."
            Return False
        End If

        Dim Texto_Saida = Item.Controlador_Prod_Serv.Linha.Texto_Saida
        If Not String.IsNullOrEmpty(Texto_Saida) Then Exibir_Texto_Saida(Texto_Saida)
        RaiseEvent Mostrar_Foto_Prod_Serv(Encontrado.Ordem)
        Return True
    End Function

    ''' <summary>
    ''' Opens the product search with the typed text (or the last search and page, when the search
    ''' keeps them); the chosen product is put in Busca_ProdServ and found.
    ''' </summary>
    Public Overridable Sub Exibir_Tela_Busca_ProdServ()
        Dim Tela_Busca = Instanciar_Tela_Busca_ProdServ()
        Configura_Filtro_Prod_Serv(Tela_Busca)

        Dim Texto = Busca_ProdServ.Text
        Dim Pagina = 0
        If Tela_Busca.Controlador.Controlador_Configuracoes_Busca_Avancada.MANTEM_BUSCA_CONSULTA_PRODUTO Then
            Texto = _Ultima_Busca
            Pagina = _Ultima_Pagina
        Else
            _Ultima_Busca = Texto
        End If

        _Localizando = True
        AddHandler Tela_Busca.Terminou_Pesquisa,
            Sub(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv)
                _Localizando = False
                _Ultima_Pagina = Tela_Busca.Controlador.Pagina_Atual
                If Cancelado OrElse Entidade_Selecionada Is Nothing Then
                    Busca_ProdServ.Focus()
                    Exit Sub
                End If
                Busca_ProdServ.Text = Entidade_Selecionada.Linha_Banco_Dados.Codigo
                If Localiza_Produto() Then Qtde.Focus() Else Busca_ProdServ.Focus()
            End Sub
        Tela_Busca.Abrir_Selecao(Container_Raiz, Container_Desabilitar, Busca_ProdServ, Texto, New Thickness(10, 20, 10, 20), Nothing, False, True, True, Pagina)
    End Sub

    ''' <summary>The item of the list with that line number, or Nothing.</summary>
    Protected Overridable Function Encontrar_Linha(Numero As Integer) As Movimento_Item
        Return Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.FirstOrDefault(Function(I) I.Linha_Banco_Dados.Numero_Linha = Numero)
    End Function

#End Region

#Region "Lotes e séries"

    ''' <summary>Shows the lots of the item (read only, or to enter them); focus returns to Objeto_Foco.</summary>
    Public Overridable Sub Mostrar_Lotes(Item_Atual As Movimento_Item, Somente_Leitura As Boolean, Optional Objeto_Foco As FrameworkElement = Nothing)
        Dim Detalhe = Cria_Detalhe_Lote(TryCast(Objeto_Foco, Control))
        Detalhe.Item_Atual = Item_Atual
        Detalhe.Somente_Leitura = Somente_Leitura
        Modulo_Animacoes.Exibir_Tela(Detalhe, Container_Raiz, Container_Desabilitar)
    End Sub

    ''' <summary>Shows the serial numbers of the item (read only, or to enter them); focus returns to Objeto_Foco.</summary>
    Public Overridable Sub Mostrar_Series(Item_Atual As Movimento_Item, Somente_Leitura As Boolean, Optional Objeto_Foco As FrameworkElement = Nothing)
        Dim Detalhe = Cria_Detalhe_Serie(Item_Atual, TryCast(Objeto_Foco, Control))
        Detalhe.Somente_Leitura = Somente_Leitura
        Modulo_Animacoes.Exibir_Tela(Detalhe, Container_Raiz, Container_Desabilitar)
    End Sub

    ''' <summary>Alt+L: the lots of the item being entered; False when the screen does not take them there.</summary>
    Protected Overridable Function Exibir_Tela_Lotes_Alt_L() As Boolean
        If Controlador_Movimento.Controlador_Itens.Linha Is Nothing Then Return False
        Mostrar_Lotes(Controlador_Movimento.Controlador_Itens.Linha, False, Busca_ProdServ)
        Return True
    End Function

    ''' <summary>Alt+S: the serial numbers of the item being entered; False when the screen does not take them there.</summary>
    Protected Overridable Function Exibir_Tela_Serie_Alt_S() As Boolean
        If Controlador_Movimento.Controlador_Itens.Linha Is Nothing Then Return False
        Mostrar_Series(Controlador_Movimento.Controlador_Itens.Linha, False, Busca_ProdServ)
        Return True
    End Function

#End Region

#Region "Adicionar"

    ''' <summary>Adds (or, for an item of the list, confirms) the item being entered.</summary>
    Protected Overridable Async Function Adicionar_Item() As Task
        Dim Item = Controlador_Movimento.Controlador_Itens.Linha
        Try
            Validar_Item(Item)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Busca_ProdServ, False, Nothing, False)
            Exit Function
        End Try

        Dim Nova = Item.Linha_Banco_Dados.Ordem = 0 AndAlso Item.Linha_Banco_Dados.Numero_Linha = 0
        Dim Igual = If(Nova AndAlso _Unir_Itens_Iguais, Item_Igual(Item), Nothing)
        If Igual IsNot Nothing Then
            ' The same product at the same price adds to the item already entered.
            Igual.Quantidade += Item.Quantidade
            Controlador_Movimento.Controlador_Itens.Configurar_Impostos_Itens()
            Controlador_Movimento.Calcula_Campos_Totalizadores(Nothing)
            Controlador_Movimento.Controlador_Itens.Nova_Linha()
            Await Concluir_Adicionar(False, Igual)
            Exit Function
        End If

        Await Confirma_Prod_Serv(False, True)
        If Controlador_Movimento.Controlador_Itens.Linha IsNot Item Then Await Concluir_Adicionar(Nova, Item)
    End Function

    Private Function Item_Igual(Item As Movimento_Item) As Movimento_Item
        Return Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.FirstOrDefault(
            Function(I) I IsNot Item AndAlso
                        I.Linha_Banco_Dados.Ordem_Prod_Serv = Item.Linha_Banco_Dados.Ordem_Prod_Serv AndAlso
                        I.Linha_Banco_Dados.Ordem_Cor = Item.Linha_Banco_Dados.Ordem_Cor AndAlso
                        I.Linha_Banco_Dados.Ordem_Tamanho = Item.Linha_Banco_Dados.Ordem_Tamanho AndAlso
                        I.Preco_Unitario = Item.Preco_Unitario AndAlso
                        I.Desconto_Percentual = Item.Desconto_Percentual)
    End Function

    ''' <summary>Runs before an item is added to the list (the screen completes it).</summary>
    Protected Overridable Sub Antes_Adiciona_Prod_Serv(Linha As Movimento_Item)
    End Sub

    ''' <summary>
    ''' After an item was added (Adicionou_Na_Lista) or edited: the new item takes the screen's
    ''' defaults, the fields are cleared, the product field gets the focus and the header goes back to adding
    ''' (Mudando_Para_Adicionando).
    ''' </summary>
    Protected Overridable Async Function Concluir_Adicionar(Adicionou_Na_Lista As Boolean, Linha_Edicao As Movimento_Item) As Task
        Await Task.Yield()
        Dim Tabela, Ordem_Vend1, Codigo_Vend1, Ordem_Vend2, Codigo_Vend2, Ordem_Com, Codigo_Com As Integer
        Dim Nome_Vend1 = "", Nome_Vend2 = "", Nome_Com = ""
        Retorna_Dados_Tabela_Preco(Tabela)
        Retorna_Dados_Vendedor1(Ordem_Vend1, Codigo_Vend1, Nome_Vend1)
        Retorna_Dados_Vendedor2(Ordem_Vend2, Codigo_Vend2, Nome_Vend2)
        Retorna_Dados_Comissionado(Ordem_Com, Codigo_Com, Nome_Com)
        ' What they leave empty is the movement's own, as Confirma_Prod_Serv gives it.
        Dim M = Controlador_Movimento, V1 = M.Controlador_Vendedor_1.Linha, V2 = M.Controlador_Vendedor_2.Linha, C = M.Controlador_Comissionado.Linha
        Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(If(Tabela = 0, M.Linha.Ordem_Tabela_Preco, Tabela), If(Ordem_Vend1 = 0, V1.Ordem, Ordem_Vend1), If(Ordem_Vend2 = 0, V2.Ordem, Ordem_Vend2), If(Ordem_Com = 0, C.Ordem, Ordem_Com),
                                                                         If(Ordem_Vend1 = 0, V1.Codigo, CStr(Codigo_Vend1)), If(Ordem_Vend1 = 0, V1.Nome, Nome_Vend1), If(Ordem_Vend2 = 0, V2.Codigo, CStr(Codigo_Vend2)), If(Ordem_Vend2 = 0, V2.Nome, Nome_Vend2),
                                                                         If(Ordem_Com = 0, C.Codigo, CStr(Codigo_Com)), If(Ordem_Com = 0, C.Nome, Nome_Com))
        Busca_ProdServ.Text = ""
        Busca_ProdServ.Mensagem_Erro = ""
        Busca_ProdServ.Focus()
        Await Mudando_Para_Adicionando()
    End Function

    ''' <summary>Runs when the header goes back to entering a new item (the fiscal screens check their printer).</summary>
    Protected Overridable Async Function Mudando_Para_Adicionando() As Task
        Await Task.Yield()
        If Controlador_Movimento.Controlador_Itens.Linha Is Nothing OrElse Controlador_Movimento.Controlador_Itens.Linha.Editando Then
            Controlador_Movimento.Controlador_Itens.Nova_Linha()
        End If
    End Function

#End Region

#Region "Teclado"

    ''' <summary>
    ''' Enter finds the typed product (and, unless the quick entry is cancelled, goes on to the
    ''' quantity); F2 or an empty Enter opens the product search; Alt+L and Alt+S open the lots and
    ''' serial numbers.
    ''' </summary>
    Private Sub Busca_ProdServ_KeyDown(sender As Object, e As KeyEventArgs) Handles Busca_ProdServ.KeyDown
        If _Localizando OrElse Cancelar_KeyDown_Busca_ProdServ() Then Exit Sub
        Select Case e.Key
            Case Key.Enter
                e.Handled = True
                If String.IsNullOrWhiteSpace(Busca_ProdServ.Text) Then
                    Exibir_Tela_Busca_ProdServ()
                ElseIf Localiza_Produto() AndAlso Not _Cancelar_Tecla_Edicao_Rapida Then
                    Qtde.Focus()
                End If
            Case Key.F2
                e.Handled = True
                Exibir_Tela_Busca_ProdServ()
        End Select
    End Sub

    ''' <summary>
    ''' Leaving the product box finds the code it holds, unless it is the item's own or was just looked up (Enter): the
    ''' product searches put the code chosen there and move on to the quantity, as Tab or the reader's jump does.
    ''' </summary>
    Private Sub Busca_ProdServ_LostFocus(sender As Object, e As RoutedEventArgs) Handles Busca_ProdServ.LostFocus
        Dim Item = Controlador_Movimento.Controlador_Itens.Linha
        If _Localizando OrElse Item Is Nothing OrElse String.IsNullOrWhiteSpace(Busca_ProdServ.Text) OrElse Busca_ProdServ.Text.Trim = Item.Linha_Banco_Dados.Codigo OrElse
           (Item Is _Item_Localizado AndAlso Busca_ProdServ.Text = _Texto_Localizado) Then Exit Sub
        Localiza_Produto()
    End Sub

    Private Sub Cabecalho_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If Keyboard.Modifiers <> ModifierKeys.Alt Then Exit Sub
        Select Case e.SystemKey
            Case Key.L
                e.Handled = Exibir_Tela_Lotes_Alt_L()
            Case Key.S
                e.Handled = Exibir_Tela_Serie_Alt_S()
        End Select
    End Sub

    ''' <summary>Enter on the quantity or the price adds the item.</summary>
    Private Sub Qtde_Preco_KeyDown(sender As Object, e As KeyEventArgs) Handles Qtde.KeyDown, Preco_Un.KeyDown, Preco_Total.KeyDown
        If e.Key <> Key.Enter Then Exit Sub
        e.Handled = True
        Inicia_Adicionar_Item()
    End Sub

    Private Sub Button_Adicionar_Item_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adicionar_Item.Click
        Inicia_Adicionar_Item()
    End Sub

#End Region

End Class
