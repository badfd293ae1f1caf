' A WPF screen that either delivers pending items of future-delivery sales or cancels such
' deliveries; the Boolean given to the constructor picks the mode and is passed on to
' Classe_Movimento_Prod_Serv_VEF. The typed client, sequence and date range are copied into the
' controller's search filter, and Preencher_Historico fills Lista, which the grid shows either row
' by row or grouped (Lista_Agrupada). Exibindo_Lista_Agrupada decides which row type every handler
' casts to. The per-row button builds a Movimento_Item so the user can pick series or lots.
' Concluir (F2 or the button) goes through Balao_Gravar to Gravar, then to the result dialogs, and
' each successful path ends in Limpar_Valores.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports System.Windows.Input
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Movimento_Prod_Serv_VEF
    Inherits JaltaRioTela_Acoplavel


#Region "Propriedades"

    ''' <summary>
    ''' Identifies this screen both to the F1 help and to Grava_Log.
    ''' </summary>
    Private _Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Movimento_Prod_Serv_VEF
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    ''' <summary>
    ''' Created in the constructor and set as the DataContext, so the XAML bindings and every
    ''' handler here share this one instance.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Movimento_Prod_Serv_VEF
    Public ReadOnly Property Controlador As Classe_Movimento_Prod_Serv_VEF
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' A new instance is assigned on each lookup in Prepara_Fornecedor_Cliente. Because the field
    ''' is WithEvents, the Terminou_Pesquisa handler moves to whichever instance the field currently
    ''' holds.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Read when the field is initialized, as the screen is constructed, and checked only when
    ''' MENU_CONFIGURAR_TELA is chosen.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.VENDA_ENTREGA_FUTURA

    Private _Espera_Circular As Espera_Circular
#End Region

#Region "Construtores"

    ''' <summary>
    ''' Entregar True gives the delivery mode and False gives the cancellation mode. Later code
    ''' reads the mode back from Controlador.Entrega rather than from this parameter.
    ''' </summary>
    Public Sub New(ByVal Entregar As Boolean)
        _Controlador = New Classe_Movimento_Prod_Serv_VEF(Entregar)

        ' Isto chama o método InitializeComponent declarado no arquivo XAML.
        InitializeComponent()

        ' The texts are appended with &= to whatever the XAML already sets. In cancellation mode
        ' the button is widened to 160 for its label and Coluna_Detalhe is hidden.
        If Entregar Then
            Cab_Nome.Text &= "Entregar Itens"
            B_Concluir.Content &= "Concluir Entrega"
        Else
            Cab_Nome.Text &= "Cancelamento"
            B_Concluir.Content &= "Cancelar Entrega"
            B_Concluir.Width = 160
            Coluna_Detalhe.Visibility = Windows.Visibility.Collapsed
        End If

        ' Assigned after InitializeComponent, once the XAML elements exist.
        Me.DataContext = _Controlador
    End Sub

#End Region

#Region "Clicou Lupa"

    ''' <summary>
    ''' Opens a client search, not a supplier search (Fornecedor False), seeded with the typed code.
    ''' A selection moves focus to TextBox_Sequencia, and a cancel returns it to the client code
    ''' box.
    ''' </summary>
    Private Sub TextBox_Cliente_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Cliente_Codigo.Clicou_Lupa
        Prepara_Fornecedor_Cliente(TextBox_Sequencia, TextBox_Cliente_Codigo.Text, TextBox_Cliente_Codigo, False)
    End Sub

#End Region

#Region "Pesquisa"

    ''' <summary>
    ''' A cancelled search leaves the client filter untouched. On a selection, the Cli_For's Codigo,
    ''' Ordem and Nome are written between Desabilita_Buscas True and False, the same bracket
    ''' Pesquisar uses when it clears these fields.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        If Cancelado Then Exit Sub

        _Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Desabilita_Buscas = True
        _Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
        _Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
        _Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
        _Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Desabilita_Buscas = False

    End Sub

    ''' <summary>
    ''' Has no parameters so the F11 shortcut can call it directly.
    ''' </summary>
    Private Sub B_Busca_Click() Handles B_Busca.Click
        Pesquisar()
    End Sub

#End Region

#Region "KeyDown"

    ''' <summary>
    ''' e.Handled starts as True and only Case Else resets it. Listed keys are therefore consumed
    ''' even when their button is disabled, in which case they do nothing.
    ''' </summary>
    Private Sub Tela_Movimento_Prod_Serv_VEF_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' Each shortcut focuses its button before running the same handler a click would.
                If B_Concluir.IsEnabled Then
                    B_Concluir.Focus()
                    B_Concluir_Entrega_Click()
                End If
            Case Key.F5
                If B_Limpar.IsEnabled Then
                    B_Limpar.Focus()
                    B_Limpar_Click()
                End If
            Case Key.F11
                If B_Busca.IsEnabled Then
                    B_Busca.Focus()
                    B_Busca_Click()
                End If
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Loaded"

    ''' <summary>
    ''' Loaded can fire more than once for a WPF element, so this flag limits the initial focus move
    ''' to the first time.
    ''' </summary>
    Private _focoInicialAplicado As Boolean
    Private Sub Tela_Movimento_Prod_Serv_VEF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If _focoInicialAplicado Then Exit Sub
        _focoInicialAplicado = True

        ' Moves focus to the next focusable control in tab order, so the user can type
        ' immediately.
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

#Region "Menu"

    ''' <summary>
    ''' Only MENU_CONFIGURAR_TELA is acted on; any other menu item falls through the Select without
    ''' effect.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)
        Dim Item_Clicado As String = Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioMenuItem))

        Select Case Item_Clicado
            Case "MENU_CONFIGURAR_TELA"
                'Se não tiver permissão, abre um dialago bloqueando a abertura
                If Not _Permite_Abrir_Configuracao Then
                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_em_Si,
                                   "Atenção",
                                   "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                                   , , , , Tamanhos_Dialogo_Modal.Medio,
                                   ,
                                   Menu_Opcoes)

                    Exit Sub
                End If

                Dim U As New UC_Movimento_Prod_Serv_VEF_Configuracoes
                Modulo_Animacoes.Exibir_Tela(U, Tela_Raiz, Tela_em_Si)
        End Select
    End Sub

    ''' <summary>
    ''' A filial with Utilizo_Modulos_Fiscais is refused before anything else. Otherwise the
    ''' grouping is flipped at once, unless the list on display has series or lots already chosen,
    ''' in which case the user must confirm first.
    ''' </summary>
    Private Sub B_Agrupar_Click(sender As Object, e As RoutedEventArgs) Handles B_Agrupar.Click

        'Verifica se deve agrupar mesmo
        Dim Existe_Dados As Boolean = False

        If Filial_Atual.Instancia.Utilizo_Modulos_Fiscais Then
            Dialogo.Exibir(Tela_Raiz,
                           Tela_em_Si,
                           "Atenção",
                           "Esta filial utiliza o sistema para operações fiscais e portanto não é permitido agrupar itens.",
                           , , , , Tamanhos_Dialogo_Modal.Medio)
            Exit Sub
        End If

        ' Only rows of type Lote or Serie count. For example, one Lote row with two entries in
        ' Lista_Utilizados_Lotes makes Existe_Dados True, while a Serie row with empty lists does
        ' not.
        If Controlador.Exibindo_Lista_Agrupada Then
            Existe_Dados = Controlador.Lista_Agrupada.Where(
                Function(Item As Produtos_Agrupados_VEF)
                    Return (New Object() {ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Lote),
                                          ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serie)}).Contains(Item.Tipo_Prod_Serv) _
                        And (
                            Item.Lista_Utilizados_Lotes.Count > 0 Or
                            Item.Lista_Utilizados_Series.Count > 0
                        )
                End Function).Count > 0
        Else
            Existe_Dados = Controlador.Lista.Where(
                Function(Item As View_Movimento_Prod_Serv_Detalhe_Estoque)
                    Return (New Object() {ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Lote),
                                          ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serie)}).Contains(Item.Tipo_Prod_Serv) _
                        And (
                            Item.Lista_Utilizados_Lotes.Count > 0 Or
                            Item.Lista_Utilizados_Series.Count > 0
                        )
                End Function).Count > 0
        End If

        If Existe_Dados Then
            ' "Não" is given as the default button, and the message says "agrupar" or "desagrupar"
            ' according to the current view.
            Dim Dialogo_Agrupar As New Dialogo(Tela_Raiz,
                                 Tela_em_Si,
                                 "Atenção",
                                 "Ao " & If(Controlador.Exibindo_Lista_Agrupada,
                                            "desagrupar itens",
                                            "agrupar itens") & ", as séries ou lotes selecionados serão limpas. Deseja continuar?",
                                 {"Sim", "Não"},
                                 {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                 ,
                                 "Não",
                                 Tamanhos_Dialogo_Modal.Medio,
                                 ,
                                 B_Agrupar
                                 )

            AddHandler Dialogo_Agrupar.Dialogo_Concluido,
                Sub(D As Dialogo, Args As Dialogo_Concluido_EventArgs)
                    If D.Botao_Selecionado = "Não" Then Exit Sub

                    Inverter_Agrupamento()

                End Sub
            ' The flip then happens only inside the dialog callback, when the answer is not "Não".
            Exit Sub
        End If

        Inverter_Agrupamento()

    End Sub

    ''' <summary>
    ''' Only starts the balloon. The actual work runs when Balao_Gravar raises Verifica_Sucesso.
    ''' </summary>
    Private Sub B_Concluir_Entrega_Click() Handles B_Concluir.Click

        Balao_Gravar.Iniciar()

    End Sub

    ''' <summary>
    ''' Cancelar_Animacoes is set before Concluir runs; Concluir reports both success and failure
    ''' through its own dialogs.
    ''' </summary>
    Private Sub Balao_Gravar_Verifica_Sucesso(sender As Object, e As JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Gravar.Verifica_Sucesso
        e.Cancelar_Animacoes = True

        Concluir()

    End Sub

    ''' <summary>
    ''' Clears the filters and results and returns focus to the first filter field.
    ''' </summary>
    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        Limpar_Valores()
        TextBox_Cliente_Codigo.Focus()
    End Sub

    ''' <summary>
    ''' With nothing selected, only a warning is shown and no history screen opens.
    ''' </summary>
    Private Sub B_Historico_Click(sender As Object, e As RoutedEventArgs) Handles B_Historico.Click
        If DataGrid_Resultados.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz,
                           Tela_em_Si,
                           "Atenção",
                           "Selecione ao menos um produto para visualizar seu histórico.",
                           , , , , Tamanhos_Dialogo_Modal.Medio,
                           ,
                           B_Historico)
            Exit Sub
        End If

        ' A grouped row shows the history of its first item, the one its columns are read from.
        Dim Item As View_Movimento_Prod_Serv_Detalhe_Estoque = If(Controlador.Exibindo_Lista_Agrupada,
                                                                  CType(DataGrid_Resultados.SelectedItem, Produtos_Agrupados_VEF).Itens.First,
                                                                  CType(DataGrid_Resultados.SelectedItem, View_Movimento_Prod_Serv_Detalhe_Estoque))

        Dim U As New UC_Movimento_Prod_Serv_VEF_Historico(Item, B_Historico)
        Modulo_Animacoes.Exibir_Tela(U, Tela_Raiz, Tela_em_Si)

    End Sub

    ''' <summary>
    ''' Builds a Movimento_Item from the clicked row, using the overload that matches the current
    ''' view, and opens the series or lot picker. A row whose type is neither series nor lot opens
    ''' nothing.
    ''' </summary>
    Private Sub JaltaRioDataGridColuna_Botao_Botao_Clicado(sender As Object, e As Botao_Clicado_EventArgs)
        Dim View_Itens As Movimento_Item = Nothing

        If Controlador.Exibindo_Lista_Agrupada Then
            Dim Item As Produtos_Agrupados_VEF = CType(e.Item, Produtos_Agrupados_VEF)

            View_Itens = Retorna_Movimento_Item(Item)

        Else
            Dim Item As View_Movimento_Prod_Serv_Detalhe_Estoque = CType(e.Item, View_Movimento_Prod_Serv_Detalhe_Estoque)

            View_Itens = Retorna_Movimento_Item(Item)

        End If

        ' Quantidade was copied from the row's Nova_Entrega, so a zero quantity means the user has
        ' not yet said how much is delivered and nothing can be picked.
        If View_Itens.Linha_Banco_Dados.Quantidade = 0 Then
            Dialogo.Exibir(Tela_Raiz,
                           Tela_em_Si,
                           "Atenção",
                           "Informe a quantidade que será entregue.",
                           , , , , Tamanhos_Dialogo_Modal.Medio,
                           ,
                           e.Botao)
            Exit Sub
        End If

        If View_Itens.Linha_Banco_Dados.Tipo = ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serie) Then
            Dim U As New UC_Detalhe_Prod_Serv_Serie_Saida(View_Itens, e.Botao)
            Modulo_Animacoes.Exibir_Tela(U, Tela_Raiz, Tela_em_Si)
        ElseIf View_Itens.Linha_Banco_Dados.Tipo = ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Lote) Then
            ' Tela_Saida is set to True before the lot screen is shown with the prepared item.
            Dim Tela As New ProdServLoteDetail(e.Botao)
            Tela.Tela_Saida = True
            Tela.Item_Atual = View_Itens

            Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_em_Si)
        End If

    End Sub

#End Region

#Region "B_Limpar_Click"

    ''' <summary>
    ''' Brings the grid back to the ungrouped column layout, the same one Inverter_Agrupamento uses
    ''' for the ungrouped view. Coluna_Complemento is touched only when MOSTRAR_COLUNA_COMPLEMENTO
    ''' is on, so with that setting off the column keeps its XAML visibility.
    ''' </summary>
    Private Sub Limpar_Valores()
        DataGrid_Resultados.Desagrupar_Tudo()

        Controlador.Limpar_Valores()

        Coluna_Data.Visibility = Windows.Visibility.Visible
        Coluna_Sequencia.Visibility = Windows.Visibility.Visible
        If Controlador.Controlador_Configuracoes.MOSTRAR_COLUNA_COMPLEMENTO Then
            Coluna_Complemento.Visibility = Visibility.Visible
        End If

    End Sub

#End Region

#Region "Inverte Agrupamento"

    Private Sub Inverter_Agrupamento()

        ' The grid is ungrouped before the controller swaps the list it exposes.
        DataGrid_Resultados.Desagrupar_Tudo()

        _Controlador.Inverter_Agrupamento()
        ' Grouped rows hide the date, sequence and (when configured) complement columns. Ungrouped
        ' rows show them again.
        If _Controlador.Exibindo_Lista_Agrupada Then
            Coluna_Data.Visibility = Windows.Visibility.Collapsed
            Coluna_Sequencia.Visibility = Windows.Visibility.Collapsed
            If Controlador.Controlador_Configuracoes.MOSTRAR_COLUNA_COMPLEMENTO Then
                Coluna_Complemento.Visibility = Visibility.Collapsed
            End If
        Else
            Coluna_Data.Visibility = Windows.Visibility.Visible
            Coluna_Sequencia.Visibility = Windows.Visibility.Visible
            If Controlador.Controlador_Configuracoes.MOSTRAR_COLUNA_COMPLEMENTO Then
                Coluna_Complemento.Visibility = Visibility.Visible
            End If
        End If

    End Sub

#End Region

#Region "Retorna Movimento_Item"

    ''' <summary>
    ''' Delivery mode instantiates the line from Classe_Movimento_Saida_VEF and cancellation mode
    ''' from Classe_Movimento_Entrada_VEF. The row's product data and Nova_Entrega, as Quantidade,
    ''' are then copied into the new line.
    ''' </summary>
    Private Function Retorna_Movimento_Item(ByVal Item As View_Movimento_Prod_Serv_Detalhe_Estoque) As Movimento_Item

        Dim Itens As Classe_Movimento = Nothing
        If Controlador.Entrega Then
            Itens = New Classe_Movimento_Saida_VEF
        Else
            Itens = New Classe_Movimento_Entrada_VEF
        End If

        Dim View_Itens As Movimento_Item = Itens.Controlador_Itens.Instanciar_Linha()

        View_Itens.Linha_Banco_Dados.Ordem_Prod_Serv = Item.Ordem_Prod_Serv
        View_Itens.Linha_Banco_Dados.Codigo = Item.Codigo_Prod_Serv
        View_Itens.Linha_Banco_Dados.Nome = Item.Nome_Prod_Serv
        View_Itens.Linha_Banco_Dados.Quantidade = Item.Nova_Entrega
        View_Itens.Linha_Banco_Dados.Tipo = Item.Tipo_Prod_Serv
        View_Itens.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais = Item.Qtde_Fracionada_Casas_Decimais

        ' The row's own series or lots become the line's selection. Lista_Utilizados receives
        ' those of every row in Controlador.Lista, this one included. For example, with rows A
        ' {S1} and B {S2, S3}, the picker for either row gets three entries.
        If Item.Tipo_Prod_Serv = ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serie) Then
            View_Itens.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie = Item.Lista_Utilizados_Series
            For Each Prod_Serv As View_Movimento_Prod_Serv_Detalhe_Estoque In Controlador.Lista
                Observable.AddRange(View_Itens.Controlador_Movimento_Item_Serie.Lista_Utilizados, Prod_Serv.Lista_Utilizados_Series)
            Next

        ElseIf Item.Tipo_Prod_Serv = ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Lote) Then
            View_Itens.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote = Item.Lista_Utilizados_Lotes
            For Each Prod_Serv As View_Movimento_Prod_Serv_Detalhe_Estoque In Controlador.Lista
                Observable.AddRange(View_Itens.Controlador_Movimento_Item_Lote.Lista_Utilizados, Prod_Serv.Lista_Utilizados_Lotes)
            Next

        End If

        Return View_Itens
    End Function

    ''' <summary>
    ''' Same as the overload above, but for a grouped row. It gathers used series or lots across
    ''' Controlador.Lista_Agrupada instead of Controlador.Lista.
    ''' </summary>
    Private Function Retorna_Movimento_Item(ByVal Item As Produtos_Agrupados_VEF) As Movimento_Item

        Dim Itens As Classe_Movimento = Nothing
        If Controlador.Entrega Then
            Itens = New Classe_Movimento_Saida_VEF
        Else
            Itens = New Classe_Movimento_Entrada_VEF
        End If

        Dim View_Itens As Movimento_Item = Itens.Controlador_Itens.Instanciar_Linha()

        View_Itens.Linha_Banco_Dados.Ordem_Prod_Serv = Item.Ordem_Prod_Serv
        View_Itens.Linha_Banco_Dados.Codigo = Item.Codigo_Prod_Serv
        View_Itens.Linha_Banco_Dados.Nome = Item.Nome_Prod_Serv
        View_Itens.Linha_Banco_Dados.Quantidade = Item.Nova_Entrega
        View_Itens.Linha_Banco_Dados.Tipo = Item.Tipo_Prod_Serv
        '@ FRACIONADO
        View_Itens.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais = Item.Qtde_Fracionada_Casas_Decimais


        If Item.Tipo_Prod_Serv = ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serie) Then
            View_Itens.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie = Item.Lista_Utilizados_Series
            For Each Prod_Serv As Produtos_Agrupados_VEF In Controlador.Lista_Agrupada
                Observable.AddRange(View_Itens.Controlador_Movimento_Item_Serie.Lista_Utilizados, Prod_Serv.Lista_Utilizados_Series)
            Next

        ElseIf Item.Tipo_Prod_Serv = ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Lote) Then
            View_Itens.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote = Item.Lista_Utilizados_Lotes
            For Each Prod_Serv As Produtos_Agrupados_VEF In Controlador.Lista_Agrupada
                Observable.AddRange(View_Itens.Controlador_Movimento_Item_Lote.Lista_Utilizados, Prod_Serv.Lista_Utilizados_Lotes)
            Next

        End If

        Return View_Itens
    End Function
#End Region

#Region "Pesquisar"

    ''' <summary>
    ''' Rebuilds the filter from the screen on every search. The client fields are first cleared to
    ''' 0/0/"", so any Ordem and Nome left by a previous search selection are discarded. Afterwards
    ''' only Valor_Chave is set, from the code typed in the box.
    ''' </summary>
    Private Sub Pesquisar()

        Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Valor_Chave = 0
        Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Valor_Salvar = 0
        Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Valor_Detalhe = ""
        Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Desabilita_Buscas = False

        '='Preenche Cliente
        If TextBox_Cliente_Codigo.Text <> "" Then
            Controlador.Controlador_Filtro_Busca.Detalhe_Cli_For.Valor_Chave = Conversao_Int64.Eval(TextBox_Cliente_Codigo.Text)
        End If

        '='Preenche Sequencia
        If TextBox_Sequencia.Text <> "" Then
            Controlador.Controlador_Filtro_Busca.Numero_Sequencia = Conversao_Int64.Eval(TextBox_Sequencia.Text)
        Else
            Controlador.Controlador_Filtro_Busca.Numero_Sequencia = Nothing
        End If

        '='Preenche Data Inicial
        If DatePicker_Data_Inicial.Text <> "" Then
            Controlador.Controlador_Filtro_Busca.Data_Inicial = Conversao_DateTime.Eval(DatePicker_Data_Inicial.Text)
        Else
            Controlador.Controlador_Filtro_Busca.Data_Inicial = Nothing
        End If

        '='Preenche Data Final
        If DatePicker_Data_Final.Text <> "" Then
            ' The time is appended so the whole final day is included: a typed day D becomes D
            ' 23:59:59.
            Controlador.Controlador_Filtro_Busca.Data_Final = Conversao_DateTime.Eval(DatePicker_Data_Final.Text & " 23:59:59")
        Else
            Controlador.Controlador_Filtro_Busca.Data_Final = Nothing
        End If

        ' The emptiness check below looks at Lista, the ungrouped list.
        Controlador.Preencher_Historico()

        '='Verifica se existem registros
        If Controlador.Lista.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz,
                           Tela_em_Si,
                           "Atenção",
                           "Nenhum registro encontrado.",
                           , , ,
                           ,
                           Tamanhos_Dialogo_Modal.Medio, , TextBox_Cliente_Codigo)

            Exit Sub
        End If

    End Sub

#End Region

#Region "Concluir"

    ''' <summary>
    ''' Gravar receives the Sequencia of the delivery line in delivery mode, or of the cancellation
    ''' line otherwise. When Gravar returns False, Mensagem_Erro is shown and the screen keeps its
    ''' values, so the user can correct them and retry.
    ''' </summary>
    Private Sub Concluir()

        Dim Entrega As Boolean

        Entrega = Controlador.Entrega

        If Entrega Then
            If Not Controlador.Gravar(Controlador.Controlador_Movimento_Entrega_VEF.Linha.Sequencia) Then
                Dialogo.Exibir(Tela_Raiz,
                               Tela_em_Si,
                               "Atenção",
                               Controlador.Mensagem_Erro,
                               , , , ,
                               , , B_Concluir)

                Exit Sub
            End If
        Else
            If Not Controlador.Gravar(Controlador.Controlador_Movimento_Cancelamento_VEF.Linha.Sequencia) Then
                Dialogo.Exibir(Tela_Raiz,
                               Tela_em_Si,
                               "Atenção",
                               Controlador.Mensagem_Erro,
                               , , , ,
                               , , B_Concluir)

                Exit Sub
            End If
        End If


        ' After a delivery, "Sim" simply clears the screen, through the Limpar_Valores after the
        ' If. "Não" clears it and then asks about printing. "Não" to that second question clears
        ' again, while "Sim" opens the receipt for the line's Ordem and then clears.
        If Entrega Then
            Dim Dialogo_Sucesso As Dialogo
            Dialogo_Sucesso = Dialogo.Exibir(Tela_Raiz,
                                             Tela_em_Si,
                                             "Sucesso",
                                             "Entrega realizada. Deseja informar nova entrega?",
                                             {"Sim", "Não"},
                                             {"Estilo_Botao_Salvar", "Estilo_Botao_Busca"},
                                             False, "Não",
                                             Tamanhos_Dialogo_Modal.Medio,
                                             ,
                                             B_Concluir)

            AddHandler Dialogo_Sucesso.Dialogo_Concluido,
                Sub(D As Dialogo, Args As Dialogo_Concluido_EventArgs)

                    If D.Botao_Selecionado = "Não" Then

                        Limpar_Valores()

                        Dim Dialogo_Imprimir As Dialogo

                        Dialogo_Imprimir = New Dialogo(Tela_Raiz,
                                                       Tela_em_Si,
                                                       "Sucesso",
                                                       "Deseja imprimir o Recibo de Entrega de Itens?",
                                                       {"Sim", "Não"},
                                                       {"Estilo_Botao_Salvar", "Estilo_Botao_Busca"},
                                                       ,
                                                       "Não",
                                                       Tamanhos_Dialogo_Modal.Medio)

                        AddHandler Dialogo_Imprimir.Dialogo_Concluido,
                            Sub(D1 As Dialogo, Args1 As Dialogo_Concluido_EventArgs)

                                If D1.Botao_Selecionado = "Não" Then

                                    Limpar_Valores()

                                    Exit Sub

                                End If

                                ' Both dialog callbacks run later, after Concluir has returned, so
                                ' the Ordem is read when the user answers the print question.
                                Dim Tela As New Tela_Rel_Recibo_Entrega_Futura(If(Controlador.Entrega,
                                                                                  Controlador.Controlador_Movimento_Entrega_VEF.Linha.Ordem,
                                                                                  Controlador.Controlador_Movimento_Cancelamento_VEF.Linha.Ordem))
                                Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_em_Si)

                                Limpar_Valores()

                            End Sub
                    End If
                    Limpar_Valores()
                End Sub
        Else
            ' A cancellation ends with a single Ok dialog, and closing it clears the screen.
            Dim Dialogo_Sucesso As Dialogo
            Dialogo_Sucesso = Dialogo.Exibir(Tela_Raiz,
                                             Tela_em_Si,
                                             "Sucesso",
                                             "Cancelamento realizado.",
                                             {"Ok"},
                                             {"Estilo_Botao_Salvar", "Estilo_Botao_Busca"},
                                             False, "Não",
                                             Tamanhos_Dialogo_Modal.Medio)

            AddHandler Dialogo_Sucesso.Dialogo_Concluido,
                Sub(D As Dialogo, Args As Dialogo_Concluido_EventArgs)
                    Limpar_Valores()

                End Sub
        End If
    End Sub

#End Region

#Region "Prepara Fornecedor / Cliente"

    ''' <summary>
    ''' Creates a fresh search window on each call. Fornecedor sets the title and makes Tipo_Cliente
    ''' and Tipo_Fornecedor opposites, and every other type is switched off. Only active records are
    ''' listed, three per page.
    ''' </summary>
    Private Sub Prepara_Fornecedor_Cliente(ByVal Retorno_Foco As Control, ByVal Texto_Inicial As String, ByVal Retorno_Foco_Cancelamento As Control, Optional ByVal Fornecedor As Boolean = True)

        '= Cria o Controle de pesquisa
        Me._Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                                         (If(Fornecedor, "Fornecedores", "Clientes") & " - Busca"),
                                         {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                         "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                         "Nome",
                                         New CustomerSupplierSearchFilterView(),
                                         , , , , , , , , , , , ,
                                         New Classe_Cli_For(False, False))

        ' Photos are requested whenever the user changes the search template. At first they are
        ' requested only for the complete layout.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template,
            Sub()
                Me._Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
            End Sub

        '= Define o layout inicialmente exibido
        Me._Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (Me._Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor") 'Deve ser antes da criação do controlador da pesquisa
        Dim _Filtro As Classe_Configuracoes_Filtros_Cli_For = Me._Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
        _Filtro.Limpar_Propriedades()
        _Filtro.Tipo_Cliente = Not Fornecedor
        _Filtro.Tipo_Comissionado = False
        _Filtro.Tipo_Outros = False
        _Filtro.Tipo_Revendedor = False
        _Filtro.Tipo_Fornecedor = Fornecedor
        _Filtro.Tipo_Funcionario = False
        _Filtro.Registros_Pagina = 3
        _Filtro.Ativo = True

        ' The search window is at least as large as this screen currently is.
        Me._Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        Me._Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        '= Chama a pesquisa
        Me._Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Raiz,
                                                      Tela_em_Si,
                                                      Retorno_Foco,
                                                      Texto_Inicial,
                                                      New Thickness(50, 60, 50, 60),
                                                      Retorno_Foco_Cancelamento,
                                                      ,
                                                      Botoes_Controle_Tela.Mostrar_Chanfro)

    End Sub

#End Region

#Region "Imprimir"

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click

        ' OrElse keeps .Linha from being read when the delivery controller is Nothing. A Sequencia
        ' of 0 also counts as no delivery recorded.
        If Controlador.Controlador_Movimento_Entrega_VEF Is Nothing OrElse Controlador.Controlador_Movimento_Entrega_VEF.Linha.Sequencia = 0 Then
            Dialogo.Exibir(Tela_Raiz,
                       Tela_em_Si,
                       "Atenção",
                       "Não existe entrega realizada para imprimir o recibo de entrega.", , , , , Tamanhos_Dialogo_Modal.Medio, , B_Imprimir)
            Exit Sub
        End If

    End Sub

#End Region

#Region "Log"

    ''' <summary>
    ''' Logs under the Vendas module at Normal level. The record carries the Sequencia of the
    ''' delivery or cancellation line, depending on the mode, and the current filial's Ordem.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Vendas,
                                      Tela_Enum,
                                      Tipo,
                                      Funcoes_Util_Dados.Nivel_Log.Normal,
                                      Descricao,
                                      If(Controlador.Entrega,
                                         Controlador.Controlador_Movimento_Entrega_VEF.Linha.Sequencia,
                                         Controlador.Controlador_Movimento_Cancelamento_VEF.Linha.Sequencia),
                                      0,
                                      "- Tela: Vendas VEF",
                                      Filial_Atual.Instancia.Ordem)
    End Sub

    ''' <summary>
    ''' Only template columns are handled. For Tamanho, Cor, Edição and Produto / Serviço, sorting
    ''' by the code path switches the cell template to the one highlighting the code, and any other
    ''' sort path switches it to the one highlighting the name. For example, sorting Cor by
    ''' Codigo_Cor gives Template_Cor_Destaque_Codigo.
    ''' </summary>
    Private Sub DataGrid_Resultados_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Resultados.Alterou_Ordenacao

        If Not TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then Exit Sub

        Dim _Coluna As JaltaRioDataGridColuna_Template = e.Coluna
        Select Case _Coluna.Header
            Case "Tamanho"
                If e.SortMemberPath = "Codigo_Tamanho" Then
                    _Coluna.CellTemplate = Me.FindResource("Template_Tamanho_Destaque_Codigo")
                Else
                    _Coluna.CellTemplate = Me.FindResource("Template_Tamanho_Destaque_Nome")
                End If

            Case "Cor"
                If e.SortMemberPath = "Codigo_Cor" Then
                    _Coluna.CellTemplate = Me.FindResource("Template_Cor_Destaque_Codigo")
                Else
                    _Coluna.CellTemplate = Me.FindResource("Template_Cor_Destaque_Nome")
                End If

            Case "Edição"
                If e.SortMemberPath = "Codigo_Edicao" Then
                    _Coluna.CellTemplate = Me.FindResource("Template_Edicao_Destaque_Codigo")
                Else
                    _Coluna.CellTemplate = Me.FindResource("Template_Edicao_Destaque_Nome")
                End If

        End Select

        ' Product columns are checked after the Select, so the same pattern also applies to a
        ' column headed "Produto / Serviço".
        If e.Coluna.Header = "Produto / Serviço" Then
            If e.SortMemberPath = "Codigo_Prod_Serv" Then
                _Coluna.CellTemplate = Me.FindResource("Template_Produto_Destaque_Codigo")
            Else
                _Coluna.CellTemplate = Me.FindResource("Template_Produto_Destaque_Nome")
            End If
        End If


    End Sub

#End Region


End Class
