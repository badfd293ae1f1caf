' Fiscal version of the market-layout product header. It opens an advanced product search, writes
' the chosen code back into the search box and, for items sold by weight, lets a typed total price
' set the quantity. Exibir_Tela_Busca_ProdServ builds the search screen once, sets its filters
' through Configura_Filtro_Prod_Serv, and then restores or resets the previous search text and
' page. Localiza_Produto decides whether the total price field is editable, and its LostFocus
' handler turns the entered total into a quantity. The connection check switches to the offline
' database when the main one cannot be reached.
Imports System.ComponentModel
Imports System.Windows
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRio_Classe_Dados

Public Class UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv_Fiscal
    Inherits UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv

    Public Sub New(ByVal Tela_Pai As ITela_Movimento, ByVal Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida, ByVal Controlador_Configuracoes_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes, Optional ByVal Cancelar_Tecla_Edicao_Rapida As Boolean = False)
        MyBase.New(Tela_Pai, Controlador_Movimento, Controlador_Configuracoes_Prod_Serv_Cabecalho, Cancelar_Tecla_Edicao_Rapida)
    End Sub

    ''' <summary>
    ''' Exposes the same controller that the base holds, typed as the special fiscal controller so
    ''' fiscal members can be reached.
    ''' </summary>
    Public ReadOnly Property Controlador_Movimento_Tela_Saida_Especial() As Classe_Movimento_Saida_Tela_Saida_Especial_Fiscal
        Get
            Return Controlador_Movimento
        End Get
    End Property

    Protected Overrides Function Nao_Pode_Executar_Ctrl_A_Fiscal() As Boolean
        Return True
    End Function

    Public Overrides Sub Exibir_Tela_Busca_ProdServ()
        _Localizando = True

        ' A Static local in an instance method lives per control instance, so the search screen is
        ' built once and reused on every call. Because of this, its handler is attached only once
        ' and does not fire several times for one selection.
        Static hci As Tela_Busca_ProdServ_Avancada

        If hci Is Nothing Then
            hci = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Prod_Serv_ME, True, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", "UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv_Fiscal", True, Nothing, False, {"ProdServ_Consulta_1_Simples", "ProdServ_Consulta_1_Media", "ProdServ_Consulta_1_Completa2"}, {"ProdServ_Consulta_Simples_Fiscal"})
            ' On close, the handler clears _Localizando and refocuses the search box. If the
            ' search was cancelled it stops there. Otherwise it stores the selected code,
            ' remembers the search text and page for MANTEM_BUSCA_CONSULTA_PRODUTO, and moves on
            ' to Qtde.
            AddHandler hci.Terminou_Pesquisa, Sub(Cancelado, Entidade_Selecionada)
                                                  _Localizando = False
                                                  Busca_ProdServ.Focus()

                                                  If Cancelado Then
                                                      Exit Sub
                                                  End If

                                                  Busca_ProdServ.Text = Entidade_Selecionada.Linha_Banco_Dados.Codigo
                                                  _Ultima_Busca = hci.Buscar.Text
                                                  _Ultima_Pagina = hci.Controlador.Pagina_Atual

                                                  Qtde.Focus()
                                              End Sub
        End If

        Dim Ultima_Busca As String = ""
        Dim Ultima_Pagina As Integer

        ' Filters are applied again on every opening, because the operation and customer they read
        ' can change between searches.
        Configura_Filtro_Prod_Serv(hci)

        DirectCast(hci.UC_Botoes_Adicionais, UC_ProdServ_Busca_Avancada_Botoes_Adicionais).Detalhe_Estoque.Visibility = Windows.Visibility.Collapsed
        DirectCast(hci.UC_Botoes_Adicionais, UC_ProdServ_Busca_Avancada_Botoes_Adicionais).Consulta_Detalhada.Visibility = Windows.Visibility.Collapsed
        DirectCast(hci.UC_Botoes_Adicionais, UC_ProdServ_Busca_Avancada_Botoes_Adicionais).Observacoes.Visibility = Windows.Visibility.Collapsed
        DirectCast(hci.UC_Botoes_Adicionais, UC_ProdServ_Busca_Avancada_Botoes_Adicionais).Encomenda.Visibility = Windows.Visibility.Collapsed

        ' With the keep-search setting on, the screen reopens on the last remembered text and
        ' page. Otherwise it starts from whatever Busca_ProdServ holds, on page 0, and that text
        ' becomes the remembered search. For example, typing "123" opens the search on "123", page
        ' 0.
        If hci.Controlador.Controlador_Configuracoes_Busca_Avancada.MANTEM_BUSCA_CONSULTA_PRODUTO Then
            Ultima_Busca = _Ultima_Busca
            Ultima_Pagina = _Ultima_Pagina
        Else
            Ultima_Busca = Busca_ProdServ.Text
            Ultima_Pagina = 0
            _Ultima_Busca = Ultima_Busca
        End If

        ' Both price column titles show the name of the movement's current price table.
        hci.Controlador.Controlador_Configuracoes_Busca_Avancada.PRECO1_TITULO = Controlador_Movimento.Nome_Tabela_Preco
        hci.Controlador.Controlador_Configuracoes_Busca_Avancada.PRECO_DESTAQUE_TITULO = Controlador_Movimento.Nome_Tabela_Preco

        hci.Abrir_Selecao(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, Me, Ultima_Busca, New Thickness(75, 100, 75, 100), Nothing, False, True, True, Ultima_Pagina)
    End Sub

    ''' <summary>
    ''' Adds the tax class lookup, the current operation's Ordem and the customer's state to the
    ''' base filter. These read the operation and customer rows, so those rows must already be
    ''' loaded.
    ''' </summary>
    Protected Overrides Sub Configura_Filtro_Prod_Serv(ByVal Tela_Busca As Tela_Busca_ProdServ_Avancada)
        MyBase.Configura_Filtro_Prod_Serv(Tela_Busca)

        Tela_Busca.Controlador.Configuracao_Busca.Buscar_Classe_Imposto = True
        Tela_Busca.Controlador.Configuracao_Busca.Ordem_Operacao = Controlador_Movimento.Controlador_Operacoes.Linha.Ordem
        Tela_Busca.Controlador.Configuracao_Busca.Estado_Cliente = Controlador_Movimento.Controlador_Cli_For.Linha.Estado
    End Sub

    ''' <summary>
    ''' Switches only when not already offline, the main connection fails, and an offline connection
    ''' string is configured. The flag is set first, so later checks skip the switch.
    ''' </summary>
    Protected Overrides Sub Verifica_Conexao_Base_Dados()
        If Not Ambiente.Sistema.Instancia.Utilizando_Base_Offline AndAlso Not Controlador_Movimento.Existe_Conexao(Ambiente.Banco_Dados.Conexao_Shop9) AndAlso Not String.IsNullOrEmpty(Ambiente.Banco_Dados.Conexao_Shop9_Offline) Then
            Ambiente.Sistema.Instancia.Utilizando_Base_Offline = True
            Controlador_Movimento.Trocar_Conexao_Controladores(Ambiente.Banco_Dados.Conexao_Shop9_Offline)
        End If
    End Sub

    ''' <summary>
    ''' Preco_Total can be edited only when a product was found and it is sold by weight. In every
    ''' other case it is disabled.
    ''' </summary>
    Public Overrides Function Localiza_Produto() As Boolean
        Dim Encontrou_Produto As Boolean = MyBase.Localiza_Produto()

        If Encontrou_Produto Then
            If Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv.Linha.Vendido_Por_Peso Then
                Preco_Total.IsEnabled = True
            Else
                Preco_Total.IsEnabled = False
            End If
        Else
            Preco_Total.IsEnabled = False
        End If

        Return Encontrou_Produto
    End Function

    ''' <summary>
    ''' Leaving the field with zero on a weight-sold item returns early, so an empty total does not
    ''' recompute the quantity. Otherwise the quantity is derived from the current unit price and
    ''' the typed total.
    ''' </summary>
    Private Sub Preco_Total_LostFocus(sender As Object, e As RoutedEventArgs) Handles Preco_Total.LostFocus
        If Preco_Total.Valor = Decimal.Zero AndAlso Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv.Linha.Vendido_Por_Peso Then
            Exit Sub
        End If

        Dim Preco_Informado As Decimal = Preco_Total.Valor

        Controlador_Movimento.Controlador_Itens.Linha.Quantidade_Itens = Controlador_Movimento.Controlador_Itens.Linha.Calcula_Quantidade_Usando_Preco_Total_Sem_Desconto(Controlador_Movimento.Controlador_Itens.Linha.Preco_Unitario, Preco_Informado)
    End Sub
End Class
