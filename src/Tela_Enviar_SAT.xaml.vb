' Hosts the SAT step of a movement screen: a Classe_Movimento_SAT controller, assigned from
' outside through Controlador, sends the CF-e, lists its errors and can cancel it. On Loaded the
' controller becomes the DataContext, so it must be set before the screen is shown. The Extract
' and E-mail buttons first check the movement's current line and its fiscal document with code
' "59", then delegate to the movement's controllers or open an e-mail screen. Escape and Voltar
' share one close path that hides the screen and then raises Fechou_tela.
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Animacoes
Imports S9_Classes
Imports S9_Classes.Classe_Titulo
Imports S9_Excecao.Excecoes
Imports JaltaRio_Funcoes.Arvore_Visual
Imports JaltaRio_Classe_Dados.JaltaRioClasse_Dados

Public Class Tela_Enviar_SAT
    Implements ITela_Filha_Movimento

#Region "Eventos"

    Public Event Fechou_tela()

#End Region

#Region "Variáveis de Classe"

    Private WithEvents _Espera_Pesquisa As Espera_Circular

    ''' <summary>
    ''' WithEvents ties the SAT_Ocorreu_Diferenca handler to whichever controller is assigned, so
    ''' replacing it through Controlador moves the handler to the new object.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Movimento_SAT

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Outer containers from the constructor; the difference warning and the e-mail screen use
    ''' them, while the other dialogs use this screen's own Tela_Raiz and Tela_Em_Si.
    ''' </summary>
    Private _Container_Raiz As Grid

    Private _Container_Desabilitar As Grid

    Private _Tela_Pai As ITela_Movimento

    Public ReadOnly Property Grid_Em_Si As Grid Implements ITela_Filha_Movimento.Grid_Em_Si
        Get
            Return Tela_Em_Si
        End Get
    End Property

    Public ReadOnly Property Grid_Raiz As Grid Implements ITela_Filha_Movimento.Grid_Raiz
        Get
            Return Tela_Raiz
        End Get
    End Property

    Public ReadOnly Property Retorno_Foco As FrameworkElement Implements ITela_Filha_Movimento.Retorno_Foco
        Get
            Return Me.B_Voltar
        End Get
    End Property

    Public Property Tela_Pai As ITela_Movimento Implements ITela_Filha_Movimento.Tela_Pai
        Get
            Return _Tela_Pai
        End Get
        Set(value As ITela_Movimento)
            _Tela_Pai = value
        End Set
    End Property

    Public Property Controlador As Classe_Movimento_SAT
        Get
            Return Me._Controlador
        End Get
        Set(value As Classe_Movimento_SAT)
            Me._Controlador = value
        End Set
    End Property

#End Region

    Public Sub New(Container_Raiz As Grid, Container_Desabilitar As Grid)

        Me.InitializeComponent()

        Me._Container_Raiz = Container_Raiz

        Me._Container_Desabilitar = Container_Desabilitar

        ' Tela_Pai is not passed in but looked up in the visual tree as a MovementScreenBase
        ' ancestor of this control.
        Me.Tela_Pai = Localiza_Visual_Parent(Of MovementScreenBase)(Me, Nothing)

    End Sub

    ''' <summary>
    ''' Escape runs the same close path as the Voltar button; Handled stops the routed key event
    ''' from bubbling to the parent screen.
    ''' </summary>
    Private Sub Tela_Enviar_NFe_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.Escape Then

            B_Voltar_Click(sender, e)

            e.Handled = True

        End If

    End Sub

    Private Sub Tela_Enviar_SAT_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Bindings read the controller as it is at load time; a controller assigned later does not
        ' become the DataContext by itself.
        Me.DataContext = Me.Controlador

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

    ''' <summary>
    ''' Sends the sale's CF-e to the SAT; the device's answer (or its failure) is listed and shown. The sale's SAT button
    ''' starts it once the screen is shown; opened for the extract or the e-mail of the CF-e, the screen sends nothing.
    ''' </summary>
    Public Async Sub Enviar_CFe()

        ' Erro stays empty unless the send throws, and the dialog below is shown only for a
        ' non-empty message, so an exception with an empty Message shows nothing.
        Dim Erro As String = ""
        Try
            Await Controlador.Enviar()
        Catch ex As Exception
            Erro = ex.Message
        End Try
        ' The error list is bound on success and on failure alike, so errors gathered before an
        ' exception are still listed.
        Lista_Erros.ItemsSource = Controlador.Erros
        If Erro <> "" Then
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        End If

    End Sub

#Region "Botões"

    Public Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        ' Fechou_tela is raised from the callback handed to Ocultar_Tela, not directly by this
        ' handler.
        Ocultar_Tela(Me, 300, 0, True, Sub()
                                           RaiseEvent Fechou_tela()
                                       End Sub, False, Nothing)

    End Sub

    ''' <summary>
    ''' The controller's event is marshalled through the Dispatcher before any UI is touched; inside
    ''' the queued callback the warning is shown first and Cancelar runs after it.
    ''' </summary>
    Private Sub Controlador_Movimento_SAT_Ocorreu_Diferenca() Handles _Controlador.SAT_Ocorreu_Diferenca

        Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                     Exibir(_Container_Raiz, _Container_Desabilitar, "Atenção",
                                                            "O valor calculado pelo S@T difere do total da saída." & vbCrLf &
                                                            "O CF-e foi automaticamente cancelado", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

                                                     Me.Controlador.Cancelar()

                                                 End Sub))

    End Sub

    ''' <summary>
    ''' Public entry for printing that runs the same checks as the button.
    ''' </summary>
    Public Sub Imprimir_Danfe()

        Call Me.B_Danfe_Click()

    End Sub

    Private Sub B_Danfe_Click() Handles B_Danfe.Click

        ' A new, unsaved line cannot have a CF-e yet; the message names the movement's
        ' Entrada_Saida text.
        If Controlador.Controlador_Movimento.Linha_Nova = True Then

            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave uma " & Controlador.Controlador_Movimento.Entrada_Saida & ".", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Danfe, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        If Not Controlador.Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("59") Then

            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", String.Concat("CFe-SAT não emitido."), Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Try

            ' The extract is opened through the movement's own SAT controller, reached via
            ' Controlador_Movimento, not through this screen's Controlador.
            Controlador.Controlador_Movimento.Controlador_Movimento_SAT.Abrir_DANFe()

        Catch ex As Validacao.Campo_Obrigatorio_Branco

            ' A missing required field is shown as a plain warning; any other exception is shown
            ' below as an error with a prefix.
            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", "Um erro ocorreu ao imprimir o Extrato: " & ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Public Sub B_Email_Click() Handles B_Email.Click

        ' Permissions are read fresh on each click through a new instance.
        Dim Email_Permissao_Venda As New Classe_Movimento_SAT_Permissoes_Email

        If Not Email_Permissao_Venda.PERMITE_ENVIAR_EMAIL Then

            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar e-mail.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Email, Nothing, "", TextAlignment.Center, False, False, False)

            Exit Sub

        End If

        ' Acha1 positions the fiscal document controller on the "59" document of the current
        ' line's Ordem; the check below reads the Linha it leaves selected.
        Controlador.Controlador_Movimento.Controlador_Documentos_Fiscais.Acha1("59", Controlador.Controlador_Movimento.Linha.Ordem)

        ' An empty XML_Autorizacao counts as not authorized, so no e-mail screen opens.
        If Controlador.Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.XML_Autorizacao = "" Then

            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Não é possível enviar e-mail de uma nota não autorizada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Email, Nothing, "", TextAlignment.Center, False, False, False)

        Else

            ' The e-mail screen receives this screen's controller, so it works on the same CF-e.
            Dim NFE_Email = New UC_Movimento_Enviar_Email_SAT(_Container_Raiz, Tela_Em_Si, Me.Controlador)

            Exibir_Tela(NFE_Email, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End If

    End Sub

#End Region

#Region "Controle de Foco"

    Public Function Predict_Focus() As DependencyObject Implements ITela_Filha_Movimento.Predict_Focus

        ' Returns the control to the right of this screen, or B_Voltar when there is none.
        Dim Control_Foco As Control = CType(Me.PredictFocus(FocusNavigationDirection.Right), Control)

        Return If(Control_Foco Is Nothing, Me.B_Voltar, Control_Foco)

    End Function

#End Region

End Class
