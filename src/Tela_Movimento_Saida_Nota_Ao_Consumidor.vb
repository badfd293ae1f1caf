' Turns the general output-movement screen into a consumer-note screen. The constructor runs the
' base setup first, then hides every combo, panel and menu item that does not apply, shows the
' consumer-note grids, and tells the movement controller to set up a consumer note and to filter
' for consumer notes only. The overrides keep that setup in place: Novo_Base sets up the consumer
' note again for each new movement, the settings screen and the start screen get the same fields
' hidden, and validation adds required-field checks on the consumer note's date, series and
' number. Everything here acts on controls and on Controlador_Movimento, which exist only after
' the base constructor has run.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
#Region "Usings"
Imports Telas = S9_Ambiente.Enumerador.Movimento.Telas
#End Region

Public Class Tela_Movimento_Saida_Nota_Ao_Consumidor
    Inherits Tela_Movimento_Saida

    Public Sub New()

        ' This must be the first statement. The base constructor builds the controls and
        ' Controlador_Movimento that every line below changes. The Boolean and the
        ' NotaConsumidor_Saida screen value are passed on as they are.
        MyBase.New(True, Telas.Telas_Movimento.NotaConsumidor_Saida)

        ' Configuração das combos de configuração 'Dados Complementares'
        ' Impressão
        Me.Combo_Impressao.Visibility = Visibility.Collapsed
        Me.Combo_Email.Visibility = Visibility.Collapsed
        Me.Combo_Desconto.Visibility = Visibility.Collapsed
        Me.Combo_NFe.Visibility = Visibility.Collapsed
        Me.Combo_Cupom_Fiscal.Visibility = Visibility.Collapsed

        ' Combo Ações
        Me.Combo_Copiar_Saida.Visibility = Visibility.Collapsed

        Me.B_Documentos.Visibility = Visibility.Collapsed
        Me.B_Trocar_Usuario.Visibility = Visibility.Collapsed

        Me.Stackpanel_Modelo_Nota_saida.Visibility = Visibility.Collapsed
        Me.Stackpanel_Presencial_Saida.Visibility = Visibility.Collapsed

        Me.Grid_Comissao_Fixa.Visibility = Visibility.Collapsed
        Me.Grid_Referencia_Interna.Visibility = Visibility.Collapsed

        Me.StackPanel_Devolucao.Visibility = Visibility.Collapsed
        Me.StackPanel_Entrega.Visibility = Visibility.Collapsed


        ' Deixa visible a parte de nota ao consumidor
        Me.Grid_Externo_Nota_Ao_Consumidor.Visibility = Visibility.Visible
        ' This prepares the consumer-note data on the fiscal-documents controller. Novo_Base makes
        ' the same call after the base's own Novo_Base, so a new movement also starts with it.
        Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Inicializa_Nota_Consumidor()
        ' The filter is set only here, not in Novo_Base, so it stays on for the life of the screen
        ' unless other code clears it.
        Me.Controlador_Movimento.Controlador_Filtros.Somente_Nota_Ao_Consumidor = True

        ' The outer consumer-note grid was made visible above, and this makes the inner grid
        ' visible too, so both levels show.
        Me.Grid_Nota_Ao_Consumidor.Visibility = Visibility.Visible

        ' Visibility para o combo de ações
        Me.Combo_Outras_Opcoes.Visibility = Visibility.Visible

        ' ------------------- Para @@Outras_Opcoes_Entrada_Saida ---------------------
        Me.Combo_NFCe.Visibility = Visibility.Collapsed
        ' NFC-e and SAT options are hidden along with the general NFe combo, so this screen offers
        ' no other fiscal document type.
        Me.Combo_SAT.Visibility = Visibility.Collapsed

        Me.Item_Importar_XML.Visibility = Visibility.Collapsed
        Me.Item_Gerar_Arquivo_Transferencia.Visibility = Visibility.Collapsed
        Me.Item_Informacoes_Importacao.Visibility = Visibility.Collapsed
        Me.Importar_Arquivo_Transferencia.Visibility = Visibility.Collapsed
        Me.Item_Importar_Itens_OS.Visibility = Visibility.Collapsed
        Me.Item_Importar_Itens_Transferencia.Visibility = Visibility.Collapsed
        Me.Item_Obs_Fiscais.Visibility = Visibility.Collapsed
        Me.Item_Data_Acerto_Emprestimo.Visibility = Visibility.Collapsed
        Me.Item_Informacao_NFCE.Visibility = Visibility.Collapsed
        Me.Item_Digita_Grade.Visibility = Visibility.Collapsed

        Me.Item_Transforma_Orcamento_Saida.Visibility = Visibility.Collapsed
        Me.Item_Sangria.Visibility = Visibility.Collapsed
        Me.Item_Informacoes_Exportacao.Visibility = Visibility.Collapsed
        Me.Item_Fechar_Dia.Visibility = Visibility.Collapsed
        Me.Item_Pedido_Venda_Entrega.Visibility = Visibility.Collapsed
        Me.Item_Pedido_Compra_Junta_Pedido.Visibility = Visibility.Collapsed
        Me.Item_Pedido_Compra_Recebimento_Parcial.Visibility = Visibility.Collapsed
        Me.Item_Transforma_Pedido_Compra.Visibility = Visibility.Collapsed
        Me.Item_Abrir_Reserva.Visibility = Visibility.Collapsed
        Me.Item_Apagar_Movimento.Visibility = Visibility.Collapsed
        Me.Item_Calculo_Custo_Venda.Visibility = Visibility.Collapsed
        Me.Item_Informacao_NFSe.Visibility = Visibility.Collapsed
        Me.Item_Carne_Cod_Barras.Visibility = Visibility.Collapsed
        Me.Item_Mantem_Orcamento_Cria_Venda.Visibility = Visibility.Collapsed

        ' Esconde as favoritas que tenhamos algumas que não poderão ser utilizadas.
        Me.Item_Copiar_Saida.Visibility = Visibility.Collapsed
        Me.Item_Orcamento.Visibility = Visibility.Collapsed
        Me.Item_Transferencia.Visibility = Visibility.Collapsed
        Me.Item_Caixa.Visibility = Visibility.Collapsed
        Me.Item_Importar_Itens.Visibility = Visibility.Collapsed
        ' ----------------- Fim Para @@Outras_Opcoes_Entrada_Saida -------------------

        Me.Cab_Nome.Text = "Nota ao Consumidor"
        ' Set last, after the base has run, this tags the screen with the Saida_Nota_Consumidor
        ' value of Tela_Origem_Logs in place of whatever the base assigned.
        Me._Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Saida_Nota_Consumidor
    End Sub

    ''' <summary>
    ''' The base result is returned unchanged, so the operation-swap control works exactly as it
    ''' does on the base screen.
    ''' </summary>
    Protected Overrides Function Instancia_Troca_Operacao() As OperationSwapControl
        Dim Retorno As OperationSwapControl = MyBase.Instancia_Troca_Operacao()

        Return Retorno
    End Function

    ''' <summary>
    ''' The base runs first, then the consumer note is set up again. Reversing the order would let
    ''' the base's new-movement handling run after this setup.
    ''' </summary>
    Protected Overrides Sub Novo_Base()
        MyBase.Novo_Base()

        Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Inicializa_Nota_Consumidor()
    End Sub

    ''' <summary>
    ''' Only hides settings and never shows them. Each DirectCast assumes the page's UserControl has
    ''' the named type, and a page of any other type raises InvalidCastException and stops the rest
    ''' of the hiding.
    ''' </summary>
    Protected Overrides Sub Configura_Tela_Configuracoes(Tela As Tela_Saidas_Configuracoes)
        Tela.Cab_Nome.Text = "Configurar essa Tela - Nota ao Consumidor"


        ' ----------------------------------- MENUS ----------------------------------------
        ' :. Frete
        Tela.Item_Menu_Frete.Visibility = Visibility.Collapsed


        ' :. Importacao
        Tela.Item_Menu_Importacao.Visibility = Visibility.Collapsed


        ' ------------------------------------- Impressao --------------------------------
        Tela.Item_Menu_Impressao.Visibility = Visibility.Collapsed

        ' -------------------------------- Tela Geral ---------------------------------

        ' :. Personalização
        With DirectCast(Tela.Item_Grid_Menu_Geral.UserControl, Tela_Saidas_Configuracoes_Geral)
            ' Esconder a parte de personalizacao
            .Item_Grid_Submenu_Personalizacao.Visibility = Visibility.Collapsed

            ' Opções gerais (esconder um grupo no XAML)
            With DirectCast(.Item_Grid_Submenu_Geral.UserControl, UC_Saidas_Configuracoes_Geral_Opcoes_Gerais)
                ' These general options are hidden because the constructor already hides the
                ' related panels on the main screen.
                .StackPanel_Desefetivar_Com_Cupom_Impresso.Visibility = Visibility.Collapsed
                .StackPanel_Desefetivar_Com_Nota_Impressa.Visibility = Visibility.Collapsed
                .StackPanel_Pesquisar_Cliente_Apenas_Desta_Filial.Visibility = Visibility.Collapsed
            End With

            ' Funcionamento
            With DirectCast(.Item_Grid_Submenu_Funcionamento.UserControl, UC_Saidas_Configuracoes_Geral_Funcionamento)
                ' Batch-expiry, stock-check, arrow-key and quote-number behaviour options are
                ' removed from the Funcionamento page for this screen.
                .Nao_Lancar_Lote_Venc.Visibility = Visibility.Collapsed
                .StackPanel_Bloquear_SetaBaixo.Visibility = Visibility.Collapsed
                .StackPanel_Verifica_Estoque_Gravacao.Visibility = Visibility.Collapsed
                .StackPanel_Shift_F5.Visibility = Visibility.Collapsed
                .StackPanel_Gravar_Numero_Orcamento.Visibility = Visibility.Collapsed
                .StackPanel_Verificar_Estoque_Orcamento.Visibility = Visibility.Collapsed

            End With
        End With
        ' ------------------- Configuracoes para produtos e precos --------------------
        With DirectCast(Tela.Item_Grid_Menu_Prod_Serv.UserControl, Tela_Saidas_Configuracoes_ProdServ)
            ' On the products and services page the whole exchanges submenu is hidden, while the
            ' other submenus are trimmed only item by item.
            .Item_Grid_Submenu_Trocas.Visibility = Visibility.Collapsed

            With DirectCast(.Item_Grid_Submenu_Geral.UserControl, UC_Saidas_Configuracoes_ProdServ_Geral)
                .StackPanel_Gravar_Prod_Log.Visibility = Visibility.Collapsed
            End With

            With DirectCast(.Item_Grid_Submenu_Desconto.UserControl, UC_Saidas_Configuracoes_ProdServ_Descontos)
                .StackPanel_Bloq_Desc_Prod_Promocional.Visibility = Visibility.Collapsed
            End With

            ' :. Precos
            With DirectCast(.Item_Grid_Submenu_Precos.UserControl, UC_Saidas_Configuracoes_ProdServ_Precos)
                .Border_Permite_Ctrl_A.Visibility = Visibility.Collapsed
                .Border_Permite_Alterar_Tab_Prod_Digitados.Visibility = Visibility.Collapsed
            End With
        End With

        ' ---------------------------------- Configurações Padrao --------------------------------
        With DirectCast(Tela.Item_Grid_Menu_Padoes.UserControl, Tela_Saidas_Configuracoes_Padroes)
            ' This hides the note-model and in-person settings on the Entrar_Na_Tela page, in line
            ' with the constructor hiding those panels and Instanciar_Tela_Inicio hiding them on
            ' the start screen.
            With DirectCast(.Item_Submenu_Entrar_Na_Tela.UserControl, UC_Saidas_Configuracoes_Padroes_Entrar_Tela)
                .Grid_Modelo_Nota.Visibility = Visibility.Collapsed
                .Modelo_Nota_Permite_Alterar.Visibility = Visibility.Collapsed
                .Modelo_Nota_Mostrar.Visibility = Visibility.Collapsed

                ' Não mostra o campo indicador presencial.
                .Grid_Indicador_Presencial.Visibility = Visibility.Collapsed
                .Presencial_Mostrar.Visibility = Visibility.Collapsed
                .Presencial_Permite_Alterar.Visibility = Visibility.Collapsed

                ' The requirement for a default operation is not offered as a setting on this
                ' screen.
                .Borda_Exige_Operacao_Padrao.Visibility = Visibility.Collapsed
            End With
        End With
    End Sub

    ''' <summary>
    ''' All arguments go to the base unchanged, including Permite_Salvar_Filtros, which defaults to
    ''' True when the caller leaves it out.
    ''' </summary>
    Public Overrides Sub Buscar_Movimento(Container_Raiz As Grid, Container_Desabilitar As Grid, Retorno_Foco As Controls.Control, Controlador As S9_Classes.Classe_Movimento, Exibir_Grade_Prod_Serv As Boolean, Optional Permite_Salvar_Filtros As Boolean = True)
        MyBase.Buscar_Movimento(Container_Raiz, Container_Desabilitar, Retorno_Foco, Controlador, Exibir_Grade_Prod_Serv, Permite_Salvar_Filtros)
    End Sub

    Protected Overrides Function Instanciar_Tela_Inicio(Tela_Pai As MovementScreenBase,
                                                        Ordem_Operacao_Inicial As Integer,
                                                        Ordem_Cli_For_Inicial As Long,
                                                        Ordem_Vendedor_Inicial As Integer,
                                                        Ordem_Tabela_Inicial As Integer,
                                                        Ordem_Vendedor2_Inicial As Integer,
                                                        Ordem_Comissionado_Inicial As Integer,
                                                        Cod_Modelo_Nota As String,
                                                        Cod_Indicador_Presencial As String) As MovimentoInicioControl

        ' The base builds the start screen with every starting value, Cod_Modelo_Nota and
        ' Cod_Indicador_Presencial included, so those codes still reach it even though their
        ' fields are hidden below.
        Dim Tela_Nav As MovimentoInicioControl
        Tela_Nav = MyBase.Instanciar_Tela_Inicio(Tela_Pai, Ordem_Operacao_Inicial, Ordem_Cli_For_Inicial, Ordem_Vendedor_Inicial,
                                                 Ordem_Tabela_Inicial, Ordem_Vendedor2_Inicial, Ordem_Comissionado_Inicial,
                                                 Cod_Modelo_Nota, Cod_Indicador_Presencial)

        ' Each field is both collapsed and disabled, so the user can neither see it nor reach it
        ' while moving through the start screen.
        Tela_Nav.Grid_Tipo_Modelo.Visibility = Visibility.Collapsed
        Tela_Nav.Grid_Tipo_Modelo.IsEnabled = False

        Tela_Nav.Grid_Indicador_Presencial.Visibility = Visibility.Collapsed
        Tela_Nav.Grid_Indicador_Presencial.IsEnabled = False

        Return Tela_Nav
    End Function

    ''' <summary>
    ''' The base checks run first, so their errors come before any consumer-note error. Then date,
    ''' series and number are checked in that order, and the first one missing throws
    ''' Campo_Obrigatorio_Branco and ends the checks. For example, with a date set and Serie empty,
    ''' the series error is raised and Numero is never checked.
    ''' </summary>
    Protected Overrides Sub Validar_Movimento()
        MyBase.Validar_Movimento()

        If Not Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Nota_Consumidor.Data_Emissao.HasValue Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Emissão Consumidor", "O campo 'Data Nota' deve ser preenchido.")
        End If

        ' String.IsNullOrEmpty rejects both Nothing and "", but a series made only of spaces
        ' passes this check.
        If String.IsNullOrEmpty(Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Nota_Consumidor.Serie) Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Série Consumidor", "O campo 'Série' deve ser preenchido.")
        End If

        If String.IsNullOrEmpty(Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Nota_Consumidor.Numero) Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nota Consumidor", "O campo 'Nota' deve ser preenchido.")
        End If
    End Sub
End Class
