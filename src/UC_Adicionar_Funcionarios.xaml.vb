' A WPF user control for picking employees from a searched list and moving them into an "already
' added" list, which is handed back to the caller through the Antes_Fechar event. The constructor
' places the control into the given container, builds the Classe_Adicionar_Funcionarios controller
' from the passed collection, runs an empty search, optionally applies blue-theme resources, and
' binds itself to the controller. Add and remove actions copy the selected items into a new
' collection. They give the controller that collection inside a callback passed to Exibir_Tela
' with the _Espera_Adicionados wait control, and the callback hides that control when it finishes.
' Several handlers push the branch filter text into its binding source first, so searches and
' filters see what was last typed there.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports JaltaRioControls

Public Class UC_Adicionar_Funcionarios
    ''' <summary>
    ''' Holds the search results, the added list and the filter controller, and becomes the
    ''' DataContext at the end of the constructor.
    ''' </summary>
    Private ReadOnly _Controlador As Classe_Adicionar_Funcionarios
    Private ReadOnly _Espera_Funcionarios As New Espera_Circular
    Private ReadOnly _Espera_Adicionados As New Espera_Circular


    ''' <summary>
    ''' Passed ByRef so a handler can set Objeto_Foco (or replace the args), which Voltar reads
    ''' after raising the event.
    ''' </summary>
    Event Antes_Fechar(ByRef e As Adicionar_Funcionarios_EventArgs)

    Enum Fundo_Tela
        VERDE
        AZUL
    End Enum

    ''' <summary>
    ''' Only Fundo_Tela.AZUL changes anything. With the default VERDE the XAML styling is left as it
    ''' is.
    ''' </summary>
    Public Sub New(ByVal Container As Grid, Container_Desabilitar As Grid, Funcionarios_Selecionados As ObservableCollection(Of FuncionariosBase), Optional Fundo_Tela As Fundo_Tela = Fundo_Tela.VERDE)

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        Exibir_Tela(Me, Container, Container_Desabilitar)

        Me._Controlador = New Classe_Adicionar_Funcionarios(Funcionarios_Selecionados)

        Pesquisar_Funcionarios("")

        ' TryFindResource returns Nothing when a key is missing, so each missing resource just
        ' leaves that element's default look.
        If Fundo_Tela = Fundo_Tela.AZUL Then
            Dim R As Object

            R = Container.TryFindResource("Cor_Simples_Fundo_Cadastro")

            If R IsNot Nothing Then
                Me.Borda_Busca.Background = R
            End If

            R = Container.TryFindResource("Estilo_Borda_Externa_Cadastro")

            If R IsNot Nothing Then
                Me.BordaExterna_Escritorio.Style = R
            End If
        End If

        Me.DataContext = Me._Controlador
    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Opens the filter controller's branch lookup, titled "Filiais - Busca", seeded with the
        ' text currently in Filial_Busca.
        Me._Controlador.Controlador_Filtro.Detalhe_Filiais.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", TextBox_Buscar, Nothing, Filial_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, TextBox_Buscar, False, False)
    End Sub

    ''' <summary>
    ''' Every filter change calls Reseta_7_Segundos on the search box, checked and unchecked alike,
    ''' and so do branch text edits.
    ''' </summary>
    Private Sub Reseta_7_Segundos() Handles Ativo_Ativo.Unchecked, Ativo_Ativo.Checked, Ativo_Inativo.Unchecked, Ativo_Inativo.Checked, Ativo_Todos.Unchecked, Ativo_Todos.Checked, Prop_Vendedor.Unchecked, Prop_Vendedor.Checked, Prop_Tecnico.Unchecked, Prop_Tecnico.Checked, Prop_Liberado.Unchecked, Prop_Liberado.Checked, Prop_Superusuario.Unchecked, Prop_Superusuario.Checked, Filial_Busca.TextChanged
        Me.TextBox_Buscar.Reseta_7_Segundos()
    End Sub

    ''' <summary>
    ''' Tab jumps straight to the search box and commits the branch text. Setting e.Handled keeps
    ''' the default Tab navigation from moving focus again.
    ''' </summary>
    Private Sub Filial_Busca_KeyDown(sender As Object, e As KeyEventArgs) Handles Filial_Busca.KeyDown
        If e.Key = Key.Tab Then
            Me.TextBox_Buscar.Focus()

            'Atualizar binding
            Me.Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

            e.Handled = True
        End If
    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        ' Any exception from saving is caught and its message is shown in an error dialog instead
        ' of escaping the click handler.
        Try
            Me._Controlador.Controlador_Filtro.Gravar_Lista()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", "Houve o erro abaixo ao tentar gravar os filtros da tela de busca." & vbNewLine & vbNewLine & ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Me._Controlador.Controlador_Filtro.Limpar_Propriedades()
    End Sub

    ''' <summary>
    ''' Takes no parameters so the Escape key handler can call it. Disabling the button blocks
    ''' repeat clicks while the wait screen is up, and Voltar turns it back on.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar_Funcionarios.Click
        If Not Me.B_Voltar_Funcionarios.IsEnabled Then Exit Sub

        Me.B_Voltar_Funcionarios.IsEnabled = False

        Exibir_Tela(Me._Espera_Adicionados, Me.Grid_Conteudo, Me.Grid_Conteudo_Desabilitar, False,,,, Sub() Voltar())
    End Sub


    Private Sub TextBox_Buscar_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles TextBox_Buscar.Clicou_Lupa
        ' The branch binding is committed before searching, so the search uses the typed branch
        ' and not a stale value.
        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        Pesquisar_Funcionarios(TextBox_Buscar.Text)
    End Sub

    Private Sub TextBox_Buscar_GotFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Buscar.GotFocus
        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub TextBox_Buscar_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles TextBox_Buscar.MouseLeftButtonDown
        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub B_Incluir_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Incluir_Lista.Click
        Incluir_Lista()
    End Sub

    Private Sub B_Remover_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Lista.Click
        Remover_Lista(False)
    End Sub

    Private Sub B_Remover_Todos_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Todos_Lista.Click
        Remover_Lista(True)
    End Sub


    Private Sub ListBox_Funcionarios_MouseDoubleClickEvent(sender As Object, e As MouseButtonEventArgs) Handles ListBox_Funcionarios.MouseDoubleClick
        ' Acts only when Verifica_Se_Clicou_ListBoxItem returns True for this event.
        If Verifica_Se_Clicou_ListBoxItem(e) Then
            Incluir_Lista()
        End If
    End Sub

    Private Sub ListBox_Ja_Adicionados_MouseDoubleClickEvent(sender As Object, e As MouseButtonEventArgs) Handles ListBox_Ja_Adicionados.MouseDoubleClick
        If Verifica_Se_Clicou_ListBoxItem(e) Then
            Remover_Lista(False)
        End If
    End Sub


    Private Sub UC_Adicionar_Funcionarios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset in Case Else, so only Escape and F3 are consumed.
        ' Escape is consumed even when the back button is disabled.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                If Me.B_Voltar_Funcionarios.IsEnabled Then
                    B_Voltar_Click()
                End If
            Case Key.F3
                If Me.TextBox_Buscar.IsEnabled Then
                    'Focar no textbox buscar:
                    Me.TextBox_Buscar.Focus()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub M_Filial_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Filial.SubmenuClosed
        'Atualizar binding
        Me.Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub M_Filial_SubmenuOpened(sender As Object, e As RoutedEventArgs) Handles M_Filial.SubmenuOpened
        'Tirar o foco de qualquer objeto wpf para forçar perder o foco do winform
        'se não ele fica com o foco
        Me.Filial_Busca.Focus()
        Keyboard.Focus(Nothing)
        Keyboard.Focus(Me.Filial_Busca)
    End Sub

    ''' <summary>
    ''' Public so the host can close the screen directly. The event is raised synchronously, so
    ''' handlers see the controller's current added list before focus moves.
    ''' </summary>
    Public Sub Voltar()
        Dim EventArgs = New Adicionar_Funcionarios_EventArgs(Me._Controlador.Lista_Funcionarios_Adicionados)

        RaiseEvent Antes_Fechar(EventArgs)

        Me.B_Voltar_Funcionarios.IsEnabled = True

        ' The ByRef handler may have replaced the args with Nothing, hence the check before
        ' reading Objeto_Foco.
        If EventArgs IsNot Nothing Then
            If EventArgs.Objeto_Foco IsNot Nothing Then
                EventArgs.Objeto_Foco.Focus()
            End If
        End If

    End Sub


    Private Sub Pesquisar_Funcionarios(Texto As String)
        Me._Controlador.Pesquisar_Funcionarios(Texto)
    End Sub

    Private Sub Incluir_Lista()
        ' With nothing selected, nothing happens and no wait screen is shown.
        If Me.ListBox_Funcionarios.SelectedItems.Count <= 0 Then Exit Sub

        ' A non-null Parent means the wait control is still attached from an add or remove in
        ' progress, so a second one is refused.
        If _Espera_Adicionados.Parent IsNot Nothing Then Exit Sub

        Exibir_Tela(Me._Espera_Adicionados, Me.Grid_Conteudo, Me.Grid_Conteudo_Desabilitar, False,,,, _
                    Sub()
                        ' A new collection snapshots the live SelectedItems before the controller
                        ' changes the lists. Cast(Of FuncionariosBase) throws if an item is of
                        ' another type.
                        Dim Lista_Adicionados = New ObservableCollection(Of FuncionariosBase)(Me.ListBox_Funcionarios.SelectedItems.Cast(Of FuncionariosBase)())

                        Me._Controlador.Incluir_Lista(Lista_Adicionados)

                        'Tira a tela de aguarde
                        Ocultar_Tela(Me._Espera_Adicionados,,,,, False)
                    End Sub)


    End Sub

    Private Sub Remover_Lista(Optional Todos As Boolean = False)
        If Me.ListBox_Ja_Adicionados.Items.Count <= 0 Then Exit Sub
        If Not Todos Then
            If Me.ListBox_Ja_Adicionados.SelectedItems.Count <= 0 Then Exit Sub
        End If

        If _Espera_Adicionados.Parent IsNot Nothing Then Exit Sub

        Exibir_Tela(Me._Espera_Adicionados, Me.Grid_Conteudo, Me.Grid_Conteudo_Desabilitar, False,,,, _
            Sub()
                If Todos Then
                    Me._Controlador.Remover_Lista(True, Nothing)
                Else
                    Dim Lista_Remocao = New ObservableCollection(Of FuncionariosBase)(Me.ListBox_Ja_Adicionados.SelectedItems.Cast(Of FuncionariosBase)())

                    Me._Controlador.Remover_Lista(False, Lista_Remocao)
                End If

                'Tira a tela de aguarde
                Ocultar_Tela(Me._Espera_Adicionados,,,,, False)
            End Sub)

    End Sub

End Class
