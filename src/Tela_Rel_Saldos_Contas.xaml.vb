' Runs a docked screen where the user picks bank accounts and prints a balance report through a
' Classe_Saldos_Bancarios_Relatorio controller, which is also the screen's data context. Printing
' copies the selected accounts into the controller's Tamanhos_Saldo_Conta list and starts the
' search. The controller's Pesquisa_Concluida event then either shows the error or shows a waiting
' indicator and, through the dispatcher, opens the report. Keyboard shortcuts, a select-all toggle
' and a help popup chosen by the blocked-balance flag round out the screen.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes

Public Class Tela_Rel_Saldos_Contas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Public WithEvents Controlador As Classe_Saldos_Bancarios_Relatorio

    Sub New(ByVal Titulo As String, ByVal Saldo_Bloqueado As Boolean)

        ' The blocked-balance flag given here is read back later by the help button to decide
        ' which popup to show.
        Controlador = New Classe_Saldos_Bancarios_Relatorio(Saldo_Bloqueado)

        ' Esta chamada é exigida pelo Windows Form Designer.
        InitializeComponent()
        ' Accounts are loaded before DataContext is set, so the bindings first see an already
        ' filled controller.
        Controlador.Adiciona_Contas_Bancarias()


            ' Adicione qualquer inicialização após a chamada InitializeComponent().
            Me.DataContext = Controlador

        TxtTitulo.Text = Titulo

        End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim Msg As String = ""
        Try

            'seleciona as contas bancarias que foram escolhidas
            If Lista_Contas_Selecionar.SelectedItems.Count <= 0 Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Contas Bancarias", "Selecione ao menos uma conta para imprimir o relatório.")
            End If

            'antes de adicionar clear a lista
            Dim i As Integer
            If Controlador.Tamanhos_Saldo_Conta.Count > 0 Then

                ' The list is emptied from the end backwards so RemoveAt never shifts items still
                ' to be removed; afterwards it holds only this click's selection.
                For i = Controlador.Tamanhos_Saldo_Conta.Count - 1 To 0 Step -1
                    Controlador.Tamanhos_Saldo_Conta.RemoveAt(i)
                Next

            End If

            Dim Conta As Contas_Bancarias


            ' Each selected item is assigned to a Contas_Bancarias variable, so an item of any
            ' other type raises a cast error that the general handler below reports.
            For Each Conta In Lista_Contas_Selecionar.SelectedItems
                Controlador.Tamanhos_Saldo_Conta.Add(Conta)
                'para cada conta selecionada tem que fazer uma pesquisa que vai pesquisar cada conta sobre o saldo
            Next

            ' The outcome arrives through the Pesquisa_Concluida event, not as a return value.
            Controlador.Pesquisar_Saldos_Contas()


        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Only the account field is recognised; any other field name ends the click with no
            ' message.
            Select Case ex.Nome_Campo

                Case "Contas Bancarias"
                    Msg = ex.Message
                    Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Msg, , , , , Tamanhos_Dialogo_Modal.Pequeno, , CType(Lista_Contas_Selecionar, UIElement))
                Case Else

            End Select

        Catch ex As Exception
            Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , Tamanhos_Dialogo_Modal.Pequeno, , CType(Lista_Contas_Selecionar, UIElement))
        End Try


    End Sub


    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        'esse é o dialog de erro
        If e.Exception IsNot Nothing Then
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, , , False, , Tamanhos_Dialogo_Modal.Pequeno, , , Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "")
            ' The error path stops here, so no report is opened.
            Return
        End If

        'aqui vai chamar a tela de relatório
        Dim Espera As New Espera_Circular
        ' When the waiting indicator's callback runs, it starts ScheduleReturnFocus on a
        ' thread-pool thread, which may not touch WPF objects directly.
        Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, , 100, , True, Async Sub()
                                                                    Await Task.Run(AddressOf ScheduleReturnFocus)
                                                                End Sub)

    End Sub

    Private Sub ScheduleReturnFocus()
        ' BeginInvoke queues the report opening back onto the UI thread, because this method runs
        ' on a pool thread when started by Task.Run.
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf ReturnFocusAndOpenReport))
    End Sub

    Private Sub ReturnFocusAndOpenReport()
        ' Set before opening so the report has the print button as its control to return focus to.
        Relatorio.Retorno_Foco = btnImprimir
        Controlador.Abrir_Relatorio()
    End Sub

    Private Sub Tela_Rel_Saldos_Contas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+P is marked handled; P without Ctrl and keys in Case Else pass on.
        e.Handled = True
        ' The mask test checks only the Control bit, so Ctrl+Shift+P also counts as Ctrl+P.
        Dim Tecla_Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key

            Case Key.P

                If Tecla_Ctrl Then
                    ' With the print button disabled, Ctrl+P does nothing but still stays handled.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape closes the screen and stays handled.
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Rel_Saldos_Contas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local lives per instance across calls, so focus moves to the account list only
        ' on the first Loaded event, not on later ones.
        Static Carregado As Boolean = False
        If Carregado Then Return
        Carregado = True
        Lista_Contas_Selecionar.Focus()
    End Sub

    Private Sub B_Ajuda_Rel_Saldos_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Rel_Saldos.MouseUp
        If Controlador.Saldo_Bloqueado Then
                ' Each popup is held in a Static local; a new one is created only when none exists
                ' or the last one is invisible, so clicks while it is showing do nothing.
                Static Ajuda_Lib_Bloq As Ajuda_Rel_Saldos_Lib_Bloq
            If Ajuda_Lib_Bloq Is Nothing OrElse Ajuda_Lib_Bloq.Situacao = JaltaRioPopup_Situacao.Invisivel Then
                Ajuda_Lib_Bloq = New Ajuda_Rel_Saldos_Lib_Bloq
                Ajuda_Lib_Bloq.Mostrar(Me, B_Ajuda_Rel_Saldos)
            End If
        Else
            Static Ajuda As Ajuda_Rel_Saldos
            If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioPopup_Situacao.Invisivel Then
                Ajuda = New Ajuda_Rel_Saldos
                Ajuda.Mostrar(Me, B_Ajuda_Rel_Saldos)
            End If
            End If


    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the tunnelling preview event handled stops double-clicks on the control buttons
        ' from reaching any MouseDoubleClick handlers.
        e.Handled = True
    End Sub

    Private Sub Seleciona_Todas_Contas_Click(sender As Object, e As RoutedEventArgs) Handles Seleciona_Todas_Contas.Click
        ' Toggle: with 3 of 5 accounts selected a click selects all 5, and the next click clears
        ' them all.
        If Lista_Contas_Selecionar.SelectedItems.Count = Lista_Contas_Selecionar.Items.Count Then
            Lista_Contas_Selecionar.UnselectAll()
        Else
            Lista_Contas_Selecionar.SelectAll()
        End If

    End Sub
End Class
