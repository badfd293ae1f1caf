' Shows the employee list for a checkout and keeps it refreshed. The window binds to a movement
' controller and subscribes to its checkout sub-controller. Construction runs a first search and
' starts the checkout timer, and the refresh button searches again. When a search finishes, an
' error opens a dialog. If the checkout reports a change, the screen animates out and then calls
' Carregar_Movimento, which the subclass overrides to hand the selection to its parent screen.
' Closing removes the current user from the list, hides the screen and raises Fechou_Tela.
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Public Class Tela_Fila_De_Funcionarios
    '************************************************************************************
    '                               ATRIBUTOS
    '************************************************************************************
    Public Event Fechou_Tela()

    Public Timer As Decimal = 5000

    Dim _Tela_Pai As ITela_Movimento

    Private WithEvents _Controlador As Classe_Movimento
    Public ReadOnly Property Controlador As Classe_Movimento
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so _Controlador_Pesquisa_Concluida is attached to whatever object this
    ''' field holds; assigning Nothing detaches that handler.
    ''' </summary>
    Private WithEvents _Controlador_Checkout As Classe_Movimento_Checkout
    '************************************************************************************
    '                               CONSTRUTORES
    '************************************************************************************
    Sub New(ByVal Controlador As Classe_Movimento)
        MyBase.New()
        Me.InitializeComponent()

        Me._Controlador = Controlador
        ' Storing the checkout controller here is what connects this screen to its
        ' Pesquisa_Concluida event.
        Me._Controlador_Checkout = Controlador.Controlador_Checkout

        ' XAML bindings resolve against the movement controller, not the checkout sub-controller.
        Me.DataContext = Controlador

        ' The search runs before the timer starts. If either call fails, the same dialog appears
        ' and the screen stays open.
        Try
            _Controlador.Controlador_Checkout.Pesquisar()
            _Controlador.Controlador_Checkout.Ligar_Timer()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Ocorreu um erro ao carregar a lista de funcionários desta saída, abre-a novamente.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", Windows.TextAlignment.Center, False, True, False)
        End Try
    End Sub

    ''' <summary>
    ''' The base version finds the current line's Ordem through the controller's own Acha1.
    ''' Tela_Fila_De_Funcionarios_Movimento replaces this with a call to its parent screen.
    ''' </summary>
    Public Overridable Sub Carregar_Movimento()
        Try
            Me.Controlador.Acha1(Me.Controlador.Linha.Ordem, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Ocorreu um erro ao carregar a lista de funcionários desta saída, abre-a novamente.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", Windows.TextAlignment.Center, False, True, False)
        End Try
    End Sub
    '************************************************************************************
    '                               SUB E FUNC
    '************************************************************************************
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Cancels the control's built-in close so the animated hide below does the closing.
        e.Cancelar = True
        Try
            Me._Controlador.Controlador_Checkout.Remove_Usuario_Da_Lista()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Ocorreu um erro ao carregar a lista de funcionários desta saída, abre-a novamente.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", Windows.TextAlignment.Center, False, True, False)
        End Try

        ' Detaching here means a search that completes during the fade-out no longer reaches this
        ' screen's handler.
        Me._Controlador_Checkout = Nothing
        ' Anima a saida e fecha no CallBack
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)

    End Sub

    Private Sub Tela_Fila_De_Funcionarios_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        ' Puts the keyboard focus on the refresh button as soon as the window is shown.
        Me.B_Atualizar.Focus()
    End Sub

    Private Sub B_Atualizar_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Atualizar.Click
        Try
            Me._Controlador.Controlador_Checkout.Pesquisar()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Ocorreu um erro ao carregar a lista de funcionários desta saída, abre-a novamente.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", Windows.TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador_Checkout.Pesquisa_Concluida
        ' Marks the completion as handled by this screen before it is inspected.
        e.Handled = True
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", Windows.TextAlignment.Center, False, True, False)
            Return
        Else
            ' The list only triggers a reload when the checkout reports a change. An unchanged
            ' result leaves the screen open as it is.
            If Controlador.Controlador_Checkout.Verifica_Se_Alterou Then
                ' Detached before hiding so later timer or refresh completions cannot start a
                ' second hide and reload.
                Me._Controlador_Checkout = Nothing
                ' Carregar_Movimento runs in the callback, after the hide finishes, so the
                ' movement loads once the list is gone.
                Ocultar_Tela(Me, 300, 0, True, Sub()
                                                   Try
                                                       Me.Carregar_Movimento()
                                                   Catch ex As Exception
                                                       Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Ocorreu um erro ao carregar a lista de funcionários desta saída, abre-a novamente.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", Windows.TextAlignment.Center, False, True, False)
                                                   End Try
                                               End Sub, False, Nothing)
            End If
        End If
    End Sub

    Private _Ajuda_Erro_Movimento As UC_Ajuda_Erro_Movimento
    Private Sub B_Ajuda_Erro_Movimento_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Ajuda_Erro_Movimento.Click
        ' A new popup is created only when none exists or the last one is closed. Clicking while
        ' it is open does nothing.
        If _Ajuda_Erro_Movimento Is Nothing OrElse _Ajuda_Erro_Movimento.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            _Ajuda_Erro_Movimento = New UC_Ajuda_Erro_Movimento
            _Ajuda_Erro_Movimento.Mostrar(Me, B_Ajuda_Erro_Movimento, Nothing)
        End If
    End Sub
End Class

''' <summary>
''' Variant opened from a screen that implements ITela_Movimento. It reuses all of the base
''' behaviour and changes only how the movement is loaded.
''' </summary>
Public Class Tela_Fila_De_Funcionarios_Movimento
    Inherits Tela_Fila_De_Funcionarios
    Dim _Tela_Pai As ITela_Movimento

    Sub New(ByVal Tela_Pai As ITela_Movimento)
        ' The base constructor already runs the first search and starts the timer before _Tela_Pai
        ' is assigned on the next line.
        MyBase.New(Tela_Pai.Controlador_Movimento)
        Me._Tela_Pai = Tela_Pai
    End Sub

    Public Overrides Sub Carregar_Movimento()
        Try
            ' Hands the chosen line's Ordem to the parent screen instead of loading it through the
            ' controller here.
            Me._Tela_Pai.Selecionar(Me.Controlador.Linha.Ordem)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Ocorreu um erro ao carregar a lista de funcionários desta saída, abre-a novamente.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", Windows.TextAlignment.Center, False, True, False)
        End Try
    End Sub
End Class
