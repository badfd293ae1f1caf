' Lets the user edit the list of editions of one product, on a screen that slides in over its
' parent product screen. The editions come from the parent's Controlador_Edicoes, which the
' constructor sets up and binds as DataContext. The grid and buttons change that list, and a dirty
' checker over Tela_Em_Si turns the save button on only while there are unsaved changes. Saving
' runs validation and writing in one transaction. On success it reloads the list and restarts the
' checker, so the reloaded state becomes the new clean baseline.
Imports JaltaRioControls
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Partial Public Class ProdServDialogScreen

    ''' <summary>
    ''' Passed to the help opener on F1, so the help shown matches this screen.
    ''' </summary>
    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Produtos_Servicos_Edicoes

    Private _Tela_Cadastrais_Grade_Nova_Edicao As ProductEditView

    ''' <summary>
    ''' Stays idle until FocusAddAndStartChecker runs after the show animation, and restarts after
    ''' each successful save, so the state at that moment counts as unchanged.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    ''' <summary>
    ''' A new wait indicator is made for each save and hidden when Gravar_Edicao finishes.
    ''' </summary>
    Private _Espera_Gravar As Espera_Circular
    Public Tela_Pai As Tela_ProdServ

    Public Sub New(Tela_Pai As Tela_ProdServ, Ordem_ProdServ As Integer)
        InitializeComponent()
        Me.Tela_Pai = Tela_Pai

        ' The edition controller must be initialised and given the product's Ordem_ProdServ before
        ' it becomes the DataContext, so the bindings read the right product.
        Tela_Pai.Controlador_Produtos.Inicializa_Edicao()
        Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Ordem_ProdServ = Ordem_ProdServ
        DataContext = Tela_Pai.Controlador_Produtos.Controlador_Edicoes

        _DChecker.Container = Tela_Em_Si

        ' The stock column can't be edited when the parent's current product doesn't control
        ' stock.
        If Not Tela_Pai.Controlador_Produtos.Linha.Controla_Estoque Then
            Coluna_Estoque.IsEnabled = False
        End If

        Exibir_Tela(Me, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, AddressOf FocusAddAndStartChecker, Nothing, True, Nothing)
    End Sub

    ''' <summary>The name typed for an edition as it is kept: one plain line, without spaces around it.</summary>
    Private ReadOnly Property Convert_TextBox_Nome_Atributo As Func(Of String, String)
        Get
            ' The text is split on CR, LF and tab with empty pieces dropped, and each piece is
            ' trimmed and joined with one space. For example, "  Azul\r\n Claro\t" gives "Azul",
            ' "Claro", then "Azul Claro". Nothing gives "".
            Return Function(Nome) String.Join(" ", If(Nome, "").Split({vbCr, vbLf, vbTab}, StringSplitOptions.RemoveEmptyEntries).Select(Function(Parte) Parte.Trim())).Trim()
        End Get
    End Property

    Private Sub FocusAddAndStartChecker()
        PART_Adicionar.Focus()
        _DChecker.Start()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save is offered only while the checker reports changes; it turns off again once the
        ' values match the baseline.
        B_Gravar.IsEnabled = e.Dirty
    End Sub


    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' When changes are unsaved, the user must confirm leaving; declining keeps the screen
        ' open.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        ' After the hide animation, focus goes back to the parent's edit button.
        Ocultar_Tela(Me, 200, 0, True, AddressOf FocusEditButtonOnExit, False, Nothing)

    End Sub

    Private Sub FocusEditButtonOnExit()
        Tela_Pai.UC_ProdServ_Cadastrais1.B_Edicao.Focus()
    End Sub

    Public Sub Remove_Tela_Cadastrais_Edicao_Nova_Edicao()
        Ocultar_Tela(_Tela_Cadastrais_Grade_Nova_Edicao, 200, 0, True, AddressOf FocusAddAfterHide, False, Nothing)
    End Sub

    Private Sub FocusAddAfterHide()
        PART_Adicionar.Focus()
    End Sub

    Private Sub PART_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles PART_Adicionar.Click
        Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Nova_Linha_Lista()
    End Sub

    ''' <summary>
    ''' The event is always flagged as an error. The saved mark and the checker restart are instead
    ''' done by Gravar_Edicao through Mostrar_Gravado once the write has finished.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        e.Ocorreu_Erro = True
        _Espera_Gravar = New Espera_Circular
        Exibir_Tela(_Espera_Gravar, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Gravar_Edicao()
    End Sub

    Private Sub PART_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Remover.Click
        ' With nothing selected, the user is only told to select something and nothing is removed.
        If Me.DataGrid_Grade.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si,
                           "Remover", "Selecione ao menos uma edição para remover.", Nothing, Nothing, False,
                           "OK", Tamanhos_Dialogo_Modal.Medio, Nothing, Buscar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The selection is copied now, so a "Sim" answer removes the rows selected at the click,
        ' even if the selection changes while the dialog is open.
        Dim Lista_Remover As New List(Of S9_Classe_Dados.View_Prod_Serv_Edicao)(Me.DataGrid_Grade.SelectedItems.Cast(Of S9_Classe_Dados.View_Prod_Serv_Edicao))
        Dim dlg As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Remover", "Deseja realmente remover a(s) edição(ões) selecionada(s)?",
                                   {"Sim", "Não"}, {"Estilo_Botao_Apagar",
                               "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.PART_Remover, False, "", True, False)

        AddHandler dlg.Dialogo_Concluido, Sub(d As Dialogo, b As Dialogo_Concluido_EventArgs)
                                              If d.Botao_Selecionado = "Sim" Then
                                                  Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Remover_Edicao(Lista_Remover)
                                                  ' Focus goes to Remover while rows remain, otherwise
                                                  ' to Adicionar, since nothing would be left to
                                                  ' remove.
                                                  If Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Lista_Tem_Registros Then
                                                      PART_Remover.Focus()
                                                  Else
                                                      PART_Adicionar.Focus()
                                                  End If
                                              End If
                                          End Sub
    End Sub

    Private Sub Buscar_Clicou_Lupa() Handles Buscar.Clicou_Lupa
        Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Pesquisar(Buscar.Text)
    End Sub

    Private Sub Buscar_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Buscar.TextChanged
        ' Every keystroke restarts the search box's timer.
        Buscar.Reseta_7_Segundos()
    End Sub

    Private Sub UC_ProdServ_Cadastrais_Edicao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance. So the first search and the
        ' focus on the search box happen only on this screen's first Loaded, not each time it is
        ' loaded again.
        Static _searchFocusDone As Boolean = False
        If _searchFocusDone Then
            Exit Sub
        End If
        _searchFocusDone = True
        Buscar.Focus()
        Buscar_Clicou_Lupa()
    End Sub

    Private Sub UC_ProdServ_Cadastrais_Edicao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F1, F2 and Escape are always marked handled, even when their button is disabled; any
        ' other key passes on.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                If Me.B_Voltar.IsEnabled Then
                    Me.B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Validation and writing share one transaction. A failure in either one rolls both back, so
    ''' nothing is partly written.
    ''' </summary>
    Private Async Sub Gravar_Edicao()
        Dim Ocorreu_Erro As Boolean = False
        Using t_dlg As New ctx_S9_Dialogo_Centralizado
            t_dlg.Inicializa_Dialogos()
            Using Tr = t_dlg.Cn.BeginTransaction()
                Ocorreu_Erro = Not t_dlg.Controlador_Dialogos.Consiste_Registro(Tr)
                If Not Ocorreu_Erro Then
                    Ocorreu_Erro = Not t_dlg.Controlador_Dialogos.Grava_Registro(enTr:=Tr, Criar_Exclusao_Historico:=False)
                End If
                If Ocorreu_Erro Then
                    Tr.Rollback()
                Else
                    Tr.Commit()
                End If

            End Using
            If Not Ocorreu_Erro Then
                ' Only after a commit are the edited names normalised with
                ' Convert_TextBox_Nome_Atributo. The list is then cleared and reloaded through a
                ' new context, and initial stock is zeroed on the grid.
                Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Planificar(Convert_TextBox_Nome_Atributo)
                Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Lista.Clear()
                Using ctx_dados As New S9_Classe_Dados.S9DbContext
                    Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Cn = ctx_dados
                    Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Seleciona_Registros()
                    Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Zerar_Estoque_Inicial(Me.DataGrid_Grade)
                End Using
            End If
        End Using

        ' The wait indicator closes on success and on failure alike; the dirty checker restarts
        ' only after a save, so a failed one keeps the edits unsaved.
        Ocultar_Tela(_Espera_Gravar, 200, 0, True, Sub()
                                                      If Not Ocorreu_Erro Then
                                                          B_Gravar.Mostrar_Gravado()
                                                          _DChecker.Start()
                                                      End If
                                                  End Sub, False, Nothing)
    End Sub
End Class
