' Adapts the consumer-note sales screen for the fiscal edition. It supplies a fiscal
' product/service control, hides some settings entries, skips the post-save shortcut screen and
' trims the shortcut and swap buttons. Buscar_Movimento builds a Tela_Busca_Simples and locks the
' controller's filters to pre-sale and sale for a single day. It then attaches two handlers before
' opening the search: one swaps the list layout when the template changes, and the other either
' imports items from the chosen movement or selects it.
Imports S9_Classes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class Tela_Movimento_Saida_Nota_Ao_Consumidor_Fiscal
    Inherits Tela_Movimento_Saida_Nota_Ao_Consumidor

    ''' <summary>
    ''' Whenever this screen needs its product/service control, it gets the fiscal variant instead
    ''' of the base one.
    ''' </summary>
    Protected Overrides Function Instanciar_UC_Movimento_Prod_Serv() As UC_Movimento_Prod_Serv
        Return New UC_Movimento_Prod_Serv_Saida_Fiscal
    End Function

    Protected Overrides Sub Configura_Tela_Configuracoes(Tela As Tela_Saidas_Configuracoes)

        ' The base runs first so the sub-screens are already set up; the hides below are applied
        ' after anything the base sets.
        Call MyBase.Configura_Tela_Configuracoes(Tela)

        ' CType throws InvalidCastException if UserControl holds a control of any other type, so
        ' this assumes the general menu always hosts Tela_Saidas_Configuracoes_Geral.
        With CType(Tela.Item_Grid_Menu_Geral.UserControl, Tela_Saidas_Configuracoes_Geral)

            .Item_Grid_Submenu_Visualizacao.Visibility = Windows.Visibility.Collapsed

        End With

        With CType(Tela.Item_Grid_Menu_Padoes.UserControl, Tela_Saidas_Configuracoes_Padroes)

            ' Inside this nested With, a leading dot refers to the inner Entrar_Tela control, not
            ' to the Padroes screen.
            With CType(.Item_Submenu_Entrar_Na_Tela.UserControl, UC_Saidas_Configuracoes_Padroes_Entrar_Tela)

                .Tabela_Permite_Alterar.Visibility = Windows.Visibility.Collapsed
                .Tabela_Mostrar.Visibility = Windows.Visibility.Collapsed

            End With
            
        End With
        
    End Sub

    ''' <summary>
    ''' Exibir_Grade_Prod_Serv decides whether the search gets the extra product/service content
    ''' panel; when it is False, Nothing is passed in that slot.
    ''' </summary>
    Public Overrides Sub Buscar_Movimento(Container_Raiz As System.Windows.Controls.Grid, Container_Desabilitar As System.Windows.Controls.Grid, Retorno_Foco As System.Windows.Controls.Control, Controlador As S9_Classes.Classe_Movimento, Exibir_Grade_Prod_Serv As Boolean, Optional Permite_Salvar_Filtros As Boolean = True)

        Dim Filtro As New UC_Movimento_Busca_Filtro_Basico_Saida

        ' The operation-type picker and its label are hidden because the operation types are fixed
        ' in code below.
        Filtro.Menu_Tipo_Oper.Visibility = Windows.Visibility.Collapsed
        Filtro.Texto_Tipo_Oper.Visibility = Windows.Visibility.Collapsed

        ' This throws InvalidCastException unless Controlador really is a
        ' Classe_Movimento_Saida_Tela_Saida. The same object is later used both for filters and
        ' for importing items.
        Dim Controlador_Saida As Classe_Movimento_Saida_Tela_Saida = CType(Controlador, Classe_Movimento_Saida_Tela_Saida)

        ' The search is built for the Fiscal shop version. It gets the simple and complete
        ' templates, "Nome" and the hidden-operation filter, plus the saida header filter.
        Dim Retorno As New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida)(Titulo,
                                                                                                                                                            {"Busca_Simples_Movimento", "Busca_Completa_Movimento"},
                                                                                                                                                            "Estilo_Expander_Busca_Movimento",
                                                                                                                                                            "Estilo_Borda_Externa_Movimento",
                                                                                                                                                            "Nome",
                                                                                                                                                            Filtro,
                                                                                                                                                            Nothing,
                                                                                                                                                            Nothing,
                                                                                                                                                            False,
                                                                                                                                                            False,
                                                                                                                                                            Nothing,
                                                                                                                                                            "",
                                                                                                                                                            "Últimos Acessados",
                                                                                                                                                            Nothing,
                                                                                                                                                            True,
                                                                                                                                                            Nothing,
                                                                                                                                                            False,
                                                                                                                                                            S9_Ambiente.Ambiente.Versao_Shop.Fiscal,
                                                                                                                                                            CType(Controlador, Classe_Movimento_Saida_Tela_Saida), New UC_Movimento_Busca_Filtro_Cabecalho_Saida, If(Exibir_Grade_Prod_Serv, New UC_Movimento_Busca_Conteudo_Adicional(Of Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida), Nothing), "Movimento_Saida", Nothing)

        ' These filters are written after the search object exists but before Abrir_Selecao. They
        ' leave only pre-sale and sale enabled; every other operation type is switched off.
        With Controlador_Saida.Controlador_Filtros

            .Tipo_Operacao_Pre_Venda = True
            .Tipo_Operacao_DAV = False
            .Tipo_Operacao_DAV_OS = False
            .Tipo_Operacao_Venda = True
            .Tipo_Operacao_Transferencia = False
            .Tipo_Operacao_Ajuste_Estoque = False
            .Tipo_Operacao_Gratis = False
            .Tipo_Operacao_Orcamento_Venda = False
            .Tipo_Operacao_Devolucao_Fornecedor = False
            .Tipo_Operacao_Reserva_Mercadorias = False
            .Tipo_Operacao_Venda_Entrega_Futura = False
            .Tipo_Operacao_Pedido_Venda = False
            .Tipo_Operacao_Outros = False
            .Tipo_Operacao_Consignacao = False
            .Tipo_Operacao_Devolucao_Produtos_Consignados = False
            .Tipo_Operacao_Venda_Produtos_Consignados = False
            .Tipo_Operacao_Entrega_VEF = False

            ' Both bounds use the date part of the same server call, so the range is one day. A
            ' value taken at 14:35 becomes 00:00 of that day for both bounds.
            .Data_Inicial = .MSSQL_GetDate.Date
            .Data_Final = .MSSQL_GetDate.Date

        End With

        AddHandler Retorno.Alterou_Template,
            Sub(send, Nome_Template)

                ' Only the exact name "Busca_Completa_Movimento_Fiscal" gets the wrap layout; any
                ' other template name falls to the stacked layout below.
                If Nome_Template = "Busca_Completa_Movimento_Fiscal" Then

                    Retorno.Buscar.Reseta_7_Segundos()

                    Dim Item_Panel = CType(Retorno.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)

                    If Not Item_Panel Is Nothing Then Retorno.ListBox_Busca.ItemsPanel = Item_Panel

                    ' If the list box has no source yet, the controller's list is started here,
                    ' ahead of the refresh below, which works on that source's default view.
                    If Retorno.ListBox_Busca.ItemsSource Is Nothing Then

                        Retorno.Controlador.Inicia_Lista_Editavel(Nothing)

                    End If

                    Retorno.Usar_Wrap_Panel = True
                    ' Usar_Wrap_Panel is set first, so the refresh of the default view redraws the
                    ' items under the wrap layout.
                    CollectionViewSource.GetDefaultView(Retorno.ListBox_Busca.ItemsSource).Refresh()

                Else
                    Dim ItemPanel = CType(Retorno.FindResource("ItemsPanel_Stack"), ItemsPanelTemplate)

                    ' If the stack template resolves to Nothing, the handler leaves the current
                    ' panel as it is.
                    If ItemPanel Is Nothing Then Exit Sub

                    Retorno.ListBox_Busca.ItemsPanel = ItemPanel

                End If
            End Sub

        AddHandler Retorno.Terminou_Pesquisa,
        Sub(Cancelado, Entidade_Selecionada)

            ' A cancelled search or an empty selection ends without importing or selecting
            ' anything.
            If Not Cancelado Then

                If Entidade_Selecionada Is Nothing Then Exit Sub

                ' Busca_Importacao_Itens switches the result between import mode, which copies
                ' items into this movement, and selection mode, which opens the chosen movement.
                If Retorno.Controlador.Busca_Importacao_Itens Then

                    ' This starts as Nothing so that, if the exception below is caught, the
                    ' failed-items check is skipped.
                    Dim Itens_Nao_Importados As Dictionary(Of S9_Classes.Movimento_Item, Exception) = Nothing

                    Try

                        ' This passes the searched movement's item list and its client/supplier
                        ' row. The result maps each item that was not imported to the exception
                        ' that stopped it.
                        Itens_Nao_Importados = Controlador_Saida.Importar_Itens(Retorno.Controlador.Controlador_Itens.Lista, Retorno.Controlador.Controlador_Cli_For.Linha)

                    Catch ex As S9_Excecao.Excecoes.Movimento.Nenhum_Item_Para_ImportarException

                        ' Only the "no item to import" exception is handled here, with a warning
                        ' dialog; any other exception from Importar_Itens propagates out of the
                        ' handler.
                        Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)

                    End Try

                    ' The error list opens only when at least one item failed; an empty dictionary
                    ' shows nothing.
                    If Not Itens_Nao_Importados Is Nothing AndAlso Itens_Nao_Importados.Count > 0 Then

                        UC_Movimento_Erro_Item_Nao_Importado.Exibir(Itens_Nao_Importados, Tela_Raiz, Tela_Em_Si, "Itens não importados", Retorna_Objeto_Foco_Aba_Atual)

                    End If

                Else

                    ' In selection mode, the chosen movement is loaded through its Ordem.
                    Selecionar(Entidade_Selecionada.Ordem)

                End If

            End If

        End Sub

        ' The search opens only after its filters and both handlers are in place.
        Retorno.Abrir_Selecao(Container_Raiz, Container_Desabilitar, Retorno_Foco, "", New Thickness, Retorna_Objeto_Foco_Aba_Atual(), False, True, False, False, True)

    End Sub

    Protected Overrides Sub Pos_Gravacao_Exibir_Tela_Atalho(e As JaltaRio_Funcoes.Chamadas_Assincronas_Args)

        ' The base is not called. The chain moves straight to its next step, so no shortcut screen
        ' is shown after saving.
        e.Chamar_Proxima()

    End Sub

    Protected Overrides Sub Abrir_Tela_Atalhos_Troca()

        ' The base builds _Tela_Atalhos_Troca first, and the loops below then act on that
        ' instance.
        Call MyBase.Abrir_Tela_Atalhos_Troca()

        With _Tela_Atalhos_Troca

            ' Hiding all nine swap buttons and then re-showing five makes the final set
            ' independent of what the base chose. Modelo_Nota, Observacoes, Presencial and
            ' Tabela_Preco end up hidden.
            For Each i In {.Trocar_Cliente,
                           .Trocar_Comissionado,
                           .Trocar_Modelo_Nota,
                           .Trocar_Observacoes,
                           .Trocar_Operacao,
                           .Trocar_Presencial,
                           .Trocar_Tabela_Preco,
                           .Trocar_Vendedor_1,
                           .Trocar_Vendedor_2}

                i.Visibility = Windows.Visibility.Collapsed

            Next

            For Each i In {.Trocar_Cliente,
                           .Trocar_Operacao,
                           .Trocar_Vendedor_1,
                           .Trocar_Vendedor_2,
                           .Trocar_Comissionado}

                i.Visibility = Windows.Visibility.Visible

            Next

        End With

    End Sub

    Protected Overrides Sub Exibir_Tela_Atalho()

        ' The base creates Tela_Atalho before its buttons are adjusted here.
        Call MyBase.Exibir_Tela_Atalho()

        With Tela_Atalho

            ' The same hide-all-then-show pattern applies: of these ten buttons, only Boleto,
            ' Carne, Carne_Cod and Fatura end up visible. The four email/sending buttons,
            ' Folha_Despacho and Ticket stay hidden.
            For Each i In {.B_Boleto,
                           .B_Carne,
                           .B_Carne_Cod,
                           .B_Enviar_Email,
                           .B_Enviar_nfce,
                           .B_Enviar_nfe,
                           .B_Enviar_Ticket_Email,
                           .B_Fatura,
                           .B_Folha_Despacho,
                           .B_Ticket}

                i.Visibility = Windows.Visibility.Collapsed

            Next

            For Each i In {.B_Boleto,
                           .B_Carne,
                           .B_Carne_Cod,
                           .B_Fatura}

                i.Visibility = Windows.Visibility.Visible

            Next

        End With

    End Sub

End Class
