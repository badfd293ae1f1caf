' Edits the freight documents of one movement order, working on the freight sub-controller of the
' enclosing movement screen, which serves as the DataContext. On Loaded the stored order is passed
' to that controller, a new line is started, the existing documents are listed and the dirty
' checker is started. The save button follows the checker's dirty state. Saving, clearing and
' removing each reset the controller data and restart the checker. Validation errors raised on
' save are routed to the matching field here or on the NF and ICMS tabs of Slider_Menu, which is
' selected and focused after the message closes.
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_Entrega_Conhecimento_Frete

    ''' <summary>
    ''' Raised only from the completion callback of the hide animation in B_Voltar_Click, so
    ''' listeners hear it after the control has been hidden.
    ''' </summary>
    Public Event Fechou()

    Private WithEvents _DChecker As New DirtyChecker
    ''' <summary>
    ''' Set once by the constructor, applied to the controller on Loaded and used again to re-query
    ''' the list after each save.
    ''' </summary>
    Private _Ordem_Movimento As Integer
    ''' <summary>
    ''' Replaced by a new instance on every magnifier click; because it is WithEvents, the
    ''' Terminou_Pesquisa handler follows whichever instance is current.
    ''' </summary>
    Private WithEvents _Pesquisa_Transportadora As Tela_Busca_Simples(Of S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora)
    ''' <summary>
    ''' Holds the pinned transportadora key between Guarda_Dados_Persistentes and
    ''' Retorna_Dados_Persistentes; it keeps its last value when nothing is pinned.
    ''' </summary>
    Private Aux_Transportadora As Integer

#Region "Properties"

    ''' <summary>
    ''' Found by walking up the visual ancestors, so it depends on this control being placed inside
    ''' a MovementScreenBase; Controlador and every handler that reaches the controller go through
    ''' it.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As MovementScreenBase
        Get
            Return JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of MovementScreenBase)(Me, Nothing)
        End Get
    End Property
    Public ReadOnly Property Controlador As Classe_Movimento
        Get
            Return Tela_Pai.Controlador_Movimento
        End Get
    End Property

    ''' <summary>
    ''' Both tab properties look the control up in Slider_Menu on each access instead of caching it.
    ''' </summary>
    Public ReadOnly Property Aba_Entrega_Conhecimento_Frete_NF() As UC_Entrega_Conhecimento_Frete_NF
        Get
            Return Slider_Menu.Retorna_UserControl(Of UC_Entrega_Conhecimento_Frete_NF)()
        End Get
    End Property

    Public ReadOnly Property Aba_Entrega_Conhecimento_Frete_Icms() As UC_Entrega_Conhecimento_Frete_Icms
        Get
            Return Slider_Menu.Retorna_UserControl(Of UC_Entrega_Conhecimento_Frete_Icms)()
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Only the order is stored here; the controller is reached in Loaded, after the control sits
    ''' under its parent screen.
    ''' </summary>
    Sub New(Ordem_Movimento As Integer)
        InitializeComponent()

        _Ordem_Movimento = Ordem_Movimento
    End Sub

#Region "Funções de Tela"

    Private Sub UC_Entrega_Conhecimento_Frete_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Try

            ' The order must be set before Nova_Linha, and the DataContext is assigned only after
            ' the new line exists, so the bindings attach to it.
            Controlador.Controlador_Conhecimentos_Frete.Ordem_Movimento = _Ordem_Movimento
            Controlador.Controlador_Conhecimentos_Frete.Nova_Linha()

            DataContext = Controlador.Controlador_Conhecimentos_Frete

            Preencher_Lista()

            ' The checker starts only after the line is bound and the list is filled; the same
            ' Start call follows each save, clear and removal once the data has been reset.
            _DChecker.Container = Me
            _DChecker.Start()

            Busca_Codigo_Transportadora.Focus()

        Catch ex As Exception
            ' Any failure in the steps above, including one raised from Preencher_Lista, ends up
            ' here as a message dialog.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub
    ''' <summary>
    ''' Esc, F2 and F5 act like Voltar, Gravar and Limpar, but only while the button is enabled.
    ''' Focus moves to the button first, as a mouse click would, so the focused editor loses focus
    ''' before the action runs.
    ''' </summary>
    Private Sub UC_Entrega_Conhecimento_Frete_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key

            Case Key.Escape

                If B_Voltar.IsEnabled Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If

            Case Key.F2

                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If

            Case Key.F5

                If B_Limpar.IsEnabled Then
                    B_Limpar.Focus()
                    B_Limpar_Click()
                End If

        End Select
    End Sub
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Returns without closing when the checker reports unsaved changes and the user does not
        ' confirm leaving.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return

        ' The hide runs over 300 and raises Fechou from its completion callback.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou(), False, Nothing)

    End Sub
    ''' <summary>
    ''' Save flow: clear old field errors, write the line, re-list the documents of
    ''' _Ordem_Movimento, restart the checker, then clear the form. Setting e.Ocorreu_Erro in any
    ''' catch tells B_Gravar that the save failed.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try

            Funcoes.Limpa_Mensagens_Erro(Me)
            Controlador.Controlador_Conhecimentos_Frete.Gravar_Linha()
            Controlador.Controlador_Conhecimentos_Frete.Pesquisar(_Ordem_Movimento)

            ' Restarted before B_Limpar_Click, which itself asks for confirmation through the
            ' checker.
            _DChecker.Start()

            B_Limpar_Click()

        Catch ex As S9_Excecao.Excecoes.Validacao.Valor_Ja_Esta_na_Lista

            Dim Tela_Controle As UserControl = Nothing
            Dim Controle As UIElement = Nothing

            ' The duplicate message is fixed whatever field name the exception carries.
            Dim Mensagem_Erro As String = "Já foi inserido uma nota com essa combinação de Transportadora, Modelo, Série, Subsérie e Número."

            ' Only "Modelo" is mapped. For any other name, Tela_Controle and Controle stay
            ' Nothing, so the dialog shows the message and no tab or field is selected afterwards.
            Select Case ex.Nome_Campo
                Case "Modelo"
                    Tela_Controle = Aba_Entrega_Conhecimento_Frete_NF
                    Aba_Entrega_Conhecimento_Frete_NF.Combo_Modelo.Mensagem_Erro = Mensagem_Erro
                    Controle = Aba_Entrega_Conhecimento_Frete_NF.Combo_Modelo
            End Select

            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True, False)
            ' Tab selection and focus wait for the dialog to close, so the dialog's own focus
            ' handling does not override them.
            AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)
                                                      Call New UiCallback(Sub()
                                                                              If Tela_Controle IsNot Nothing Then
                                                                                  Slider_Menu.Seleciona_UserControl(Tela_Controle, Controle)
                                                                              End If
                                                                              If Controle IsNot Nothing Then Controle.Focus()
                                                                          End Sub).Invoke()
                                                  End Sub

            e.Ocorreu_Erro = True

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            Dim Tela_Controle As UserControl = Nothing
            Dim Controle As UIElement = Nothing

            ' Each field name chooses the tab that holds the field, puts the message on the field
            ' and marks it for focus. For example, "Valor" puts the message on the NF tab's Valor
            ' field, then selects that tab and focuses Valor. "Transportadora" lives on this
            ' control, so Tela_Controle stays Nothing and the field is only focused. An unlisted
            ' name gives a message with no field marked.
            Select Case ex.Nome_Campo
                Case "Modelo"
                    Tela_Controle = Aba_Entrega_Conhecimento_Frete_NF
                    Aba_Entrega_Conhecimento_Frete_NF.Combo_Modelo.Mensagem_Erro = ex.Message
                    Controle = Aba_Entrega_Conhecimento_Frete_NF.Combo_Modelo
                Case "Transportadora"
                    Busca_Codigo_Transportadora.Mensagem_Erro = ex.Message
                    Controle = Busca_Codigo_Transportadora
                Case "Número"
                    Tela_Controle = Aba_Entrega_Conhecimento_Frete_NF
                    Aba_Entrega_Conhecimento_Frete_NF.Numero.Mensagem_Erro = ex.Message
                    Controle = Aba_Entrega_Conhecimento_Frete_NF.Numero
                Case "CFOP"
                    Tela_Controle = Aba_Entrega_Conhecimento_Frete_NF
                    Aba_Entrega_Conhecimento_Frete_NF.Busca_CFOP.Mensagem_Erro = ex.Message
                    Controle = Aba_Entrega_Conhecimento_Frete_NF.Busca_CFOP
                Case "Data"
                    Tela_Controle = Aba_Entrega_Conhecimento_Frete_NF
                    Aba_Entrega_Conhecimento_Frete_NF.Data_Nota.Mensagem_Erro = ex.Message
                    Controle = Aba_Entrega_Conhecimento_Frete_NF.Data_Nota
                Case "Valor"
                    Tela_Controle = Aba_Entrega_Conhecimento_Frete_NF
                    Aba_Entrega_Conhecimento_Frete_NF.Valor.Mensagem_Erro = ex.Message
                    Controle = Aba_Entrega_Conhecimento_Frete_NF.Valor
                Case "CST ICMS"
                    Tela_Controle = Aba_Entrega_Conhecimento_Frete_Icms
                    Aba_Entrega_Conhecimento_Frete_Icms.ICMS_CST.Mensagem_Erro = ex.Message()
                    Controle = Aba_Entrega_Conhecimento_Frete_Icms.ICMS_CST
            End Select

            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True, False)
            AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)
                                                      Call New UiCallback(Sub()
                                                                              If Tela_Controle IsNot Nothing Then
                                                                                  Slider_Menu.Seleciona_UserControl(Tela_Controle, Controle)
                                                                              End If
                                                                              If Controle IsNot Nothing Then Controle.Focus()
                                                                          End Sub).Invoke()
                                                  End Sub
            e.Ocorreu_Erro = True

        Catch ex As Exception

            ' Any other error only shows its message; the line stays as entered.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            e.Ocorreu_Erro = True

        End Try
    End Sub
    Private Sub B_Limpar_Click() Handles B_Limpar.Click

        ' Uses the same unsaved-changes prompt as Voltar, anchored on B_Voltar.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return

        ' Pinned values are captured before Limpar_Dados and written back after it, so a pinned
        ' transportadora, and whatever the NF tab keeps, survives a clear.
        Guarda_Dados_Persistentes()
        Aba_Entrega_Conhecimento_Frete_NF.Guarda_Dados_Persistentes()

        ' The checker is paused while the controller wipes the data and restarted once the data is
        ' empty.
        _DChecker.Pausado = True
        Controlador.Controlador_Conhecimentos_Frete.Limpar_Dados()
        _DChecker.Start()

        Retorna_Dados_Persistentes()
        Aba_Entrega_Conhecimento_Frete_NF.Retorna_Dados_Persistentes()

        ' Clearing the selection fires SelectionChanged with no item, which returns early instead
        ' of loading a row.
        DataGrid_Frete.SelectedItem = Nothing

        Busca_Codigo_Transportadora.Focus()

        ' Always returns the slider to the NF tab, with no field given.
        Slider_Menu.Seleciona_UserControl(Aba_Entrega_Conhecimento_Frete_NF, Nothing)

    End Sub
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Gravar is enabled only while the checker reports changes. It turns off again when Start
        ' resets the checker after a save, clear or removal.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "Busca Transportadora"

    Private Sub Busca_Codigo_Transportadora_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Codigo_Transportadora.Clicou_Lupa

        ' Topic list and styles are passed through to the search window as given; "Nome" is the
        ' field the search runs on.
        Dim Topics_Direita() As String = {"Busca_Simples_Transporte"}

        _Pesquisa_Transportadora = New Tela_Busca_Simples(Of S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora)("Transportadoras - Busca",
                                                                                   Topics_Direita,
                                                                                   "Estilo_Expander_Busca_Movimento",
                                                                                   "Estilo_Borda_Externa_Movimento",
                                                                                   "Nome",
                                                                                   New UC_Frete_Busca_Filtro_Transportadora,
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
                                                                                   S9_Ambiente.Ambiente.Versao_Shop.Todas,
                                                                                   New Classe_Frete_Transportadora(False),
                                                                                   Nothing,
                                                                                   Nothing,
                                                                                   "",
                                                                                   Nothing)

        ' The current text of the transportadora field is passed in as the starting search value,
        ' and the result comes back through Terminou_Pesquisa.
        _Pesquisa_Transportadora.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Em_Si, Busca_Codigo_Transportadora, Busca_Codigo_Transportadora.Text, Nothing, Busca_Codigo_Transportadora, False, True, True, True, True)


    End Sub
    Private Sub _Pesquisa_Transportadora_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Frete_Transportadora_Busca) Handles _Pesquisa_Transportadora.Terminou_Pesquisa

        ' Nothing is written when no entity came back or the search was cancelled.
        If Entidade_Selecionada Is Nothing Then Return

        If Cancelado Then Return

        ' The chosen transportadora's Ordem becomes the value to save on the controller's
        ' transportadora detail, which the binding then shows.
        Controlador.Controlador_Conhecimentos_Frete.Detalhe_Transportadora.Valor_Salvar = Entidade_Selecionada.Ordem
    End Sub

#End Region

    Private Sub B_Remover_Todos_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Todos.Click

        ' The dialog's default button is "Não". The callback proceeds on any answer other than
        ' "Não".
        Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Deseja realmente remover do banco de dados todas as notas de frete?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Remover_Todos, False, "", True, False)
        AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)
                                                  If d.Botao_Selecionado = "Não" Then Return

                                                  Controlador.Controlador_Conhecimentos_Frete.Remover_Todas_Notas()

                                                  ' After the removal the checker is restarted before
                                                  ' B_Limpar_Click, the same order used after a save.
                                                  _DChecker.Start()

                                                  B_Limpar_Click()

                                                  ' When no documents remain, focus goes to the
                                                  ' transportadora field instead of back to
                                                  ' B_Remover_Todos.
                                                  If Controlador.Controlador_Conhecimentos_Frete.Lista_Itens.Count = 0 Then d.Retorno_Foco = Busca_Codigo_Transportadora

                                              End Sub

    End Sub
    Private Sub B_Remover_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover.Click

        ' With nothing selected the user only gets a hint, with focus returned to B_Remover.
        If DataGrid_Frete.SelectedItems.Count = 0 Then
            Exibir_Dialogo("Remover", "Selecione ao menos uma nota de frete para remover.", B_Remover, False)
            Return
        End If

        Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados a(s) nota(s) de frete selecionada(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Remover, False, "", True, False)
        AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)
                                                  If d.Botao_Selecionado = "Não" Then Return

                                                  ' A deferred query that casts each selected item to
                                                  ' the grid row type; it is read from SelectedItems
                                                  ' when Remover_Notas enumerates it, and an item of
                                                  ' another type would throw then.
                                                  Dim Selecionados = From i As Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete.Movimento_Conhecimento_Frete_Grid In DataGrid_Frete.SelectedItems

                                                  Controlador.Controlador_Conhecimentos_Frete.Remover_Notas(Selecionados)

                                                  _DChecker.Start()

                                                  B_Limpar_Click()

                                                  If Controlador.Controlador_Conhecimentos_Frete.Lista_Itens.Count = 0 Then d.Retorno_Foco = Busca_Codigo_Transportadora

                                              End Sub

    End Sub
    ''' <summary>
    ''' Shows a spinner over the root screen while the list is queried by the order of the
    ''' controller's current line. The Finally hides it and returns focus to the transportadora
    ''' field even when the query throws. The exception still reaches the caller.
    ''' </summary>
    Private Sub Preencher_Lista()

        Dim Espera = New Espera_Circular

        Try

            Modulo_Animacoes.Exibir_Tela(Espera, Tela_Pai.Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            Controlador.Controlador_Conhecimentos_Frete.Pesquisar(Controlador.Linha.Ordem)

        Finally
            Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Nothing, False, Busca_Codigo_Transportadora)
        End Try

    End Sub
    ''' <summary>
    ''' When no return target is given, the dialog callback moves focus to the next element instead.
    ''' </summary>
    Public Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As UIElement = Nothing, Optional Dialogo_Erro As Boolean = False)

        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Retorno_Foco,
                       Sub()
                           If Retorno_Foco Is Nothing Then
                               MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                           End If
                       End Sub, "", TextAlignment.Center, Dialogo_Erro, True, False)

    End Sub
    ''' <summary>
    ''' Swaps the cell template of a template column to match the sort key. Sorting by Transp_Codigo
    ''' shows the code template, and sorting by anything else shows the name template. Other column
    ''' types are left unchanged.
    ''' </summary>
    Private Sub DataGrid_Frete_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Frete.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Col = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)

            If e.SortMemberPath = "Transp_Codigo" Then

                Col.CellTemplate = CType(FindResource("Template_Transporte_Codigo"), DataTemplate)

            Else

                Col.CellTemplate = CType(FindResource("Template_Transporte_Nome"), DataTemplate)

            End If

        End If

    End Sub
    ''' <summary>
    ''' SelectedItem is the first selected row, so with several rows selected only that row is
    ''' loaded through Acha1. DirectCast returns Nothing when the selection is cleared, and the
    ''' handler then stops.
    ''' </summary>
    Private Sub DataGrid_Frete_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Frete.SelectionChanged

        Dim Linha = DirectCast(DataGrid_Frete.SelectedItem, Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete.Movimento_Conhecimento_Frete_Grid)

        If Linha Is Nothing Then Return

        Controlador.Controlador_Conhecimentos_Frete.Acha1(Linha.Ordem_Movimento_Documentos_Fiscais)

    End Sub

    ''' <summary>
    ''' The NF tab stores its own values first. The transportadora key is kept only while its label
    ''' is pinned.
    ''' </summary>
    Public Sub Guarda_Dados_Persistentes()
        Aba_Entrega_Conhecimento_Frete_NF.Guarda_Dados_Persistentes()
        If Label_Transportadora.Pinado Then Aux_Transportadora = CInt(Controlador.Controlador_Conhecimentos_Frete.Detalhe_Transportadora.Valor_Chave)
    End Sub
    ''' <summary>
    ''' Mirrors Guarda_Dados_Persistentes. The stored key is written back only while the label is
    ''' still pinned, and Aux_Transportadora keeps whatever value it last held.
    ''' </summary>
    Public Sub Retorna_Dados_Persistentes()
        Aba_Entrega_Conhecimento_Frete_NF.Retorna_Dados_Persistentes()
        If Label_Transportadora.Pinado Then Controlador.Controlador_Conhecimentos_Frete.Detalhe_Transportadora.Valor_Chave = Aux_Transportadora
    End Sub

End Class
