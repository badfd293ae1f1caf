Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports JaltaRio_Boletos
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Email
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Movimento
Imports S9_Funcoes

''' <summary>
''' Telas de movimento.
''' </summary>
''' <remarks></remarks>
Public Class Tela_Movimento_Saida_NFCe_Fiscal
    Inherits Tela_Movimento_Saida

#Region "Construtor - desativa combos de NFe"


    ''' <summary>
    ''' Cria uma nova instancia de tela.
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        'Construtor da classe base.
        MyBase.New(True, Telas_Movimento.Tela_Saida_NFCe_Fiscal)

        'Oculta combos que não fazerm sentido na tela.
        Combo_Impressao.Visibility = Visibility.Collapsed
        ' Every visibility set in this constructor runs after MyBase.New, so it overrides whatever
        ' the base constructor set for the same control.
        Combo_Email.Visibility = Visibility.Collapsed
        Combo_Desconto.Visibility = Visibility.Collapsed

        'Oculta os botões.
        Combo_NFe.Visibility = Visibility.Collapsed
        ' The coupon and copy combos are hidden here. The copy option in the other-options list
        ' (Item_Copiar_Saida) is hidden separately below.
        Combo_Cupom_Fiscal.Visibility = Visibility.Collapsed
        Combo_Copiar_Saida.Visibility = Visibility.Collapsed
        ' B_Documentos and B_Trocar_Usuario are only collapsed, so their handlers in the base
        ' screen stay attached.
        B_Documentos.Visibility = Visibility.Collapsed
        B_Trocar_Usuario.Visibility = Visibility.Collapsed

        'Oculta o modelo de nota que pode ser modificado em entrar na tela.
        Stackpanel_Modelo_Nota_saida.Visibility = Visibility.Collapsed

        'Oculta a comissão fixa em itens.
        Grid_Comissao_Fixa.Visibility = Visibility.Collapsed

        'Oculta a referencia interna em itens.
        Grid_Referencia_Interna.Visibility = Visibility.Collapsed

        'Exibe o stackpanel da entrega.
        StackPanel_Entrega.Visibility = Visibility.Visible

        'Exibe o combo.
        Combo_Outras_Opcoes.Visibility = Visibility.Visible

        'Oculta importar XML.
        Item_Importar_XML.Visibility = Visibility.Collapsed

        'Oculta o botão.
        Item_Gerar_Arquivo_Transferencia.Visibility = Visibility.Collapsed

        'Oculta o botão.
        Item_Informacoes_Importacao.Visibility = Visibility.Collapsed

        'Oculta o botão.
        Importar_Arquivo_Transferencia.Visibility = Visibility.Collapsed

        'Oculta importar itens de OS.
        Item_Importar_Itens_OS.Visibility = Visibility.Collapsed

        'Oculta importar itens de outras transferencias.
        Item_Importar_Itens_Transferencia.Visibility = Visibility.Collapsed

        'Oculta o botão.
        Item_Obs_Fiscais.Visibility = Visibility.Collapsed

        'Oculta o botão.
        Item_Data_Acerto_Emprestimo.Visibility = Visibility.Collapsed

        'Oculta digitar tamanhos no item.
        Item_Digita_Grade.Visibility = Visibility.Collapsed

        'Oculta transformar orçameno em Pedido/NFe.
        Item_Transforma_Orcamento_Saida.Visibility = Visibility.Collapsed

        'Oculta sangria.
        Item_Sangria.Visibility = Visibility.Collapsed

        'Oculta o botão.
        Item_Informacoes_Exportacao.Visibility = Visibility.Collapsed

        'Oculta fechar dia.
        Item_Fechar_Dia.Visibility = Visibility.Collapsed

        'Oculta pedido de entrega.
        Item_Pedido_Venda_Entrega.Visibility = Visibility.Collapsed

        'Oculta pedido de compra junta pedido
        Item_Pedido_Compra_Junta_Pedido.Visibility = Visibility.Collapsed

        'Oculta pedido de compra recebimento parcial
        Item_Pedido_Compra_Recebimento_Parcial.Visibility = Visibility.Collapsed

        'Oculta transforma pedido de compra
        Item_Transforma_Pedido_Compra.Visibility = Visibility.Collapsed

        'Oculta botão.
        Item_Abrir_Reserva.Visibility = Visibility.Collapsed

        'Oculta a opção de apagar movimento.
        Item_Apagar_Movimento.Visibility = Visibility.Collapsed

        'Oculta o botão
        Item_Calculo_Custo_Venda.Visibility = Visibility.Collapsed

        'Oculta o botão.
        Item_Mantem_Orcamento_Cria_Venda.Visibility = Visibility.Collapsed

        'Exibe o botão no stack panel de outras opções.
        Item_Danfe_NFCE.Visibility = Visibility.Visible

        'Oculta o botão.
        Item_Atalhos_Troca.Visibility = Visibility.Collapsed

        'Oculta a opção de copiar/colar
        Item_Copiar_Saida.Visibility = Visibility.Collapsed

        'Oculta a opção de orçamento.
        Item_Orcamento.Visibility = Visibility.Collapsed

        'Oculta a opção de transferencia.
        Item_Transferencia.Visibility = Visibility.Collapsed

        'Oculta opção de caixa.
        Item_Caixa.Visibility = Visibility.Collapsed

        'Oculta o botão.
        Grupo_Prod_Serv.Visibility = Visibility.Collapsed

        'Oculta nota ao consumidor.
        Grid_Externo_Nota_Ao_Consumidor.Visibility = Visibility.Collapsed

        'Seta o texto.
        Cab_Nome.Text = "Saídas - NFC-e"

        'Salva a raiz da tela.
        _Tela_Enum = Tela_Origem_Logs.Telas_Movimento_Saida_NFCe_Fiscal

    End Sub

#End Region

#Region " Funções Sobrescritas "
    ''' <summary>
    ''' Cria uma nova instancia de tela_enviar nfce.
    ''' </summary>
    ''' <param name="Container_Raiz">Grid que será utilizado como container.</param>
    ''' <param name="Container_Desabiltar">Grid que será desabilitado quando a tela for exibida.</param>
    ''' <remarks></remarks>
    Protected Overrides Function Instancia_Tela_Enviar_NFCe(Container_Raiz As Grid, Container_Desabiltar As Grid) As Tela_Enviar_NFe
        ' This returns the fiscal-area send screen, typed as the base Tela_Enviar_NFe that the
        ' caller expects.
        Return New Tela_Enviar_NFCe_Fiscal(Container_Raiz, Container_Desabiltar)
    End Function
    ''' <summary>
    ''' Retorna uma instancia para o manipulador do DANDE - NFC-e.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function Instancia_Classe_Danfe() As IClasse_Danfe
        ' This returns the base handler unchanged. B_NFCe_Danfe_MouseUp gets its handler only
        ' through this method, so changing it here changes the printout for this screen.
        Return MyBase.Instancia_Classe_Danfe()
    End Function
    ''' <summary>
    ''' Retorna uma instancia para a classe que manipula a topologia desta tela.
    ''' </summary>
    ''' <returns>Instancia do controlador.</returns>
    ''' <remarks>Sempre deve ser implementado para classes herdadas para referenciar o tipo correto (override). Ex.: Return New Controlador_Movimento_Saida_Tela_Saida</remarks>
    Protected Overrides Function Instancia_Controlador() As Classe_Movimento
        ' Buscar_Movimento casts its controller to this type, so when this controller is the one
        ' passed to the search, returning another type makes that cast fail.
        Return New Classe_Movimento_Saida_Tela_Saida_NFCe_Fiscal()
    End Function
    ''' <summary>
    ''' Configura os controles da tela de configurações.
    ''' </summary>
    ''' <param name="Tela">Tela de configurações que será configurada. Normalmente CType(Container_Configuracoes.Child,Tela_NFX_Configuracoes)</param>
    ''' <remarks></remarks>
    Protected Overrides Sub Configura_Tela_Configuracoes(Tela As Tela_Saidas_Configuracoes)
        'Altera o cabeçalho.
        Tela.Cab_Nome.Text = "Configurar essa Tela - NFC-e"

        'Referencia controle do menu padrões.
        With DirectCast(Tela.Item_Grid_Menu_Padoes.UserControl, Tela_Saidas_Configuracoes_Padroes)

            'referencia submenu entrar na tela.
            With DirectCast(.Item_Submenu_Entrar_Na_Tela.UserControl, UC_Saidas_Configuracoes_Padroes_Entrar_Tela)

                'Oculta alteração de modelo de nota.
                .Grid_Modelo_Nota.Visibility = Visibility.Collapsed
                ' Together with Stackpanel_Modelo_Nota_saida in the constructor and
                ' Trocar_Modelo_Nota in the swap shortcuts, this leaves no place on this screen to
                ' change the note model.
                .Modelo_Nota_Permite_Alterar.Visibility = Visibility.Collapsed
                ' Both the "allow change" and "show" options are hidden, so neither can be set
                ' from this settings screen.
                .Modelo_Nota_Mostrar.Visibility = Visibility.Collapsed

            End With

        End With

        'Referencia o controle do menu geral.
        With DirectCast(Tela.Item_Grid_Menu_Geral.UserControl, Tela_Saidas_Configuracoes_Geral)

            'Referencia o submenu geral.
            With DirectCast(.Item_Grid_Submenu_Funcionamento.UserControl, UC_Saidas_Configuracoes_Geral_Funcionamento)

                'Oculta a gravação de numeração.
                .StackPanel_Gravar_Numero_Orcamento.Visibility = Visibility.Collapsed

                'Oculta a verifiação de estoque em orçamentos.
                .StackPanel_Verificar_Estoque_Orcamento.Visibility = Visibility.Collapsed

            End With

        End With

    End Sub
#End Region

#Region "Janela DANFE - NFC-e"
    ''' <summary>
    ''' The printout opens only after the invoice exists (the fiscal documents are read again first). The base
    ''' handler (the one the menu entry runs) opens the NFC-e's DANFE and shows what stops it.
    ''' </summary>
    Public Overrides Sub B_NFCe_Danfe_MouseUp()

        'Verifica se a nota pode ser impresa.
        Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
        If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("65") = False Then
            ' The printout class is never created without this document. The dialog gets no focus
            ' target, so focus is not moved.
            Exibir_Dialogo("Atenção", "NFC-e não emitida.", Nothing, False, Nothing)
            Exit Sub
        End If

        'Exibe o danfe.
        MyBase.B_NFCe_Danfe_MouseUp()

    End Sub

#End Region

#Region "Busca Movimento - Desativa revendedor"
    ''' <summary>
    ''' Controlador must be a Classe_Movimento_Saida_Tela_Saida_NFCe_Fiscal, because it is cast with
    ''' DirectCast both to the base controller type and to this type. Any other type throws
    ''' InvalidCastException before the search opens.
    ''' </summary>
    Public Overrides Sub Buscar_Movimento(Container_Raiz As Grid, Container_Desabilitar As Grid, Retorno_Foco As Control, Controlador As Classe_Movimento, Exibir_Grade_Prod_Serv As Boolean, Optional Permite_Salvar_Filtros As Boolean = True)

        'Instancia o controlador
        Dim Controlador_Movimento_Especifico As Classe_Movimento_Saida_Tela_Saida = DirectCast(Controlador, Classe_Movimento_Saida_Tela_Saida)

        'Busca Movimentos de Saída
        Dim Titulo As String = "Saídas - Busca"

        'Cria o filtro básico
        Dim Filtro_Basico As New UC_Movimento_Busca_Filtro_Basico_Saida_Fiscal_NFCe

        'Se não permitir salvar filtros
        If Permite_Salvar_Filtros = False Then
            ' Permite_Salvar_Filtros defaults to True. When it is False, both saving and clearing
            ' stored filters are hidden.
            Filtro_Basico.B_Gravar.Visibility = Visibility.Collapsed
            Filtro_Basico.B_Limpar.Visibility = Visibility.Collapsed
        End If

        'Retorna foco apenas na movimentação de saída
        With New Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida_NFCe_Fiscal, Tela_Movimento_Saida_NFCe_Fiscal)(Titulo,
                            {"Busca_Simples_Movimento_Fiscal_NFCe", "Busca_Completa_Movimento_Fiscal_NFCe"},
                            "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                            "Nome", Filtro_Basico, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Todas,
                            DirectCast(Controlador, Classe_Movimento_Saida_Tela_Saida_NFCe_Fiscal),
                            New UC_Movimento_Busca_Filtro_Cabecalho_Saida_Fiscal(Of Classe_Movimento_Saida_Tela_Saida_NFCe_Fiscal, Tela_Movimento_Saida_NFCe_Fiscal),
                            If(Exibir_Grade_Prod_Serv, New UC_Movimento_Busca_Conteudo_Adicional(Of Classe_Movimento_Saida_Tela_Saida_NFCe_Fiscal, Tela_Movimento_Saida_NFCe_Fiscal), Nothing),
                            "Movimento_Saida_Fiscal_NFCe", Nothing)

            'Trata para permitir apenas buscar clientes neste filtro
            With Controlador_Movimento_Especifico.Controlador_Cli_For.Controlador_Filtro
                ' Only Tipo_Cliente is True, so the customer/supplier filter of this search
                ' returns customers only. The other five types are set explicitly on every call.
                .Tipo_Cliente = True
                .Tipo_Comissionado = False
                .Tipo_Fornecedor = False
                .Tipo_Funcionario = False
                .Tipo_Outros = False
                .Tipo_Revendedor = False
            End With

            'Indica que quando mudar o template, devemos mudar a forma de desenhar os itens da lista.
            AddHandler .Alterou_Template, Sub(send As Object, Nome_Template As String)

                           'Avalia se mudou para tradicional, nesta situação trocaremos o panel
                           If Nome_Template = "Busca_Completa_Movimento_Fiscal_NFCe" Then

                               'Reseta o timer
                               .Buscar.Reseta_7_Segundos()

                               'Troca o painel dos itens.
                               Dim Template_Itens As ItemsPanelTemplate = CType(.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)
                               ' The wrap panel is used only for
                               ' "Busca_Completa_Movimento_Fiscal_NFCe", the second template name
                               ' passed to the search. Any other name falls to the stack panel
                               ' branch.
                               If Not Template_Itens Is Nothing Then .ListBox_Busca.ItemsPanel = Template_Itens

                               'Se a fonte de dados for nula debemos preencher
                               If .ListBox_Busca.ItemsSource Is Nothing Then
                                   ' Filling the list first matters. The default view is read from
                                   ' ItemsSource below, and GetDefaultView returns Nothing for a
                                   ' null source, so Refresh would fail.
                                   .Controlador.Inicia_Lista_Editavel(Nothing)
                               End If

                               'Habilita o uso de wrap panel.
                               .Usar_Wrap_Panel = True

                               'Atualiza o filtro
                               CollectionViewSource.GetDefaultView(.ListBox_Busca.ItemsSource).Refresh()

                           Else 'Stack panel

                               'Troca o painel dos itens.
                               Dim Template_Itens As ItemsPanelTemplate = CType(.FindResource("ItemsPanel_Stack"), ItemsPanelTemplate)
                               ' This branch changes only the items panel. It does not reset
                               ' Usar_Wrap_Panel or the timer.
                               If Not Template_Itens Is Nothing Then .ListBox_Busca.ItemsPanel = Template_Itens

                           End If
                       End Sub

            'Indica que deve ser possível efetuar a seleção direto por uma grade de produtos com itens.
            AddHandler .Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As View_Movimento_Pesquisa)

                                               'Se foi cancelado nçao deve tratar
                                               If Cancelado Then Exit Sub

                                               'Se não foi selecionado nada não deve tratar
                                               If Entidade_Selecionada Is Nothing Then Exit Sub

                                               'Verifica se busca por itens de serviço.
                                               If .Controlador.Busca_Importacao_Itens Then

                                                   'Inicia
                                                   Dim Itens_Nao_Importados As Dictionary(Of Movimento_Item, Exception) = Nothing

                                                   'Tenta importar itens
                                                   Try
                                                       ' Only Nenhum_Item_Para_ImportarException is caught
                                                       ' here. In that case Itens_Nao_Importados stays
                                                       ' Nothing, so no error list is shown below. Any
                                                       ' other exception leaves the handler.
                                                       Itens_Nao_Importados = Me.Controlador_Movimento.Importar_Itens(.Controlador.Controlador_Itens.Lista, .Controlador.Controlador_Cli_For.Linha)
                                                   Catch ex As Nenhum_Item_Para_ImportarException
                                                       Exibir_Dialogo("Atenção", ex.Message, Retorno_Foco, False, Nothing)
                                                   End Try

                                                   'se inseriu itens com erro
                                                   If Not Itens_Nao_Importados Is Nothing AndAlso Itens_Nao_Importados.Count > 0 Then
                                                       ' The list is shown only when at least one item
                                                       ' failed. A successful import with zero failures
                                                       ' shows nothing.
                                                       UC_Movimento_Erro_Item_Nao_Importado.Exibir(Itens_Nao_Importados, Me.Tela_Raiz, Me.Tela_Em_Si, "Itens não importados", Retorno_Foco)
                                                   End If

                                               Else 'Pesquisa o movimento

                                                   'Seleciona o movimento
                                                   Try
                                                       ' The movement is loaded by its Ordem. Any failure
                                                       ' is shown in a modal dialog and the screen keeps
                                                       ' its current movement.
                                                       Me.Selecionar(Entidade_Selecionada.Ordem)
                                                   Catch ex As Exception
                                                       Dialogo_Modal.Mostrar("Erro", ex.Message, Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                                                   End Try

                                               End If

                                           End Sub

            'Se o template atual for o completo, já exibe em wrap panel.
            If .Templates.SelectedItem IsNot Nothing AndAlso CType(.Templates.SelectedItem, Template_Busca).Nome_Template = "Busca_Completa_Movimento_Fiscal_NFCe" Then

                'Troca o painel dos itens.
                Dim Template_Itens As ItemsPanelTemplate = CType(.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)
                ' Alterou_Template reacts only to later template changes, so a complete template
                ' already selected when the search opens is handled here. Unlike the handler, this
                ' path neither resets the timer nor refreshes the view.
                If Not Template_Itens Is Nothing Then .ListBox_Busca.ItemsPanel = Template_Itens

                'Se a fonte de dados for nula debemos preencher
                If .ListBox_Busca.ItemsSource Is Nothing Then
                    ' The list is filled here, as in the handler, when no source exists yet.
                    .Controlador.Inicia_Lista_Editavel(Nothing)
                End If

                'Habilita o uso de wrap panel.
                .Usar_Wrap_Panel = True

            End If

            'Abre a pesquisa
            .Abrir_Selecao(Container_Raiz, Container_Desabilitar, Retorno_Foco, "", New Thickness(), Retorno_Foco, False, True, False, False, True)
        End With

    End Sub
#End Region

#Region "Atalhos"
    ''' <summary>
    ''' Abre a tela de atalhos de troca.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Abrir_Tela_Atalhos_Troca()
        'Chama o comportamento default
        MyBase.Abrir_Tela_Atalhos_Troca()

        'oculta botões.
        With _Tela_Atalhos_Troca
            ' All nine swap buttons are collapsed first and then seven are shown again, so the
            ' order of the two loops matters. The net effect is that only Trocar_Modelo_Nota and
            ' Trocar_Tabela_Preco stay hidden, whatever the base screen set. Swapping the loops
            ' would leave all nine hidden.
            For Each Botao In {.Trocar_Cliente, .Trocar_Comissionado, .Trocar_Modelo_Nota, .Trocar_Observacoes, .Trocar_Operacao, .Trocar_Presencial, .Trocar_Tabela_Preco, .Trocar_Vendedor_1, .Trocar_Vendedor_2}
                Botao.Visibility = Visibility.Collapsed
            Next
            ' A button added to this list must also be in the first list, or its visibility stays
            ' whatever MyBase.Abrir_Tela_Atalhos_Troca left.
            For Each Botao In {.Trocar_Cliente, .Trocar_Operacao, .Trocar_Vendedor_1, .Trocar_Vendedor_2, .Trocar_Comissionado, .Trocar_Observacoes, .Trocar_Presencial}
                Botao.Visibility = Visibility.Visible
            Next
        End With
    End Sub
    ''' <summary>
    ''' Exibe os nomes dos botões.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Exibir_Tela_Atalho()
        'Se a tela for de consulta sai fora.
        If Me.Tipo_Tela = Telas_Movimento.SPED_Consultar Then Exit Sub

        'Chama comportamento default.
        MyBase.Exibir_Tela_Atalho()

        'oculta botões.
        With Tela_Atalho

            ' The same collapse-then-show pattern applies here. Of these ten, B_Enviar_Email,
            ' B_Enviar_nfe, B_Enviar_Ticket_Email, B_Folha_Despacho and B_Ticket end hidden. The
            ' other five are shown even if the base hid them.
            For Each Botao In {.B_Boleto, .B_Carne, .B_Carne_Cod, .B_Enviar_Email, .B_Enviar_nfce, .B_Enviar_nfe, .B_Enviar_Ticket_Email, .B_Fatura, .B_Folha_Despacho, .B_Ticket}
                Botao.Visibility = Visibility.Collapsed
            Next

            ' Only buttons listed here are visible after this method; removing one from this list
            ' hides it.
            For Each Botao In {.B_Boleto, .B_Carne, .B_Carne_Cod, .B_Fatura, .B_Enviar_nfce}
                Botao.Visibility = Visibility.Visible
            Next

        End With
    End Sub

#End Region

End Class
''' <summary>
''' Controle do filtro padrão da busca de saídas NFC-e.
''' </summary>
Public Class UC_Movimento_Busca_Filtro_Basico_Saida_Fiscal_NFCe
    Inherits UC_Movimento_Busca_Filtro_Basico(Of Classe_Movimento_Saida_Tela_Saida_NFCe_Fiscal, Tela_Movimento_Saida_NFCe_Fiscal)

    ''' <summary>
    ''' Indica, que quando a tela for exibida, para configurar os Cli_For para desativar ou ativar os campos que não são de saída.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Prepara_Filtros_Vendedor()

        'Executa comportamento padrão
        MyBase.Prepara_Filtros_Vendedor()

        'Adiciona vendedor
        Me._Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = True

    End Sub

    ''' <summary>
    ''' Carrega as listas de tipos de documentos e operações.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()

        'Oculta a lista de operações.
        Me.Stack_Tipo_Operacao.Visibility = Visibility.Collapsed

    End Sub

End Class
''' <summary>
''' Classe que exibe a tela de consulta ao serviço de Área Fiscal.
''' </summary>
''' <remarks></remarks>
Public Class Tela_NFe_Consulta_Situacao_Servico_Fiscal
    Inherits Tela_NFe_Consulta_Situacao_Servico


    ''' <summary>
    ''' Every fiscal-area variant below hides only the dock/undock control and otherwise behaves as
    ''' its base screen.
    ''' </summary>
    Public Sub New(Identificacao_Documento As Identificacao_Documento)

        'Chama construtor da classe base
        MyBase.New(Identificacao_Documento)

        'Oculta os controles.
        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

    End Sub

End Class
''' <summary>
''' Classe que exibe a tela de exportação de XML de Área Fiscal.
''' </summary>
''' <remarks></remarks>
Public Class Tela_NFe_Exportar_XML_Fiscal
    Inherits Tela_NFe_Exportar_XML


    ''' <summary>
    ''' This is the same as the service status screen: only dock/undock is hidden after the base
    ''' constructor runs.
    ''' </summary>
    Public Sub New(Identificacao_Documento As Identificacao_Documento)

        'Chama construtor da classe base
        MyBase.New(Identificacao_Documento)

        'Oculta os controles.
        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

    End Sub

End Class
''' <summary>
''' Classe que exibe a tela de inutilização de notas fiscais de Área Fiscal.
''' </summary>
''' <remarks></remarks>
Public Class Tela_NFe_Inutilizacao_Fiscal
    Inherits Tela_NFe_Inutilizacao


    ''' <summary>
    ''' This is the same as the other fiscal screens: only dock/undock is hidden after the base
    ''' constructor runs.
    ''' </summary>
    Public Sub New(Identificacao_Documento As Identificacao_Documento)

        'Chama construtor da classe base
        MyBase.New(Identificacao_Documento)

        'Oculta os controles.
        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

    End Sub

End Class
''' <summary>
''' Classe que exibe a tela de web services de Área Fiscal.
''' </summary>
''' <remarks></remarks>
Public Class Tela_NFe_WebServices_Fiscal
    Inherits Tela_NFe_WebServices


    ''' <summary>
    ''' This is the same as the other fiscal screens: only dock/undock is hidden after the base
    ''' constructor runs.
    ''' </summary>
    Public Sub New(Identificacao_Documento As Identificacao_Documento)

        'Chama construtor da classe base
        MyBase.New(Identificacao_Documento)

        'Oculta os controles.
        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

    End Sub

End Class
