' A WPF screen that checks whether a movement's electronic note (NFe or NFCe) can be sent, sends
' it through the Classe_Movimento_NFe controller, and then offers DANFE printing and e-mail of the
' authorised note. The controller must be assigned before the screen loads, because Loaded binds
' it as DataContext and every action reads its Linha, Lista_Erros and Controlador_Movimento.
' Verificar fills Lista_Erros and enables or disables the send button. The send click reruns
' Verificar and records the outcome in Situacao. Exibir shows the screen and returns a task that
' completes when B_Voltar or Escape raises Fechou_tela.
Imports S9_Ambiente
Imports S9_Funcoes
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Funcoes.Extensoes
Imports S9_Classe_Dados
Imports System.Windows.Input
Imports S9_Funcoes.Dialogo
Imports JaltaRio_Funcoes
Imports System.Windows
Imports S9_Excecao
Public Partial Class Tela_Enviar_NFe
    Inherits UserControl
    Implements ITela_Filha_Movimento

#Region "Campos"
    Private WithEvents _Espera_Pesquisa As Espera_Circular
    ''' <summary>
    ''' Shared state for every action here, so it must be assigned before Verificar, the send, DANFE
    ''' or e-mail run.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Movimento_NFe
    ''' <summary>
    ''' Raised by the hide callback in B_Voltar_Click; Exibir turns it into the completion of its
    ''' task.
    ''' </summary>
    Public Event Fechou_tela()
    ''' <summary>
    ''' Fixed at construction; it decides NFe or NFCe for the properties, the send, the DANFE and
    ''' the e-mail permission.
    ''' </summary>
    Private ReadOnly _Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento
    ''' <summary>
    ''' Passed on to the e-mail screen as its root container.
    ''' </summary>
    Private ReadOnly _Container_Raiz As Grid
    Private ReadOnly _Container_Desabilitar As Grid
    ''' <summary>
    ''' A new e-mail screen is created on each e-mail click and replaces the previous one.
    ''' </summary>
    Private WithEvents _Tela As UC_Movimento_Enviar_Email_NFe
    Private _Tela_Pai As ITela_Movimento

#End Region

#Region "Propriedades"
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
    ''' <summary>
    ''' After this screen, focus returns to the back button.
    ''' </summary>
    Public ReadOnly Property Retorno_Foco As FrameworkElement Implements ITela_Filha_Movimento.Retorno_Foco
        Get
            Return B_Voltar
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
    Public Property Controlador As Classe_Movimento_NFe
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Movimento_NFe)
            _Controlador = value
        End Set
    End Property

    ''' <summary>
    ''' NFCe and NFe are each true only for their own identification value, so any other value makes
    ''' both false.
    ''' </summary>
    Public ReadOnly Property NFCe As Boolean
        Get
            Return _Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFCe
        End Get
    End Property

    Public ReadOnly Property NFe As Boolean
        Get
            Return _Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFe
        End Get
    End Property


#End Region

#Region "Envio"
    ''' <summary>The result of the sending on this screen: 0 not sent yet, 1 authorised, 2 refused or failed.</summary>
    Public Property Situacao As Integer

    ''' <summary>
    ''' Becomes true when Verificar finds an authorisation protocol or when a send returns
    ''' authorised.
    ''' </summary>
    Public ReadOnly Property Nota_Autorizada As Boolean
        Get
            Return Situacao = 1
        End Get
    End Property

    ''' <summary>Set once the user works the screen himself (DANFE, e-mail): the movement screen then leaves the steps after the authorisation to him.</summary>
    Public Property Mudanca_Tela_Interativo As Boolean

    ''' <summary>
    ''' Handles all three buttons, so B_Email_Erro also runs B_Email_Erro_Click on the same click.
    ''' </summary>
    Private Sub Usuario_Interagiu() Handles B_Danfe.Click, B_Email.Click, B_Email_Erro.Click
        Mudanca_Tela_Interativo = True
    End Sub

    ''' <summary>
    ''' Checks that the note can be sent (the employee may issue notes, the movement is written, its note is not yet
    ''' authorised); the problems are listed and the send button is enabled only when there are none.
    ''' </summary>
    Public Sub Verificar()
        ' Cleared on every call, so errors from an earlier check do not pile up and decide the
        ' enabled state.
        Controlador.Lista_Erros.Clear()
        If Not Controlador.Controlador_Permissoes.NFE_PODE_EMITIR Then
            Controlador.Lista_Erros.Add("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para emitir notas.")
        End If
        Dim Movimento As Classe_Movimento = Controlador.Controlador_Movimento
        ' OrElse stops at the first true test, so Linha is never read when Movimento is Nothing;
        ' Linha_Nova marks a movement that has not been saved yet.
        If Movimento Is Nothing OrElse Movimento.Linha Is Nothing OrElse Movimento.Linha_Nova Then
            Controlador.Lista_Erros.Add("Grave a movimentação antes de enviar a nota.")
        ElseIf Controlador.Acha1(Movimento.Linha.Ordem, Identificacao_Envio) AndAlso Not String.IsNullOrEmpty(Controlador.Linha.Protocolo_Autorizacao) Then
            Situacao = 1
            Controlador.Lista_Erros.Add("A nota já foi autorizada.")
        End If
        ' With no permission and an unsaved movement, the count is 2 and the button stays
        ' disabled.
        B_Enviar_Nota.IsEnabled = Controlador.Lista_Erros.Count = 0
    End Sub

    Private ReadOnly Property Identificacao_Envio As Enumerador.Movimento.Identificacao_Documento
        Get
            ' Only NFCe maps to NFCe; every other identification is sent as NFe.
            Return If(NFCe, Enumerador.Movimento.Identificacao_Documento.NFCe, Enumerador.Movimento.Identificacao_Documento.NFe)
        End Get
    End Property

    ''' <summary>Generates the note of the movement and sends it; the answer (or the error) is shown on the screen.</summary>
    Private Async Sub B_Enviar_Nota_Click() Handles B_Enviar_Nota.Click
        ' The state is checked again at click time, and the button's enabled state set by
        ' Verificar is the go or no-go.
        Verificar()
        If Not B_Enviar_Nota.IsEnabled Then Exit Sub
        ' Disabled while awaiting, so a second click cannot start another send.
        B_Enviar_Nota.IsEnabled = False
        Dim Autorizada As Boolean = Await Controlador.Enviar_NFe_Movimento(Identificacao_Envio)
        ' A refusal or failure gives 2 and re-enables the button for a retry; an authorised note
        ' leaves it disabled.
        Situacao = If(Autorizada, 1, 2)
        B_Enviar_Nota.IsEnabled = Not Autorizada
    End Sub
#End Region

#Region "Metodos"
    Public Sub New(Container_Raiz As Grid, Container_Desabilitar As Grid, Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento)
        InitializeComponent()
        _Identificacao_Documento = Identificacao_Documento
        _Container_Raiz = Container_Raiz
        _Container_Desabilitar = Container_Desabilitar
        ' Looks for the nearest MovementScreenBase ancestor in the visual tree; the Tela_Pai
        ' property can still replace it later.
        Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of MovementScreenBase)(Me, Nothing)

    End Sub

    ''' <summary>
    ''' Overridable so a derived screen can supply another DANFE implementation; B_Danfe_Click
    ''' creates the DANFE only through this.
    ''' </summary>
    Protected Overridable Function Instanciar_Danfe() As IClasse_Danfe
        Return New Classe_Danfe
    End Function

    Private Sub Tela_Enviar_NFe_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            B_Voltar_Click()
            ' Marked handled so the Escape key does not also reach the parent screen.
            e.Handled = True
        End If
    End Sub

    Private Sub Tela_Enviar_NFe_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Bindings take the controller assigned before loading.
        Me.DataContext = Me.Controlador
        ' Moves keyboard focus to the next focusable element inside the screen.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        ' The callback raises Fechou_tela only once the screen has been hidden.
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_tela(), False)
    End Sub

    ''' <summary>Shows the screen over Container_Raiz (Container_Desabilitar disabled); completes when it is closed.</summary>
    Public Function Exibir(Container_Raiz As Grid, Container_Desabilitar As Grid) As Task
        ' TrySetResult is used so a repeated Fechou_tela on an already completed source does not
        ' throw.
        Dim Fechou As New TaskCompletionSource(Of Boolean)
        AddHandler Fechou_tela, Sub() Fechou.TrySetResult(True)
        Exibir_Tela(Me, Container_Raiz, Container_Desabilitar, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Return Fechou.Task
    End Function

    Public Sub Imprimir_Danfe()
        B_Danfe_Click()
    End Sub

    ''' <summary>E-mails the note not authorised, with its error, as the "Enviar erro" routine (Tela_Enviar_NFe.Email.vb) does.</summary>
    Private Sub Enviar_XML_Com_Erro_Por_Email()
        B_Email_Click(B_Email_Erro, Nothing)
    End Sub

    Private Sub B_Email_Erro_Click(sender As Object, e As RoutedEventArgs) Handles B_Email_Erro.Click
        Enviar_XML_Com_Erro_Por_Email()
    End Sub

    Private Sub B_Danfe_Click() Handles B_Danfe.Click
        Try
            ' Reads the note's processed XML; a missing infProt or an empty nProt means there is
            ' no authorisation protocol.
            Dim nfeProc As nfeProc = Controlador.Retorna_nfeProc(0, If(NFe, Enumerador.Movimento.Identificacao_Documento.NFe, Enumerador.Movimento.Identificacao_Documento.NFCe))
            If nfeProc Is Nothing OrElse nfeProc.protNFe.infProt Is Nothing OrElse nfeProc.protNFe.infProt.nProt = "" Then
                Controlador.Mensagem = "Nota não foi autorizada."
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo:="Atenção", Mensagem:="Nota não foi autorizada.", Opcao_1:="", Tamanho:=Tamanhos_Dialogo_Modal.Media, Botao_Padrao:=B_Danfe)
            End If
            Controlador.Mensagem = "Imprimindo Danfe"

            Dim danfe As IClasse_Danfe = Instanciar_Danfe()

            ' When rows are selected, the DANFE gets their movement orders; otherwise Nothing is
            ' passed for the order list.
            If Controlador.Lista_Selecionada.Count > 0 Then
                danfe.Abrir_Danfe(Controlador, _Identificacao_Documento, Controlador.Lista_Selecionada.Select(Function(f) f.Ordem_Movimento), False)
            Else
                danfe.Abrir_Danfe(Controlador, _Identificacao_Documento, Nothing, False)
            End If

        Catch ex As Excecoes.NFe.Sem_XML_Para_Deserializar
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo:="Atenção", Mensagem:="O DANFE não pode ser impresso pois o XML não foi gerado.", Opcao_1:="", Tamanho:=Tamanhos_Dialogo_Modal.Media, Botao_Padrao:=B_Danfe)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo:="Atenção", Mensagem:=ex.Message, Opcao_1:="", Tamanho:=Tamanhos_Dialogo_Modal.Media, Botao_Padrao:=B_Danfe)
        End Try
    End Sub

    Public Sub B_Email_Click() Handles B_Email.Click
        ' Applies to NFe only and is gated by an edition flag in Ambiente.Seguranca; NFCe skips
        ' this check.
        If NFe AndAlso Not Ambiente.Seguranca.Habilita_Corporate_Plus Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo:="Atenção", Mensagem:="Essa função é exclusiva da versão Corporate Plus.", Opcao_1:="", Tamanho:=Tamanhos_Dialogo_Modal.Media, Botao_Padrao:=B_Email)
            Exit Sub
        End If

        ' The e-mail permission is read per document type.
        If Not New Classe_Movimento_NFe_Permissoes_Email(_Identificacao_Documento).PERMITE_ENVIAR_EMAIL Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo:="Atenção", Mensagem:="O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar e-mail.", Opcao_1:="", Tamanho:=Tamanhos_Dialogo_Modal.Media, Botao_Padrao:=B_Email)
            Exit Sub
        End If

        Dim Modelo As String = CStr(Ler_Codigo(Enumerador.Movimento.Tipos_Modelos_Entrada.Nota_Fiscal_Eletronica))
        If _Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFCe Then Modelo = CStr(Ler_Codigo(Enumerador.Movimento.Tipos_Modelos_Entrada.Nota_Fiscal_Eletronica_Servicos))
        ' Requires a saved movement line; it positions Controlador.Linha on that movement's note
        ' for the protocol test and for Item_Selecionado.
        Controlador.Acha1(Controlador.Controlador_Movimento.Linha.Ordem, _Identificacao_Documento)


        If String.IsNullOrEmpty(Controlador.Linha.Protocolo_Autorizacao) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo:="Atenção", Mensagem:="Não é possível enviar e-mail de uma nota não autorizada.", Opcao_1:="", Tamanho:=Tamanhos_Dialogo_Modal.Media, Botao_Padrao:=B_Email)
            Exit Sub
        End If

        ' The e-mail screen works on the controller's selected item, so it is set to the note just
        ' found.
        Controlador.Item_Selecionado = Controlador.Linha
        _Tela = New UC_Movimento_Enviar_Email_NFe(_Container_Raiz, Tela_Em_Si, Controlador, _Identificacao_Documento)
        ' Shown over Tela_Raiz, with this screen's own grid disabled underneath.
        Exibir_Tela(_Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub



    Public Function Predict_Focus() As DependencyObject Implements ITela_Filha_Movimento.Predict_Focus
        Dim _
            Control As Controls.Control = CType(PredictFocus(System.Windows.
                                                       Input.
                                                       FocusNavigationDirection.Right), Controls.Control)
        ' When nothing lies to the right, focus falls back to the back button.
        If Control IsNot Nothing Then Return Control
        Return B_Voltar

    End Function
#End Region

End Class
