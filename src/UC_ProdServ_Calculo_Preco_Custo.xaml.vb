' Code-behind for the cost-price calculation part of the product register screen. It finds its
' parent Tela_ProdServ through the visual tree and sends every calculation to that screen's
' Controlador_Custo. A menu copies cost in two ways. "Copiar para" runs a product filter, asks for
' confirmation with the count found, then writes this product's cost into all of them behind a
' wait overlay. "Copiar de" runs a product search, stores the chosen product's Ordem, and copies
' its cost here after a Sim. Help buttons open popups, each kept in its own field, and a pricing
' screen can replace the sale-price values.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports JaltaRioControls
Imports JaltaRio_Funcoes

Partial Public Class ProdServAuditScreen

    ''' <summary>
    ''' Each help popup field holds the last popup opened from its button, so a second click while
    ''' that popup is still open does not stack another one.
    ''' </summary>
    Private _ajudaVendaImpostos As Ajuda_Venda_Impostos
    Private _ajudaDescontoFornecedor As Ajuda_Desconto_Fornecedor
    Private _ajudaIpi As Ajuda_IPI

    Private _ajudaCalcPrecoCustoFrete As Ajuda_Calc_Preco_Custo_Frete
    Private _ajudaIcmsNormal As Ajuda_ICMS_Normal
    Private _ajudaCustoFinanceiro As Ajuda_Custo_Financeiro
    Private _ajudaOutrosCustos As Ajuda_Outros_Custos

    Private _ajudaPrecoCustoLucro As Ajuda_Preco_Custo_Lucro
    Private _ajudaCalculoSebrae As Ajuda_Calculo_Sebrae

    Private _ajudaIcmsSubst As Ajuda_ICMS_Subst

    ''' <summary>
    ''' Built on the first "Copiar de" use and kept for reuse, so its event handlers are attached
    ''' only once.
    ''' </summary>
    Private _buscaProdServ As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Private _telaProdServCache As Tela_ProdServ
    ''' <summary>
    ''' Walks up the visual tree on the first read and caches the result. While no ancestor is found
    ''' it returns Nothing and searches again on the next read, which is why the handlers below
    ''' check it before use.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Tela_ProdServ
        Get
            If _telaProdServCache Is Nothing Then
                _telaProdServCache = Arvore_Visual.Localiza_Visual_Parent(Of Tela_ProdServ)(Me, Nothing)
            End If
            Return _telaProdServCache
        End Get
    End Property

#Region "Menu - Preços de Custo"

    Private Sub JaltaRioMenuItem_Click(sender As Object, e As RoutedEventArgs)

        ' The clicked menu item is identified by a string key taken from the event's original
        ' source; keys not matched here are ignored.
        Select Case Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

            Case "COPIAR_CUSTO_PARA"

                Dim _Tela As New UC_ProdServ_Filtro_Selecao(Of Classe_Prod_Serv_Assistente_Custo)(Tela_Pai.Tela_Raiz,
                                                                                                  Tela_Pai.Tela_Em_Si,
                                                                                                  "Copiar Custo do Produto",
                                                                                                  Tela_Pai.Controlador_Produtos.Controlador_Custo,
                                                                                                  Tela_Pai.Controlador_Produtos.Configuracao.USAR_PESQUISA1,
                                                                                                  Tela_Pai.Controlador_Produtos.Configuracao.USAR_PESQUISA2,
                                                                                                  Tela_Pai.Controlador_Produtos.Configuracao.USAR_PESQUISA3,
                                                                                                  Tela_Pai.Controlador_Produtos.Configuracao.PESQUISA_1,
                                                                                                  Tela_Pai.Controlador_Produtos.Configuracao.PESQUISA_2,
                                                                                                  Tela_Pai.Controlador_Produtos.Configuracao.PESQUISA_3,
                                                                                                  If(Perc_Lucro.IsEnabled = False, Mostra_Assis_Custo, Perc_Lucro))

                AddHandler _Tela.Terminou_Filtro,
                    Sub(Qtde As Long)
                        ' An empty filter result only shows a warning, so no copy can be started
                        ' on zero products.
                        If Qtde = 0 Then
                            Dialogo.Exibir(_Tela.Tela_Raiz_Nat_Rec,
                                           _Tela.Tela_Em_Si_Nat_Rec,
                                           "Atenção",
                                           "Não foram encontrados produtos para os filtros selecionados.",
                                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                            Exit Sub
                        End If

                        ' The confirmation shows the filter count and defaults to "Não", because
                        ' the copy to every filtered item cannot be stopped once it begins.
                        Dim _Dialogo As New Dialogo(_Tela.Tela_Raiz_Nat_Rec,
                                                    _Tela.Tela_Em_Si_Nat_Rec,
                                                    "Atenção",
                                                    "" & Qtde & " registro(s) encontrado(s). " & vbCrLf & "Ao iniciar a cópia dos Custo para todos os itens, o processo levará alguns minutos e não poderá ser interrompido. Deseja continuar?",
                                                    New String() {"Sim", "Não"},
                                                    New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                    False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, _Tela.B_Gravar, False, "", True, False)

                        AddHandler _Dialogo.Dialogo_Concluido, AddressOf AoConcluirDialogoQuantidade
                    End Sub

                ' The filter screen is shown here; the copy itself starts only from
                ' AoConcluirDialogoQuantidade, after the Terminou_Filtro handler above asks for
                ' confirmation.
                Modulo_Animacoes.Exibir_Tela(_Tela,
                                             Tela_Pai.Tela_Raiz,
                                             Tela_Pai.Tela_Em_Si,
                                             True, 300, 0, True, Nothing, Nothing, True, Nothing)


            Case "COPIAR_CUSTO_DE"

                If _buscaProdServ Is Nothing Then
                    _buscaProdServ = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos e Serviços - Busca",
                                                                                                                               New String() {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"},
                                                                                                                               "", "", "Nome", New Tela_ProdServ_Busca_Filtro(), Nothing, Nothing, True, False, New UC_ProdServ_Filtro_Texto_Adicional,
                                                                                                                               "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, Nothing, Nothing, Nothing, "", Nothing)

                    ' Both handlers are added inside the creation branch, so reopening the reused
                    ' search does not fire them twice.
                    AddHandler _buscaProdServ.Terminou_Pesquisa, AddressOf AoTerminarPesquisa
                    AddHandler _buscaProdServ.Alterou_Template, AddressOf AoAlterarTemplateBusca

                End If

                ' Reopened on every menu click; Perc_Lucro is passed both as an anchor and as the
                ' focus return target.
                _buscaProdServ.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Perc_Lucro, "", New Thickness(30, 25, 30, 25), Perc_Lucro, False, False, True, True, True)

        End Select

    End Sub

    ''' <summary>
    ''' A cancelled search and a search that returns no entity both end silently without touching
    ''' the cost.
    ''' </summary>
    Private Sub AoTerminarPesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca)

        If Not Cancelado Then

            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' The dialog callback receives only the button clicked, so the source product's Ordem
            ' is kept in a field for AoConfirmarDialogoCopia to read.
            _Ordem_Copiar_De = Entidade_Selecionada.Ordem

            Dim _Dialogo As New Dialogo(Tela_Pai.Tela_Raiz,
                                        Tela_Pai.Tela_Em_Si,
                                        "Atenção",
                                        "Deseja copiar o custo do produto selecionado para este?",
                                        New String() {"Sim", "Não"},
                                        New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                        False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Perc_Lucro, False, "", True, False)

            AddHandler _Dialogo.Dialogo_Concluido, AddressOf AoConfirmarDialogoCopia

        End If

    End Sub

    ''' <summary>
    ''' Switching to the complete template turns on photo search and reruns the query, so the
    ''' results carry photos for that layout.
    ''' </summary>
    Private Sub AoAlterarTemplateBusca(send As Object, Nome_Template As String)
        If Nome_Template = "Busca_Completa_ProdServ" Then
            _buscaProdServ.Controlador.Pesquisar_Fotos = True
            _buscaProdServ.Buscar_Clicou_Lupa()
        End If
    End Sub

    ''' <summary>The product whose cost the search chose to copy into this one.</summary>
    Private _Ordem_Copiar_De As Integer

    ''' <summary>On Sim, the cost of the product chosen in the search is copied into this one and recalculated.</summary>
    Private Sub AoConfirmarDialogoCopia(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs)
        If e.Botao_Clicado <> "Sim" Then Exit Sub
        ' Copiar_Custo_De returns False when the source product has no calculated cost; in that
        ' case nothing is enabled and focus returns to Perc_Lucro through the dialog.
        If Not Tela_Pai.Controlador_Produtos.Controlador_Custo.Copiar_Custo_De(_Ordem_Copiar_De) Then
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O produto selecionado não tem custo calculado.", Retorno_Foco:=Perc_Lucro)
            Exit Sub
        End If
        ' The copied cost becomes editable state of the open product, so saving is enabled to let
        ' the user store it.
        Tela_Pai.B_Gravar.IsEnabled = True
        FocarPercLucro()
    End Sub

    ''' <summary>On Sim, this product's cost is written into every product the filter found, behind the register's wait overlay.</summary>
    Private Sub AoConcluirDialogoQuantidade(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs)
        If e.Botao_Clicado <> "Sim" Then Exit Sub
        Dim Qtde As Integer = 0
        ' The local Qtde is shared by both delegates: the first stores the number of products
        ' updated and the second puts that number into the closing message. The message therefore
        ' depends on running after the copy.
        Tela_Pai.Aguarda.InvokeAsync(Sub() Qtde = Tela_Pai.Controlador_Produtos.Controlador_Custo.Copiar_Custo_Para_Filtrados(),
                                     Sub() S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Custo copiado para " & Qtde & " produto(s).", Retorno_Foco:=Perc_Lucro),
                                     Nothing, "Copiando o custo...")
    End Sub

    Private Sub FocarPercLucro()
        Perc_Lucro.Focus()
    End Sub

#End Region

    ''' <summary>
    ''' PreviewTextInput fires before the typed character reaches the box, so any typing in the
    ''' substitution field clears the existing ICMS calculation before the value changes.
    ''' </summary>
    Private Sub ICMS_SubstituicaoJaltaRioTextBoxNumerico_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs)
        Tela_Pai.Controlador_Produtos.Controlador_Custo.Limpar_Calculo_ICMS()
    End Sub

    ''' <summary>
    ''' A new popup is created only when none exists or the last one is closed, and it is anchored
    ''' to the button that was clicked. The other help handlers below follow the same rule.
    ''' </summary>
    Private Sub B_Ajuda_Venda_Impostos_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Venda_Impostos.MouseUp
        If _ajudaVendaImpostos Is Nothing OrElse _ajudaVendaImpostos.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaVendaImpostos = New Ajuda_Venda_Impostos
            _ajudaVendaImpostos.Mostrar(Me, Me.B_Ajuda_Venda_Impostos, Nothing)
        End If
    End Sub
    Private Sub B_Ajuda_Desconto_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Desconto.MouseUp
        If _ajudaDescontoFornecedor Is Nothing OrElse _ajudaDescontoFornecedor.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaDescontoFornecedor = New Ajuda_Desconto_Fornecedor
            _ajudaDescontoFornecedor.Mostrar(Me, Me.B_Ajuda_Desconto, Nothing)
        End If
    End Sub
    Private Sub B_Ajuda_Ipi_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Ipi.MouseUp
        If _ajudaIpi Is Nothing OrElse _ajudaIpi.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaIpi = New Ajuda_IPI
            _ajudaIpi.Mostrar(Me, Me.B_Ajuda_Ipi, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Frete_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Frete.MouseUp
        If _ajudaCalcPrecoCustoFrete Is Nothing OrElse _ajudaCalcPrecoCustoFrete.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaCalcPrecoCustoFrete = New Ajuda_Calc_Preco_Custo_Frete
            _ajudaCalcPrecoCustoFrete.Mostrar(Me, Me.B_Ajuda_Frete, Nothing)
        End If
    End Sub
    Private Sub B_Ajuda_ICMS_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_ICMS.MouseUp
        If _ajudaIcmsNormal Is Nothing OrElse _ajudaIcmsNormal.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaIcmsNormal = New Ajuda_ICMS_Normal
            _ajudaIcmsNormal.Mostrar(Me, Me.B_Ajuda_ICMS, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Custo_Financ_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Custo_Financ.MouseUp
        If _ajudaCustoFinanceiro Is Nothing OrElse _ajudaCustoFinanceiro.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaCustoFinanceiro = New Ajuda_Custo_Financeiro
            _ajudaCustoFinanceiro.Mostrar(Me, Me.B_Ajuda_Custo_Financ, Nothing)
        End If
    End Sub
    Private Sub B_Ajuda_Outros_Custos_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Outros_Custos.MouseUp
        If _ajudaOutrosCustos Is Nothing OrElse _ajudaOutrosCustos.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaOutrosCustos = New Ajuda_Outros_Custos
            _ajudaOutrosCustos.Mostrar(Me, Me.B_Ajuda_Outros_Custos, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Preco_Custo_Lucro_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Preco_Custo_Lucro.MouseUp
        If _ajudaPrecoCustoLucro Is Nothing OrElse _ajudaPrecoCustoLucro.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaPrecoCustoLucro = New Ajuda_Preco_Custo_Lucro
            _ajudaPrecoCustoLucro.Mostrar(Me, Me.B_Ajuda_Preco_Custo_Lucro, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The warning is cleared first, so a message from an earlier failed validation does not stay
    ''' once the values pass. An exception from Validar_Valores is shown as the field's warning text
    ''' instead of spreading further.
    ''' </summary>
    Private Sub Venda_Preco_Calculado_Local_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Venda_Preco_Calculado_Local.LostFocus

        If Tela_Pai Is Nothing Then Exit Sub

        Try
            CType(Venda_Preco_Calculado_Local, JaltaRioTextBox).Mensagem_Atencao = ""
            Tela_Pai.Controlador_Produtos.Controlador_Custo.Validar_Valores()
        Catch ex As Exception
            CType(Venda_Preco_Calculado_Local, JaltaRioTextBox).Mensagem_Atencao = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Public entry for other screens, using the same open-once rule as the help buttons, but the
    ''' caller chooses which element gets focus back.
    ''' </summary>
    Public Sub Chamar_Popup_Ajuda_Sebrae(ByVal Retorno_Foco As FrameworkElement)
        If _ajudaCalculoSebrae Is Nothing OrElse _ajudaCalculoSebrae.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaCalculoSebrae = New Ajuda_Calculo_Sebrae
            _ajudaCalculoSebrae.Mostrar(Me, Retorno_Foco, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' The calculator works on Classe_Calculo_Sebrae of the current cost class, which is
    ''' initialised before the screen is shown. Nothing changes unless the user confirms.
    ''' </summary>
    Public Sub Chamar_Tela_Calculo_Sebrae()

        If Tela_Pai Is Nothing Then Exit Sub

        Dim _classe As Classe_Prod_Serv_Assistente_Custo = Tela_Pai.Controlador_Produtos.Controlador_Custo

        Dim _TelaCalculoSebrae As New UC_ProdServ_Calculo_Preco_Venda_Sebrae

        _classe.Inicializa_Classe_Sebrae()
        AddHandler _TelaCalculoSebrae.Confirmou,
            Sub()
                ' The five sale-side amounts are zeroed and the calculation type is set to work on
                ' the sale price. Calcular then derives the rest from the price brought back by
                ' the calculator screen.
                _classe.Linha.Venda_ICMS_Valor = 0
                _classe.Linha.Venda_IPI_Valor = 0
                _classe.Linha.Venda_Simples_Valor = 0
                _classe.Linha.Venda_Outras_Despesas_Valor = 0
                _classe.Linha.Venda_Frete_Valor = 0
                _classe.Linha.Tipo_Calculo = Ex_Enumeradores.Ler_Codigo(Enumerador.Prod_Serv_Assis_Custo_Tipo_Calculo.CALCULAR_SOBRE_PRECO_VENDA)
                _classe.Linha.Venda_Preco_Calculado = _classe.Classe_Calculo_Sebrae.Preco_Venda
                _classe.Calcular()
            End Sub

        Exibir_Tela(_TelaCalculoSebrae, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' Changing the calculation type can change what the profit combo and the secondary sale value
    ''' show. Each binding first reads the source again into the control and then writes it back, so
    ''' both sides hold the same value after the switch.
    ''' </summary>
    Private Sub Combo_Tipo_Calculo_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles Combo_Tipo_Calculo.SelectionChanged
        Combo_Lucro_Sobre_Custo.GetBindingExpression(Controls.Primitives.Selector.SelectedValueProperty).UpdateTarget()
        Combo_Lucro_Sobre_Custo.GetBindingExpression(Controls.Primitives.Selector.SelectedValueProperty).UpdateSource()
        TextBlock_Valor_Venda_Secundario.GetBindingExpression(TextBlock.TextProperty).UpdateTarget()
        TextBlock_Valor_Venda_Secundario.GetBindingExpression(TextBlock.TextProperty).UpdateSource()
    End Sub


    ''' <summary>
    ''' The one help button handled through Click instead of MouseUp, with the same open-once popup
    ''' rule.
    ''' </summary>
    Private Sub B_Ajuda_ICMS_Subs_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_ICMS_Subs.Click
        If _ajudaIcmsSubst Is Nothing OrElse _ajudaIcmsSubst.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaIcmsSubst = New Ajuda_ICMS_Subst
            _ajudaIcmsSubst.Mostrar(Me, Me.B_Ajuda_ICMS_Subs, Nothing)
        End If
    End Sub
End Class
