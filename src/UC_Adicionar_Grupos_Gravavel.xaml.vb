' Code-behind for a screen where the user picks employee groups from a searchable list and moves
' them into an "already added" list before saving. User actions are passed to a
' Classe_Adicionar_Grupos controller, which also serves as the DataContext and holds the lists,
' the search and the filters. Each include or remove runs only while the _Espera_Adicionados wait
' overlay is shown, and the overlay is taken away when the change is done. A DirtyChecker watches
' Tela_Raiz and enables the save button only when there are unsaved changes. A successful save
' raises Antes_Fechar with the added groups and then closes the screen.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Classe_Dados.Responses
Imports S9_Classe_Dados
Imports S9_Classe_Dados.ClassesAuxiliares
Imports S9_Classe_Dados.Responses
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports System.Threading.Tasks
Imports S9_DirtyChecker

Public Class UC_Adicionar_Grupos_Gravavel

#Region "Atributos, Propriedades e Construtores"

    ''' <summary>
    ''' Built once in the constructor from the groups passed in; every search, list change and save
    ''' goes through it.
    ''' </summary>
    Private ReadOnly _Controlador As Classe_Adicionar_Grupos


    Private ReadOnly _Espera_Grupos As New Espera_Circular

    ''' <summary>
    ''' Shared by the include, remove and back actions. While it is attached to a parent, new
    ''' include or remove requests are ignored.
    ''' </summary>
    Private ReadOnly _Espera_Adicionados As New Espera_Circular

    Private WithEvents _DChecker As DirtyChecker

    Public Sub New(Container As Grid, Container_Desabilitar As Grid, Grupos_Selecionados As IEnumerable(Of Grupos_Funcionarios_Detalhe))

        InitializeComponent()

        ' The screen is shown before the controller exists, so nothing here may touch
        ' _Controlador.
        Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, True, 100, 0, True, Nothing, Nothing, True, Nothing)

        _Controlador = New Classe_Adicionar_Grupos(Grupos_Selecionados)

        ' Starts an empty search with no await. The results arrive through the controller after
        ' the DataContext is set below.
        Pesquisar_Grupos("")

        Me.DataContext = _Controlador

        ' The checker starts last, once the bindings are in place.
        _DChecker = New DirtyChecker
        _DChecker.Container = Tela_Raiz
        _DChecker.Start()

    End Sub

#End Region

#Region "Métodos Private"

#Region "Events"

    Private Sub TextBox_Buscar_Clicou_Lupa() Handles TextBox_Buscar.Clicou_Lupa

        Pesquisar_Grupos(TextBox_Buscar.Text)

    End Sub

    Private Sub Reseta_7_Segundos() Handles Ativo_Todos.Checked, Ativo_Ativo.Checked, Ativo_Inativo.Checked, Ativo_Todos.Unchecked, Ativo_Ativo.Unchecked, Ativo_Inativo.Unchecked

        TextBox_Buscar.Reseta_7_Segundos()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' The save button follows the checker's dirty state, so it stays disabled until something
        ' actually changes.
        B_Gravar_Grupos.IsEnabled = e.Dirty

    End Sub

    Private Sub B_Gravar_Grupos_Click() Handles B_Gravar_Grupos.Click

        Gravar()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar_Grupos.Click

        ' Also covers Escape, which reaches this method directly. Disabling the button here stops
        ' a second back request while the overlay animation is running. Voltar turns it back on.
        If Not B_Voltar_Grupos.IsEnabled Then Exit Sub

        B_Voltar_Grupos.IsEnabled = False

        Modulo_Animacoes.Exibir_Tela(Me._Espera_Adicionados,
                               Me.Grid_Conteudo,
                               Me.Grid_Conteudo_Desabilitar,
                               Centraliza:=False,
                               CallBack_Exibir_Final:= _
                                Sub()

                                    Voltar()

                                End Sub)

    End Sub

#End Region

#Region "Outros"

    Public Async Sub Gravar()

        ' The controller receives the grid, wait indicator and both buttons so it can lock and
        ' unlock them itself. It returns whether the save succeeded.
        Dim _Gravou = Await _Controlador.Gravar(Grid_Grupos, Grid_Grupo_Espera_Circular, B_Gravar_Grupos, B_Voltar_Grupos)

        If _Gravou Then

            ' Handlers get the list of added groups through the event args.
            Dim _Arg As New Adicionar_Grupos_EventArgs(_Controlador.Lista_Grupos_Adicionados)

            RaiseEvent Antes_Fechar(_Arg)

            If ((Not _Arg.Cancelar_Task) AndAlso Not _Arg.Voltar_Apos_Task) OrElse (_Arg.Cancelar_Task AndAlso Not _Arg.Voltar_Apos_Cancelar_Task) OrElse _
               (Not _Arg.Cancelar_Task AndAlso _Arg.Voltar_Apos_Task) OrElse (_Arg.Cancelar_Task AndAlso _Arg.Voltar_Apos_Cancelar_Task) Then

                Voltar()

            End If

        End If

    End Sub

    Public Sub Voltar()

        ' The button is enabled again only in the hide callback, after the screen has finished
        ' hiding.
        Modulo_Animacoes.Ocultar_Tela(Me,
                               Evento_CallBack:=
                                    Sub()

                                        B_Voltar_Grupos.IsEnabled = True

                                    End Sub)

    End Sub

    Private Sub B_Incluir_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Incluir_Lista.Click

        ' Each button-driven list change calls Forcar_Carregar(False) on the checker before the
        ' controller changes the lists.
        _DChecker.Forcar_Carregar(False)

        Incluir_Lista()

    End Sub

    Private Sub B_Remover_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Lista.Click

        _DChecker.Forcar_Carregar(False)

        Remover_Lista()

    End Sub

    Private Sub B_Remover_Todos_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Todos_Lista.Click

        _DChecker.Forcar_Carregar(False)

        Remover_Lista(True)

    End Sub

    Private Sub ListBox_Grupos_MouseDoubleClickEvent(sender As Object, e As MouseButtonEventArgs) Handles ListBox_Grupos.MouseDoubleClick

        ' The action runs only when the double-click landed on a ListBoxItem, so double-clicking
        ' empty space does nothing.
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then Incluir_Lista()

    End Sub

    Private Sub ListBox_Ja_Adicionados_MouseDoubleClickEvent(sender As Object, e As MouseButtonEventArgs) Handles ListBox_Ja_Adicionados.MouseDoubleClick

        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then Remover_Lista()

    End Sub

#End Region

#End Region

#Region "Methods"

    Private Sub UC_Adicionar_Grupos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front and released only in Case Else. F3 and Escape are
        ' therefore consumed even when their target is disabled.
        e.Handled = True
        Select Case e.Key

            Case Key.F3
                If TextBox_Buscar.IsEnabled Then TextBox_Buscar.Focus()

            Case Key.Escape
                If B_Voltar_Grupos.IsEnabled Then B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

        Try

            ' Saves the search filters, which is separate from saving the group list. Any
            ' exception is shown in a dialog instead of being thrown.
            _Controlador.Controlador_Filtro.Gravar_Lista()

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", "Houve o erro abaixo ao tentar gravar os filtros da tela de busca." + vbCrLf + vbCrLf + ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Media, Evento_CallBack:=Nothing, Defaut_Button_Accept:=B_Gravar)

        End Try

    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click

        _Controlador.Controlador_Filtro.Limpar_Propriedades()

    End Sub

    Private Async Sub Pesquisar_Grupos(Texto As String)

        ' The search runs on a thread-pool thread so the UI thread stays free while the controller
        ' fills its results.
        Await Task.Run(Sub() _Controlador.Pesquisar_Grupos(Texto))

    End Sub

    Private Sub Incluir_Lista()

        If ListBox_Grupos.SelectedItems.Count > 0 Then

            ' If the overlay is still attached from an earlier request, this click is dropped, so
            ' list changes never overlap.
            If _Espera_Adicionados.Parent IsNot Nothing Then Exit Sub

            Modulo_Animacoes.Exibir_Tela(Me._Espera_Adicionados, Grid_Conteudo, Grid_Conteudo_Desabilitar, Centraliza:=False,
                                CallBack_Exibir_Final:= _
                                Sub()

                                    ' The selection is copied into a new collection first, so the
                                    ' controller gets a fixed snapshot rather than the live
                                    ' SelectedItems.
                                    Dim _Selecionados As New ObservableCollection(Of Grupos_Funcionarios_Detalhe)(ListBox_Grupos.SelectedItems.Cast(Of Grupos_Funcionarios_Detalhe))
                                    _Controlador.Incluir_Lista(_Selecionados)

                                    Modulo_Animacoes.Ocultar_Tela(CType(Me._Espera_Adicionados, UIElement),
                                                           Evento_CallBack:=Nothing)

                                End Sub)

        End If

    End Sub

    Private Sub Remover_Lista(Optional Todos As Boolean = False)

        If ListBox_Ja_Adicionados.Items.Count <= 0 Then Exit Sub

        If Not Todos AndAlso ListBox_Ja_Adicionados.SelectedItems.Count <= 0 Then Exit Sub

        If _Espera_Adicionados.Parent IsNot Nothing Then Exit Sub

        Modulo_Animacoes.Exibir_Tela(Me._Espera_Adicionados, Me.Grid_Conteudo, Me.Grid_Conteudo_Desabilitar, Centraliza:=False,
                                CallBack_Exibir_Final:= _
                                Sub()

                                    If Todos Then

                                        _Controlador.Remover_Lista(True)

                                    Else

                                        ' A snapshot of the selection is taken here, as in
                                        ' Incluir_Lista, before the controller removes those
                                        ' items.
                                        Dim _Selecionados As New ObservableCollection(Of Grupos_Funcionarios_Detalhe)(ListBox_Ja_Adicionados.SelectedItems.Cast(Of Grupos_Funcionarios_Detalhe))
                                        _Controlador.Remover_Lista(False, _Selecionados)

                                    End If

                                    Modulo_Animacoes.Ocultar_Tela(CType(Me._Espera_Adicionados, UIElement),
                                                           Evento_CallBack:=Nothing)

                                End Sub)

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Raised by Gravar only after a successful save, before the screen may close.
    ''' </summary>
    Public Event Antes_Fechar(ByRef e As Adicionar_Grupos_EventArgs)

#End Region

End Class
