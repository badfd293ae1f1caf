' Filter control for a report screen that holds no data itself: it finds its parent screen through
' the visual tree and works through that screen's controller. Clicking the Busca_Filial lens opens
' the controller's filial selection, while the Busca_Produto lens builds a simple product search
' with its own filter, opens it, and subscribes to its end. When that search ends without cancel,
' the picked entity's Codigo, Nome and Ordem are written into the controller's product detail with
' its searches switched off during the writes.
Imports System.Windows.Controls
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Classes
Imports System.Windows
Imports S9_Ambiente.Ambiente

Public Class UC_Tela_Rel_Movimventacao_Por_Operacao_Geral
    Private _Tela_Pai As Tela_Rel_Movimentacao_Por_Operacao
    Public Property Tela_Pai() As Tela_Rel_Movimentacao_Por_Operacao
        Get
            ' Looked up on first read and cached; while the field is still Nothing, every read
            ' repeats the lookup, so it only succeeds once the control sits under a
            ' Tela_Rel_Movimentacao_Por_Operacao.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Movimentacao_Por_Operacao)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Rel_Movimentacao_Por_Operacao)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub Text_Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Busca_Filial.Clicou_Lupa
        ' Opened against the parent's Tela_Raiz and Tela_Em_Si, with the current Busca_Filial text
        ' passed along.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Busca_Produto, , Busca_Filial.Text, , , Nothing, "", , Nothing, New Thickness(200, 70, 200, 70), Busca_Filial)
    End Sub
    Private Sub Busca_Produto_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Busca_Produto.Clicou_Lupa

        Dim Tela_Busca_Produto_Servico = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca",
                        New String() {"Busca_Simples_ProdServ"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_ProdServ_Busca_Filtro, , , False, False, New UC_ProdServ_Filtro_Texto_Adicional, , "Últimos Acessados", , , , , Sistema.Instancia.Versao_ACP_Rodando, New Classe_ProdServ(True), , , vbNullString)

        ' A new filter replaces the one the search was built with, so the flags below are set on
        ' this object.
        Tela_Busca_Produto_Servico.Controlador.Controlador_Filtro = New Classe_ProdServ_Filtros(False)

        With Tela_Busca_Produto_Servico.Controlador.Controlador_Filtro

            ' Cleared first, so no earlier filter value carries over before the six type flags are
            ' switched on.
            .Limpar_Propriedades()
            .Tipo_Grade = True
            .Tipo_Normal = True
            .Tipo_Edicao = True
            .Tipo_Lote = True
            .Tipo_Servico = True
            .Tipo_Serie = True

        End With

        Tela_Busca_Produto_Servico.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, DatePicker_Data_Inicial, Busca_Produto.Text, New Thickness(30, 25, 30, 25), Busca_Produto, False, True, True, True, True)
        ' The chosen product arrives through Terminou_Pesquisa rather than from Abrir_Selecao.
        AddHandler Tela_Busca_Produto_Servico.Terminou_Pesquisa, AddressOf Terminou_Pesquisa_Produto

    End Sub
    Private Sub Terminou_Pesquisa_Produto(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Prod_Serv_Busca)
        ' A cancelled search leaves the controller's product values unchanged.
        If Cancelado Then Exit Sub

        ' Searches are switched off before the three values are written and back on after; keep both
        ' settings if these lines are reordered.
        Tela_Pai.Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = True
        ' CType throws InvalidCastException unless the selected entity is a Prod_Serv at run time.
        Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Chave = CType(Entidade_Selecionada, Prod_Serv).Codigo
        Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Detalhe = CType(Entidade_Selecionada, Prod_Serv).Nome
        Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Salvar = CType(Entidade_Selecionada, Prod_Serv).Ordem
        Tela_Pai.Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = False

    End Sub
End Class
