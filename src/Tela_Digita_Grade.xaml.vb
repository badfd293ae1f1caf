' A WPF screen for entering size-and-colour products into a grid and handing the resulting list
' back to its caller. The user types or searches for a product code. Losing focus on that field
' looks the product up and can fetch a unit price and ICMS/IPI percentages into the shared
' Classe_Digita_Grade controller. The user then picks a colour, which the controller validates
' into size combinations, and B_Ok loads the rows into the grid. The product lookup has to run
' before B_Ok, because B_Ok refuses to load while the lookup has left an error. B_Retorna_Grade
' raises Terminou_Selecao with the controller's list after the closing animation; the same
' controller is the DataContext for all bindings.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Classes

Public Class Tela_Digita_Grade

    'Variaveis 
    Private _Espera_Circular_Tela As New S9_Funcoes.Espera_Circular
    ''' <summary>
    ''' Control that gets keyboard focus after the screen is hidden by B_Cancelar_Click.
    ''' </summary>
    Dim _Retorno_Foco As Control

    '##################################PARAMETROS P/ TELA_BUSCA AVANCADA#
    '##################################DE MOVIMENTOS + PRODSERV
    Dim _Localizando As Boolean = False
    ''' <summary>
    ''' Price table used by the product lookup; when above zero the unit price is fetched from it,
    ''' and zero skips the price search.
    ''' </summary>
    Dim _Ordem_Tabela_Preco As Integer = 0

    '##################################
    Dim _Estado_Cliente_Saida As String = ""
    ''' <summary>
    ''' The state and operation pairs below are passed to Verifica_Classe_Imposto, the Saida pair
    ''' when output validation is required and the Entrada pair when entry validation is required.
    ''' </summary>
    Dim _Estado_Cliente_Entrada As String = ""
    Dim _Operacao_Saida As S9_Classe_Dados.Operacoes = Nothing
    Dim _Operacao_Entrada As S9_Classe_Dados.Operacoes = Nothing
    Dim _Obriga_Validar_Classe_Imposto_Entrada As Boolean
    Dim _Obriga_Validar_Classe_Imposto_Saida As Boolean
    ''' <summary>
    ''' Passed unchanged to both tax class checks in Buscar_Produto_Grade_LostFocus.
    ''' </summary>
    Dim _Cli_For_Utiliza_Simples_Nacional As Boolean = False
    '################################################################
    Sub New(ByVal Retorno_Foco As Control, Estado_Cliente_Saida As String, Operacao_Saida As S9_Classe_Dados.Operacoes, _
            Estado_Cliente_Entrada As String, Operacao_Entrada As S9_Classe_Dados.Operacoes, _
            Optional ByVal Habilita_Barra_Precos As Boolean = False, _
            Optional ByVal Obriga_Validar_Classe_Imposto_Saida As Boolean = True, _
            Optional ByVal Obriga_Validar_Classe_Imposto_Entrada As Boolean = True, _
            Optional ByVal Ordem_Tabela_Preco As Integer = 0, _
            Optional ByVal Cli_For_Utiliza_Simples_Nacional As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()

        ' Stored so B_Cancelar_Click can restore focus where the caller was.
        _Retorno_Foco = Retorno_Foco

        '#####################################TELA_BUSCA_AVANCADA#
        '#####################################TELA_BUSCA_AVANCADA#
        _Obriga_Validar_Classe_Imposto_Entrada = Obriga_Validar_Classe_Imposto_Entrada
        _Obriga_Validar_Classe_Imposto_Saida = Obriga_Validar_Classe_Imposto_Saida
        _Cli_For_Utiliza_Simples_Nacional = Cli_For_Utiliza_Simples_Nacional

        ' The IPI field is editable only when entry tax classes are validated.
        IPI_Campo.IsEnabled = Obriga_Validar_Classe_Imposto_Entrada

        ' Without the price bar, grid columns 4 to 9 are hidden by index, so reordering columns in
        ' the XAML changes which ones disappear.
        If Habilita_Barra_Precos Then
            Barra_Preco.Visibility = Windows.Visibility.Visible
        Else
            Grid_Produtos_Grade.Columns(4).Visibility = Windows.Visibility.Collapsed
            Grid_Produtos_Grade.Columns(5).Visibility = Windows.Visibility.Collapsed
            Grid_Produtos_Grade.Columns(6).Visibility = Windows.Visibility.Collapsed
            Grid_Produtos_Grade.Columns(7).Visibility = Windows.Visibility.Collapsed
            Grid_Produtos_Grade.Columns(8).Visibility = Windows.Visibility.Collapsed
            Grid_Produtos_Grade.Columns(9).Visibility = Windows.Visibility.Collapsed
        End If
        '############################################################
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = False Then
            Coluna_Adicional2.Visibility = Windows.Visibility.Collapsed
            Coluna_Adicional3.Visibility = Windows.Visibility.Collapsed
            Coluna_Adicional4.Visibility = Windows.Visibility.Collapsed
            Coluna_Adicional5.Visibility = Windows.Visibility.Collapsed
        End If

        _Ordem_Tabela_Preco = Ordem_Tabela_Preco
        _Estado_Cliente_Saida = Estado_Cliente_Saida
        _Operacao_Saida = Operacao_Saida
        _Estado_Cliente_Entrada = Estado_Cliente_Entrada
        _Operacao_Entrada = Operacao_Entrada
        ' The remove buttons get the controller explicitly so their bindings resolve against the
        ' same instance as the rest of the screen; reading Controlador here is what first creates
        ' it.
        PART_Remover.DataContext = Controlador
        Part_Remover_Todos.DataContext = Controlador

        Me.DataContext = Controlador

    End Sub


    ''' <summary>
    ''' Raised only from B_Retorna_Grade_Click, after the hide animation, with the controller's own
    ''' collection rather than a copy.
    ''' </summary>
    Public Event Terminou_Selecao(ByVal Lista_Produtos_Grade As ObjectModel.ObservableCollection(Of S9_Classe_Dados.View_Movimento_Prod_Serv))
    ''' <summary>
    ''' Declared WithEvents so the controller's Validar_Cor_Tamanho_Produto event reaches this
    ''' screen.
    ''' </summary>
    Private WithEvents _Controlador As S9_Classes.Classe_Digita_Grade
    ''' <summary>
    ''' Created lazily on first read and then reused, so every binding and handler works on one
    ''' controller per screen.
    ''' </summary>
    Public ReadOnly Property Controlador As S9_Classes.Classe_Digita_Grade
        Get
            If _Controlador Is Nothing Then
                _Controlador = New S9_Classes.Classe_Digita_Grade
            End If
            Return _Controlador
        End Get
    End Property


    ''' <summary>
    ''' Blocks any typed text that Funcoes.Verifica_Tecla_Integer rejects by returning an empty
    ''' string, so only accepted characters reach the field.
    ''' </summary>
    Private Sub Etiqueta_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Etiqueta.PreviewTextInput
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Swaps a column's cell template to highlight the part that matches the new sort key. For
    ''' example, sorting "Tamanho" by Codigo_Tamanho uses Template_Tamanho_Destaque_Codigo, and any
    ''' other sort path uses the name template. Headers are matched by their literal text, so
    ''' renaming a header stops its swap.
    ''' </summary>
    Private Sub Grid_Produtos_Grade_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles Grid_Produtos_Grade.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then

            Dim coluna_grade As JaltaRioDataGridColuna_Template = TryCast(e.Coluna, JaltaRioDataGridColuna_Template)

            Select Case coluna_grade.Header
                Case "Tamanho"
                    If e.SortMemberPath = "Codigo_Tamanho" Then
                        coluna_grade.CellTemplate = Me.FindResource("Template_Tamanho_Destaque_Codigo")
                    Else
                        coluna_grade.CellTemplate = Me.FindResource("Template_Tamanho_Destaque_Nome")
                    End If
                    Return

                Case "Cor"
                    If e.SortMemberPath = "Codigo_Cor" Then
                        coluna_grade.CellTemplate = Me.FindResource("Template_Cor_Destaque_Codigo")
                    Else
                        coluna_grade.CellTemplate = Me.FindResource("Template_Cor_Destaque_Nome")
                    End If
                    Return
                Case "Unidade"
                    If e.SortMemberPath = "Codigo_Unidade_Venda" Then
                        coluna_grade.CellTemplate = Me.FindResource("Template_Unidade_Venda_Destaque_Codigo")
                    Else
                        coluna_grade.CellTemplate = Me.FindResource("Template_Unidade_Venda_Destaque_Nome")
                    End If
                    Return

            End Select

        End If
    End Sub

    Private Sub Buscar_Produto_Grade_LostFocus() Handles Buscar_Produto_Grade.LostFocus

        ' Empty text, "0" or more than 20 characters clears the current product and photo without
        ' querying anything.
        If String.IsNullOrWhiteSpace(Buscar_Produto_Grade.Text) OrElse Buscar_Produto_Grade.Text = "0" OrElse Buscar_Produto_Grade.Text.Length > 20 Then
            Controlador.Produto = New S9_Classe_Dados.View_Movimento_Prod_Serv
            Controlador.Foto_Produto_Atual = Nothing
            Return
        End If
        Try

            Dim Movimento_Item = New S9_Classes.Movimento_Item(Nothing)

            Movimento_Item.Acha_Produto(Buscar_Produto_Grade.Text)
            ' A code that resolves to anything other than a Produto type is treated like an
            ' unknown code and clears the product silently.
            If Movimento_Item.Linha_Banco_Dados.Tipo <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv._Produto) Then
                Controlador.Produto = New S9_Classe_Dados.View_Movimento_Prod_Serv
                Controlador.Foto_Produto_Atual = Nothing
                Return
            End If

            If _Ordem_Tabela_Preco > 0 Then
                ' Looks up the price for this product in the configured table, then copies it into
                ' both the item and the controller.
                Movimento_Item.Controlador_Prod_Serv.Buscar_Preco(Movimento_Item.Controlador_Prod_Serv.Linha.Ordem, _Ordem_Tabela_Preco, False, True)
                Movimento_Item.Preco_Unitario = Movimento_Item.Controlador_Prod_Serv.Controlador_Precos.Preco_Buscado
                Controlador.Preco_Unitario = Movimento_Item.Preco_Unitario
            End If

            Controlador.Produto = Movimento_Item.Linha_Banco_Dados

            ' If both validation flags are set, the entry check runs second and overwrites the
            ' output result, so only the last check decides the percentages. If neither flag is
            ' set, cic stays Nothing and both percentages become 0.
            Dim cic As S9_Classe_Dados.View_Classe_Imposto_Operacao = Nothing
            If _Obriga_Validar_Classe_Imposto_Saida Then
                cic = Movimento_Item.Verifica_Classe_Imposto(_Estado_Cliente_Saida, _Operacao_Saida, _Cli_For_Utiliza_Simples_Nacional)
            End If

            If _Obriga_Validar_Classe_Imposto_Entrada Then
                cic = Movimento_Item.Verifica_Classe_Imposto(_Estado_Cliente_Entrada, _Operacao_Entrada, _Cli_For_Utiliza_Simples_Nacional)
            End If

            ' A percentage is used only when the tax class exists and marks that tax as
            ' calculated; otherwise it is 0.
            Controlador.Percentual_ICMS = If(cic Is Nothing OrElse cic.ICMS_Calcula_Norm = False, 0, cic.ICMS_Percentual_Norm)
            Controlador.Percentual_IPI = If(cic Is Nothing OrElse cic.IPI_Calcula = False, 0, cic.IPI_Percentual)


        Catch ex As Exception

            ' The message stays on the field and is what B_Ok_Click checks before loading grade
            ' products.
            Buscar_Produto_Grade.Mensagem_Erro = ""
            Buscar_Produto_Grade.Mensagem_Erro = ex.Message

        End Try


    End Sub


    Private Sub B_Recomecar_Click() Handles B_Recomecar.Click
        ' Confirmation defaults to "Não"; only a "Sim" answer resets the screen through
        ' Recomecar_Listar_Grade.
        Dim Dialogo As New Dialogo(Me.Tela_Raiz_Digita_Grade, Me.Tela_Em_Si_Digita_Grade, "Atenção", "Deseja limpar todas as informações digitadas e recomeçar?", _
                                   New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", , , Buscar_Produto_Grade)
        AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)
                                                  If d.Botao_Selecionado = "Não" Then
                                                      Return
                                                  End If
                                                  Controlador.Recomecar_Listar_Grade()
                                              End Sub


    End Sub

    Private Sub Buscar_Produto_Grade_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Buscar_Produto_Grade.Clicou_Lupa
        ' Opens the advanced product search limited to grade products. The type selector is
        ' disabled, the title drops " e Serviços", and every type filter except Tipo_Grade is
        ' switched off.
        Dim Selecao As New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv._Busca_Grade, True, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", , , _
                                                        New UC_Texto_Adicional_Busca_Avancada_2)
        If Selecao.Expander_Buscar.Content IsNot Nothing AndAlso TypeOf (Selecao.Expander_Buscar.Content) Is UC_ProdServ_Busca_Avancada_Filtro_Consulta_2 Then
            Dim uc_filtro As UC_ProdServ_Busca_Avancada_Filtro_Consulta_2 = CType(Selecao.Expander_Buscar.Content, UC_ProdServ_Busca_Avancada_Filtro_Consulta_2)
            uc_filtro.StackPanel_Tipo.IsEnabled = False
        End If

        Selecao.Label_Titulo.Text = Selecao.Label_Titulo.Text.Replace(" e Serviços", "")
        Selecao.Grid_Opcoes.Visibility = Windows.Visibility.Visible
        Selecao.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Prod_Serv = "P"
        Selecao.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Grade = True
        Selecao.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Normal = False
        Selecao.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Edicao = False
        Selecao.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Lote = False
        Selecao.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Serie = False
        Selecao.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Servico = False

        ' Adds the extra buttons panel only if the search screen has none, showing stock detail
        ' and hiding the other buttons.
        If Selecao.UC_Botoes_Adicionais Is Nothing Then
            Dim UC_Botoes_Adicionais As New UC_ProdServ_Busca_Avancada_Botoes_Adicionais
            UC_Botoes_Adicionais.Encomenda.Visibility = Windows.Visibility.Collapsed
            UC_Botoes_Adicionais.Consulta_Detalhada.Visibility = Windows.Visibility.Collapsed
            UC_Botoes_Adicionais.Detalhe_Estoque.Visibility = Windows.Visibility.Visible
            UC_Botoes_Adicionais.Observacoes.Visibility = Windows.Visibility.Collapsed
            Selecao.UC_Botoes_Adicionais = UC_Botoes_Adicionais
            Selecao.Grid_Botoes_Adicionais.Visibility = Windows.Visibility.Visible
            Selecao.Grid_Botoes_Adicionais.Children.Add(UC_Botoes_Adicionais)
        End If

        Selecao.Abrir_Selecao(Tela_Raiz_Digita_Grade, Tela_Em_Si_Digita_Grade, Buscar_Cor, Buscar_Produto_Grade.Text, New Thickness(30, 60, 30, 60), Buscar_Produto_Grade)
        ' Cancelling does nothing, and picking a non-product shows a warning. Otherwise the chosen
        ' code is written into the field and the LostFocus lookup is called directly, so a search
        ' result goes through the same path as typing.
        AddHandler Selecao.Terminou_Pesquisa, Sub(Cancelado, Entidade_Selecionada)

                                                  If Cancelado = True Then Return
                                                  If Entidade_Selecionada.Linha_Banco_Dados.Tipo <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv._Produto) Then
                                                      Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade, Me.Tela_Em_Si_Digita_Grade, "Atenção", "Somente é possível selecionar produtos do tipo grade.", , , , , , , Buscar_Produto_Grade)
                                                      Return
                                                  End If

                                                  Buscar_Produto_Grade.Text = Entidade_Selecionada.Linha_Banco_Dados.Codigo
                                                  Buscar_Produto_Grade_LostFocus()
                                              End Sub


    End Sub

    Private Sub Buscar_Cor_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Buscar_Cor.Clicou_Lupa

        ' Opens the controller's colour selection, starting from the text already typed in the
        ' colour field.
        Controlador.Detalhes_Cor.Selecionar(Me.Tela_Raiz_Digita_Grade, Me.Tela_Em_Si_Digita_Grade, "Cores - Busca", B_Ok, , Buscar_Cor.Text, , , , , , , New Thickness(200, 70, 200, 70), Buscar_Cor)


    End Sub

    Private Sub B_Ok_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Ok.Click
        ' A leftover product lookup error blocks loading and is shown again instead.
        If Buscar_Produto_Grade.Mensagem_Erro <> String.Empty Then
            Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade, Me.Tela_Em_Si_Digita_Grade, "Atenção", Buscar_Produto_Grade.Mensagem_Erro, , , , , , , Buscar_Produto_Grade)
            Return
        End If
        Carrega_Produtos_Grade()

    End Sub

    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        ' Focus returns to the caller's control only in the completion callback, after the 200 ms
        ' hide finishes.
        Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True,
                                       Sub()
                                           _Retorno_Foco.Focus()
                                       End Sub)


    End Sub

    Private Sub B_Retorna_Grade_Click() Handles B_Retorna_Grade.Click
        ' An empty grade list cannot be returned; the caller's event fires only once the screen is
        ' hidden.
        If Controlador.Lista_Produtos_Grade.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade, Me.Tela_Em_Si_Digita_Grade, "Atenção", "Não há produtos do tipo grade selecionados.", , , , , , , Buscar_Produto_Grade)
            Return
        End If
        Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True,
                         Sub()

                             RaiseEvent Terminou_Selecao(Controlador.Lista_Produtos_Grade)

                         End Sub)


    End Sub

    Private Sub Buscar_Cor_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Buscar_Cor.KeyDown
        ' Only plain Tab is consumed. It preselects the first available size before focus moves
        ' on, and every other key is released again for normal handling.
        e.Handled = True
        If e.Key = Key.Tab And e.KeyboardDevice.Modifiers = ModifierKeys.None Then
            Seta_Proximo_Item_Ativo()
            Keyboard.Focus(Lista_Combinacao)
            Buscar_Cor.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            Return
        End If
        e.Handled = False
    End Sub

    Private Sub B_Selecionar_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles B_Ok.KeyDown
        e.Handled = True
        ' Shift+Tab from OK mirrors the colour field, preselecting the last available size before
        ' moving focus back.
        If e.Key = Key.Tab And e.KeyboardDevice.Modifiers = ModifierKeys.Shift Then
            Seta_Anterior_Item_Ativo()
            Keyboard.Focus(Lista_Combinacao)
            B_Ok.MoveFocus(New TraversalRequest(FocusNavigationDirection.Previous))
            Return
        End If
        e.Handled = False
    End Sub

    Private Async Sub _Controlador_Validar_Cor_Tamanho_Produto() Handles _Controlador.Validar_Cor_Tamanho_Produto
        ' Validation runs on a worker thread; after the Await the code continues on the UI thread,
        ' so dialogs and focus changes below are allowed.
        Await Task.Run(Sub() Controlador.Valida_Combinacao())
        If String.IsNullOrEmpty(Controlador.Mensagem_Erro_Validar_Lista) = False Then
            Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade, Me.Tela_Em_Si_Digita_Grade, "Atenção", Controlador.Mensagem_Erro_Validar_Lista, , , , , , , Buscar_Cor)
            Return
        End If
        ' An empty combination list means the colour has no grade for this product, so focus stays
        ' on the colour field to be corrected.
        If Controlador.Lista_Combinacao.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade, Me.Tela_Em_Si_Digita_Grade, "Atenção", "Não existe nenhuma grade com essa cor para esse produto. Favor verificar.", , , , , , , Buscar_Cor)
        Else
            Buscar_Cor.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If

    End Sub

    Private Sub Grid_Produtos_Grade_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Grid_Produtos_Grade.SelectionChanged
        If Grid_Produtos_Grade.SelectedItem Is Nothing Then
            Return
        End If

        Dim Linha As S9_Classe_Dados.View_Movimento_Prod_Serv = Grid_Produtos_Grade.SelectedItem

        ' Uses the photo already held by the selected row when there is one; otherwise the
        ' controller loads it by the row's Ordem_Prod_Serv.
        If Linha.Foto_Produto IsNot Nothing Then
            Controlador.Foto_Produto_Atual = Linha.Foto_Produto
        Else
            If String.IsNullOrEmpty(Linha.Foto_Produto) = False Then
                Controlador.Foto_Produto_Atual = Linha.Foto_Produto
            Else
                Controlador.Carrega_Foto(Linha.Ordem_Prod_Serv)
            End If
        End If

    End Sub

    Private Sub PART_Remover_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PART_Remover.Click
        If Grid_Produtos_Grade.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade, Me.Tela_Em_Si_Digita_Grade, "Atenção", "Selecione ao menos uma linha para remover.", , , , , , , PART_Remover)
            Return
        End If

        ' The selected items are copied into a separate list first, so removing them from the
        ' bound collection does not alter the set being passed.
        Dim lista_view As New List(Of S9_Classe_Dados.View_Movimento_Prod_Serv)(Grid_Produtos_Grade.SelectedItems.Cast(Of S9_Classe_Dados.View_Movimento_Prod_Serv))

        Controlador.Excluir(lista_view)

    End Sub

    Private Sub Part_Remover_Todos_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Part_Remover_Todos.Click
        ' Confirmation before clearing the whole list; on "Sim" the dialog's focus target is
        ' switched to the product field.
        Dim Dialogo As New Dialogo(Me.Tela_Raiz_Digita_Grade, Me.Tela_Em_Si_Digita_Grade, "Atenção", "Deseja realmente remover todas as grades lançadas?", _
                 New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , , , , Part_Remover_Todos, , , True)

        AddHandler Dialogo.Dialogo_Concluido, Sub(D, Args)

                                                  If D.Botao_Selecionado = "Não" Then
                                                      Return
                                                  End If
                                                  Controlador.Lista_Produtos_Grade.Clear()
                                                  D.Retorno_Foco = Buscar_Produto_Grade
                                              End Sub


    End Sub

    ''' <summary>
    ''' Keys handled at window level. Tab or Shift+Tab with focus on the colour field or OK
    ''' preselects a size entry, and F2, F5 and Esc trigger return, restart and cancel, each only
    ''' while its button is enabled.
    ''' </summary>
    Private Sub Tela_Digita_Grade_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If TypeOf e.OriginalSource Is UIElement = False Then
            Return
        End If

        ' And binds tighter than Or, so this branch is entered for every Tab press, with or
        ' without Shift.
        If e.KeyboardDevice.Modifiers = ModifierKeys.Shift And e.Key = Key.Tab Or e.Key = Key.Tab Then

            If CType(Keyboard.FocusedElement, Control).Name = Buscar_Cor.Name Then
                Seta_Proximo_Item_Ativo()
            ElseIf CType(Keyboard.FocusedElement, Control).Name = B_Ok.Name Then
                Seta_Anterior_Item_Ativo()
            End If

        End If

        ' Marked handled up front and released in the final Else, so only F2, F5 and Esc are
        ' consumed here.
        e.Handled = True
        If e.Key = Key.F2 Then
            If B_Retorna_Grade.IsEnabled Then
                B_Retorna_Grade_Click()
            End If


        ElseIf e.Key = Key.F5 Then
            If B_Recomecar.IsEnabled Then
                B_Recomecar_Click()
            End If

        ElseIf e.Key = Key.Escape Then
            If B_Cancelar.IsEnabled Then
                B_Cancelar_Click()
            End If

        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Selects the first size entry whose Existe is true; if none exists the selection is left as
    ''' it was.
    ''' </summary>
    Private Sub Seta_Proximo_Item_Ativo()

        For i = 0 To Lista_Combinacao.Items.Count - 1
            Dim item As S9_Classes.Tamanho_Qtde = Lista_Combinacao.Items(i)

            If item.Existe Then
                Lista_Combinacao.SelectedIndex = i
                Exit For
            End If


        Next


    End Sub

    ''' <summary>
    ''' Recalculates the list values through the controller whenever the value changes.
    ''' </summary>
    Private Sub Valor_Valor_Changed(sender As Object, e As RoutedEventArgs)
        Controlador.Atualiza_Valor_Lista()
    End Sub



    Private Sub Tela_Digita_Grade_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static keeps the flag per screen instance, so the initial focus move happens on the
        ' first Loaded only and not when the screen is loaded again.
        Static Carregou As Boolean = False
        If Carregou = True Then
            Return
        End If
        Carregou = True
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' Selects the last size entry whose Existe is true, scanning from the end; with none, nothing
    ''' changes.
    ''' </summary>
    Private Sub Seta_Anterior_Item_Ativo()

        For i As Integer = Lista_Combinacao.Items.Count - 1 To 0 Step -1
            Dim item As S9_Classes.Tamanho_Qtde = Lista_Combinacao.Items(i)
            If item.Existe Then
                Lista_Combinacao.SelectedIndex = i
                Exit For
            End If
        Next


    End Sub

    Private Async Sub Carrega_Produtos_Grade()
        Dim Mensagem_Erro As String = ""
        Dim Controle_Foco As Control = Buscar_Produto_Grade

        Try
            ' The controller loads the rows on a worker thread; any exception is only captured
            ' here so it can be shown as a dialog below.
            Await Task.Run(Sub() Controlador.Carrega_Produtos_Grade())
        Catch ex As Exception
            Mensagem_Erro = ex.Message
        End Try

        ' Afterwards an error shows a dialog that returns focus to the product field. Otherwise
        ' focus goes to the colour field when Nao_Limpar_Produtos is set, so another colour can be
        ' entered for the same product, and to the product field when it is not.
        Dispatcher.Invoke(Sub()
                              If Not String.IsNullOrEmpty(Mensagem_Erro) Then
                                  Dialogo.Exibir(Me.Tela_Raiz_Digita_Grade, Me.Tela_Em_Si_Digita_Grade, "Atenção", Mensagem_Erro, , , , , , , Controle_Foco)
                              ElseIf Controlador.Nao_Limpar_Produtos Then
                                  Buscar_Cor.Focus()
                              Else
                                  Buscar_Produto_Grade.Focus()
                              End If
                          End Sub)

    End Sub
End Class
