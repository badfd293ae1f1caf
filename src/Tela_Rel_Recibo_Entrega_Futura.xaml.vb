' A report screen bound to a controller that is built from a movement order number and set as the
' DataContext. On its first load a dirty checker starts watching the root container, and the save
' button is enabled only while that checker reports changes. Escape closes the screen, Ctrl+P runs
' the print search and F2 saves. Saving writes the controller's settings line and then restarts
' the checker, so the saved values become the new baseline.
Imports System.Data.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports System.Data.Entity
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Animacoes
Imports S9_DirtyChecker

Public Class Tela_Rel_Recibo_Entrega_Futura
    Inherits UserControl

    Public WithEvents Controlador As Classe_Recibo_Entrega_Futura_Relatorio
    ''' <summary>
    ''' Created in the Loaded handler, so it is Nothing until the control has loaded once.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Public Shadows Event Fechou_Tela()
    Dim Tela_Espera As New Espera_Circular

    Public Sub New(Ordem_Movimento As Integer)

        ' INICIALIZAÇÃO TELA
        InitializeComponent()

        Controlador = New Classe_Recibo_Entrega_Futura_Relatorio(Ordem_Movimento)
        Me.DataContext = Controlador

    End Sub

#Region "EVENTOS TELA"

    Private Sub Tela_Rel_Produtos_Reservados_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' VERIFICA SE A TELA JÁ FOI CARREGADA. ISSO SERVE PARA EVITAR 
        ' QUE A TELA SEJA INICIALIZADA DIVERSAS VEZES
        Static JaFoiCarregado As Boolean
        If JaFoiCarregado Then Exit Sub
        JaFoiCarregado = True

        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Tela_Raiz
        _DChecker.Start()

        Linha1.Focus()
    End Sub

    ''' <summary>
    ''' Handled starts as True and is set back to False for keys without a shortcut, so those keys
    ''' still reach the child controls.
    ''' </summary>
    Private Sub Tela_Rel_Produtos_Reservados_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' INICIALIZACAO
        e.Handled = True

        ' ATALHOS DO TECLADO
        Dim Control_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        ' EXECUTA O ATALHO PRESSIONADO
        Select Case e.Key

            Case Key.Escape
                e.Handled = True
                Fecha_Tela()
            Case Key.P
                If Control_Pressionado Then
                    ' Ctrl+P follows the print button's enabled state, so the shortcut does
                    ' nothing when the button could not be clicked.
                    If btnImprimir.IsEnabled Then
                        Pesquisar_Recibo()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.F2
                e.Handled = True
                If btnGravar.IsEnabled Then
                    btnGravar.Gravar(False)
                End If
            Case Else
                e.Handled = False

        End Select
    End Sub


    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub

    Private Sub btnVoltar_Click(sender As Object, e As RoutedEventArgs) Handles btnVoltar.Click
        Fecha_Tela()
    End Sub

#End Region

    ''' <summary>
    ''' The save button's enabled state mirrors the checker's dirty flag on every change.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        btnGravar.IsEnabled = e.Dirty
    End Sub

    Private Sub Fecha_Tela()
        ' Fechou_Tela is raised only from the callback passed to Ocultar_Tela.
        Ocultar_Tela(Me, 300, 0, True, Sub()
                                           RaiseEvent Fechou_Tela()
                                       End Sub, False, Nothing)
    End Sub

    Private Sub btnGravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles btnGravar.Valida_Gravacao

        e.Handled = True

        Try
            Controlador.Controlador_Configuracoes_Recibo_VEF.Gravar_Linha()
            ' Restarting sets the just-saved state as the clean baseline. If Gravar_Linha throws,
            ' this line is skipped and the error is reported through Ocorreu_Erro instead.
            _DChecker.Start()
        Catch ex As Exception
            e.Ocorreu_Erro = True
        End Try

    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Pesquisar_Recibo()

    End Sub
  
    Private Async Sub Pesquisar_Recibo()

        ' CHAMA PESQUISA
        Await Task.Run(Sub() Controlador.Executa_Pesquisa(Nothing, 0, False, True, False, False, False))

    End Sub

End Class
