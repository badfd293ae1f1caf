' A WPF user control that lets the user search employee groups and add their employees to the list
' given to the constructor, or remove employees from it. The constructor shows the control in the
' caller's grid, builds the controller over that list, starts an empty group search and binds the
' controller as DataContext. Adding and removing run inside a callback of the circular wait
' overlay on Grid_Conteudo, whose Parent doubles as a busy flag. When Gravavel is set, a
' DirtyChecker over Tela_Raiz drives the save button, and saving raises Antes_Fechar with the
' controller's employee list before closing.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes.JaltaRio
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes

Public Class AdicionarGruposFuncionariosControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Declared WithEvents so Incluir_Lista_Concluido can close the wait overlay after an addition.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Adicionar_Grupos_Funcionarios

    ''' <summary>
    ''' The guards below treat a non-null Parent on these indicators as a wait overlay still on
    ''' screen.
    ''' </summary>
    Private ReadOnly _Espera_Grupos As New Espera_Circular
    Private ReadOnly _Espera_Funcionarios As New Espera_Circular
    Private WithEvents _DChecker As New DirtyChecker

    ''' <summary>
    ''' Set once in the constructor; it decides whether dirty tracking, the unsaved-changes prompt
    ''' and the save button apply.
    ''' </summary>
    Private _Gravavel As Boolean
    Public ReadOnly Property Gravavel As Boolean
        Get
            Return _Gravavel
        End Get
    End Property

    ''' <summary>
    ''' The args are passed ByRef, so a handler may replace the object the control built.
    ''' </summary>
    Public Delegate Sub Antes_FecharEventHandler(ByRef e As Adicionar_Funcionarios_EventArgs)
    Public Event Antes_Fechar As Antes_FecharEventHandler

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New(Container As Grid,
                   Container_Desabilitar As Grid,
                   Lista_Funcionarios_Adicionados As Async.AsyncObservableCollection(Of FuncionariosBase),
                   Optional ByVal Gravavel As Boolean = False)

        InitializeComponent()
        Exibir_Tela(Me, Container, Container_Desabilitar)

        _Controlador = New Classe_Adicionar_Grupos_Funcionarios(Lista_Funcionarios_Adicionados)
        _Gravavel = Gravavel
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Gravavel"))

        ' Runs with empty text so the group list is filled on opening; being Async Sub, the
        ' constructor does not wait for it.
        Pesquisar_Grupos("")

        DataContext = _Controlador
        ' The checker is started only after DataContext is assigned; otherwise the save button
        ' stays disabled, which also makes F2 do nothing.
        If Gravavel = True Then
            _DChecker.Container = Tela_Raiz
            _DChecker.Start()

        Else
            B_Gravar_Funcionarios.IsEnabled = False
        End If

        ' For this client flag the added-employees list swaps to stack-panel templates taken from
        ' the control's resources.
        If Ambiente.Clientes.LanreTor_S = True Then
            ListBox_Ja_Adicionados_Funcionarios.ItemsPanel = CType(Me.FindResource("ItemsPanel_StackPanel"), ItemsPanelTemplate)
            ListBox_Ja_Adicionados_Funcionarios.ItemTemplate = CType(Me.FindResource("Template_Funcionarios_StackPanel"), DataTemplate)
        End If

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar_Funcionarios.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Any check or uncheck of the three active-status filters restarts the search box's timer.
    ''' </summary>
    Private Sub Reseta_7_Segundos() Handles Ativo_Todos.Checked, Ativo_Inativo.Checked, Ativo_Ativo.Checked, Ativo_Todos.Unchecked, Ativo_Inativo.Unchecked, Ativo_Ativo.Unchecked
        TextBox_Buscar.Reseta_7_Segundos()
    End Sub

    Private Sub TextBox_Buscar_Clicou_Lupa() Handles TextBox_Buscar.Clicou_Lupa

        If _Espera_Grupos.Parent IsNot Nothing Then Exit Sub
        Pesquisar_Grupos(TextBox_Buscar.Text)

    End Sub

    Private Sub B_Gravar_Funcionarios_Click() Handles B_Gravar_Funcionarios.Click

        Dim _Ev_Args = New Adicionar_Funcionarios_EventArgs(_Controlador.Lista_Funcionarios)
        RaiseEvent Antes_Fechar(_Ev_Args)

        _DChecker.Start()
        Voltar()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar_Grupos_Funcionarios.Click
        ' The non-saveable branch disables this button, so a second click or Escape during closing
        ' is ignored.
        If B_Voltar_Grupos_Funcionarios.IsEnabled = False Then Exit Sub

        ' Saveable mode asks before discarding unsaved changes; otherwise the wait overlay is
        ' shown and Voltar runs from its callback.
        If Gravavel = True Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Voltar_Grupos_Funcionarios, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
                Exit Sub
            End If
            Ocultar_Tela(Me, 300)
        Else
            B_Voltar_Grupos_Funcionarios.IsEnabled = False
            Exibir_Tela(_Espera_Funcionarios, Grid_Conteudo, Grid_Conteudo_Desabilitar, False, , , , Sub() Voltar())
        End If

    End Sub

    Public Sub Voltar()

        Ocultar_Tela(Me)

    End Sub

    Private Sub B_Incluir_Lista_Click() Handles B_Incluir_Lista.Click

        ' In saveable mode Forcar_Carregar runs before each list change; in the double-click
        ' handlers it runs even when the click missed an item.
        If Gravavel = True Then _DChecker.Forcar_Carregar()
        Incluir_Lista()

    End Sub

    Private Sub B_Remover_Lista_Click() Handles B_Remover_Lista.Click

        If Gravavel = True Then _DChecker.Forcar_Carregar()
        Remover_Lista()

    End Sub

    Private Sub B_Remover_Todos_Lista_Click() Handles B_Remover_Todos_Lista.Click

        If Gravavel = True Then _DChecker.Forcar_Carregar()
        Remover_Lista(True)

    End Sub

    Private Sub ListBox_Grupos_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListBox_Grupos.MouseDoubleClick

        If Gravavel = True Then _DChecker.Forcar_Carregar()
        ' Double-clicks that land outside a ListBoxItem, such as on empty space, are ignored.
        If Verifica_Se_Clicou_ListBoxItem(e) = False Then Exit Sub
        Incluir_Lista()

    End Sub

    Private Sub ListBox_Ja_Adicionados_Funcionarios_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListBox_Ja_Adicionados_Funcionarios.MouseDoubleClick

        If Gravavel = True Then _DChecker.Forcar_Carregar()
        If Verifica_Se_Clicou_ListBoxItem(e) = False Then Exit Sub
        Remover_Lista()

    End Sub

    Private Sub UC_Adicionar_Grupos_Funcionarios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Handled is set first and cleared only in Case Else, so F2, F3 and Escape are consumed
        ' even when their target is disabled.
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                If B_Gravar_Funcionarios.IsEnabled = True Then B_Gravar_Funcionarios_Click()

            Case Key.F3
                If TextBox_Buscar.IsEnabled = True Then TextBox_Buscar.Focus()

            Case Key.Escape
                If B_Voltar_Grupos_Funcionarios.IsEnabled = True Then B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Saves the search screen's filters through the filter controller; any exception is shown in a
    ''' modal dialog that returns focus to B_Gravar.
    ''' </summary>
    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

        Try
            _Controlador.Controlador_Filtro.Gravar_Lista()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", "Houve o erro abaixo ao tentar gravar os filtros da tela de busca." & vbNewLine & vbNewLine & ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Media, Foco_Ao_Abrir:=B_Gravar)
        End Try

    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click

        _Controlador.Controlador_Filtro.Limpar_Propriedades()

    End Sub

    Private Async Sub Pesquisar_Grupos(Texto_Busca As String)

        ' Chama a espera circular para esta grid filha
        Await Aguarde(Delay_Rotina.Rapido, Grid_Grupos_Espera_Circular, Nothing, Sub() _Controlador.Pesquisar_Grupo(Texto_Busca))

    End Sub

    Private Sub Incluir_Lista()

        ' Nothing happens without a selected group or while a previous add or remove still has its
        ' overlay shown.
        If ListBox_Grupos.SelectedItems.Count <= 0 Then Exit Sub
        If _Espera_Funcionarios.Parent IsNot Nothing Then Exit Sub

        Exibir_Tela(_Espera_Funcionarios, Grid_Conteudo, Grid_Conteudo_Desabilitar, False,
                    Retorno_CallBack:=Sub()
                                          ' The selection is copied into a new collection, so the
                                          ' controller gets a fixed snapshot rather than the live
                                          ' SelectedItems.
                                          Dim _Lista_Grupos = New ObservableCollection(Of Grupos_FuncionariosBase)(ListBox_Grupos.SelectedItems.Cast(Of Grupos_FuncionariosBase))
                                          _Controlador.Incluir_Lista(_Lista_Grupos)
                                      End Sub)

    End Sub

    ''' <summary>
    ''' For additions the overlay is hidden only when the controller reports completion, then focus
    ''' moves to the save button.
    ''' </summary>
    Private Sub _Controlador_Incluir_Lista_Concluido() Handles _Controlador.Incluir_Lista_Concluido

        Ocultar_Tela(_Espera_Funcionarios, 100,
                     Retorno_CallBack:=Sub() B_Gravar_Funcionarios.Focus())

    End Sub

    Private Sub Remover_Lista(Optional ByVal Todos As Boolean = False)

        If ListBox_Ja_Adicionados_Funcionarios.Items.Count <= 0 Then Exit Sub
        If (Todos = False AndAlso ListBox_Ja_Adicionados_Funcionarios.SelectedItems.Count <= 0) Then Exit Sub

        If _Espera_Funcionarios.Parent IsNot Nothing Then Exit Sub


        Exibir_Tela(_Espera_Funcionarios, Grid_Conteudo, Grid_Conteudo_Desabilitar, False,
                Retorno_CallBack:=Sub()
                                      If Todos = True Then
                                          _Controlador.Remover_Lista()
                                      Else
                                          Dim _Lista_Funcionarios = New ObservableCollection(Of FuncionariosBase)(ListBox_Ja_Adicionados_Funcionarios.SelectedItems.Cast(Of FuncionariosBase))
                                          _Controlador.Remover_Lista(_Lista_Funcionarios)
                                      End If
                                      ' Unlike adding, removal hides the overlay straight after
                                      ' the controller call returns.
                                      Ocultar_Tela(_Espera_Funcionarios, 100,
                                                   Retorno_CallBack:=Sub() B_Gravar_Funcionarios.Focus())
                                  End Sub)


    End Sub

End Class
