' Code-behind for a user control holding the filter fields of a products and services report.
' Every handler reaches the report's state through Tela_Pai.Controlador: combo changes enable or
' disable dependent fields from controller values, and magnifier clicks open search screens whose
' results are written back into controller members. Tela_Pai is found by walking up the visual
' tree, so the handlers only work once the control sits inside a Tela_Rel_Prod_Serv.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Arvore_Visual
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Tamanhos_Dialogo_Modal


Public Class UC_Rel_Prod_Serv_Geral

    ''' <summary>
    ''' Replaced with a fresh search screen on every magnifier click; because it is WithEvents,
    ''' Terminou_Pesquisa is handled for whichever instance the field currently holds.
    ''' </summary>
    Private WithEvents _Cad_Prod As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Private Tempo As Decimal = 100
    Private Tela_Espera As New S9_Funcoes.Espera_Circular

    Public ReadOnly Property Tela_Pai As Tela_Rel_Prod_Serv
        Get
            ' A Static local in an instance property is kept per instance, so the lookup result is
            ' cached after the first success; while it is Nothing, each call searches the tree
            ' again.
            Static Controle As Tela_Rel_Prod_Serv
            If IsNothing(Controle) Then
                Controle = Localiza_Visual_Parent(Of Tela_Rel_Prod_Serv)(Me, Nothing)
            End If
            Return Controle
        End Get
    End Property

    Private Sub cbo_Prod_Serv_LostFocus(sender As Object, e As RoutedEventArgs) Handles cbo_Prod_Serv.LostFocus
        ' The comparison is by enum name, so the controller's Prod_Serv value must equal the name
        ' of Produto_E_Servico for the three combos to be disabled.
        If Ex_Enumeradores.Ler_Nome(Tela_Pai.Controlador.Prod_Serv) = Ex_Enumeradores.Ler_Nome(Enumerador.Relatorios.Tipo_Relatorio_Prod_Serv_Prod_Serv.Produto_E_Servico) Then
            cboControle.IsEnabled = False
            cbo_Vendas.IsEnabled = False
            cbo_Movimento.IsEnabled = False
        Else
            cboControle.IsEnabled = True
            cbo_Vendas.IsEnabled = True
            cbo_Movimento.IsEnabled = True
        End If
    End Sub

    Private Sub JaltaRioTextBox1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Prod_Serv.Clicou_Lupa
        Dim Margem As Thickness = New Thickness(10, 10, 10, 10)
        _Cad_Prod = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)(
                "Produtos e Serviços - Busca", {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "", "", "Nome", New Tela_ProdServ_Busca_Filtro(), Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional(), "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Shop_9, New Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)
        ' A new handler is attached to each new search screen; choosing the complete template
        ' turns photo search on and repeats the search with the current text.
        AddHandler _Cad_Prod.Alterou_Template, New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ).Alterou_TemplateEventHandler(
            Sub(send, Nome_Template)
                If Nome_Template = "Busca_Completa_ProdServ" Then
                    _Cad_Prod.Controlador.Pesquisar_Fotos = True
                    _Cad_Prod.Buscar_Clicou_Lupa()
                End If
            End Sub)
        ' The search opens seeded with whatever is already typed in Text_Prod_Serv.
        _Cad_Prod.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, cboAtivos, Text_Prod_Serv.Text, Margem, Text_Prod_Serv, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' A cancelled search or one with no entity selected leaves the controller untouched.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv) Handles _Cad_Prod.Terminou_Pesquisa
        If Cancelado Then
        Else
            If IsNothing(Entidade_Selecionada) Then
            Else
                ' The three values are written only while Desabilita_Buscas is True, and the flag
                ' must be reset afterwards or it stays set.
                Tela_Pai.Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = True
                Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Salvar = Entidade_Selecionada.Ordem
                Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Chave = Entidade_Selecionada.Codigo
                Tela_Pai.Controlador.Detalhe_Prod_Serv.Valor_Detalhe = Entidade_Selecionada.Nome
                Tela_Pai.Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = False
            End If
        End If
    End Sub

    Private Sub cbo_Tipo_Rel_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbo_Tipo_Rel.SelectionChanged
        ' Tela_Pai can be Nothing when the selection changes before the control is in the tree, so
        ' the dependent field falls back to disabled.
        If Not IsNothing(Tela_Pai) Then
            If Tela_Pai.Controlador.Tipo_Relatorio = Ex_Enumeradores.Ler_Codigo(Enumerador.Relatorios.Tipo_Relatorio_Prod_Serv_Tipo_Relatorio.Relacao_Produtos) Then
                Ultima_Compra.IsEnabled = True
            Else
                ' Leaving the product list report also clears chk_Imprimir, so it cannot stay
                ' checked for a report type that does not enable Ultima_Compra.
                Ultima_Compra.IsEnabled = False
                chk_Imprimir.IsChecked = False
            End If
        Else
            Ultima_Compra.IsEnabled = False
        End If

        ' The additional-options combo and its label are enabled only for the Interno_Relatorio
        ' report type.
        If Not IsNothing(Tela_Pai) AndAlso Tela_Pai.Controlador.Tipo_Relatorio = Ex_Enumeradores.Ler_Codigo(Enumerador.Relatorios.Tipo_Relatorio_Prod_Serv_Tipo_Relatorio.Interno_Relatorio) Then
            Label_Adicionais.IsEnabled = True
            Cbo_Adicionais.IsEnabled = True
        Else
            Label_Adicionais.IsEnabled = False
            Cbo_Adicionais.IsEnabled = False
        End If
    End Sub

    Private Sub Text_Prod_Serv_LostFocus(sender As Object, e As RoutedEventArgs) Handles Text_Prod_Serv.LostFocus
        Try
            ' Codigo_Incompleto_Grade is swallowed with no message; any other exception is shown
            ' in a modal dialog.
            Tela_Pai.Controlador.Consulta_Produto(Text_Prod_Serv.Text)
        Catch ex As Excecoes.Movimento.Codigo_Incompleto_Grade

        Catch Exc As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Exc.Message, Nothing, Nothing, False, "", Tela_Dialogo_Modal_Tamanho_Igual_Conteudo, Nothing, Text_Prod_Serv, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial.Clicou_Lupa
        ' Both branch lookups make the same Selecionar call, differing only in the controller
        ' member and the text box that supplies and receives the text.
        Tela_Pai.Controlador.Filial_Selecionada.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", cbo_Tipo_Rel, Nothing, Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Filial_Localizacao_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Localizacao.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Filial_Localizacao.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", cbo_Tipo_Rel, Nothing, Filial_Localizacao.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Filial_Localizacao, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
End Class
