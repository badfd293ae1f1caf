' Lets the user pick an employee and a branch as filters and then print the employee report, with
' the screen's DataContext bound to a Classe_Funcionarios_Relatorio controller that holds the
' chosen details and runs the search and report opening. Clicking the employee magnifier grows the
' screen to the search window's minimum size and opens a search inside it. When that search ends,
' the screen shrinks back to Tela_Raiz's minimum size and copies the chosen employee into the
' controller. Printing runs the controller's search first, shows a wait screen, and then opens the
' reports through a callback queued on the dispatcher.
Imports S9_Ambiente.Ambiente
Imports System.Windows.Threading
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRioControls
Imports S9_Classes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class Tela_Rel_Funcionarios
    Inherits JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Replaced on each magnifier click, and being WithEvents, the Terminou_Pesquisa handler
    ''' follows whichever instance is currently assigned.
    ''' </summary>
    Dim WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, _
                                        S9_Classe_Dados.Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' Passed as the same timing argument to every resize animation and to the fade-in, so changing
    ''' it changes all of them together.
    ''' </summary>
    Dim Tempo As Decimal = 100
    ''' <summary>
    ''' One wait screen instance is created per screen and reused on every print.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

    Dim WithEvents _Controlador As New Classe_Funcionarios_Relatorio

    ''' <summary>
    ''' The setter neither raises PropertyChanged nor resets DataContext, so bindings keep using the
    ''' object that was current when the constructor ran.
    ''' </summary>
    Public Property Controlador As Classe_Funcionarios_Relatorio
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Funcionarios_Relatorio)
            _Controlador = value
        End Set
    End Property


    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
                                Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub New()

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.DataContext = Controlador

    End Sub

    ''' <summary>
    ''' Takes no parameters so the Ctrl+P branch of the KeyDown handler can call it directly as well
    ''' as through the Click event.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Try
            Controlador.Pesquisar_Funcionarios()
        Catch ex As Exception
            ' The error goes to the console and to a dialog before the handler returns.
            Console.WriteLine("Erro: " & ex.Message)
            MessageBox.Show("Erro: " & ex.Message)
            Exit Sub
        End Try

        ' A failure in Pesquisar_Funcionarios is shown to the user and ends the handler, so the
        ' wait screen and the log entry below run only after a successful search.
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, _
                                           AddressOf ScheduleReportOpen, Nothing, True, Nothing)

        Dim Acao As String = "Imprimiu relatório"
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorio, S9_Classe_Dados.Util.Log.Enum.Telas.Relatório_Cadastro_de_Funcionários, _
                                  S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Impressao, Acao)


    End Sub

    Private Sub TextBox1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Funcionario.Clicou_Lupa

        ' A new search is built on every click, offering three templates: simple, medium and
        ' complete.
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, _
                                                            S9_Classe_Dados.Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca",
                                                        {"Busca_Simples_Funcionarios", _
                                                         "Busca_Media_Funcionarios", _
                                                         "Busca_Completa_Funcionarios"}, UserControl_Filtro:=New Tela_Funcionarios_Busca_Filtro(),
                                                         Controlador:=New Classe_Funcionarios(False, False))

        ' Attached to the freshly built instance, so each search gets exactly one handler for
        ' template changes.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, AddressOf ApplyTemplatePhotoFlag

        ' Filter settings must be in place before Abrir_Selecao runs the first search.
        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = True
            .Registros_Pagina = 3
        End With

        _Pesquisa_Funcionarios.MinHeight = 532
        _Pesquisa_Funcionarios.MinWidth = 908

        ' Captured once so both animation callbacks below resize the same host window.
        Dim Janela As Window = Janela_Responsavel

        ' The two animations run side by side, and each callback finishes its own dimension:
        ' height sets the host width, width opens the search and sets the host height.
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Funcionarios.MinHeight, Nothing, Tempo, 0, _
                        Sub()

                            Me.Height = _Pesquisa_Funcionarios.MinHeight

                            If TypeOf Janela Is JaltaRioJanela_Host Then

                                Janela.Width = _Pesquisa_Funcionarios.MinWidth
                            End If

                        End Sub, False)

        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Funcionarios.MinWidth, Nothing, Tempo, 0, _
                        Sub()

                            ' Starting invisible lets Exibir fade the search in after
                            ' Abrir_Selecao places it.
                            _Pesquisa_Funcionarios.Opacity = 0

                            _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, cboVendedores, Text_Funcionario.Text, _
                                                                 New Thickness(10, 10, 10, 10), Text_Funcionario, False, True, True, True, True)

                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Funcionarios, Tempo, 0, Nothing, True)

                            Me.Width = _Pesquisa_Funcionarios.MinWidth
                            If TypeOf Janela Is JaltaRioJanela_Host Then

                                Janela.Height = _Pesquisa_Funcionarios.MinHeight
                            End If

                        End Sub, False)

    End Sub

    Private Sub Tela_Rel_Funcionarios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Keys are treated as handled by default, and every branch that does not act hands them
        ' back.
        e.Handled = True

        ' Tested as a bit mask, so Ctrl combined with Shift or Alt still counts as Control.
        Dim Tecla_Control As Boolean = _
            (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P
                If Tecla_Control Then
                    ' Ctrl+P does nothing while the print button is disabled, matching what a
                    ' click would allow.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape

                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select


    End Sub

    Private Sub Tela_Rel_Funcionarios_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local lives as long as this instance, so focus is set only on the first Loaded
        ' even if the screen is loaded again, for example after docking.
        Static Carregou As Boolean

        If Carregou Then Exit Sub

        Carregou = True

        Text_Funcionario.Focus()

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Acoplar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar

        Dim Janela As Window = Janela_Responsavel

        If TypeOf Janela Is JaltaRioJanela_Host Then

            ' Only a JaltaRioJanela_Host window is locked against resizing before docking.
            Janela.ResizeMode = ResizeMode.NoResize

        End If

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Double-clicks on the control buttons are swallowed while undocked and pass through once
        ' docked.
        If Acoplado Then e.Handled = False Else e.Handled = True

    End Sub

    Private Sub _Pesquisa_Funcionarios1_Terminou_Pesquisa(Cancelado As Boolean,
                                                          Entidade_Selecionada As S9_Classe_Dados.Funcionarios) _
                                                            Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        Dim Janela As Window = Janela_Responsavel

        ' The screen shrinks back even when the search was cancelled or nothing was selected,
        ' because those checks come after the animations start.
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0, _
                                         Sub()

                                             Me.Height = Tela_Raiz.MinHeight

                                         End Sub, True)


        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0, _
                                         Sub()

                                             Me.Width = Tela_Raiz.MinWidth

                                         End Sub, True)

        If Cancelado Then Exit Sub

        If Entidade_Selecionada Is Nothing Then Exit Sub

        With Controlador.Detalhe_Funcionario
            ' Desabilita_Buscas brackets the three assignments: Ordem becomes the saved value,
            ' Codigo the key and Apelido the shown text.
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Apelido
            .Desabilita_Buscas = False
        End With

    End Sub

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa

        ' Branch lookup is handed to the controller's detail object, which opens its own search
        ' anchored on Text_Filial.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filial, Nothing, Text_Filial.Text)

    End Sub

    Private Sub ScheduleReportOpen()

        ' BeginInvoke queues OpenReports behind the work already on the dispatcher, so it runs
        ' after the wait screen's callback has returned.
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf OpenReports))

    End Sub

    Private Sub OpenReports()

        ' Tells the report module to return focus to the print button.
        S9_Classes.Relatorio.Retorno_Foco = btnImprimir
        Controlador.Abrir_Relatorios()

    End Sub

    Private Sub ApplyTemplatePhotoFlag(send As Object, Nome_Template As String)

        ' Photos are searched only with the complete template. Switching to
        ' "Busca_Media_Funcionarios", for example, sets the flag to False.
        _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

    End Sub

End Class
