' Implements the services tab of a maintenance service-order screen. On its first load it builds a
' services-only header control from the parent screen's controller settings and places it in a
' container. Editing, removal and completion toggling all go through the parent's controller, and
' each is first checked against posting state, permissions and whether the order is closed.
' Tela_Pai must be set before the control loads, because every handler reaches the controller
' through it.
Imports S9_Telas.UC_Movimento_Prod_Serv_Cabecalho
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Imports Xceed.Wpf.DataGrid
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes

Partial Public Class UC_Movimento_Ordem_Servico_Manutencao_Servicos

    Dim _Pin_Tecnico_1 As Integer = 0
    Dim _Pin_Tecnico_2 As Integer = 0

    Dim _Espera_Servico_Concluido As Espera_Circular

    Dim _Localizando As Boolean

    ''' <summary>
    ''' Must be assigned before Loaded fires: the load handler, the dialogs and every guard read
    ''' Tela_Pai.Controlador without checking for Nothing.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao

    ''' <summary>
    ''' Stays Nothing until the first Loaded event runs, so Editar_Servico's use of Busca_ProdServ
    ''' relies on the control having loaded.
    ''' </summary>
    Dim _UC_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho_OS

    Public ReadOnly Property UC_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho_OS
        Get
            Return _UC_Prod_Serv_Cabecalho
        End Get
    End Property


    Private Sub UC_Movimento_Ordem_Servico_Manutencao_Servicos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance. WPF can raise Loaded
        ' again when the control re-enters the visual tree, and this guard stops a second
        ' subscription and a second header control from being added.
        Static Loaded As Boolean = False

        If Loaded Then Exit Sub

        Loaded = True


        ' CType throws InvalidCastException if the controller is not this exact generic movement
        ' type. The handler is Shared, so the subscription holds no reference back to this
        ' control.
        AddHandler CType(Tela_Pai.Controlador, Classe_Movimento(Of Movimento_Item_Saida, Classe_Movimento_Item_Saida_Tela_Ordem_Servico)).Controlador_Itens.PropertyChanged, AddressOf OnItensPropertyChanged


        ' Shows the completion checkbox, price table, both technicians, totals and discounts.
        ' Hides the commissioned person, label, tax percentages and final price. Unit-price
        ' editing follows the controller's configuration flag.
        Dim Configuracoes As New Movimento_Prod_Serv_Cabecalho_Configuracoes
        Configuracoes.VISUALIZAR_CHECK_SERVICO_CONCLUIDO = True
        Configuracoes.VISUALIZAR_PROD_SERV_TABELA_PRECO = True
        Configuracoes.VISUALIZAR_PROD_SERV_TECNICO1 = True
        Configuracoes.VISUALIZAR_PROD_SERV_TECNICO2 = True
        Configuracoes.VISUALIZAR_PROD_SERV_COMISSIONADO = False
        Configuracoes.VISUALIZAR_PROD_SERV_PRECO_TOTAL = True
        Configuracoes.VISUALIZAR_PROD_SERV_DESCONTO_PERC = True
        Configuracoes.VISUALIZAR_PROD_SERV_DESCONTO_VALOR = True
        Configuracoes.VISUALIZAR_PROD_SERV_ETIQUETA = False
        Configuracoes.ALTERA_PROD_SERV_PRECO_UNITARIO = Tela_Pai.Controlador.Controlador_Configuracao.PERMITE_ALTERAR_PRECO_UNITARIO

        ' Serial-numbered and lot items are entered one per line rather than grouped.
        Configuracoes.PRODUTO_SERIE_UM_POR_LINHA = True
        Configuracoes.PRODUTO_LOTE_UM_POR_LINHA = True

        Configuracoes.VISUALIZAR_PROD_SERV_PERC_ICMS = False
        Configuracoes.VISUALIZAR_PROD_SERV_PERC_IPI = False

        Configuracoes.VISUALIZAR_PROD_SERV_PRECO_FINAL = False

        Configuracoes.TEXTO_LABEL_PROD_SERV = "Serviço"

        ' Restricts the header to services and passes the default service price table, the
        ' keep-technician flags, the edit permission and the zero-price rule. The lambda lets the
        ' header trigger edits through Editar_Servico, so those edits pass the same checks as the
        ' edit button.
        _UC_Prod_Serv_Cabecalho = New UC_Movimento_Prod_Serv_Cabecalho_OS(Tela_Pai.Controlador, _
                                                                          Configuracoes, _
                                                                          Tela_Pai.Tela_Raiz, _
                                                                          Tela_Pai.Tela_Em_Si, _
                                                                          UC_Movimento_Prod_Serv_Cabecalho_OS.Somente_Tipo_Especifico.Somente_Servico, _
                                                                          CType(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).TABELA_PRECO_PADRAO_SERVICO_OS, _
                                                                          CType(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).MANTER_TECNICO1, _
                                                                          CType(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).MANTER_TECNICO2, _
                                                                          Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS, _
                                                                          Sub(Linha As Movimento_Item) Editar_Servico(Linha), _
                                                                          CType(Tela_Pai.Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).PERMITE_PRECO_ZERO_SERVICO, _
                                                                          False _
                                                                          )


        ' The header only becomes visible once it is added to this container.
        Grid_Container_Cabecalho.Children.Add(_UC_Prod_Serv_Cabecalho)

    End Sub

    Private Shared Sub OnItensPropertyChanged(obj As Object, args As System.ComponentModel.PropertyChangedEventArgs)
        ' The property name is lowercased first, so "Lista_Servicos" in any casing matches.
        Select Case args.PropertyName.ToLower
            Case "lista_servicos"
        End Select
    End Sub

    Private Sub Button_Editar_Item_Click(sender As Object, e As RoutedEventArgs) Handles Button_Editar_Item.Click

        ' With no row selected, SelectedItem is Nothing and Editar_Servico shows its "select a
        ' service" message. That message appears only if the movement has not already been posted,
        ' because the posting check runs first.
        Editar_Servico(CType(DataGrid_Servicos_Utilizados.SelectedItem, Movimento_Item))

    End Sub

    Public Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As System.Windows.UIElement = Nothing)

        ' Shows a single-message dialog with default buttons, large size and centred text.
        ' Retorno_Foco is passed through as the dialog's return-focus element.
        S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Titulo, Mensagem, _Botoes_Texto:=Nothing, _Botoes_Estilo:=Nothing, _Padrao_Escape:=False, _Default_Ok:="", _Tamanho:=Tamanhos_Dialogo_Modal.Grande, _UC:=Nothing, _Retorno_Foco:=Retorno_Foco, _CallBack:=Nothing, _Nome_Estilo_Borda:="", _Alinhamento_Mensagem:=TextAlignment.Center)

    End Sub


    ''' <summary>
    ''' The checks run in a fixed order: posted to stock or finance, then no item, then no
    ''' permission, then a closed order. Only after all of them does the item go to the controller's
    ''' Edita_Linha.
    ''' </summary>
    Public Sub Editar_Servico(Linha As Movimento_Item)

        Dim Produto_Lote As Movimento_Item_Saida = Nothing

        ' "=" binds tighter than Or, so this reads Estoque Or (Financeiro = True). For example,
        ' Estoque True and Financeiro False still blocks the edit.
        If Tela_Pai.Controlador.Linha.Efetivado_Estoque Or Tela_Pai.Controlador.Linha.Efetivado_Financeiro = True Then
            Exibir_Dialogo("Atenção", "Esta saida ja foi efetivada e não pode ser editada.", UC_Prod_Serv_Cabecalho.Busca_ProdServ)
            Produto_Lote = Nothing
            Exit Sub
        End If


        ' A Nothing argument stays Nothing here. A non-Nothing item of another type makes CType
        ' throw instead of returning Nothing.
        Produto_Lote = CType(Linha, Movimento_Item_Saida)

        If Produto_Lote Is Nothing Then
            Exibir_Dialogo("Atenção", "Selecione um serviço para editar.", UC_Prod_Serv_Cabecalho.Busca_ProdServ)
            Exit Sub
        End If


        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS Then
            Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para editar serviços.", Button_Editar_Item)
            Exit Sub
        End If

        ' When the order is closed, focus returns to the parent's New button rather than to this
        ' tab.
        If CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Fechada Then
            Exibir_Dialogo("Atenção", "Essa OS já está fechada e não pode ser alterada.", Tela_Pai.B_Novo)
            Exit Sub
        End If

        With CType(Tela_Pai.Controlador, Classe_Movimento(Of Movimento_Item_Saida, Classe_Movimento_Item_Saida_Tela_Ordem_Servico)).Controlador_Itens
            .Edita_Linha(Produto_Lote)
        End With


        ' Asks WPF to move keyboard focus to the next focusable element relative to the header
        ' control after the line is handed over for editing.
        _UC_Prod_Serv_Cabecalho.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        Produto_Lote = Nothing

    End Sub

    Private Sub B_Remover_Linha_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Linha.Click

        ' Checked before permission and closed state, so an empty selection always gets this
        ' message first.
        If DataGrid_Servicos_Utilizados.SelectedItems.Count = 0 Then
            Exibir_Dialogo("Atenção", "Selecione ao menos um serviço para remover.", B_Remover_Linha)
            Exit Sub
        End If

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS Then
            Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para remover serviços.", B_Remover_Linha)
            Exit Sub
        End If

        If CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Fechada Then
            Exibir_Dialogo("Atenção", "Essa OS já está fechada e não pode ser alterada.", Tela_Pai.B_Novo)
            Exit Sub
        End If


        ' Yes/No confirmation with "Não" as the default button and B_Remover_Linha as the focus
        ' target. Nothing is removed until Dialogo_Concluido fires.
        Dim Dialogo_Remover As New Dialogo(Tela_Pai.Tela_Raiz, _
                                                   Tela_Pai.Tela_Em_Si, _
                                                   "Atenção", _
                                                   "Deseja realmente remover o(s) serviço(s) selecionado(s)?", _
                                                    New String() {"Sim", "Não"}, _
                                                    New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, _
                                                    False, _
                                                    "Não", _
                                                    Tamanhos_Dialogo_Modal.Media, _
                                                    Nothing, _
                                                    B_Remover_Linha, _
                                                    False, _
                                                    "", _
                                                    True, _
                                                    False)

        AddHandler Dialogo_Remover.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)
                                                          ' Only an exact "Não" aborts. Any other
                                                          ' Botao_Selecionado value goes on to remove the
                                                          ' items.
                                                          If d.Botao_Selecionado = "Não" Then
                                                              Exit Sub
                                                          End If

                                                          ' The selection is read when the dialog completes,
                                                          ' not when the button was clicked. It is copied into
                                                          ' a list first because removing rows can change the
                                                          ' grid's selection. Cast throws if any selected row
                                                          ' is not a Movimento_Item_Saida.
                                                          Dim Itens_Remover As New List(Of Movimento_Item_Saida)(DataGrid_Servicos_Utilizados.SelectedItems.Cast(Of Movimento_Item_Saida))

                                                          CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Remover_Produtos_Servicos_OS(Itens_Remover)
                                                          ' Enables saving so that the removal can be
                                                          ' persisted by the parent screen.
                                                          Tela_Pai.B_Gravar.IsEnabled = True

                                                      End Sub

    End Sub


    Private Async Sub B_Transformar_Servicos_Click(sender As Object, e As RoutedEventArgs) Handles B_Transformar_Servicos.Click

        Dim Itens_Mudar As New List(Of Movimento_Item_Saida)

        ' Only the rows selected in the grid are sent. An empty selection skips the controller
        ' call entirely.
        Itens_Mudar = New List(Of Movimento_Item_Saida)(DataGrid_Servicos_Utilizados.SelectedItems.Cast(Of Movimento_Item_Saida))

        If Itens_Mudar.Count > 0 Then
            CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Passar_Servicos_Concluido_Nao_Concluido(Itens_Mudar)
        End If


        ' Awaiting 100 ms lets the dispatcher process pending UI updates from the change before
        ' focus is set.
        Await Task.Delay(100)
        B_Transformar_Servicos.Focus()

    End Sub

    Private Async Sub B_Passar_Nao_Concluidos_Concluidos_Click(sender As Object, e As RoutedEventArgs) Handles B_Passar_Nao_Concluidos_Concluidos.Click

        Dim Itens_Mudar As New List(Of Movimento_Item_Saida)

        ' Ignores the grid selection and takes every non-deleted item whose database row is not
        ' marked Servico_Concluido. For example, three items with one concluded sends two.
        Itens_Mudar = New List(Of Movimento_Item_Saida)(From I As Movimento_Item_Saida In CType(Tela_Pai.Controlador, S9_Classes.Classe_Saida_Tela_Ordem_Servico).Controlador_Itens.Lista_Sem_Excluidos Where Not I.Linha_Banco_Dados.Servico_Concluido)

        If Itens_Mudar.Count > 0 Then
            CType(Tela_Pai.Controlador, S9_Classes.Classe_Saida_Tela_Ordem_Servico).Passar_Servicos_Concluido_Nao_Concluido(Itens_Mudar)
        End If

        Await Task.Delay(100)
        ' Focus goes to B_Transformar_Servicos here as well, after the same 100 ms wait.
        B_Transformar_Servicos.Focus()

    End Sub


End Class
