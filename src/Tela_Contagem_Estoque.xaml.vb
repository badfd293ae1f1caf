' Runs the stock count editing screen. Configura must run first: it links the screen to the parent
' search screen and its controller, collects the tab user controls and the product grid's optional
' columns, makes the controller the DataContext and starts a dirty checker on Grid_Host. Editar
' loads records on a background task and Novo resets to a blank row. The side list, back, new and
' close actions all ask before dropping unsaved edits or leaving a count still in the Iniciada
' status. A save goes from B_Iniciar through the confirmation balloon's Verifica_Sucesso handler
' to Conclui_Gravar, which unlocks the products, keyboard and stock adjustment tabs once it
' succeeds.
Imports System.ComponentModel
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Xceed.Wpf.DataGrid

Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Recursos
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados.Util
Imports S9_DirtyChecker

Public Class Tela_Contagem_Estoque
    Implements ITela_Edicao_Local
    ''' <summary>
    ''' Grid columns looked up by title in Configura. The fields keep each column object alive so a
    ''' column removed from the grid can be added back later. A field is Nothing when no column has
    ''' that title.
    ''' </summary>
    Dim _Coluna_Cor As ColumnBase
    Dim _Coluna_Tamanho As ColumnBase
    Dim _Coluna_Serie As ColumnBase
    Dim _Coluna_Lote As ColumnBase
    Dim _Coluna_Qtde_Digitada As ColumnBase
    Dim _Coluna_Edicao As ColumnBase
    Dim _Coluna_Corrigir As ColumnBase
    ''' <summary>
    ''' Checked by the side list before moving to another record. When True, every move is
    ''' cancelled.
    ''' </summary>
    Dim _Editando As Boolean = False
    ''' <summary>
    ''' WithEvents so DirtyChanged can toggle B_Iniciar. Handlers pause and restart it around record
    ''' changes.
    ''' </summary>
    WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' WithEvents rewires Elapsed each time a new timer is assigned. Setting it to Nothing detaches
    ''' the old timer.
    ''' </summary>
    WithEvents _Timer As Timer = Nothing
    ''' <summary>
    ''' Parent search screen. It owns the controller, shows and removes this edit screen, and
    ''' supplies the window that decides whether the undock hint appears.
    ''' </summary>
    Private _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Contagem_Estoque, Contagem_Estoque_Detalhe, Classe_Contagem_Estoque, Tela_Contagem_Estoque)
    Private _Controlador_Contagem As Classe_Contagem_Estoque
    Private _Espera_Circular As Espera_Circular
    Private _UC_Configuracao As Tela_Contagem_Estoque_Configuracoes
    Dim Tela_Espera As New Espera_Circular
    Public _UC_Geral As UC_Contagem_Dados 'Usado no codebehind das UC_Contagem_Produtos e UC_Contagem_Teclado
    Dim _UC_Produtos As UC_Contagem_Produtos
    Dim _UC_Teclado As UC_Contagem_Teclado
    Dim _UC_Acertar_Estoque As UC_Contagem_Acertar_Estoque
    WithEvents _Dialogo_Descricao_Repitida As S9_Funcoes.Dialogo

    ''' <summary>
    ''' Element to refocus when the screen is loaded again. It is captured when Botoes_Controle_Tela
    ''' unloads.
    ''' </summary>
    Dim Objeto_Retorno_Foco As Control
    ''' <summary>
    ''' True from B_Iniciar until a save path finishes. This keeps a second save from starting while
    ''' one is in progress.
    ''' </summary>
    Dim _Gravando As Boolean = False

    ''' <summary>
    ''' Tells Configura_Colunas_DataGrid whether to put a column into the grid or take it out.
    ''' </summary>
    Private Enum Acao_Configurar_Coluna_DataGrid
        Adicionar
        Remover
    End Enum


#Region "Fields"
    ''' <summary>
    ''' Identifies this screen to the help system (F1) and to Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum() As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.Tela_Contagem_Estoque
        End Get
    End Property
    Public Property Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Contagem_Estoque, Contagem_Estoque_Detalhe, Classe_Contagem_Estoque, Tela_Contagem_Estoque)
        Get
            Return _Tela_Busca
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, Contagem_Estoque, Contagem_Estoque_Detalhe, Classe_Contagem_Estoque, Tela_Contagem_Estoque))
            _Tela_Busca = value
        End Set
    End Property
    Public ReadOnly Property Controlador_Contagem As Classe_Contagem_Estoque
        Get
            Return _Controlador_Contagem
        End Get
    End Property
    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Called by the search screen before any other member is used. Every other method relies on
    ''' the fields set here.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Busca = Tela_Pai
        ' The same controller object is exposed as Controlador_Contagem and becomes the
        ' DataContext below.
        _Controlador_Contagem = _Tela_Busca.Controlador

        'Abas (UserControls)
        _UC_Geral = Slider_Menu.Retorna_UserControl(Of UC_Contagem_Dados)()
        ' Each tab control gets this screen as its parent so its code-behind can reach the
        ' controller and _UC_Geral.
        _UC_Geral.Tela_Pai = Me

        _UC_Produtos = Slider_Menu.Retorna_UserControl(Of UC_Contagem_Produtos)()
        _UC_Produtos.Tela_Pai = Me

        _UC_Teclado = Slider_Menu.Retorna_UserControl(Of UC_Contagem_Teclado)()
        _UC_Teclado.Tela_Pai = Me

        _UC_Acertar_Estoque = Slider_Menu.Retorna_UserControl(Of UC_Contagem_Acertar_Estoque)()
        _UC_Acertar_Estoque.Tela_Pai = Me


        'Colunas do Datagrid utilizadas nas verificações e configurações das colunas conforme os tipos de grade
        _Coluna_Qtde_Digitada = (From F As ColumnBase In _UC_Produtos.DataGrid_Produtos.Columns Where F.Title = "Digitado"
                         Select F).FirstOrDefault()
        _Coluna_Cor = (From F As ColumnBase In _UC_Produtos.DataGrid_Produtos.Columns Where F.Title = "Cor"
                        Select F).FirstOrDefault()
        _Coluna_Tamanho = (From F As ColumnBase In _UC_Produtos.DataGrid_Produtos.Columns Where F.Title = "Tamanho"
                        Select F).FirstOrDefault()
        _Coluna_Serie = (From F As ColumnBase In _UC_Produtos.DataGrid_Produtos.Columns Where F.Title = "Série"
                            Select F).FirstOrDefault()
        _Coluna_Lote = (From F As ColumnBase In _UC_Produtos.DataGrid_Produtos.Columns Where F.Title = "Lote"
                            Select F).FirstOrDefault()
        _Coluna_Edicao = (From F As ColumnBase In _UC_Produtos.DataGrid_Produtos.Columns Where F.Title = "Edição"
                        Select F).FirstOrDefault()
        _Coluna_Corrigir = (From F As ColumnBase In _UC_Produtos.DataGrid_Produtos.Columns Where F.Title = "Corrigir"
                        Select F).FirstOrDefault()

        ' All bindings on the screen resolve against the controller. This includes the path
        ' "Controlador_Contagem_Produtos.Lista" that Conclui_Gravar rebinds after a failed save.
        DataContext = Controlador_Contagem

        ' The checker watches controls under Grid_Host. Starting it here gives the first baseline,
        ' and the Loaded handler starts it once more on first load.
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Host
        _DChecker.Start()
    End Sub

    ''' <summary>
    ''' esvazia as coleções utilizadas no DataGrid_Teclado na tela da UC_Contagem_Produtos e UC_Contagem_Teclado
    ''' </summary>    
    Private Sub Atualiza_Aba_Teclado()
        ' Both null checks guard against the method running before Configura or before the
        ' controller has created its products sub-controller.
        If Controlador_Contagem IsNot Nothing AndAlso
           Controlador_Contagem.Controlador_Contagem_Produtos IsNot Nothing Then
            Controlador_Contagem.Controlador_Contagem_Produtos.Lista_Produtos_Erros = Nothing
            Controlador_Contagem.Controlador_Contagem_Produtos.Lista_Produtos_Lidos = Nothing
            ' Besides clearing both lists, it gives the keyboard tab a fresh empty product and a
            ' default quantity of 1.
            Controlador_Contagem.Controlador_Contagem_Produtos.Produto_Atual = New View_Prod_Serv_Resumido_Saida
            Controlador_Contagem.Controlador_Contagem_Produtos.Qtde = 1
        End If

    End Sub

    ''' <summary>
    ''' Async Sub, so callers do not wait for it. The lookup runs off the UI thread, and all UI work
    ''' is posted back through the Dispatcher.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object,
                            Optional Volta_Primeira_Aba As Boolean = True,
                            Optional Procura_Codigo As Object = 0,
                            Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        Try
            Await Task.Run(
                Sub()
                    ' Acha1 runs on a worker thread. If it returns False and Procura_Codigo is 0,
                    ' the screen switches to a new blank row and tells the user nothing was found.
                    If Not _Tela_Busca.Controlador.Acha1(Valor_Localizar) Then
                        ' This post is queued while the task is still running. It therefore
                        ' reaches the UI thread before the post in Finally, so the not-found
                        ' dialog comes before the focus and tab reset.
                        Dispatcher.BeginInvoke(
                            Sub()
                                If Procura_Codigo = 0 Then
                                    _Tela_Busca.Controlador.Nova_Linha()
                                    Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
                                    _UC_Geral.Descricao.Focus()
                                End If
                            End Sub)
                    End If
                End Sub)
        Catch ex As Exception
            ' The message is copied out before the lambda is queued, so only the string travels to
            ' the UI thread.
            Dim _Mensagem As String = ex.Message
            Dispatcher.BeginInvoke(Sub()
                                       Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _Mensagem, Nothing, Nothing, False, "",
                                                      Tamanhos_Dialogo_Modal.Normal, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
                                   End Sub)
        Finally
            ' Runs whether or not the record was found or the lookup threw. It shows the edit
            ' screen if it is not yet in the visual tree, re-enables the side list and, by
            ' default, returns to the first tab.
            Dispatcher.BeginInvoke(
                Sub()
                    If Parent Is Nothing Then _Tela_Busca.Exibe_Tela_Edicao()

                    Setar_Foco(Valor_Localizar, False)
                    Busca_Lateral.IsEnabled = True
                    If Volta_Primeira_Aba Then
                        Slider_Menu.Seleciona_UserControl(_UC_Geral, Nothing)
                    End If
                End Sub)
        End Try

    End Sub

    ''' <summary>
    ''' Habilita as colunas do DataGrid conforme a configuração definida pelo usuário
    ''' </summary>
    Private Sub Carregar_Layout_DataGrid()

        ' A count whose Situacao equals the Concluida code makes the editable columns read-only.
        ' Open counts stay editable.
        Dim _ReadOnly As Boolean = (_Controlador_Contagem.Linha.Situacao = [Ler_Codigo](Situacao_Contagem.Concluida))
        Dim _Layout As String = ""

        ' Tipo_Produtos picks the column set and a layout suffix. For example, "L" shows only the
        ' Lote column of the optional ones, locks the typed quantity and produces the suffix
        ' "_Lote". Any unlisted code falls into Case Else with "_Normal".
        Select Case _Controlador_Contagem.Linha.Tipo_Produtos
            Case "G"
                ' Add appends, so optional columns that are added back end up after the columns
                ' already in the grid, in the order of these calls.
                Configura_Colunas_DataGrid(_Coluna_Cor, Acao_Configurar_Coluna_DataGrid.Adicionar)
                Configura_Colunas_DataGrid(_Coluna_Tamanho, Acao_Configurar_Coluna_DataGrid.Adicionar)
                Configura_Colunas_DataGrid(_Coluna_Corrigir, Acao_Configurar_Coluna_DataGrid.Adicionar)
                Configura_Colunas_DataGrid(_Coluna_Serie, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Lote, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Edicao, Acao_Configurar_Coluna_DataGrid.Remover)
                _Coluna_Corrigir.ReadOnly = _ReadOnly
                _Coluna_Qtde_Digitada.ReadOnly = _ReadOnly
                _Layout = "_Grade"
            Case "S"
                Configura_Colunas_DataGrid(_Coluna_Cor, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Tamanho, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Lote, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Edicao, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Corrigir, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Serie, Acao_Configurar_Coluna_DataGrid.Adicionar)
                ' For series and lot counts the typed quantity is always read-only, whatever the
                ' count's status.
                _Coluna_Qtde_Digitada.ReadOnly = True
                _Layout = "_Serie"
            Case "L"
                Configura_Colunas_DataGrid(_Coluna_Cor, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Tamanho, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Serie, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Edicao, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Corrigir, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Lote, Acao_Configurar_Coluna_DataGrid.Adicionar)
                _Coluna_Qtde_Digitada.ReadOnly = True
                _Layout = "_Lote"
            Case "E"
                Configura_Colunas_DataGrid(_Coluna_Cor, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Tamanho, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Serie, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Lote, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Corrigir, Acao_Configurar_Coluna_DataGrid.Adicionar)
                Configura_Colunas_DataGrid(_Coluna_Edicao, Acao_Configurar_Coluna_DataGrid.Adicionar)
                _Coluna_Corrigir.ReadOnly = _ReadOnly
                _Coluna_Qtde_Digitada.ReadOnly = _ReadOnly
                _Layout = "_Edicao"
            Case Else
                Configura_Colunas_DataGrid(_Coluna_Cor, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Tamanho, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Serie, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Lote, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Edicao, Acao_Configurar_Coluna_DataGrid.Remover)
                Configura_Colunas_DataGrid(_Coluna_Corrigir, Acao_Configurar_Coluna_DataGrid.Adicionar)
                _Coluna_Corrigir.ReadOnly = _ReadOnly
                _Coluna_Qtde_Digitada.ReadOnly = _ReadOnly
                _Layout = "_Normal"
        End Select
        ' The Tag becomes the grid's Name followed by the suffix, such as Name & "_Grade" for type
        ' "G". Each product type can therefore be told apart through its own Tag value.
        _UC_Produtos.DataGrid_Produtos.Tag = _UC_Produtos.DataGrid_Produtos.Name & _Layout
    End Sub

    ''' <summary>
    ''' Both actions check membership first, so repeating an action on the same column changes
    ''' nothing. A Nothing column is skipped silently.
    ''' </summary>
    Private Sub Configura_Colunas_DataGrid(Coluna As ColumnBase, Acao As Acao_Configurar_Coluna_DataGrid)
        Select Case Acao
            Case Acao_Configurar_Coluna_DataGrid.Adicionar
                If Coluna IsNot Nothing AndAlso Not _UC_Produtos.DataGrid_Produtos.Columns.Contains(Coluna) Then
                    Coluna.Visible = True
                    _UC_Produtos.DataGrid_Produtos.Columns.Add(Coluna)
                End If
            Case Acao_Configurar_Coluna_DataGrid.Remover
                If Coluna IsNot Nothing AndAlso _UC_Produtos.DataGrid_Produtos.Columns.Contains(Coluna) Then
                    ' The column object stays in its field after removal, so a later Adicionar can
                    ' add it back.
                    Coluna.Visible = True
                    _UC_Produtos.DataGrid_Produtos.Columns.Remove(Coluna)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Returns False when there is no parent search screen or the user declines to drop unsaved
    ''' changes. In those cases the current record is left untouched.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0,
                         Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        If _Tela_Busca Is Nothing Then
            Return False
        End If

        ' Callers that have already asked the user, such as B_Novo_Click, leave this False to
        ' avoid a second question.
        If Verificar_DChecker Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Iniciar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
                Return False
            End If
        End If

        ' A Novo_Codigo of 0 means a fresh blank row. The checker is paused while the row is
        ' replaced and started again near the end.
        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True
            _Tela_Busca.Controlador.Nova_Linha()
        End If

        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
        Busca_Lateral.Limpar(True)

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        ' The products, keyboard and stock adjustment tabs stay locked until Conclui_Gravar or the
        ' repeated-description dialog unlocks them.
        Habilita_Abas(False)

        If Not Ignorar_Foco Then Slider_Menu.SelectedIndex = 0

        If Parent Is Nothing Then _Tela_Busca.Exibe_Tela_Edicao()

        If Novo_Codigo = 0 Then
            _DChecker.Start()
        End If

        ' Selects the first tab on every path that gets this far, including when Ignorar_Foco is
        ' True.
        Slider_Menu.SelectedIndex = 0

        Return True
    End Function

    ''' <summary>
    ''' Focus goes to the description field when it can take input, otherwise to the New button.
    ''' Ignorar_Foco skips both.
    ''' </summary>
    Public Sub Setar_Foco(Optional Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then Exit Sub
        If _UC_Geral.Descricao.IsEnabled Then
            _UC_Geral.Descricao.Focus()
        Else
            B_Novo.Focus()
        End If
    End Sub


    Private Sub Slider_Menu_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged
        ' Indexes follow the Slider_Menu tab order. Index 1 or 2 shows the photo border only when
        ' MOSTRAR_FOTO_PRODUTO is set, and always clears the current photo path. Every other index
        ' hides the border.
        Select Case Slider_Menu.SelectedIndex
            Case 1, 2 'DataGrid
                If Controlador_Contagem.Controlador_Configuracao.MOSTRAR_FOTO_PRODUTO Then
                    Borda_Foto_Produto.Exibir(100, 0, Nothing, True)
                End If
                Controlador_Contagem.Controlador_Contagem_Produtos.Foto_Produto_Atual = String.Empty
            Case 4 'Acertar Estoque
                Borda_Foto_Produto.Ocultar(100, 0, Nothing, True)
            Case Else
                Borda_Foto_Produto.Ocultar(100, 0, Nothing, True)
        End Select
        ' With False this re-checks the undock hint. On tab 1, outside the host window type, it
        ' shows the hint again and restarts the 5000 ms countdown.
        Mostra_Balao_Desacoplar(False)
    End Sub

    ''' <summary>
    ''' System.Timers raises Elapsed on a worker thread, so the hiding is marshalled to the UI
    ''' thread.
    ''' </summary>
    Private Sub _Timer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _Timer.Elapsed
        Dispatcher.BeginInvoke(Sub()
                                   Dim _Disparado As Timer = CType(sender, Timer)
                                   _Disparado.Stop()
                                   ' A timer replaced while its event was queued still gets
                                   ' stopped. Only the current timer hides the hint and clears the
                                   ' field.
                                   If _Disparado Is _Timer Then
                                       Balao_Desacoplar.Ocultar(100, 0, Nothing, True)
                                       _Timer = Nothing
                                   End If
                               End Sub)
    End Sub

    ''' <summary>
    ''' The hint shows only on slider index 1 and only when the window is not a JaltaRioJanela_Host.
    ''' It hides itself after 5000 ms. Passing Desacoplando hides it at once and drops the timer.
    ''' </summary>
    Private Sub Mostra_Balao_Desacoplar(Optional Desacoplando As Boolean = False)

        ' And here does not short-circuit, so Tela_Busca.Janela_Responsavel is read even when the
        ' selected tab is not 1.
        Dim _Rodar As Boolean = Slider_Menu.SelectedIndex = 1 AndAlso
                                Not TypeOf Tela_Busca.Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host

        If _Rodar And Not Desacoplando Then
            Balao_Desacoplar.Exibir(100, 0, Nothing, True)
            ' The old timer is stopped before being replaced. The new 5000 ms countdown then
            ' starts from the latest display.
            If _Timer IsNot Nothing Then _Timer.Stop()
            _Timer = New Timer
            _Timer.Interval = 5000
            _Timer.Start()
        Else
            Balao_Desacoplar.Ocultar(100, 0, Nothing, True)
            If _Timer IsNot Nothing Then
                _Timer.Stop()
                _Timer = Nothing
            End If
        End If
    End Sub

#End Region

#Region "Botoes"

    Private Sub B_Prosseguir_Click(sender As Object, e As RoutedEventArgs) Handles B_Prosseguir.Click
        Slider_Menu.Proximo()
    End Sub

    ''' <summary>
    ''' Raised before the side list moves to another record. Setting Cancelar_Mover keeps the
    ''' current record.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Not Busca_Lateral.IsEnabled OrElse _Editando Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        ' An Indice_Anterior of -1 means no record was selected before, so there is nothing to
        ' protect and the move goes ahead.
        If e.Indice_Anterior = -1 Then Exit Sub

        If DChecker.IsDirty Then
            ' Unsaved changes take priority: the move is cancelled unless the user agrees to drop
            ' them.
            e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Iniciar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
        ElseIf Not _Controlador_Contagem.Linha.Ordem = 0 And
            _Controlador_Contagem.Linha.Situacao = [Ler_Codigo](Situacao_Contagem.Iniciada) Then

            ' Not applies to the comparison Ordem = 0 before And is applied. So this question is
            ' asked only for a saved record (Ordem not 0) whose status is Iniciada, and "Não"
            ' cancels the move.
            If Dialogo_Modal.Mostrar("Atenção",
                                     "Esta contagem de estoque ainda não foi concluída. Deseja sair assim mesmo?",
                                     Me.B_Voltar,
                                     {"Sim", "Não"},
                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                     False,
                                     "Não",
                                     Tamanhos_Dialogo_Modal.Normal) = "Não" Then

                e.Cancelar_Mover = True
                Exit Sub
            End If
        End If

        ' Pausing the checker before the new record loads keeps the reload from counting as an
        ' edit.
        If Not e.Cancelar_Mover Then _DChecker.Pausado = True

    End Sub

    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' A SelectedIndex of -1 happens while the list is cleared, for example by
        ' Busca_Lateral.Limpar in Novo.
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Iniciar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        ' Selecting the record already on screen does nothing, which avoids reloading it.
        If _Controlador_Contagem.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Contagem_Estoque).Ordem Then Exit Sub

        ' Passes False for Volta_Primeira_Aba so the user stays on the current tab after the
        ' record loads.
        Editar(CType(Busca_Lateral.SelectedItem, Contagem_Estoque).Ordem, False, Procura_Codigo:=0, Usar_Ordem:=True)
    End Sub

    ''' <summary>
    ''' Runs the controller's stock adjustment, then reports on the UI thread whether any product
    ''' differed.
    ''' </summary>
    Private Async Sub B_Acertar_Estoque_Click(sender As Object, e As RoutedEventArgs) Handles B_Acertar_Estoque.Click
        Try
            Await _Controlador_Contagem.Acertar_Estoque()

            Dispatcher.BeginInvoke(Sub()
                                       ' With Quantidade_Diferencas = 3 the message reads "Houve
                                       ' diferenças de estoque em 3 produto(s)." and the screen
                                       ' moves to the products tab so the differences can be
                                       ' reviewed.
                                       If Controlador_Contagem.Quantidade_Diferencas > 0 Then
                                           Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                                          "Houve diferenças de estoque em " & Controlador_Contagem.Quantidade_Diferencas & " produto(s).",
                                                          Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Novo, Nothing,
                                                          "", TextAlignment.Center, False, True, False)
                                           Slider_Menu.Seleciona_UserControl(Of UC_Contagem_Produtos)(Aba_Produtos.UserControl, Nothing)
                                       Else
                                           Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                                          "Alterações no estoque concluídas com sucesso.",
                                                          Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Novo, Nothing,
                                                          "", TextAlignment.Center, False, True, False)
                                       End If
                                   End Sub)
        Catch ex As Exception
            Dispatcher.BeginInvoke(Sub()
                                       ' On failure, focus goes back to the adjust button so the
                                       ' user can retry.
                                       Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                                                      Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Acertar_Estoque, Nothing,
                                                      "", TextAlignment.Center, False, True, False)
                                   End Sub)
        End Try
    End Sub
#End Region

#Region "Config"

    Private Sub Botoes_Controle_Tela_Antes_Minimizar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Minimizar
        With Botoes_Controle_Tela
        End With
    End Sub

    Private Sub Botoes_Controle_Tela_Depois_Desacoplar() Handles Botoes_Controle_Tela.Depois_Desacoplar
        Mostra_Balao_Desacoplar(True)
    End Sub

    Private Sub MenuItem_Opcoes_Contagem_Click(sender As Object, e As RoutedEventArgs) Handles MenuItem_Opcoes_Contagem.Click
        ' A new settings screen is built on each open and given this screen.
        ' Remover_Tela_Configuracao below takes it away.
        _UC_Configuracao = New Tela_Contagem_Estoque_Configuracoes(Me)
        Modulo_Animacoes.Exibir_Tela(_UC_Configuracao, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Sub Remover_Tela_Configuracao()
        ' Raises a property change for Controlador_Configuracao so bindings that read the settings
        ' refresh before the panel closes.
        _Controlador_Contagem.Envia_Propriedade_Alterada(NameOf(_Controlador_Contagem.Controlador_Configuracao))
        ' Moving focus to the next element happens in the animation's callback, after the panel
        ' has finished hiding.
        Modulo_Animacoes.Ocultar_Tela(_UC_Configuracao, 300, 0, True, Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)
    End Sub

#End Region

#Region "Fechar Tela e Movimentações"

    ''' <summary>
    ''' Setting e.Cancelar stops the close. The checks mirror the back and new buttons.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' A Static local in an instance method keeps its value across calls for this screen
        ' instance. It is set after the unsaved-changes prompt whatever the answer, and after a
        ' "Sim" to the unfinished-count prompt. Once set, later close attempts skip the
        ' unfinished-count question.
        Static _saidaConfirmada As Boolean = False
        If DChecker.IsDirty Then
            e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Iniciar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
            _saidaConfirmada = True
        ElseIf Not (_saidaConfirmada OrElse _Controlador_Contagem.Linha.Ordem = 0) And
            _Controlador_Contagem.Linha.Situacao = [Ler_Codigo](Situacao_Contagem.Iniciada) Then

            If Dialogo_Modal.Mostrar("Atenção",
                                     "Esta contagem de estoque ainda não foi concluída. Deseja sair assim mesmo?",
                                     Me.B_Voltar,
                                     {"Sim", "Não"},
                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                     False,
                                     "Não",
                                     Tamanhos_Dialogo_Modal.Normal) = "Não" Then
                e.Cancelar = True
                Exit Sub
            End If
            _saidaConfirmada = True
        End If
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Acoplar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar
        ' The docked layout needs at least 1024 by 730.
        Tela_Busca.Altura_Minima = 730
        Tela_Busca.Largura_Minima = 1024
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Desacoplar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Desacoplar
        ' Before undocking, the minimum size drops to 908 by 532.
        Tela_Busca.Altura_Minima = 532
        Tela_Busca.Largura_Minima = 908
    End Sub

    Private Sub Tela_Contagem_Estoque_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled up front. Case Else clears the flag so keys not listed keep
        ' routing to other controls.
        e.Handled = True
        Select Case e.Key
            Case Key.F1 'Ajuda
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.F2 'Iniciar
                ' The button is enabled only while the dirty checker reports changes, so F2 does
                ' nothing on a clean record. Focusing the button first moves keyboard focus off
                ' the current field before the save starts, as a mouse click would.
                If B_Iniciar.IsEnabled Then
                    B_Iniciar.Focus()

                    B_Iniciar_Click()
                End If

            Case Key.Escape 'sair
                ' Escape closes only while the screen content is enabled. This keeps it from
                ' closing while an overlay has disabled the screen.
                If Tela_Em_Si.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Key.F11 'voltar
                If B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Key.F5 'Novo
                If B_Novo.IsEnabled Then
                    B_Novo_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Contagem_Estoque_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' On first load, or when nothing was captured, focus goes to the description field if
        ' enabled, otherwise to the New button.
        If Objeto_Retorno_Foco Is Nothing Then
            If _UC_Geral.Descricao.IsEnabled Then
                Objeto_Retorno_Foco = _UC_Geral.Descricao
            Else
                Objeto_Retorno_Foco = B_Novo
            End If
        End If
        Objeto_Retorno_Foco.Focus()
        ' Loaded is raised again whenever the control re-enters the visual tree, such as after
        ' docking or undocking. This Static flag limits the checker restart to the first load of
        ' this instance.
        Static _carregamentoTratado As Boolean = False
        If _carregamentoTratado Then Exit Sub
        _carregamentoTratado = True
        _DChecker.Start()
    End Sub

    Private Sub Botoes_Controle_Tela_Unloaded(sender As Object, e As RoutedEventArgs) Handles Botoes_Controle_Tela.Unloaded
        ' Remembers where the user was, so the Loaded handler can put focus back when the screen
        ' reappears.
        Objeto_Retorno_Foco = Keyboard.FocusedElement
    End Sub

    ''' <summary>
    ''' Applies the same two guards as closing, then asks the search screen to remove this edit
    ''' screen.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If DChecker.IsDirty Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Iniciar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        ElseIf Not _Controlador_Contagem.Linha.Ordem = 0 And
            _Controlador_Contagem.Linha.Situacao = [Ler_Codigo](Situacao_Contagem.Iniciada) Then

            If Dialogo_Modal.Mostrar("Atenção",
                                     "Esta contagem de estoque ainda não foi concluída. Deseja sair assim mesmo?",
                                     Me.B_Voltar,
                                     {"Sim", "Não"},
                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                     False,
                                     "Não",
                                     Tamanhos_Dialogo_Modal.Normal) = "Não" Then
                Exit Sub
            End If
        End If
        _Tela_Busca.Remove_Tela()
    End Sub

    ''' <summary>
    ''' The user is asked here, so Novo is called with its defaults and does not ask a second time.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click
        If DChecker.IsDirty Then

            If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Iniciar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        ElseIf Not _Controlador_Contagem.Linha.Ordem = 0 And
            _Controlador_Contagem.Linha.Situacao = [Ler_Codigo](Situacao_Contagem.Iniciada) Then

            ' Same unfinished-count question as the back button, but focus returns to the New
            ' button after the dialog.
            If Dialogo_Modal.Mostrar("Atenção",
                                     "Esta contagem de estoque ainda não foi concluída. Deseja sair assim mesmo?",
                                     Me.B_Novo,
                                     {"Sim", "Não"},
                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                     False,
                                     "Não",
                                     Tamanhos_Dialogo_Modal.Normal) = "Não" Then
                Exit Sub
            End If
        End If

        Call Novo()
    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        ' Stops at once when the current user lacks the delete right for "Contagem_Estoque". The
        ' security call is given B_Apagar as the control to return focus to.
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                                                               "Contagem_Estoque",
                                                               Seguranca.Classe_Segurancas.Tipo_Funcao.Excluir,
                                                               B_Apagar, "", True) Then Exit Sub

        ' The dialog is not modal, so all deletion work runs in the Dialogo_Concluido handler
        ' attached below.
        Dim _Dialogo As New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"},
                                               {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                               False, "Não", Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing, False, "", True, False)
        AddHandler _Dialogo.Dialogo_Concluido,
            Sub(d, args)
                If d.Botao_Selecionado = "Não" Then
                    B_Apagar.Focus()
                    Exit Sub
                End If

                Dim _Log_Acao As String
                Dim _Log_Tipo As String
                Try
                    ' Both texts are built before Apagar_Linha so they describe the record that
                    ' was on screen. For Ordem 15 and Descricao "Loja" they read "15 - Loja" and
                    ' "Ordem:15 Descrição:Loja".
                    _Log_Acao = _Controlador_Contagem.Linha.Ordem & " - " & _Controlador_Contagem.Linha.Descricao
                    _Log_Tipo = "Ordem:" & _Controlador_Contagem.Linha.Ordem & " Descrição:" & _Controlador_Contagem.Linha.Descricao
                    _Controlador_Contagem.Apagar_Linha()
                    ' Two log entries are written: the screen log through Grava_Log, and the
                    ' module log with the delete action.
                    Grava_Log("Apagou registro: " & _Log_Acao, Funcoes_Util_Dados.Tipo_Log.Exclusao)
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Correcao_Estoque,
                                                          S9_Classe_Dados.Util.Log.[Enum].Telas.Contagem_Estoque,
                                                          S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.Apagar, _Log_Tipo)
                    ' After a successful delete, the checker restarts and the screen moves to a
                    ' blank record.
                    _DChecker.Start()
                    Novo()
                Catch ex As Excecoes.Falha_Insercao
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "",
                                   Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
                Catch ex As Excecoes.Falha_Exclusao
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "",
                                   Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                Catch ex As Exception
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "",
                                   Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                End Try

            End Sub
    End Sub
    ''' <summary>
    ''' Inicia contagem
    ''' </summary>
    Private Sub B_Iniciar_Click() Handles B_Iniciar.Click
        ' A second click or F2 while a save is pending is ignored. Each completion path of the
        ' save clears the flag.
        If _Gravando Then Exit Sub
        _Gravando = True
        ' Starts the confirmation balloon. The save itself runs from the balloon's
        ' Verifica_Sucesso handler.
        Balao_Confirmar_Contagem.Iniciar()
    End Sub

    Private Sub Balao_Confirmar_Contagem_Verifica_Sucesso(sender As Object, e As JaltaRioControls.JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Confirmar_Contagem.Verifica_Sucesso
        ' The balloon's own animations are cancelled. On failure, Conclui_Gravar asks it for the
        ' failure display itself.
        e.Cancelar_Animacoes = True
        Call Conclui_Gravar()
    End Sub

    ''' <summary>
    ''' Async Sub started from the balloon handler. All UI updates after the save are posted through
    ''' the Dispatcher.
    ''' </summary>
    Private Async Sub Conclui_Gravar()
        Try
            Await _Controlador_Contagem.Gravar()

            Dispatcher.BeginInvoke(Sub()
                                       ' A non-blank attention message on the description field
                                       ' stops the tabs from unlocking here. The dialog's
                                       ' completion handler does that and clears _Gravando when
                                       ' the user closes it.
                                       If _UC_Geral.Descricao.Mensagem_Atencao.Trim.Length > 0 Then
                                           _Dialogo_Descricao_Repitida = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", _UC_Geral.Descricao.Mensagem_Atencao,
                                                                                                Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal,
                                                                                                Nothing, B_Novo, False, "", True, False)
                                       Else
                                           _Gravando = False

                                           Habilita_Abas(True)

                                           ' A clean save unlocks the tabs and takes the user to
                                           ' the products tab to start counting.
                                           Slider_Menu.Seleciona_UserControl(Of UC_Contagem_Produtos)(Aba_Produtos.UserControl, Nothing)
                                       End If
                                   End Sub)
        Catch ex As Exception
            Dim _Mensagem As String = ex.Message
            Dim _Controle_Foco As Control = B_Iniciar
            Dispatcher.BeginInvoke(Sub()
                                       ' An empty message shows no dialog, but the flag is still
                                       ' cleared and the failure display still runs.
                                       If _Mensagem.Length > 0 Then
                                           Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _Mensagem, Nothing, Nothing, False, "",
                                                          Tamanhos_Dialogo_Modal.Normal, Nothing, _Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                                       End If
                                       _Gravando = False
                                       Balao_Confirmar_Contagem.Exibir_Falha()
                                       ' Restores the grid's ItemsSource binding to the
                                       ' controller's product list. The path is resolved against
                                       ' the DataContext set in Configura.
                                       _UC_Produtos.DataGrid_Produtos.SetBinding(ItemsControl.ItemsSourceProperty,
                                                                                 "Controlador_Contagem_Produtos.Lista")
                                   End Sub)
        End Try
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Keeps the Iniciar button, and with it F2, enabled only while there are unsaved changes.
        B_Iniciar.IsEnabled = e.Dirty
    End Sub

    Private Sub _Dialogo_Descricao_Repitida_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Descricao_Repitida.Dialogo_Concluido
        Habilita_Abas(True)

        ' Opens tab 1 after the repeated-description warning is closed.
        Slider_Menu.SelectedIndex = 1

        _Gravando = False
    End Sub

#End Region

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        ' Without the report permission, only a dialog is shown and no report screen opens.
        If Not Controlador_Contagem.Controlador_Permissoes.CONTAGEM_ESTOQUE_PODE_EMITIR_RELATORIOS Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                           "Este funcionário não possui permissão para emitir relatórios.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Imprimir, Nothing,
                           "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim _Conteudo = New PlainScreen(Me)
        ' The report controller gets the current count's Ordem and Descricao before the report
        ' screen is shown.
        Controlador_Contagem.Controlador_Relatorio.Ordem_Contagem = Controlador_Contagem.Linha.Ordem
        Controlador_Contagem.Controlador_Relatorio.Descricao_Contagem = Controlador_Contagem.Linha.Descricao
        Modulo_Animacoes.Exibir_Tela(_Conteudo, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Public Sub Insere_Espera_Circular()
        _Espera_Circular = New Espera_Circular
        Call Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)
    End Sub
    ''' <summary>
    ''' Meant to follow Insere_Espera_Circular. The hide animation gets the current instance before
    ''' the field is cleared.
    ''' </summary>
    Public Sub Remove_Espera_Circular(Optional Callback As S9_Funcoes.Animacoes.Opacidade_CallBack = Nothing)
        Call Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True, Callback, False, Nothing)
        _Espera_Circular = Nothing
    End Sub

    ''' <summary>
    ''' The first tab (general data) is not touched, so it stays reachable while the others are
    ''' locked.
    ''' </summary>
    Public Sub Habilita_Abas(Habilitado As Boolean)
        Aba_Produtos.IsEnabled = Habilitado
        Aba_Teclado.IsEnabled = Habilitado
        Aba_Acertar_Estoque.IsEnabled = Habilitado
    End Sub

    ''' <summary>
    ''' Every entry is filed under the Correcao_Estoque module with Normal level. The current
    ''' count's Ordem is the record key and the current branch's Ordem is recorded with it.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Call Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Correcao_Estoque,
                                           Tela_Enum,
                                           Tipo,
                                           Funcoes_Util_Dados.Nivel_Log.Normal,
                                           Descricao,
                                           Controlador_Contagem.Linha.Ordem,
                                           0,
                                           "",
                                           Ambiente.Filial_Atual.Instancia.Ordem,
                                           0,
                                           False)
    End Sub

End Class
