' Drives the general catalog report panel. It toggles the barcode options from the report type,
' opens an advanced product search, and shows a barcode help popup. State is shared through the
' owning report screen's controller: the report type is read from it, and the chosen product's
' code, name and order are written into its product detail. Every handler reaches that controller
' through Tela_Pai. So the control must either have Tela_Pai assigned or sit inside a
' Tela_Rel_Prod_Serv_Catalogo in the visual tree when the handlers fire.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Utilitarios_Dados

Public Class UC_Rel_Prod_Serv_Catalogo_Produtos_Geral

    Private _Tela_Pai As Tela_Rel_Prod_Serv_Catalogo

    Public Property Tela_Pai() As Tela_Rel_Prod_Serv_Catalogo
        Get
            ' On first read, the owning screen is found by searching this control's visual
            ' ancestors and then cached. A value assigned through the setter skips the search.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Prod_Serv_Catalogo)(Me)
            End If
            Return _Tela_Pai
        End Get
        Set(ByVal Valor As Tela_Rel_Prod_Serv_Catalogo)
            _Tela_Pai = Valor
        End Set
    End Property

    Private Sub Cbo_Tipo_Relatorio_LostFocus(sender As Object, e As RoutedEventArgs) Handles Cbo_Tipo_Relatorio.LostFocus

        ' Report types are compared by enum name text, not by value. For Vender or Não_Vender the
        ' barcode checkbox and bar type combo are disabled, and any other type enables them. This
        ' runs on focus loss, so the toggles follow the report type held when the combo loses
        ' focus.
        If (Ex_Enumeradores.Ler_Nome(Tela_Pai.Controlador.Tipo_Rel) = Ex_Enumeradores.Ler_Nome(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio.Vender)) Or (Ex_Enumeradores.Ler_Nome(Tela_Pai.Controlador.Tipo_Rel) = Ex_Enumeradores.Ler_Nome(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio.Não_Vender)) Then
            Check_Cod_Barras.IsEnabled = False
            Cbo_Tipo_Barra.IsEnabled = False
        Else
            Check_Cod_Barras.IsEnabled = True
            Cbo_Tipo_Barra.IsEnabled = True
        End If

    End Sub

    Private Sub Text_Prod_Serv_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Prod_Serv.Clicou_Lupa

        Dim Texto_Recebido As String
        Dim Margem As Thickness
        Dim Tela_Lupa As Tela_Busca_ProdServ_Avancada
        Dim Controle_Filtro_Busca_Avancada As Classe_ProdServ_Filtros_Avancados

        Tela_Lupa = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Filtro_Padrao, True, "Estilo_Borda_Externa_Cadastro", "Estilo_Expander_Busca_Cadastro", "", False, New UC_Texto_Adicional_Busca_Avancada_2, True)
        Tela_Lupa.Configurar(Tela_Pai.Menu_Pai, Tela_Pai.Item_Anterior, "Produtos e Serviços - Busca Avançada", False)

        ' Hides the extra-buttons area. The CType assumes UC_Botoes_Adicionais holds that control
        ' type and throws if it does not.
        CType(Tela_Lupa.UC_Botoes_Adicionais, UC_ProdServ_Busca_Avancada_Botoes_Adicionais).Visibility = Visibility.Collapsed

        Controle_Filtro_Busca_Avancada = Tela_Lupa.Controlador.Controlador_Filtro_Busca_Avancada
        ' Asks the search to list all matches instead of a limited count.
        Controle_Filtro_Busca_Avancada.Quantidade_Exibicao = Classe_ProdServ_Filtros_Avancados.Quantidades_Exibicao.Todos

        ' Seeds the search with whatever the user has already typed in the product box.
        Texto_Recebido = Text_Prod_Serv.Text
        Margem = New Thickness(10, 10, 10, 10)
        Tela_Lupa.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, cboTabela1, Texto_Recebido, Margem, Text_Prod_Serv, False, True, True, 0)

        ' A cancelled search leaves the controller's product detail untouched. Each magnifier
        ' click builds a new search window with its own handler.
        AddHandler Tela_Lupa.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv)
                                                    If Cancelado Then
                                                        Exit Sub
                                                    End If
                                                    ' Code becomes the key, Nome the displayed detail
                                                    ' and Ordem the value saved.
                                                    Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Chave = Entidade_Selecionada.Linha_Banco_Dados.Codigo
                                                    Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Detalhe = Entidade_Selecionada.Linha_Banco_Dados.Nome
                                                    Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Salvar = Entidade_Selecionada.Linha_Banco_Dados.Ordem
                                                End Sub

    End Sub

    ''' <summary>
    ''' Keeps the last popup shown so repeated clicks can check whether it is still open.
    ''' </summary>
    Private Pop_Up_Ajuda_Cod_Barras As Ajuda_Cod_Barras_Catalogo_Produtos

    Private Sub B_Ajuda_Cod_Barras_Catalogo_Produtos_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Cod_Barras_Catalogo_Produtos.MouseUp

        ' A new popup is created only when none exists yet or the previous one reports Fechado, so
        ' clicking while it is open does nothing.
        If Pop_Up_Ajuda_Cod_Barras Is Nothing OrElse Pop_Up_Ajuda_Cod_Barras.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Pop_Up_Ajuda_Cod_Barras = New Ajuda_Cod_Barras_Catalogo_Produtos
            ' Shown with this control as owner and anchored to the help button that was clicked.
            Pop_Up_Ajuda_Cod_Barras.Mostrar(CType(Me, UserControl), B_Ajuda_Cod_Barras_Catalogo_Produtos)
        End If

    End Sub

End Class
