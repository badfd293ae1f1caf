' Provides the item-entry header of a service order screen, a WPF user control built on
' UC_Movimento_Prod_Serv_Cabecalho that handles either services or products, as chosen at
' construction. A code reaches the lookup in one of two ways: it is typed into Busca_ProdServ, or
' it is picked on the advanced search screen, whose Terminou_Pesquisa event feeds
' OnPesquisaTerminou, which writes the code back and calls Localiza_Produto. The _Localizando
' flag, shared by these methods, holds the lookup off while the search screen is open.
' Validar_Item checks each item against this header's settings before the controller's own checks,
' and Concluir_Adicionar records the item's price table on Controlador_Movimento and prepares the
' next blank line.
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

Public Class UC_Movimento_Prod_Serv_Cabecalho_OS : Inherits UC_Movimento_Prod_Serv_Cabecalho

#Region " Atributos "
    ''' <summary>
    ''' True only when built with Somente_Produto; it picks the product list in Encontrar_Linha, the
    ''' product title in the search screen, and makes Validar_ProdServ_Localizado refuse services.
    ''' </summary>
    Dim _Somente_Produto As Boolean = False
    ''' <summary>
    ''' Checked first in Validar_Item; when False, every item is refused with an exception naming
    ''' the current user.
    ''' </summary>
    Dim _Permite_Adicionar_Editar_Item As Boolean = False
    ''' <summary>
    ''' When True, Validar_Item asks Controlador_Itens.Tem_Estoque and throws if the item lacks
    ''' stock.
    ''' </summary>
    Dim _Validar_Estoque_Ao_Lancar_Item As Boolean = False

    Dim _Pin_Tecnico_1, _Pin_Tecnico_2 As Integer
    Dim _Ordem_Tabela_Preco_Padrao As Integer
    Dim _Mantem_Tecnico1 As Boolean
    Dim _Mantem_Tecnico2 As Boolean
    ''' <summary>
    ''' When False, Validar_Item refuses a service item whose unit price is zero or negative.
    ''' </summary>
    Dim _Permite_Preco_0_Servico As Boolean
    ''' <summary>
    ''' Supplied by the caller; Editar_Prod_Serv hands the line to be edited straight to it.
    ''' </summary>
    Dim _Acao_Edicao As Action(Of Movimento_Item)
#End Region


#Region " Construtores "
    ''' <summary>
    ''' The constructor turns this choice into two flags: a boolean passed to the base for
    ''' Somente_Servico and _Somente_Produto for Somente_Produto, so at most one of them is set.
    ''' </summary>
    Public Enum Somente_Tipo_Especifico

        Somente_Servico
        Somente_Produto

    End Enum

    Public Sub New(Controlador_Movimento As Classe_Saida_Tela_Ordem_Servico,
                   Controlador_Configuracoes_Prod_Serv_Cabecalho As Movimento_Prod_Serv_Cabecalho_Configuracoes,
                   Container_Raiz As Grid,
                   Container_Desabilitar As Grid,
                   Tipo_Especifico As Somente_Tipo_Especifico,
                   Ordem_Tabela_Preco_Padrao As Integer,
                   Mantem_Tecnico1 As Boolean,
                   Mantem_Tecnico2 As Boolean,
                   Permite_Adicionar_Editar_Item As Boolean,
                   Acao_Edicao As Action(Of Movimento_Item),
                   Permite_Preco_0_Servico As Boolean,
                   Validar_Estoque_Ao_Lancar_Item As Boolean)

        ' The base gets True only for Somente_Servico, and the remaining base arguments are fixed
        ' at 0 and False whatever this constructor receives.
        MyBase.New(Controlador_Movimento,
                   Controlador_Configuracoes_Prod_Serv_Cabecalho,
                   Container_Raiz,
                   Container_Desabilitar,
                   (Tipo_Especifico = Somente_Tipo_Especifico.Somente_Servico),
                   0,
                   False,
                   False,
                   False)


        _Ordem_Tabela_Preco_Padrao = Ordem_Tabela_Preco_Padrao
        _Mantem_Tecnico1 = Mantem_Tecnico1
        _Mantem_Tecnico2 = Mantem_Tecnico2
        _Permite_Preco_0_Servico = Permite_Preco_0_Servico
        _Permite_Adicionar_Editar_Item = Permite_Adicionar_Editar_Item
        _Validar_Estoque_Ao_Lancar_Item = Validar_Estoque_Ao_Lancar_Item
        _Somente_Produto = (Tipo_Especifico = Somente_Tipo_Especifico.Somente_Produto)

        _Acao_Edicao = Acao_Edicao

        ' The handler is Shared, so the controller's event holds no reference to this header
        ' instance.
        AddHandler Controlador_Movimento.Lote_Linha_Ocorreu_Erro, AddressOf HandleLoteLinhaErro

    End Sub

    Private Shared Sub HandleLoteLinhaErro(Ex As Exception)
        Call New UiCallback(AddressOf DoNothing).Invoke()
    End Sub

    Private Shared Sub DoNothing()

    End Sub

    ''' <summary>
    ''' Search filter for service mode: after the base reset it turns off every product type, leaves
    ''' only Tipo_Servico on and shows 3 records per page.
    ''' </summary>
    Private Class Classe_ProdServ_Filtros_OS_Servicos : Inherits Classe_ProdServ_Filtros

        Public Sub New()
            MyBase.New(True)
        End Sub

        Public Overrides Sub Limpar_Propriedades()
            MyBase.Limpar_Propriedades()
            Tipo_Serie = False
            Tipo_Normal = False
            Tipo_Lote = False
            Tipo_Grade = False
            Tipo_Edicao = False
            Tipo_Servico = True
            Registros_Pagina = 3
        End Sub

    End Class

    ''' <summary>
    ''' Search filter for product mode, the mirror of the service filter: every product type is on,
    ''' services are off, and 3 records are shown per page.
    ''' </summary>
    Private Class Classe_ProdServ_Filtros_OS_Produtos : Inherits Classe_ProdServ_Filtros

        Public Sub New()
            MyBase.New(True)
        End Sub

        Public Overrides Sub Limpar_Propriedades()
            MyBase.Limpar_Propriedades()
            Tipo_Serie = True
            Tipo_Normal = True
            Tipo_Lote = True
            Tipo_Grade = True
            Tipo_Edicao = True
            Tipo_Servico = False
            Registros_Pagina = 3
        End Sub

    End Class

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Retypes the base controller as the service order screen class; the cast holds because the
    ''' constructor only accepts a Classe_Saida_Tela_Ordem_Servico and passes it to the base.
    ''' </summary>
    Public ReadOnly Property Controlador_Movimento() As Classe_Saida_Tela_Ordem_Servico
        Get
            Return CType(MyBase.Controlador_Movimento, Classe_Saida_Tela_Ordem_Servico)
        End Get
    End Property

#End Region

#Region " Eventos - Sub e Functions "

    ''' <summary>
    ''' Each change of quantity copies the controller's Habilita_Desconto into the discount
    ''' permission; this is skipped while the controller is Nothing.
    ''' </summary>
    Private Sub Qtde_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Qtde.TextChanged
        If Controlador_Movimento IsNot Nothing Then
            Controlador_Configuracoes_Prod_Serv_Cabecalho.Permite_Alterar_Desconto = Controlador_Movimento.Habilita_Desconto
        End If
    End Sub

    Private Sub Preco_Un_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Preco_Un.TextChanged
        If Controlador_Movimento IsNot Nothing Then
            Controlador_Configuracoes_Prod_Serv_Cabecalho.Permite_Alterar_Desconto = Controlador_Movimento.Habilita_Desconto
        End If
    End Sub

    ''' <summary>
    ''' Attached to the search screen in Exibir_Tela_Busca_ProdServ. _Localizando is cleared first
    ''' so that the Localiza_Produto call below is not skipped by its guard. A cancelled search or
    ''' an empty selection leaves the header as it was.
    ''' </summary>
    Private Sub OnPesquisaTerminou(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv)
        _Localizando = False
        _Localizando = False

        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then
                Return
            End If

            ' In service mode a non-service pick shows a dialog and sets the error message, but
            ' unlike Validar_ProdServ_Localizado it leaves the typed text in place.
            If _Permite_Servico AndAlso Entidade_Selecionada.Linha_Banco_Dados.Tipo <> Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then
                Dim Mensagem As String = "O código informado não é de um serviço. Favor corrigir."
                Exibir_Dialogo("Atenção", Mensagem, Busca_ProdServ, False, Nothing, False)
                Busca_ProdServ.Mensagem_Erro = Mensagem
                Return
            End If

            ' Localiza_Produto reads Busca_ProdServ.Text, so the chosen code must be written there
            ' before the call.
            Busca_ProdServ.Text = Entidade_Selecionada.Linha_Banco_Dados.Codigo
            Localiza_Produto()
            Qtde.Focus()
            Controlador_Configuracoes_Prod_Serv_Cabecalho.Permite_Alterar_Desconto = Controlador_Movimento.Habilita_Desconto
            Busca_ProdServ.Focus()

            Busca_ProdServ.Text = Entidade_Selecionada.Linha_Banco_Dados.Codigo
            Qtde.Focus()
            Busca_ProdServ.Focus()

            If Not String.IsNullOrEmpty(Busca_ProdServ.Mensagem_Erro) Then
                Busca_ProdServ.Focus()
            End If
        End If
    End Sub

#End Region

#Region " Sub e Functions "

    Protected Overrides Function Encontrar_Linha(ByVal Numero As Integer) As S9_Classes.Movimento_Item
        Dim Itens As IEnumerable(Of S9_Classes.Movimento_Item_Saida)
        If _Somente_Produto Then
            Itens = Controlador_Movimento.Controlador_Itens.Lista_Produtos
        Else
            Itens = Controlador_Movimento.Controlador_Itens.Lista_Servicos
        End If

        Return Itens.OrderBy(Function(I) I.Linha_Banco_Dados.Numero_Linha).ElementAtOrDefault(Numero - 1)
    End Function

    Protected Overrides Sub Editar_Prod_Serv(ByVal Linha As S9_Classes.Movimento_Item)
        _Acao_Edicao.Invoke(Linha)
    End Sub

    Public Overrides Function Localiza_Produto() As Boolean
        ' An empty code typed, or a search already running, clears both messages and skips
        ' the base lookup.
        If String.IsNullOrEmpty(Busca_ProdServ.Text) OrElse _Localizando Then
            Busca_ProdServ.Mensagem_Atencao = ""
            Busca_ProdServ.Mensagem_Erro = ""
            Return False
        End If

        Return MyBase.Localiza_Produto()
    End Function

    ''' <summary>
    ''' A new screen is built on every call, so each opening starts with its own controller and
    ''' filter objects.
    ''' </summary>
    Protected Overrides Function Instanciar_Tela_Busca_ProdServ() As Tela_Busca_ProdServ_Avancada
        Return New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Movimento,
                                                True,
                                                "Estilo_Borda_Externa_Movimento",
                                                "Estilo_Expander_Busca_Movimento",
                                                "UC_Movimento_Prod_Serv_Cabecalho_OS",
                                                True,
                                                New UC_Texto_Adicional_Busca_Avancada_2,
                                                False)
    End Function

    ''' <summary>
    ''' Opens the search screen for this header's kind. The steps are: build the screen, choose the
    ''' filter class, reset it, pick the starting code and page, set the title and type, lock the
    ''' type selector, then open it.
    ''' </summary>
    Public Overrides Sub Exibir_Tela_Busca_ProdServ()
        Dim Tela_Busca = Instanciar_Tela_Busca_ProdServ()

        If _Permite_Servico Then
            Tela_Busca.Controlador.Controlador_Filtro = New Classe_ProdServ_Filtros_OS_Servicos
        Else
            Tela_Busca.Controlador.Controlador_Filtro = New Classe_ProdServ_Filtros_OS_Produtos
        End If
        ' This reset is what applies the filter subclass's type flags and page size of 3;
        ' assigning the filter alone does not run them.
        Tela_Busca.Controlador.Controlador_Filtro.Limpar_Propriedades()
        Dim Codigo As String = ""


        Configura_Filtro_Prod_Serv(Tela_Busca)

        Dim Pagina As Integer

        ' With the search-keeping setting on, the screen reopens on the stored code and page.
        ' Otherwise it opens on the typed text at page 0, and that text becomes _Ultima_Busca. For
        ' example, with "123" typed and the setting off, the screen opens on "123" at page 0, and
        ' a later opening with the setting on starts again from "123".
        If Tela_Busca.Controlador.Controlador_Configuracoes_Busca_Avancada.MANTEM_BUSCA_CONSULTA_PRODUTO Then
            Codigo = _Ultima_Busca
            Pagina = _Ultima_Pagina
        Else
            Codigo = Busca_ProdServ.Text
            Pagina = 0
            _Ultima_Busca = Codigo
        End If

        If _Somente_Produto Then
            Tela_Busca.Label_Titulo.Text = "Produtos - Consulta 2"
            Tela_Busca.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Prod_Serv = Ler_Codigo(Classe_ProdServ_Filtros_Avancados.Tipo_Item.Produto)
        Else
            Tela_Busca.Label_Titulo.Text = "Serviços - Consulta 2"
            Tela_Busca.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Prod_Serv = Ler_Codigo(Classe_ProdServ_Filtros_Avancados.Tipo_Item.Servico)
        End If
        ' The type selector is disabled so the user cannot change the product or service type set
        ' just above. The cast requires the screen's filter control to be the Consulta 2 filter.
        CType(Tela_Busca.UserControl_Filtro, UC_ProdServ_Busca_Avancada_Filtro_Consulta_2).Tipo_Item.IsEnabled = False

        ' Set before opening so that Localiza_Produto skips lookups while the screen is up;
        ' OnPesquisaTerminou clears it again.
        _Localizando = True
        Tela_Busca.Abrir_Selecao(CType(Container_Raiz, Grid), CType(Container_Desabilitar, Grid), Me, Codigo, New Thickness(10, 20, 10, 20), Nothing, False, True, True, Pagina)
        AddHandler Tela_Busca.Terminou_Pesquisa, AddressOf OnPesquisaTerminou

    End Sub

    Protected Overrides Function Cancelar_KeyDown_Busca_ProdServ() As Boolean
        Return False
    End Function

    Protected Overrides Sub Configura_Filtro_Prod_Serv(Tela_Busca As Tela_Busca_ProdServ_Avancada)

    End Sub

    ''' <summary>
    ''' Focus returns to the given control or, when none is given, to Button_Adicionar_Item.
    ''' </summary>
    Protected Overrides Function Cria_Detalhe_Lote(Optional Retorno_Foco As Control = Nothing) As ProdServLoteDetail
        Return New UC_Detalhe_Prod_Serv_Lote_Ordem_Servico(If(Retorno_Foco, Me.Button_Adicionar_Item))
    End Function

    Protected Overrides Function Cria_Detalhe_Serie(Movimento_Item As S9_Classes.Movimento_Item, Optional Retorno_Foco As Control = Nothing) As UC_Detalhe_Prod_Serv_Serie
        Return New UC_Detalhe_Prod_Serv_Serie_Saida(Movimento_Item, If(Retorno_Foco, Me.Button_Adicionar_Item), True, False)
    End Function

    Protected Overrides Sub Exibir_Texto_Saida(ByVal Mensagem As String)

    End Sub

    ''' <summary>
    ''' Leaves all three ByRef values as the caller passed them.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Comissionado(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)

    End Sub

    ''' <summary>
    ''' The result is always the current line's Ordem_Tabela_Preco; for example, Ordem 1 with the
    ''' line holding 3 comes back as 3.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Tabela_Preco(ByRef Ordem As Integer)
        If Ordem <> Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco Then
            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco
        End If
    End Sub

    ''' <summary>
    ''' All three values are replaced only when the order differs from the line's Ordem_Vendedor and
    ''' Detalhe_Vendedor1 has a value to save. For example, Ordem 2 against a line with order 5 and
    ''' a saved vendor gives back 5 with that vendor's key and name. If the orders are equal, or
    ''' nothing is saved, the caller's values stay as they are.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Vendedor1(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)
        If Ordem <> Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor AndAlso
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar IsNot Nothing Then

            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor
            Codigo = Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave
            Nome = Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe
        End If
    End Sub

    ''' <summary>
    ''' Same rule as Retorna_Dados_Vendedor1, using Ordem_Vendedor2 and Detalhe_Vendedor2.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Vendedor2(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)
        If Ordem <> Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor2 AndAlso
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar IsNot Nothing Then

            Ordem = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor2
            Codigo = Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave
            Nome = Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe
        End If
    End Sub

    ''' <summary>
    ''' The two checks are independent. Service mode refuses anything that is not a service, and
    ''' product mode refuses services. A refusal shows a dialog, clears the typed code, sets the
    ''' error message and returns False. With neither flag set, every item passes.
    ''' </summary>
    Public Overrides Function Validar_ProdServ_Localizado(Item As Funcoes_Util_Dados.Retorno_Encontra_Produto) As Boolean
        If _Permite_Servico Then
            If Item.Tipo <> Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then

                Dim Mensagem As String = "O código informado não é de um serviço. Favor corrigir."
                Exibir_Dialogo("Atenção", Mensagem, Busca_ProdServ, False, Nothing, False)
                Busca_ProdServ.Text = ""
                Busca_ProdServ.Mensagem_Erro = Mensagem

                Return False
            End If
        End If

        If _Somente_Produto Then
            If Item.Tipo = Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then
                Dim Mensagem As String = "Não é possível lançar serviços para Ordens de Serviço."
                Exibir_Dialogo("Atenção", Mensagem, Busca_ProdServ, False, Nothing, False)
                Busca_ProdServ.Text = ""
                Busca_ProdServ.Mensagem_Erro = Mensagem

                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' The checks run in a fixed order: permission, service price, stock, then the controller's own
    ''' validation. The first failure throws, so the later checks do not run. The permission message
    ''' ends with "serviços" in service mode, "produtos" in product mode, and "itens" otherwise.
    ''' </summary>
    Public Overrides Sub Validar_Item(Item As Movimento_Item)
        If Not _Permite_Adicionar_Editar_Item Then
            Throw New System.Exception("O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido &
                                       "' não tem permissão para adicionar " &
                                       If(_Permite_Servico, "serviços", If(_Somente_Produto, "produtos", "itens")) & ".")
        End If


        ' Only service-type items are price-checked here. A price of 0.00 or below with
        ' _Permite_Preco_0_Servico off throws Campo_Obrigatorio_Branco for "Preço Unitário".
        If Item.Linha_Banco_Dados.Tipo = Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) AndAlso
                       Not _Permite_Preco_0_Servico AndAlso
                       Item.Linha_Banco_Dados.Preco_Unitario <= 0 Then

            Throw New Campo_Obrigatorio_Branco("Preço Unitário")
        End If


        '28/02/2013 - validar estoque
        If _Validar_Estoque_Ao_Lancar_Item AndAlso Not Controlador_Movimento.Controlador_Itens.Tem_Estoque(Item) Then
            Throw New System.Exception("O produto selecionado não possui estoque suficiente.")
        End If

        ' Reached only after every check at the header level has passed.
        Controlador_Movimento.Validar_Item(Item)
    End Sub

    ''' <summary>
    ''' Task.Run only hands the work to Dispatcher.Invoke, which runs it on the UI thread and blocks
    ''' until it finishes, so the awaited task completes once the new line has been set up. The
    ''' initial -1 is always overwritten before it is used.
    ''' </summary>
    Protected Overrides Async Function Concluir_Adicionar(Adicionou_Na_Lista As Boolean, Linha_Edicao As Movimento_Item) As Task
        Dim Ordem_Tabela_Preco As Integer = -1

        Await Task.Run(Sub()

                           Dispatcher.Invoke(Sub()

                                      ' The price table and type are read from the item just
                                      ' added (Linha_Edicao), not from the blank new line.
                                      Controlador_Movimento.Controlador_Itens.Nova_Linha()


                                      Ordem_Tabela_Preco = Linha_Edicao.Linha_Banco_Dados.Ordem_Tabela_Preco


                                      ' The added item's type decides whether its price table
                                      ' order becomes the service default or the product
                                      ' default.
                                      If Linha_Edicao.Linha_Banco_Dados.Tipo = Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then
                                          Controlador_Movimento.Ordem_Tabela_Preco_Servico = Ordem_Tabela_Preco
                                      Else
                                          Controlador_Movimento.Ordem_Tabela_Preco_Produto = Ordem_Tabela_Preco
                                      End If
                                      ' The next line takes the order's price table of this header's kind, as the first one did (an
                                      ' order's movement keeps none, so the line just made has none).
                                      Ordem_Tabela_Preco = If(_Somente_Produto, Controlador_Movimento.Ordem_Tabela_Preco_Produto, Controlador_Movimento.Ordem_Tabela_Preco_Servico)


                                      ' For example, adding a service priced on table 2 sets
                                      ' Ordem_Tabela_Preco_Servico to 2, and a service header then
                                      ' starts the next line on table 2. A product header instead
                                      ' uses Ordem_Tabela_Preco_Produto, which this addition left
                                      ' unchanged.
                                      Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Ordem_Tabela_Preco)

                                  End Sub
                                 )
                       End Sub)
    End Function

    Protected Overrides Sub Exibir_Digita_Grade()

    End Sub

    Public Overrides Sub Mostrar_Series(Item_Atual As S9_Classes.Movimento_Item, Somente_Leitura As Boolean, Optional Objeto_Foco As FrameworkElement = Nothing)

    End Sub

    Public Overrides Sub Mostrar_Lotes(Item_Atual As S9_Classes.Movimento_Item, Somente_Leitura As Boolean, Optional Objeto_Foco As FrameworkElement = Nothing)

    End Sub

#End Region

End Class
