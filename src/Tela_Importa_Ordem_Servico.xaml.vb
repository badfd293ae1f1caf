' A docked WPF screen that lists service orders from a search, lets the user pick one and hands it
' back to the screen that opened it through the Copiar_Detalhes_OS event. A
' Classe_Saida_Tela_Ordem_Servico controller holds the current order row: picking a grid row loads
' it with Acha1, and a missing detail record makes it load the order again. Pesquisar shows a
' circular wait overlay before asking the controller to search, and the controller's
' Pesquisa_Concluida event is handled on the screen's dispatcher. Closing through B_Voltar_Click
' releases the controller's checkout and returns focus to the element given at construction;
' keyboard shortcuts call the same handlers as the buttons.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Email
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Partial Public Class ServiceOrderImportScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Raised by both copy and import, always carrying the controller's current row rather than the
    ''' grid item itself.
    ''' </summary>
    Public Event Copiar_Detalhes_OS(args As Copiar_Detalhes_OS_EventArgs)

    ''' <summary>
    ''' Element focused once B_Voltar_Click has finished hiding this screen.
    ''' </summary>
    Private _Retorno_Foco As UIElement

    ''' <summary>
    ''' Overlay created by Insere_Espera_Circular and set back to Nothing by Remove_Espera_Circular.
    ''' </summary>
    Private _Espera_Circular As S9_Funcoes.Espera_Circular

    ''' <summary>
    ''' Declared WithEvents so Pesquisa_Concluida can be wired with Handles; created in the
    ''' constructor and read by every handler below.
    ''' </summary>
    Private WithEvents _Controlador_OS As Classe_Saida_Tela_Ordem_Servico

    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_Importa_Ordem_Servico
        End Get
    End Property

    Public ReadOnly Property Controlador_OS As Classe_Saida_Tela_Ordem_Servico
        Get
            Return _Controlador_OS
        End Get
    End Property

    Public ReadOnly Property Container As Grid

    Public ReadOnly Property Container_Desabilitar As Grid

    ''' <summary>Opens the search of the service orders over the screen that asks for it (a sale, a service order); focus goes back to Retorno_Foco when it closes.</summary>
    Public Sub New(Aberta_Por As Aberta_Por, Container As Grid, Container_Desabilitar As Grid, Retorno_Foco As UIElement)
        InitializeComponent()
        ' The controller is created before Exibir_Tela, because showing the screen can already run
        ' handlers that read it.
        _Controlador_OS = New Classe_Saida_Tela_Ordem_Servico
        Me.Container = Container
        Me.Container_Desabilitar = Container_Desabilitar
        _Retorno_Foco = Retorno_Foco
        ' Bindings in the XAML resolve against this screen, including Controlador_OS.
        DataContext = Me
        ' The screen displays itself from the constructor, so creating the object is enough to
        ' open it.
        Exibir_Tela(Me, Container, Container_Desabilitar, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub Tela_Importa_Ordem_Servico_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front; Case Else sets it back to False so other keys keep routing.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape

                ' Escape closes only while Voltar is enabled, so a disabled button also blocks the
                ' shortcut.
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click()
                End If

            Case Key.F11

                If B_Filtros.IsEnabled Then
                    B_Filtros.Focus()
                    B_Filtros_Click()
                End If

            Case Key.F2
                ' F2 copies only while the details tab's control is enabled.
                If Aba_Detalhes.UserControl.IsEnabled Then
                    B_Copiar_Detalhes_Click()
                End If

            Case Key.F3
                If ToggleButton_Busca.IsEnabled Then
                    ' Toggling raises Checked or Unchecked, which run the height animations below.
                    ToggleButton_Busca.IsChecked = Not ToggleButton_Busca.IsChecked
                End If

            Case Key.F7
                ' F7 moves the selection up: with nothing selected it picks row 0, on row 0 it
                ' stays, and with index 3 selected it goes to 2.
                If Not DataGrid_Resultados.IsEnabled Then
                    Return
                End If

                If DataGrid_Resultados.HasItems Then
                    If DataGrid_Resultados.SelectedItems.Count = 0 Then
                        DataGrid_Resultados.SelectedIndex = 0
                    ElseIf DataGrid_Resultados.SelectedIndex > 0 Then
                        DataGrid_Resultados.SelectedIndex -= 1
                    End If

                    ' Keeps the new row visible; the selection change also fires SelectionChanged,
                    ' which loads that order.
                    DataGrid_Resultados.ScrollIntoView(DataGrid_Resultados.SelectedItem)
                End If
            ' F8 moves down: with nothing selected in 5 rows it picks index 4, and it stops at the
            ' last row.
            Case Key.F8
                If Not DataGrid_Resultados.IsEnabled Then
                    Return
                End If

                If DataGrid_Resultados.HasItems Then
                    If DataGrid_Resultados.SelectedItems.Count = 0 Then
                        DataGrid_Resultados.SelectedIndex = DataGrid_Resultados.Items.Count - 1
                    ElseIf DataGrid_Resultados.SelectedIndex < DataGrid_Resultados.Items.Count - 1 Then
                        DataGrid_Resultados.SelectedIndex += 1
                    End If

                    DataGrid_Resultados.ScrollIntoView(DataGrid_Resultados.SelectedItem)
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Importa_Ordem_Servico_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' The open height was computed from the old ActualHeight, so a resize collapses the
        ' results panel.
        ToggleButton_Busca.IsChecked = False
    End Sub

    Enum Aberta_Por
        Tela_Saida
        Tela_OS
    End Enum

    ''' <summary>
    ''' Public so the host can call it as well as F2. It needs a selected row, raises the event,
    ''' logs and closes.
    ''' </summary>
    Public Sub B_Copiar_Detalhes_Click()
        If DataGrid_Resultados.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos uma O.S. para copiar os detalhes.", Exibir_Botao_Sim:=False, Tipo_Dialogo:=Tamanhos_Dialogo_Modal.Media, Focar_Botao_Que_Nao_Eh_Padrao:=B_Importar_OS)
            Return
        End If

        ' Linha was filled by Acha1 in SelectionChanged, or replaced by Nova_Linha when Acha1
        ' threw.
        RaiseEvent Copiar_Detalhes_OS(New Copiar_Detalhes_OS_EventArgs() With {.OS_Selecionada = Controlador_OS.Controlador_Movimento_Ordem_Servico.Linha})

        Grava_Log("Copiando uma OS", S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Pesquisando)
        B_Voltar_Click()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Runs on every close, including after copy and import, so the order is released before
        ' the screen hides.
        Controlador_OS.Libera_Movimento_Checkout()

        Ocultar_Tela(Me, 300, 0, True, Sub() _Retorno_Foco.Focus(), False, Nothing)

    End Sub

    ''' <summary>
    ''' Does the same as the copy action; only the message and log text differ.
    ''' </summary>
    Private Sub B_Importar_OS_Click() Handles B_Importar_OS.Click
        If DataGrid_Resultados.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos uma O.S. para importar.", Exibir_Botao_Sim:=False, Tipo_Dialogo:=Tamanhos_Dialogo_Modal.Media, Focar_Botao_Que_Nao_Eh_Padrao:=B_Importar_OS)
            Return
        End If

        RaiseEvent Copiar_Detalhes_OS(New Copiar_Detalhes_OS_EventArgs() With {.OS_Selecionada = Controlador_OS.Controlador_Movimento_Ordem_Servico.Linha})

        Grava_Log("Importando uma OS", S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Pesquisando)
        B_Voltar_Click()
    End Sub

    Private Sub _Controlador_OS_Pesquisa_Concluida(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs) Handles _Controlador_OS.Pesquisa_Concluida
        ' The work is queued on the screen's dispatcher, so it runs on the UI thread whatever
        ' thread raised the event.
        e.Handled = True

        Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                  ' With exactly one result the order is loaded at
                                                  ' once by its Ordem; a checkout exception shows its
                                                  ' message and blanks the row with Nova_Linha.
                                                  If e.Pesquisa_Retornou_Um_Resultado Then
                                                      Try
                                                          Controlador_OS.Acha1(Controlador_OS.Controlador_Movimento_Ordem_Servico.Linha.Ordem)
                                                      Catch ex As Excecoes.Movimento.Movimento_Checkout_Exception
                                                          ' The dialog is queued again, so it opens after the
                                                          ' current callback has finished.
                                                          Dispatcher.BeginInvoke(New UiCallback(Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Exibir_Botao_Sim:=False, Tipo_Dialogo:=Tamanhos_Dialogo_Modal.Media)))
                                                          Controlador_OS.Nova_Linha()
                                                      End Try
                                                  End If
                                              End Sub))
    End Sub

    ''' <summary>
    ''' Async Sub because it is an event handler that awaits the detail query.
    ''' </summary>
    Private Async Sub DataGrid_Resultados_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Resultados.SelectionChanged
        ' The order picked in the list is read: the import and the copy hand on the controller's order.
        Dim Selecionada = TryCast(DataGrid_Resultados.SelectedItem, View_Movimento_Pesquisa)
        ' A cleared selection, such as after a new search, stops here.
        If Selecionada Is Nothing Then Exit Sub
        Try
            ' A checkout exception shows its message, resets the row to a new one and skips the
            ' detail check.
            Controlador_OS.Acha1(Selecionada.Ordem_Movimento)
        Catch ex As Excecoes.Movimento.Movimento_Checkout_Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Exibir_Botao_Sim:=False, Tipo_Dialogo:=Tamanhos_Dialogo_Modal.Media)
            Controlador_OS.Nova_Linha()
            Exit Sub
        End Try

        If _Controlador_OS.Controlador_Movimento_Ordem_Servico.Linha IsNot Nothing Then
            Dim Linha_Detalhe_Banco_de_Dados As Movimento_Ordem_Servico_Detalhe

            ' A new context for each selection, disposed when the Using block ends after the
            ' await.
            Using Contexto_Dados As New S9DbContext(S9DbContext.Conexao)
                Dim Controlador As New Classe_Movimento_Ordem_Servico(DbEntity:=Contexto_Dados)

                ' Looks up the detail by Empresa, Filial and Ordem of the loaded row;
                ' SingleOrDefaultAsync returns Nothing when there is no match and throws when more
                ' than one row matches.
                Linha_Detalhe_Banco_de_Dados = Await Task.Run(Function() Contexto_Dados.Movimento_Ordem_Servico_Detalhe.SingleOrDefaultAsync(Function(AChar) AChar.Empresa = _Controlador_OS.Controlador_Movimento_Ordem_Servico.Linha.Empresa And AChar.Filial = _Controlador_OS.Controlador_Movimento_Ordem_Servico.Linha.Filial And AChar.Ordem = _Controlador_OS.Controlador_Movimento_Ordem_Servico.Linha.Ordem))

                ' Without a detail the user is told, and the order is looked up again through
                ' Acha1 with the same checkout handling.
                If Linha_Detalhe_Banco_de_Dados Is Nothing Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", $"Detalhe não localizado.{Environment.NewLine}A Ordem de Serviço será novamente localizada.", Exibir_Botao_Sim:=False, Tipo_Dialogo:=Tamanhos_Dialogo_Modal.Media)

                    Try
                        Controlador_OS.Acha1(Controlador_OS.Controlador_Movimento_Ordem_Servico.Linha.Ordem)
                    Catch ex As Excecoes.Movimento.Movimento_Checkout_Exception
                        Dispatcher.BeginInvoke(New UiCallback(Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Exibir_Botao_Sim:=False, Tipo_Dialogo:=Tamanhos_Dialogo_Modal.Media)))
                        Controlador_OS.Nova_Linha()
                    End Try
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Checked can fire during XAML initialization, before the named grid field is set.
    ''' </summary>
    Private Sub ToggleButton_Busca_Checked(sender As Object, e As RoutedEventArgs) Handles ToggleButton_Busca.Checked
        If DataGrid_Resultados Is Nothing Then
            Return
        End If

        Dim _Story_Board As New Storyboard

        ' Grows the grid height from 0 to the container height less 75 in 300 ms, e.g. 475 gives
        ' 400.
        Dim _Aninacao_Entrada As New DoubleAnimation(0, Grid_Controle_Altura.ActualHeight - 75, New Duration(TimeSpan.FromMilliseconds(300)))

        Storyboard.SetTarget(_Aninacao_Entrada, DataGrid_Resultados)
        Storyboard.SetTargetProperty(_Aninacao_Entrada, New PropertyPath("Height"))

        _Story_Board.Children.Add(_Aninacao_Entrada)
        _Story_Board.Begin()
    End Sub

    Private Sub ToggleButton_Busca_Unchecked(sender As Object, e As RoutedEventArgs) Handles ToggleButton_Busca.Unchecked
        If DataGrid_Resultados Is Nothing Then
            Return
        End If

        Dim _Story_Board As New Storyboard

        ' The reverse animation, from the open height back to 0.
        Dim _Aninacao_Entrada As New DoubleAnimation(Grid_Controle_Altura.ActualHeight - 75, 0, New Duration(TimeSpan.FromMilliseconds(300)))

        Storyboard.SetTarget(_Aninacao_Entrada, DataGrid_Resultados)
        Storyboard.SetTargetProperty(_Aninacao_Entrada, New PropertyPath("Height"))

        _Story_Board.Children.Add(_Aninacao_Entrada)
        _Story_Board.Begin()
    End Sub

    Private Sub B_Filtros_Click() Handles B_Filtros.Click
        ' The filter screen receives this screen and is shown over Tela_Raiz.
        Dim Tela As New Tela_Importa_Ordem_Servico_Busca(Me)
        Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub Insere_Espera_Circular()
        ' Each call creates a new overlay and replaces the reference to the earlier one.
        _Espera_Circular = New Espera_Circular()

        Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub Remove_Espera_Circular(ByVal Retorno_Foco As Control)
        ' Focus moves to the given control once the overlay has hidden.
        Ocultar_Tela(_Espera_Circular, 300, 0, True, Sub() Retorno_Foco.Focus())

        _Espera_Circular = Nothing
    End Sub

    Public Sub Pesquisar()
        ' The overlay is shown before the search starts, and the controller is called with an
        ' empty string.
        Insere_Espera_Circular()

        Controlador_OS.Pesquisar("")
    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        ' Writes the log under the Formula_de_Vendas module and this screen's Tela_Enum, with the
        ' current branch's Ordem.
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Formula_de_Vendas, Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Nivel_Normal, Descricao, 0, 0, "", S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

    Private Sub DataGrid_Resultados_Alterou_Ordenacao(coluna As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Resultados.Alterou_Ordenacao
        ' Only template columns are handled: for the "Cliente" column, sorting by Codigo_Cliente
        ' switches the cells to the code-highlight template, and any other sort path switches them
        ' to the name-highlight template.
        If TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template Then
            Dim Coluna_Template As JaltaRioControls.JaltaRioDataGridColuna_Template = e.Coluna

            If e.Coluna.Header = "Cliente" Then
                If e.SortMemberPath = "Codigo_Cliente" Then
                    Coluna_Template.CellTemplate = CType(Me.FindResource("Template_Cli_For_Destaque_Codigo"), DataTemplate)
                Else
                    Coluna_Template.CellTemplate = CType(Me.FindResource("Template_Cli_For_Destaque_Nome"), DataTemplate)
                End If
            End If
        End If
    End Sub

End Class
