' A WPF screen for editing complementary NF-e notes built from an originating movement. The
' constructor creates a Classe_Movimento_NFe_Complementar from the origin's operation type, starts
' a line, prepares the item list for editing, fills it from the origin and binds it as
' DataContext, so every tab user control edits that same controller. Saving runs through
' B_Gravar's validation event into Gravar. Sending opens a Tela_Enviar_NFe on the controller's
' NF-e sub-controller. Searching opens a search screen that is given this window, and this also
' happens on the first load. Function keys mirror the buttons, and leaving hides the screen and
' gives focus back to the control passed to the constructor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class Tela_NFe_Complementar
    Private _Controlador As Classe_Movimento_NFe_Complementar
    ''' <summary>
    ''' Control that gets focus back after B_Voltar hides this screen.
    ''' </summary>
    Private _Retorno_Foco As Control

    ''' <summary>
    ''' The origin movement is kept so Nova_Nota_Complementar can start each new note from it again.
    ''' </summary>
    Private _Controlador_Movimento_Origem As Classe_Movimento

    Public Property Controlador As Classe_Movimento_NFe_Complementar
        Get
            Return _Controlador
        End Get
        Set(ByVal value As Classe_Movimento_NFe_Complementar)
            _Controlador = value
        End Set
    End Property

    Public ReadOnly Property Controlador_Movimento_Origem As Classe_Movimento
        Get
            Return _Controlador_Movimento_Origem
        End Get
    End Property

    Public ReadOnly Property UC_Detalhes As UC_NFe_Complementar_Detalhes
        Get
            Return Aba_Detalhes.UserControl
        End Get
    End Property

    Public ReadOnly Property UC_Totais As UC_NFe_Complementar_Totais
        Get
            Return Aba_Totais.UserControl
        End Get
    End Property

    Public ReadOnly Property UC_Observacoes As UC_NFe_Complementar_Observacoes
        Get
            Return Aba_Observacoes.UserControl
        End Get
    End Property

    Public ReadOnly Property UC_Dados As UC_NFe_Complementar_Dados_Nota
        Get
            Return Aba_Dados.UserControl
        End Get
    End Property


    Public Sub New(ByVal Controlador_Movimento_Origem As Classe_Movimento, Retorno_Foco As Control)
        InitializeComponent()

        _Controlador_Movimento_Origem = Controlador_Movimento_Origem

        ' Steps run in this order: create the controller from the origin's Tipo_Operacao, create a
        ' line, make the item list editable, then apply the origin movement to the line.
        Me.Controlador = New Classe_Movimento_NFe_Complementar(_Controlador_Movimento_Origem.Tipo_Operacao)
        Me.Controlador.Nova_Linha()
        Controlador.Controlador_Itens.Inicia_Lista_Editavel()
        Me.Controlador.Iniciar_Movimentacao_Nota_Complementar(_Controlador_Movimento_Origem)

        _Retorno_Foco = Retorno_Foco

        ' The controller is bound only after it has been populated from the origin, so the tabs
        ' first see filled data.
        Me.DataContext = Me.Controlador
    End Sub

    ''' <summary>
    ''' Saving happens only when the button's validation passes. On failure the returned message is
    ''' shown, or a fixed fallback text if none came back. On success, a returned message is shown
    ''' and focus moves on once the dialog closes. With no message, focus moves on at once.
    ''' </summary>
    Private Sub Gravar()
        If B_Gravar.Validar_Gravacao(Me.Controlador) Then
            Dim Resultado_Gravar = Me.Controlador.Gravar(New Movimento_NFe_Complementar_DAL)
            If Not Resultado_Gravar.Ok Then
                If String.IsNullOrEmpty(Resultado_Gravar.Retorno) Then
                    Resultado_Gravar.Retorno = "Erro não catalogado ao tentariz gravar."
                End If
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Resultado_Gravar.Retorno, , , , , Tamanhos_Dialogo_Modal.Pequeno, , B_Gravar)
            Else
                ' Controla foco depois de gravar
                If Not String.IsNullOrEmpty(Resultado_Gravar.Retorno) Then
                    ' The callback holds back focus traversal until the user dismisses the dialog.
                    Dim Dialogo_CallBack_Opcional As Dialogo.CallBack_Opcional =
                        Sub()
                            Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
                        End Sub

                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Resultado_Gravar.Retorno, , , , , Tamanhos_Dialogo_Modal.Pequeno, , B_Gravar, Dialogo_CallBack_Opcional)
                Else
                    Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reuses the same controller. A fresh line is started and filled from the origin again. Then
    ''' the step slider and the detail menu return to their first entries, and the detail grid's
    ''' DataContext is cleared so no earlier item stays bound.
    ''' </summary>
    Public Sub Nova_Nota_Complementar()
        Me.Controlador.Nova_Linha()
        Me.Controlador.Iniciar_Movimentacao_Nota_Complementar(_Controlador_Movimento_Origem)


        Me.Slider_Passos.SelectedIndex = 0
        Me.UC_Detalhes.Slider_Menu.SelectedIndex = 0

        Me.UC_Detalhes.Grid_Host.DataContext = Nothing

    End Sub


    Private Sub Apagar_Nova_Complementar()
        Tela_Dialogo_Apagar_NFe_Complementar.Iniciar_Tela_Dialogo_Apagar_Movimento_NFe_Complementar(Me.Controlador, Tela_Raiz, Tela_Em_Si, B_Apagar)
    End Sub

    Public Sub Selecionar_Nota_Complementar(ByVal Ordem As Integer)
        If Me.Controlador.Acha1(Ordem) Then

        End If
    End Sub

    Private Sub Slider_Passos_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Passos.SelectionChanged
        ' Totals are recalculated on every step change, so the totals step reflects edits made on
        ' the other steps (the freight and expenses typed per item summed first).
        Controlador.Calcula_Frete_Valor_Somado(Controlador.Totalizador_Exportacao)
        Controlador.Calcula_Despesa_Acessoria_Somada(Controlador.Totalizador_Exportacao)
        Controlador.Calcula_Campos_Totalizadores(Controlador.Totalizador_Exportacao)

    End Sub

    ''' <summary>
    ''' F2, F5, F11 and Escape each act only when their button is enabled, and the button is focused
    ''' first, as a click would do. These four keys stay marked handled even when the button is
    ''' disabled, so they are swallowed. Any other key is passed on for normal processing.
    ''' </summary>
    Private Sub Tela_NFe_Complementar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If

            Case Key.F5
                If B_Nova.IsEnabled Then
                    B_Nova.Focus()
                    B_Nova_Click()
                End If
            Case Key.F11
                If B_Buscar.IsEnabled Then
                    B_Buscar.Focus()
                    B_Buscar_Click()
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

    Private Sub Tela_NFe_Complementar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method belongs to this window, so the search screen opens
        ' automatically only on its first Loaded, not each time the screen is shown again.
        Static Ja_Executou_Loaded As Boolean = False
        If Not Ja_Executou_Loaded Then
            Ja_Executou_Loaded = True
            B_Buscar_Click()
        End If
    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        Apagar_Nova_Complementar()
    End Sub

    Private Sub B_Ajuda_Nota_Complementar_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Nota_Complementar.MouseUp

    End Sub

    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        ' The search screen is given this window, and Pesquisar runs only after the screen is
        ' displayed.
        Dim Tela_Nova As New Tela_NFe_Complementar_Busca(Me)

        Modulo_Animacoes.Exibir_Tela(Tela_Nova, Tela_Raiz, Tela_Em_Si)

        Tela_Nova.Pesquisar()
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' The event args are flagged as errored before saving. Validation, saving and messages are
        ' all handled inside Gravar.
        e.Ocorreu_Erro = True

        Gravar()
    End Sub

    Private Sub B_Nova_Click() Handles B_Nova.Click
        Nova_Nota_Complementar()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' The callback passed to Ocultar_Tela moves focus to the control given at construction.
        Modulo_Animacoes.Ocultar_Tela(Me, , , True, Sub() _Retorno_Foco.Focus())
    End Sub

    Private Sub Sequencia_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Sequencia.PreviewTextInput
        ' Text for which Verifica_Tecla_Integer returns an empty string is rejected before it
        ' reaches Sequencia.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
            Exit Sub
        End If
    End Sub

    Private Sub B_Enviar_Nota_Click(sender As Object, e As RoutedEventArgs) Handles B_Enviar_Nota.Click

        ' Validation failures arrive as exceptions. Their message is shown next to the send button
        ' and the send stops.
        Try
            Me.Controlador.Validar_Enviar_Nota_Complementar()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Pequeno, , B_Enviar_Nota)
            Exit Sub
        End Try

        Dim Tela_Nova As New Tela_Enviar_NFe(Tela_Raiz, Tela_Em_Si, Enumerador.Movimento.Identificacao_Documento.Complementar)
        Tela_Nova.Controlador = Me.Controlador.Controlador_Movimento_NFe
        ' The sub-controller's message and error list are cleared before the send screen uses it,
        ' so results from an earlier attempt do not carry over.
        Me.Controlador.Controlador_Movimento_NFe.Mensagem = String.Empty
        Me.Controlador.Controlador_Movimento_NFe.Lista_Erros.Clear()

        ' Once the screen is shown, the callback focuses its send button and runs Verificar.
        Modulo_Animacoes.Exibir_Tela(Tela_Nova, Tela_Raiz, Tela_Em_Si,, 300,,, Sub()
                                                                                   Tela_Nova.B_Enviar_Nota.Focus()
                                                                                   Tela_Nova.Verificar()
                                                                               End Sub)

    End Sub
End Class
