Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_DirtyChecker

''' <summary>
''' Tela_Pai supplies the employee row and the controller whose notice changes are saved or
''' discarded here.
''' </summary>
Public Class Tela_Funcionarios_Avisos

    Public Property Tela_Pai As Tela_Funcionarios
    Private _Espera_Configuracoes_Avisos As Espera_Circular

    Public Sub New(Tela_Pai As Tela_Funcionarios)

        InitializeComponent()

        Me.Tela_Pai = Tela_Pai

        ' The context stays Nothing until SetUpScreen, so the code and name boxes are filled
        ' straight from the parent's row.
        Me.DataContext = Nothing
        Text_Codigo_Func.Text = Tela_Pai.Controlador.Linha.Codigo
        Text_Nome_Func.Text = Tela_Pai.Controlador.Linha.Nome

        Carregar_Configuracoes_Avisos()

    End Sub

    Private Async Sub Carregar_Configuracoes_Avisos()

        ' The employee's settings are read with the controller; the notices he has none of take their defaults.
        Tela_Pai.Controlador.Controlador_Configuracoes_Avisos.Criar()

    End Sub

    Private Async Sub Gravar_Alteracoes()

        Try

            Await Tela_Pai.Controlador.Controlador_Configuracoes_Avisos.Gravar_Lista()
            ' The saved state is the new baseline of the checker.
            _DChecker.Start()

        Catch ex As Exception

            B_Gravar.Ocultar_Gravado()
            Dialogo.Exibir(Grid_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Voltar, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Private Sub SetUpScreen()

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))

        Me.DataContext = Tela_Pai.Controlador

        ' Watches everything under Grid_Raiz and toggles B_Gravar, so F2 saves only while changes
        ' exist.
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Raiz
        _DChecker.Start()

    End Sub

    Private Sub Tela_Funcionarios_Avisos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; Case Else clears it so other keys keep their default handling.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                If B_Gravar.IsEnabled Then

                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)

                End If

            Case Key.Escape

                If B_Voltar.IsEnabled Then

                    B_Voltar.Focus()
                    B_Voltar_Click()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

#Region " Dirty "

    Private WithEvents _DChecker As DirtyChecker

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        B_Gravar.IsEnabled = e.Dirty

    End Sub

#End Region

#Region " Componente Gravar "

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        e.Ocorreu_Erro = True

        Gravar_Alteracoes()

        e.Ocorreu_Erro = False

    End Sub

#End Region

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Declining keeps the screen and its edits; controller changes are discarded only after
        ' confirmation.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Return

        Tela_Pai.Controlador.Controlador_Configuracoes_Avisos.Cancela_Alteracoes()

        Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)

    End Sub

    Private Sub Tela_Funcionarios_Avisos_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        SetUpScreen()

    End Sub

End Class
