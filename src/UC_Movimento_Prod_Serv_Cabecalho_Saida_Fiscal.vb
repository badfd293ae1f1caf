' Fiscal sales product header that opens an advanced product search set up for tax lookup and lets
' the total price drive the quantity of weighed items. Exibir_Tela_Busca_ProdServ builds the
' search window once, reuses it, and gets the result back through Pesquisa_Finalizada.
' Pesquisa_Finalizada restores focus and records the last search text and page, so a later opening
' can resume there. _Localizando stays True from opening the search until Pesquisa_Finalizada
' runs. Verifica_Conexao_Base_Dados moves the controllers to the offline database when the main
' connection fails.
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports GrapeCity.ActiveReports
Imports S9_Ambiente
Imports System.Windows
Imports System.Windows.Controls

Public Class UC_Movimento_Prod_Serv_Cabecalho_Saida_Fiscal
    Inherits S9_Telas.UC_Movimento_Prod_Serv_Cabecalho_Saida

    ''' <summary>
    ''' Created on the first search and kept afterwards, so its event handler is attached only once.
    ''' </summary>
    Private _Tela_Busca As Tela_Busca_ProdServ_Avancada

#Region "Eventos"

    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Saida,
                   ByVal Controlador_Configuracoes_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes,
                   ByVal Container_Raiz As Grid,
                   ByVal Container_Desabilitar As Grid)

        MyBase.New(Tela_Pai, Controlador_Configuracoes_Prod_Serv_Cabecalho, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True)

    End Sub

    ''' <summary>
    ''' Always returns True for this header and for the ECF subclass.
    ''' </summary>
    Protected Overrides Function Nao_Pode_Executar_Ctrl_A_Fiscal() As Boolean
        Return True
    End Function

    Public Overrides Sub Exibir_Tela_Busca_ProdServ()

        _Localizando = True

        Dim Texto_Busca As String
        Dim Pagina_Busca As Integer

        ' AddHandler sits inside this block so later openings do not subscribe Pesquisa_Finalizada
        ' a second time.
        If _Tela_Busca Is Nothing Then
            _Tela_Busca = New Tela_Busca_ProdServ_Avancada(
                S9_Classes.Tipo_Busca_Avancada_Prod_Serv.VENDAS,
                True,
                "Estilo_Borda_Externa_Movimento",
                "Estilo_Expander_Busca_Movimento",
                "Busca_ProdServ_Saida_Fiscal",
                True,
                New UC_Texto_Adicional_Busca_Avancada_2,
                False,
                {"ProdServ_Consulta_1_Simples", "ProdServ_Consulta_1_Media", "ProdServ_Consulta_1_Completa2"},
                {"ProdServ_Consulta_Simples_Fiscal"})
            AddHandler _Tela_Busca.Terminou_Pesquisa, AddressOf Pesquisa_Finalizada

        End If

        Texto_Busca = ""

        ' The filter and the hidden buttons are reapplied on every opening, because the window is
        ' reused and the current operation or customer may have changed.
        Configura_Filtro_Prod_Serv(_Tela_Busca)
        DirectCast(_Tela_Busca.UC_Botoes_Adicionais, UC_ProdServ_Busca_Avancada_Botoes_Adicionais).Observacoes.Visibility = Windows.Visibility.Collapsed
        DirectCast(_Tela_Busca.UC_Botoes_Adicionais, UC_ProdServ_Busca_Avancada_Botoes_Adicionais).Encomenda.Visibility = Windows.Visibility.Collapsed

        ' With the keep-search setting on, the text and page saved by Pesquisa_Finalizada are
        ' restored. Otherwise the typed text starts at page 0 and becomes the new _Ultima_Busca,
        ' even if that search is later cancelled.
        If _Tela_Busca.Controlador.Controlador_Configuracoes_Busca_Avancada.MANTEM_BUSCA_CONSULTA_PRODUTO = True Then
            Texto_Busca = _Ultima_Busca
            Pagina_Busca = _Ultima_Pagina
        Else
            Texto_Busca = Busca_ProdServ.Text
            Pagina_Busca = 0
            _Ultima_Busca = Texto_Busca
        End If
        ' Both price column titles show the name of the current price table.
        _Tela_Busca.Controlador.Controlador_Configuracoes_Busca_Avancada.PRECO1_TITULO = Controlador_Movimento.Nome_Tabela_Preco
        _Tela_Busca.Controlador.Controlador_Configuracoes_Busca_Avancada.PRECO_DESTAQUE_TITULO = Controlador_Movimento.Nome_Tabela_Preco

        _Tela_Busca.Abrir_Selecao(Container_Raiz,
                                  Container_Desabilitar,
                                  Me,
                                  Texto_Busca,
                                  New Thickness(75, 100, 75, 100),
                                  Nothing,
                                  False,
                                  True,
                                  True,
                                  Pagina_Busca)
    End Sub

    Protected Overrides Sub Configura_Filtro_Prod_Serv(ByVal Tela_Busca As Tela_Busca_ProdServ_Avancada)
        MyBase.Configura_Filtro_Prod_Serv(Tela_Busca)
        ' After the base filter, tax class lookup is switched on and the operation order and
        ' customer state are taken from the controllers' current rows. Those rows must therefore
        ' be loaded before a search opens.
        Tela_Busca.Controlador.Configuracao_Busca.Buscar_Classe_Imposto = True
        Tela_Busca.Controlador.Configuracao_Busca.Ordem_Operacao = Controlador_Movimento.Controlador_Operacoes.Linha.Ordem
        Tela_Busca.Controlador.Configuracao_Busca.Estado_Cliente = Controlador_Movimento.Controlador_Cli_For.Linha.Estado
    End Sub

    Protected Overrides Sub Verifica_Conexao_Base_Dados()
        ' Acts only while online. If the main connection is unreachable and an offline connection
        ' string exists, the global offline flag is set and the controllers are switched to it.
        ' Nothing here ever switches back.
        If Not Ambiente.Sistema.Instancia.Utilizando_Base_Offline Then
            If Not Controlador_Movimento.Existe_Conexao(Ambiente.Banco_Dados.Conexao_Shop9) AndAlso Not String.IsNullOrEmpty(Ambiente.Banco_Dados.Conexao_Shop9_Offline) Then
                Ambiente.Sistema.Instancia.Utilizando_Base_Offline = True
                Controlador_Movimento.Trocar_Conexao_Controladores(Ambiente.Banco_Dados.Conexao_Shop9_Offline)
            End If
        End If
    End Sub

    Public Overrides Function Localiza_Produto() As Boolean
        Dim Retorno_Localiza_Produto As Boolean

        Retorno_Localiza_Produto = MyBase.Localiza_Produto()

        ' The total price is editable only when a product was found and it is sold by weight. Any
        ' failed lookup disables it.
        If Retorno_Localiza_Produto Then
            If Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv.Linha.Vendido_Por_Peso Then
                Preco_Total.IsEnabled = True
            Else
                Preco_Total.IsEnabled = False
            End If
        Else
            Preco_Total.IsEnabled = False
        End If

        Return Retorno_Localiza_Produto
    End Function

    Private Sub Preco_Total_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Preco_Total.LostFocus
        Dim Preco_Total_Novo As Decimal
        ' A zero total on a weighed item is ignored, so the quantity keeps its previous value.
        If Preco_Total.Valor = 0 AndAlso Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv.Linha.Vendido_Por_Peso Then
            Exit Sub
        End If

        Preco_Total_Novo = Preco_Total.Valor

        ' Editing the total changes the quantity rather than the price. The new quantity is
        ' derived from the unit price and the typed total, without discount.
        Controlador_Movimento.Controlador_Itens.Linha.Quantidade_Itens = Controlador_Movimento.Controlador_Itens.Linha.Calcula_Quantidade_Usando_Preco_Total_Sem_Desconto(Controlador_Movimento.Controlador_Itens.Linha.Preco_Unitario,
                                                                                                                                                                        Preco_Total_Novo)


    End Sub

    Private Sub Pesquisa_Finalizada(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classes.Linha_Pesquisa_Avancada_Prod_Serv)
        ' Runs on cancel too, clearing _Localizando and refocusing the search box. Only a
        ' selection fills in the code, saves the window's text and current page for the next
        ' opening, and moves focus to Qtde.
        _Localizando = False
        Busca_ProdServ.Focus()
        If Cancelado Then
            Exit Sub
        End If
        Busca_ProdServ.Text = Entidade_Selecionada.Linha_Banco_Dados.Codigo
        _Ultima_Busca = _Tela_Busca.Buscar.Text
        _Ultima_Pagina = _Tela_Busca.Controlador.Pagina_Atual
        Qtde.Focus()
    End Sub


#End Region


End Class
