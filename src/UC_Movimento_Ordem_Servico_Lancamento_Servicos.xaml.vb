' A WPF user control for the services tab of a service-order (O.S.) entry screen, built on top of
' the parent screen held in Tela_Pai. On its first Loaded it builds a header control limited to
' services, with options from the parent's O.S. configuration, and puts it in
' Grid_Container_Cabecalho. That header and the edit button both send lines to Editar_Servico,
' which loads a line for editing only when the O.S. and its movement are still open. Other buttons
' remove the selected lines after a confirmation, or open a credit screen for a deposit (sinal)
' whose order number is written back to the O.S. when that screen unloads.
Imports System.ComponentModel
Imports System.Windows
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports System.Windows.Controls

Public Class UC_Movimento_Ordem_Servico_Lancamento_Servicos
    Private _Espera_Servico_Concluido As Espera_Circular
#Region "Declaração de variáveis"
    Private _Tela_Pai As Tela_Movimento_Ordem_Servico_Lancamento
    ''' <summary>
    ''' Parent screen whose Controlador, Tela_Raiz, Tela_Em_Si, DChecker and B_Gravar_2 nearly every
    ''' handler here reads, so it must be assigned before Loaded fires.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Lancamento
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Movimento_Ordem_Servico_Lancamento)
            _Tela_Pai = value
        End Set
    End Property
    WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Private _UC_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho_OS
    ''' <summary>
    ''' Stays Nothing until the first Loaded builds it; removal reads its Tabela_Por_Linha to return
    ''' focus once the list is empty.
    ''' </summary>
    Public ReadOnly Property UC_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho_OS
        Get
            Return _UC_Prod_Serv_Cabecalho
        End Get
    End Property

#End Region
#Region "Códigos Responsáveis pela interação na Tela"
    Private Sub UC_Movimento_Ordem_Servico_Lancamento_Servicos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps one flag per control instance. Loaded fires
        ' again each time the control re-enters the visual tree, and the flag keeps the header
        ' from being created and added to the grid a second time.
        Static Controle_Recursao As Boolean = False
        If Not Controle_Recursao Then
            Controle_Recursao = True
            AddHandler Tela_Pai.Controlador.Controlador_Itens.PropertyChanged, Sub(obj, args)
                                                                                    If args.PropertyName.ToLower = "lista_servicos" Then
                                                                                    End If
                                                                                End Sub
        Else
            Exit Sub
        End If
        ' Shows the concluded-service check, price table, both technicians, total and discount
        ' columns, and hides commission, label, ICMS, IPI and final price. The unit price stays
        ' editable, and serial and lot numbers go one per line.
        Dim Configuracoes As New UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes
        With Configuracoes
            .VISUALIZAR_CHECK_SERVICO_CONCLUIDO = True
            .VISUALIZAR_PROD_SERV_TABELA_PRECO = True
            .VISUALIZAR_PROD_SERV_TECNICO1 = True
            .VISUALIZAR_PROD_SERV_TECNICO2 = True
            .VISUALIZAR_PROD_SERV_COMISSIONADO = False
            .VISUALIZAR_PROD_SERV_PRECO_TOTAL = True
            .VISUALIZAR_PROD_SERV_DESCONTO_PERC = True
            .VISUALIZAR_PROD_SERV_DESCONTO_VALOR = True
            .VISUALIZAR_PROD_SERV_ETIQUETA = False
            .ALTERA_PROD_SERV_PRECO_UNITARIO = True
            .PRODUTO_SERIE_UM_POR_LINHA = True
            .PRODUTO_LOTE_UM_POR_LINHA = True
            .VISUALIZAR_PROD_SERV_PERC_ICMS = False
            .VISUALIZAR_PROD_SERV_PERC_IPI = False
            .VISUALIZAR_PROD_SERV_PRECO_FINAL = False
            .TEXTO_LABEL_PROD_SERV = "Serviços"
        End With
        ' Restricts the header to services and takes the default price table, whether to keep
        ' technicians 1 and 2, and whether a zero price is allowed from the configuration. The
        ' DirectCast throws InvalidCastException if the configuration is another type. The lambda
        ' routes the header's edit requests to Editar_Servico.
        _UC_Prod_Serv_Cabecalho = New UC_Movimento_Prod_Serv_Cabecalho_OS(Tela_Pai.Controlador, Configuracoes, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                                         UC_Movimento_Prod_Serv_Cabecalho_OS.Somente_Tipo_Especifico.Somente_Servico,
                                                                         DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).TABELA_PRECO_PADRAO_SERVICO_OS,
                                                                         DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).MANTER_TECNICO1,
                                                                         DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).MANTER_TECNICO2, True, Sub(Linha) Editar_Servico(Linha),
                                                                            DirectCast(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).PERMITE_PRECO_ZERO_SERVICO, False)
        Grid_Container_Cabecalho.Children.Add(_UC_Prod_Serv_Cabecalho)
    End Sub
    Private Sub Button_Editar_Item_Click(sender As Object, e As RoutedEventArgs) Handles Button_Editar_Item.Click
        ' With no selection, SelectedItem is Nothing, and Editar_Servico shows the "select a
        ' service" message instead of failing.
        Editar_Servico(DirectCast(DataGrid_Servicos_Utilizados.SelectedItem, Movimento_Item))
    End Sub
    Private Sub B_Remover_Linha_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Linha.Click
        Tela_Pai.DChecker.Forcar_Carregar(True)
        If DataGrid_Servicos_Utilizados.SelectedItems.Count = 0 Then
            Exibir_Dialogo("Remover", "Selecione ao menos um serviço para remover.", B_Remover_Linha)
        Else
            ' The removal itself runs only in the Dialogo_Concluido handler below, so nothing
            ' changes until the user answers; "Não" is the default button.
            Dim D_Remover As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover o(s) serviço(s) selecionado(s)?",
                                                New String() {"Sim", "Não"},
                                                New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing,
                                                B_Remover_Linha, False, "", True, False)
            AddHandler D_Remover.Dialogo_Concluido, Sub(d, args)
                                                        If d.Botao_Selecionado = "Não" Then Exit Sub
                                                        ' The selection is copied into a list before the
                                                        ' controller removes the lines, so the removal does
                                                        ' not change the collection while it is still being
                                                        ' enumerated.
                                                        Dim ListaRemover As New List(Of Movimento_Item_Saida)(DataGrid_Servicos_Utilizados.SelectedItems.Cast(Of Movimento_Item_Saida))
                                                        DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Remover_Produtos_Servicos_OS(ListaRemover)
                                                        ' Once the last service is gone the remove button
                                                        ' has nothing left to act on, so focus goes to the
                                                        ' header's entry table instead.
                                                        If Tela_Pai.Controlador.Controlador_Itens.Lista_Servicos.Count = 0 Then
                                                            d.Retorno_Foco = UC_Prod_Serv_Cabecalho.Tabela_Por_Linha
                                                        End If
                                                        ' Enables saving so that the removal can be
                                                        ' persisted.
                                                        Tela_Pai.B_Gravar_2.IsEnabled = True
                                                    End Sub
        End If
    End Sub
    Private Sub B_Informar_Sinal_Click(sender As Object, e As RoutedEventArgs) Handles B_Informar_Sinal.Click
        ' An Ordem of 0 means the O.S. has not been saved yet. A deposit needs a saved O.S., so
        ' focus is sent to the save button.
        If Tela_Pai.Controlador.Linha.Ordem = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Servicos, "Atenção", "É necessário gravar uma O.S. antes.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Tela_Pai.B_Gravar_2, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            ' A non-zero credit order means a deposit is already linked, which allows only one
            ' deposit per O.S.
            If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Credito_Cli_For <> 0 Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Servicos, "Atenção", "Já foi lançado um sinal para esta O.S.", Nothing, Nothing,
                               False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Informar_Sinal, Nothing, "", TextAlignment.Center, False, True, False)
            Else
                Inicializar_Tela_Lancamento_Credito_Cliente_Empresa()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks run in this order: closed O.S., then a movement already posted to stock or finance,
    ''' then no line given. Only when all of them pass is the line handed to Edita_Linha, focus
    ''' moved on from the header, and old error messages cleared from this control.
    ''' </summary>
    Public Sub Editar_Servico(Linha As Movimento_Item)
        Tela_Pai.DChecker.Forcar_Carregar(True)
        Dim L As Movimento_Item_Saida = Nothing
        If DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Fechada Then
            Exibir_Dialogo("Atenção", "Esta O.S. ja foi fechada e não pode ser editada.", Button_Editar_Item)
            L = Nothing
        Else
            ' Or evaluates both flags; either one alone blocks editing.
            If Tela_Pai.Controlador.Linha.Efetivado_Estoque Or Tela_Pai.Controlador.Linha.Efetivado_Financeiro Then
                Exibir_Dialogo("Atenção", "Esta saida ja foi efetivada e não pode ser editada.", Button_Editar_Item)
                L = Nothing
            Else
                L = Linha
                If L Is Nothing Then
                    Exibir_Dialogo("Editar", "Selecione um serviço para editar.", Button_Editar_Item)
                Else
                    Tela_Pai.Controlador.Controlador_Itens.Edita_Linha(L)
                    _UC_Prod_Serv_Cabecalho.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
                    Funcoes.Limpa_Mensagens_Erro(Me)
                End If
            End If
        End If
        L = Nothing
    End Sub
    ''' <summary>
    ''' Sets up the credit screen, registering its Unloaded handler and filling its fields before
    ''' showing it, so it opens already linked to this O.S. and its client.
    ''' </summary>
    Private Sub Inicializar_Tela_Lancamento_Credito_Cliente_Empresa()
        Dim T As New Tela_Lanc_Credito_Ordem_Servico(B_Informar_Sinal)
        AddHandler T.Unloaded, Sub()
                                   Call New UiCallback(Sub()
                                                           ' A non-zero Ordem means the credit was saved. Its
                                                           ' order is stored on the O.S. and the O.S. is saved
                                                           ' at once. If the screen closed without saving, the
                                                           ' O.S. is left untouched.
                                                           If T.Controlador.Linha.Ordem <> 0 Then
                                                               DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Ordem_Credito_Cli_For = T.Controlador.Linha.Ordem
                                                               Tela_Pai.Controlador.Gravar_Linha()
                                                           End If
                                                           ' Focus goes to the save button while it is enabled,
                                                           ' otherwise back to the deposit button.
                                                           If Tela_Pai.B_Gravar_2.IsEnabled Then
                                                               Tela_Pai.B_Gravar_2.Focus()
                                                           Else
                                                               B_Informar_Sinal.Focus()
                                                           End If
                                                       End Sub).Invoke()

                               End Sub
        With T.Controlador.Detalhe_Cli_For
            ' The flag is set before the O.S. client's Ordem, Codigo and Nome are copied in, and
            ' cleared afterwards.
            .Desabilita_Buscas = True
            .Valor_Salvar = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Ordem
            .Valor_Chave = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Codigo
            .Valor_Detalhe = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Nome
            .Desabilita_Buscas = False
        End With
        ' The date comes from the controller's MSSQL_GetDate rather than from the local clock.
        T.Controlador.Linha.Data = T.Controlador.MSSQL_GetDate()
        ' Both descriptions carry the O.S. number; for O.S. 1520 each reads "Referente à OS 1520".
        T.Controlador.Linha.Descricao = "Referente à OS " & DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Numero
        T.Controlador.Linha.Descricao_Destino = "Referente à OS " & DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Numero
        T.Controlador.Acao_Valor_Movimentado = 1
        T.Controlador.Numero_Ordem_Servico = DirectCast(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Numero
        T.Controlador.Descricao_Ordem_Servico = True
        T.Padding = New Thickness(2, 0, 2, 0)
        ' Shown only after every field is set, so the user sees the filled-in values.
        T.Exibir_Tela_Fora_Menu(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)
    End Sub
    ''' <summary>
    ''' Shared message helper: a medium dialog with centred text and no custom buttons. Focus
    ''' returns to Retorno_Foco when it closes, and Dialogo_Erro is passed through to
    ''' Dialogo.Exibir.
    ''' </summary>
    Public Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As UIElement = Nothing, Optional Dialogo_Erro As Boolean = False)
        Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
                      Nothing, Retorno_Foco, Nothing, "", TextAlignment.Center, Dialogo_Erro, True, False)
    End Sub
#End Region

End Class
