' A WPF user control for producing a file through a Classe_Registros_PAF controller, which is also
' its DataContext, so the bound fields and the product grid feed the controller directly. Both the
' Gerar button and the F2 key lead to Gerar. Gerar shows a circular wait overlay, runs
' Gerar_Arquivo on a background thread, then reports success or the exception's message in a small
' modal dialog. While the file is being made, the controller's Mensagem event updates the overlay
' text.
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Classes.Extensoes
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Input


Public Class UC_Fiscal_Registros_PAF

#Region "Declarações"

    ''' <summary>
    ''' WithEvents lets Controlador_Mensagem handle the controller's Mensagem event.
    ''' </summary>
    Private WithEvents Controlador As Classe_Registros_PAF

    ''' <summary>
    ''' This element gets focus on load and after a successful generation.
    ''' </summary>
    Private Foco_Inicial As UIElement

    Private Espera As New Espera_Circular

#End Region

#Region "Construtor"

    Public Sub New(Via_Menu_Fiscal As Boolean)
        ' Essa chamada é requerida pelo designer.
        Me.InitializeComponent()

        Me.Controlador = New Classe_Registros_PAF

        Me.DataContext = Controlador

        Me.Foco_Inicial = Me.Data_Inicial

        ' Opened from the fiscal menu, the printer series field and its label are hidden.
        If Via_Menu_Fiscal = True Then
            Me.Serie_Impressoras.Visibility = Windows.Visibility.Collapsed
            Me.Serie_Impressoras_Block.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

#End Region

#Region "Botões"


#Region "Gerar"

    Private Sub B_Gerar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gerar.Click

        ' F2 comes from the box being typed in: taking its focus hands its text to the controller.
        Me.B_Gerar.Focus()

        Gerar()

    End Sub


    ''' <summary>
    ''' As an Async Sub, the caller does not wait for it. The Finally block closes the overlay on
    ''' success and on every caught exception.
    ''' </summary>
    Private Async Sub Gerar()

        Me.Espera.Mostrar(Me.Tela_Raiz)
        Try
            ' Gerar_Arquivo runs on the thread pool so the UI stays responsive. Any exception it
            ' throws is rethrown at the Await and lands in the Catch blocks below.
            Await Task.Run(Sub() Me.Controlador.Gerar_Arquivo())

            ' On success, focus goes to Foco_Inicial. Each error dialog below returns focus to
            ' B_Gerar instead.
            Me.Dispatcher.Invoke(Sub() Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Cab_Nome.Text, "Arquivo gerado.",
                          Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                          Me.Foco_Inicial, Nothing, "", TextAlignment.Center, False, True, False))

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            ' All three Catch blocks show the same dialog with ex.Message.
            Me.Dispatcher.Invoke(Sub() Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Cab_Nome.Text, ex.Message,
                          Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                          Me.B_Gerar, Nothing, "", TextAlignment.Center, False, True, False))

        Catch ex As Validacao.Campo_Incorreto
            Me.Dispatcher.Invoke(Sub() Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Cab_Nome.Text, ex.Message,
                          Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                          Me.B_Gerar, Nothing, "", TextAlignment.Center, False, True, False))

        Catch ex As Exception
            Me.Dispatcher.Invoke(Sub() Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Cab_Nome.Text, ex.Message,
                          Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                          Me.B_Gerar, Nothing, "", TextAlignment.Center, False, True, False))

        Finally
            Me.Espera.Fechar()
        End Try

    End Sub

#End Region

#End Region

#Region "Funções"

    Private Sub UC_Fiscal_Registros_PAF_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front. Case Else clears the flag, so other keys keep their
        ' normal routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                ' F2 does nothing while the button is disabled, just as a mouse click could not
                ' fire.
                If Me.B_Gerar.IsEnabled Then
                    Me.B_Gerar_Click(sender, e)
                End If
            Case Key.Escape
                Me.Fechar(False)
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Fiscal_Registros_PAF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Foco_Inicial.Focus()
    End Sub

#Region "Adicionar Produto"

    Private Sub B_Adicionar_Produto_Click() Handles B_Adicionar_Produto.Click

        ' Enter in the search box calls this directly, bypassing the button, so the enabled check
        ' is repeated here.
        If B_Adicionar_Produto.IsEnabled = False Then Exit Sub

        ' Focus goes back to the search box only when the controller reports that a product was
        ' added.
        If Not Me.Controlador.Adicionar_Produto() Then Exit Sub

        Me.Busca_Prod_Serv.Focus()

    End Sub

#End Region

#Region "Busca Produto"


    Private Sub Busca_Prod_Serv_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Prod_Serv.Clicou_Lupa

        ' The search dialog opens prefilled with the text already typed, and Busca_Prod_Serv is
        ' the target of the selection.
        Me.Controlador.Detalhe_Produto.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Produtos - Busca", Busca_Prod_Serv, , Busca_Prod_Serv.Text)

    End Sub

    Private Sub Busca_Prod_Serv_KeyDown(sender As Object, e As KeyEventArgs) Handles Busca_Prod_Serv.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.Enter
                Me.B_Adicionar_Produto_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub


#End Region

#Region "Remover Produto"

    Private Sub B_Remover_Produto_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Produto.Click

        ' With no selected row, nothing is removed.
        If Me.DataGrid_Produtos.SelectedItem Is Nothing Then Exit Sub

        Me.Controlador.Remover_Produto(DataGrid_Produtos.SelectedItem)

    End Sub

#End Region

#End Region

#Region "Controlador"

    Private Sub Controlador_Mensagem(Texto As String) Handles Controlador.Mensagem

        ' The event can arrive from the background thread running Gerar_Arquivo. BeginInvoke
        ' queues the update on the UI thread without blocking that worker.
        Me.Dispatcher.BeginInvoke(Sub() Me.Espera.Mensagem.Text = Texto)

    End Sub

#End Region


End Class
