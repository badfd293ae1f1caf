' Edits the grade rows of the product open in the parent product screen, using the grade
' controller that the parent built and loaded. Edits, additions and removals change the
' controller's lists in memory, and the save button writes them. A dirty checker watches the
' screen's container and enables saving only while the controls differ from the last started
' state. The constructor takes the controller from the parent; Loaded then fills the header,
' applies the search filter and starts the checker, once per instance. Removal is refused,
' confirmed or done at once, depending on whether any row has a nonzero Ordem and whether the
' current Filial uses fiscal modules.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Public Class ProdServAwaitScreen
    ''' <summary>
    ''' Passed to the help opener on F1, so the help for this screen's area opens.
    ''' </summary>
    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Produtos_Servicos_Grades
    Dim _Tela_Pai As Tela_ProdServ
    Dim _Tela_Cadastrais_Grade_Nova_Grade As ProdServNotesScreen
    Dim _Espera_Circular_Grade As Espera_Circular
    Dim _Espera_Circular_Gravar As Espera_Circular

    ''' <summary>
    ''' Tracks changes under Tela_Em_Si_Prod_Serv_Grade once Inicia_Dados_Tela sets its Container;
    ''' its DirtyChanged event drives the save button.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    Dim WithEvents _Controlador As S9_Classes.Classe_ProdServ_Grade
    Dim WithEvents _Dialogo_Apagar As Dialogo
    Dim WithEvents _Dialogo_Apagar_Tudo As Dialogo

#Region "Controlador"
    Public ReadOnly Property Controlador As S9_Classes.Classe_ProdServ_Grade
        Get
            ' Builds a controller from the product's Ordem only when the constructor got Nothing
            ' from the parent's Controlador_Grade; otherwise it returns that shared controller, so
            ' the parent and this screen use the same lists.
            If _Controlador Is Nothing Then
                _Controlador = New S9_Classes.Classe_ProdServ_Grade(_Tela_Pai.Controlador_Produtos.Linha.Ordem, False)
            End If
            Return _Controlador
        End Get
    End Property
#End Region

    Sub New(ByVal Tela_Pai As Tela_ProdServ)
        InitializeComponent() ' Chamada necessária para o Designer.
        _Tela_Pai = Tela_Pai
        ' Inicializa_Grade must run before Controlador_Grade is read, so the controller stored
        ' below already holds the product's items.
        _Tela_Pai.Controlador_Produtos.Inicializa_Grade()
        ' Inicializa os dados.
        _Controlador = _Tela_Pai.Controlador_Produtos.Controlador_Grade

        ' Products that don't control stock get a disabled stock column.
        If Not _Tela_Pai.Controlador_Produtos.Linha.Controla_Estoque Then
            Coluna_Estoque.IsEnabled = False
        End If

    End Sub

    Private Sub DataGrid_Grade_CellEditEnding(sender As Object, e As System.Windows.Controls.DataGridCellEditEndingEventArgs) Handles DataGrid_Grade.CellEditEnding
        ' The barcode column and the five additional code columns are the only ones whose text is
        ' cleaned.
        Dim TextBoxes() As JaltaRioDataGridColuna_Texto = {Cod_Barras, Cod_Adicional1, Cod_Adicional2, Cod_Adicional3, Cod_Adicional4, Cod_Adicional5}

        If TypeOf e.Column Is JaltaRioDataGridColuna_Texto AndAlso TextBoxes.Contains(e.Column) Then
            Dim Text_Box As JaltaRioTextBox = e.EditingElement
            ' The cleaned text is written back and pushed to the bound row at once, so the row
            ' keeps the cleaned code rather than the typed one.
            Text_Box.Text = S9_Utilitarios_Dados.Funcoes_Util_Dados.Limpa_Codigo_Produto(Text_Box.Text, False)
            Text_Box.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        End If
    End Sub

    Private Async Sub Inicia_Dados_Tela()

        ' The grade controller read the product's items when the product screen made it (Inicializa_Grade): the grid
        ' shows them and the checker takes them as the state written.
        Cab_Nome.Text = _Tela_Pai.Controlador_Produtos.Linha.Nome
        ' Applies the current search text to the controller's lists before the checker takes its
        ' starting state.
        Controlador.Filtrar_Lista(Buscar.Text)
        ' Container must be set before Start, so the baseline comes from this screen's controls
        ' after filtering.
        _DChecker.Container = Tela_Em_Si_Prod_Serv_Grade
        _DChecker.Start()

    End Sub

    Private Sub PART_Remover_Tudo_Click(sender As Object, e As RoutedEventArgs) Handles PART_Remover_Tudo.Click
        _DChecker.Forcar_Carregar(True)
        ' Copies every row the grid currently holds, so with a search active only the filtered
        ' rows are removed.
        Remover(New List(Of S9_Classe_Dados.View_Prod_Serv_Grade)(DataGrid_Grade.Items.Cast(Of S9_Classe_Dados.View_Prod_Serv_Grade)), PART_Remover_Tudo)

    End Sub

    Private Sub PART_Remover_Click() Handles PART_Remover.Click
        _DChecker.Forcar_Carregar(True)
        ' Copies the selection into a new list, so removals from the bound lists don't change the
        ' list being walked.
        Remover(New List(Of S9_Classe_Dados.View_Prod_Serv_Grade)(DataGrid_Grade.SelectedItems.Cast(Of S9_Classe_Dados.View_Prod_Serv_Grade)), PART_Remover)
    End Sub

    Private Sub Remover(ByVal Lista As List(Of S9_Classe_Dados.View_Prod_Serv_Grade), ByVal Retorno_Foco As Object)
        ' An empty list gives only a notice, with focus returned to the button that was pressed.
        If Lista.Count = 0 Then
            Call Dialogo.Exibir(Me.Tela_Raiz_Prod_Serv_Grade, Me.Tela_Em_Si_Prod_Serv_Grade, "Remover", "Selecione ao menos uma grade para remover.",
                                Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, Centraliza_Texto:=TextAlignment.Center, Botao_Foco:=Retorno_Foco)
            Exit Sub
        End If

        ' Counts rows with a nonzero Ordem; one selected row with Ordem 5 and one with Ordem 0
        ' give 1, which is enough to reach the checks below.
        Dim Todos_Sem_Uso = Lista.Where(Function(C) C.Ordem <> 0).Count()

        ' When the current Filial uses fiscal modules, a list with any such row is refused
        ' outright; rows that all have Ordem 0 still go through without a prompt.
        If Todos_Sem_Uso > 0 AndAlso S9_Ambiente.Ambiente.Filial_Atual.Instancia.Utilizo_Modulos_Fiscais Then
            Call Dialogo.Exibir(Me.Tela_Raiz_Prod_Serv_Grade, Me.Tela_Em_Si_Prod_Serv_Grade, "Atenção", "Função desabilitada devido ao sistema emitir documentos fiscais.",
                                Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, Centraliza_Texto:=TextAlignment.Center, Botao_Foco:=Retorno_Foco)
            Exit Sub
        End If

        If Todos_Sem_Uso > 0 Then
            ' Any nonzero Ordem asks for confirmation first, with Não as the default button.
            _Dialogo_Apagar = New Dialogo(Me.Tela_Raiz_Prod_Serv_Grade, Me.Tela_Em_Si_Prod_Serv_Grade, "Remover",
                                                        "Ao remover uma grade já movimentada, alguns relatórios apresentarão informações incorretas." & Microsoft.VisualBasic.vbCrLf & "Deseja continuar?",
                                                     {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Botao_Padrao:="Não", Botao_Foco:=Retorno_Foco, Ativar_Texto_Carregando:=True)

            ' The removal then runs only from the dialog's completion handler, after a choice
            ' other than Não.
            AddHandler _Dialogo_Apagar.Dialogo_Concluido, Sub(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs)
                                                              If Dialogo.Botao_Selecionado = "Não" Then
                                                                  Exit Sub
                                                              End If
                                                              Call Rotina_Remover(Lista)
                                                          End Sub
        Else
            Call Rotina_Remover(Lista)
        End If

    End Sub

    Private Sub Rotina_Remover(ByVal Lista As List(Of S9_Classe_Dados.View_Prod_Serv_Grade))

        ' A circular wait indicator is shown first; the removal starts from the callback passed to
        ' Exibir_Tela.
        _Espera_Circular_Grade = New Espera_Circular
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Grade, _
                                                Me.Tela_Raiz_Prod_Serv_Grade, Me.Tela_Em_Si_Prod_Serv_Grade, True, 150, 0, True,
                                                Sub()
                                                    ' The worker task only walks Lista; each list change
                                                    ' is queued through Dispatcher.BeginInvoke, so it
                                                    ' happens on the UI thread in the order queued.
                                                    Call Task.Factory.StartNew(Sub()
                                                                                   For Each Item In Lista
                                                                                       ' Rows with a nonzero Ordem leave both Lista and
                                                                                       ' Lista_Filtrada. Rows with Ordem 0 leave both
                                                                                       ' lists through the call below.
                                                                                       If Item.Ordem <> 0 Then
                                                                                           Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                                                                        Me.Controlador.Lista.Remove(Item)
                                                                                                                                        Me.Controlador.Lista_Filtrada.Remove(Item)
                                                                                                                                    End Sub))
                                                                                       End If
                                                                                       Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                                                                    Me.Controlador.Lista.Remove(Item)
                                                                                                                                    Me.Controlador.Lista_Filtrada.Remove(Item)
                                                                                                                                End Sub))

                                                                                   Next

                                                                               End Sub)
                                                End Sub)

    End Sub

    Private Sub PART_Adicionar_Click() Handles PART_Adicionar.Click
        _DChecker.Forcar_Carregar(True)
        ' A new child screen is made on each click and, once shown, receives this screen as
        ' Tela_Pai, which gives it a reference back here.
        _Tela_Cadastrais_Grade_Nova_Grade = New ProdServNotesScreen
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Cadastrais_Grade_Nova_Grade, Me.Tela_Raiz_Prod_Serv_Grade, Me.Tela_Em_Si_Prod_Serv_Grade, True, 300, 0)
        _Tela_Cadastrais_Grade_Nova_Grade.Tela_Pai = Me
    End Sub

    Private Sub B_Fechar_Click() Handles B_Fechar_Prod_Serv_Grade.Click
        ' Keeps the screen open when the checker finds unsaved changes and the user declines to
        ' discard them.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Salvar_Prod_Serv_Grade, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
                                                 Sub()
                                                     ' After the hide animation, focus returns to the
                                                     ' grade button on the parent's registration panel.
                                                     _Tela_Pai.UC_ProdServ_Cadastrais1.B_Grade.Focus()
                                                 End Sub)
    End Sub

    Private Sub B_Ajuda_Grade_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Grade.MouseUp
        ' Static keeps one popup per screen instance; a new one opens only when none exists or the
        ' last one was closed, so repeated clicks don't stack popups.
        Static _gradeHelpPopup As Ajuda_Grade_ProdServ
        If _gradeHelpPopup Is Nothing OrElse _gradeHelpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _gradeHelpPopup = New Ajuda_Grade_ProdServ
            _gradeHelpPopup.Mostrar(Me, B_Ajuda_Grade)
        End If
    End Sub

    Sub Remove_Tela_Cadastrais_Grade_Nova_Grade()
        ' Hides the child screen, then puts focus on the search box.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Tela_Cadastrais_Grade_Nova_Grade, 300, 0, True, Sub() Me.Buscar.Focus())
    End Sub

    Private Sub UC_ProdServ_Cadastrais_Grade_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front; only keys not listed fall to Case Else and keep routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.F2
                ' F2 saves only while the button is enabled, which the dirty checker ties to
                ' unsaved changes.
                If Me.B_Salvar_Prod_Serv_Grade.IsEnabled Then
                    Me.B_Salvar_Prod_Serv_Grade.Focus()
                    Call Me.B_Salvar_Prod_Serv_Grade.Gravar(False)
                End If
            Case Key.Escape
                If Me.B_Fechar_Prod_Serv_Grade.IsEnabled Then
                    B_Fechar_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub UC_ProdServ_Cadastrais_Grade_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' These columns become read-only in the single-user (Monousuario) edition. This runs on
        ' every Loaded, before the one-time guard.
        ' Of the positions 10 to 13, those the grid has.
        For Each Coluna In DataGrid_Grade.Columns.Skip(10).Take(4)
            ' True only in Monousuario; in any other edition the same loop makes these columns
            ' editable again.
            Coluna.IsReadOnly = S9_Ambiente.Ambiente.Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.Monousuario
        Next

        ' Static gives one flag per instance, so a screen that is loaded again doesn't reload data
        ' or restart the checker.
        Static _isDataLoaded As Boolean = False
        If _isDataLoaded Then
            Exit Sub
        End If
        _isDataLoaded = True
        Call Inicia_Dados_Tela()
    End Sub


    Private Sub UC_ProdServ_Cadastrais_Grade_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown


        ' Keys that come from inside a Dialogo or the new-grade screen are left to those screens.
        Dim tela_grid = Arvore_Visual.Localiza_Visual_Parent(Of Dialogo)(e.OriginalSource)
        If tela_grid IsNot Nothing Then
            Exit Sub
        End If

        Dim Tela_NovaGrade = Arvore_Visual.Localiza_Visual_Parent(Of ProdServNotesScreen)(e.OriginalSource)
        If Tela_NovaGrade IsNot Nothing Then
            Exit Sub
        End If

        ' Preview and bubbling key events share one Handled flag, so the keys handled here never
        ' reach the KeyDown handler, which sees them only when this handler returned early.
        e.Handled = True

        ' F3 moves focus to the search box; F5 is consumed with no action.
        If e.Key = Key.Escape Then
            Call B_Fechar_Click()
        ElseIf e.Key = Key.F2 Then
            Me.B_Salvar_Prod_Serv_Grade.Gravar(False)
        ElseIf e.Key = Key.F3 Then
            Me.Buscar.Focus()
        ElseIf e.Key = Key.F5 Then

        Else
            e.Handled = False
        End If

    End Sub

    Private Sub Buscar_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Buscar.Clicou_Lupa
        ' Goes through the parent's Controlador_Grade, the object the constructor stored in
        ' _Controlador.
        _Tela_Pai.Controlador_Produtos.Controlador_Grade.Filtrar_Lista(Buscar.Text)
    End Sub
    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button is enabled exactly while the checker reports the screen as dirty.
        Me.B_Salvar_Prod_Serv_Grade.IsEnabled = e.Dirty
    End Sub


    Private Async Sub B_Salvar_Prod_Serv_Grade_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Salvar_Prod_Serv_Grade.Valida_Gravacao

        ' The items added to and removed from the grade controller's list are written; the state written becomes the
        ' checker's.
        Try
            ' If Gravar_Lista throws, Start is skipped, so the checker still reports the changes
            ' as unsaved; Ocorreu_Erro tells the save button the write failed, and the message is
            ' shown with focus back on that button.
            Controlador.Gravar_Lista()
            _DChecker.Start()
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Me.Tela_Raiz_Prod_Serv_Grade, Me.Tela_Em_Si_Prod_Serv_Grade, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Medio, Botao_Foco:=B_Salvar_Prod_Serv_Grade)
        End Try

    End Sub


End Class
