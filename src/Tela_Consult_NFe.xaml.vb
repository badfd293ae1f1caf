' Shows the outcome of a web-service consultation of an NFe or NFCe document, held by a
' Classe_Movimento_NFe controller that the caller assigns through Controlador. When the screen
' loads, it binds the controller as DataContext and shows a circular wait overlay. The
' controller's completion or error event then removes the overlay on the UI thread and disables
' the Danfe button when the reply status is not an accepted one. Buttons open the Danfe, an e-mail
' screen or an XML viewer over Tela_Raiz/Tela_Em_Si, and Escape or Voltar hides the screen and
' then raises Fechou_Tela. Controlador should be set before the screen loads, because Loaded
' copies its current value into DataContext.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes

Public Class Tela_Consult_NFe

#Region "Propriedades"

    ''' <summary>
    ''' Raised only from the completion callback of the hide animation in B_Voltar_Click, so
    ''' listeners receive it after the screen has disappeared.
    ''' </summary>
    Public Event Fechou_Tela()

    ''' <summary>
    ''' Declared WithEvents so the completion and error handlers below attach to whichever
    ''' controller is assigned through Controlador; assigning another controller moves these
    ''' subscriptions to it.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Movimento_NFe
    ''' <summary>
    ''' Both controller event handlers do nothing while this is Nothing, for example before Loaded
    ''' has run or after a reply has already hidden the overlay and cleared it.
    ''' </summary>
    Private _Espera As Espera_Circular

    ''' <summary>
    ''' Decides the NFe or NFCe behaviour: the licence check for e-mail, and the document kind
    ''' passed to Acha1 and to the Danfe and e-mail screens.
    ''' </summary>
    Private _Identificacao_Documento As S9_Ambiente.Enumerador.Movimento.Identificacao_Documento

    Private _Container_Raiz As Grid
    Private _Container_Desabilitar As Grid

#End Region

#Region "Contrutor"

    Public Sub New(ByVal Container_Raiz As Grid, ByVal Container_Desabilitar As Grid, ByVal Identificacao_Documento As S9_Ambiente.Enumerador.Movimento.Identificacao_Documento)
        InitializeComponent()
        _Identificacao_Documento = Identificacao_Documento

        _Container_Raiz = Container_Raiz
        _Container_Desabilitar = Container_Desabilitar
    End Sub

#End Region

#Region "Eventos KeyDown"

    ''' <summary>
    ''' Escape takes the same path as the Voltar button; marking the key handled keeps it from
    ''' bubbling to the enclosing screens.
    ''' </summary>
    Private Sub Tela_Consult_NFe_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            B_Voltar_Click(sender, e)
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Eventos Load"

    Private Sub Tela_Consultar_NFe_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Me.DataContext = Controlador
        _Espera = New Espera_Circular
        ' The overlay stays up until the controller raises Consulta_WebService_Concluida or Erro.
        Modulo_Animacoes.Exibir_Tela(_Espera, Tela_Raiz, Tela_Em_Si, True)
    End Sub

#End Region

#Region "Eventos Click"

    Private Sub B_Danfe_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Danfe.Click
        Try
            Dim Classe_Danfe As New Classe_Danfe
            Classe_Danfe.Abrir_Danfe(Controlador, _Identificacao_Documento)
        Catch ex As Exception
            ' Any failure while opening the Danfe is shown in a dialog instead of propagating, and
            ' the dialog is given B_Danfe.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Danfe)
        End Try
    End Sub

    Private Sub B_Email_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Email.Click
        Dim Tipo_Entrada_Saida As String
        Dim Tela_Enviar_Por_Email As UC_Movimento_Enviar_Email_NFe
        ' Only NFe documents require the Corporate Plus licence for e-mail; NFCe skips this check.
        If NFe = True Then
            If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate_Plus = False Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Essa função é exclusiva da versão Corporate Plus.",,,,,,, B_Email)
                Exit Sub
            End If
        End If
        Tipo_Entrada_Saida = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipos_Modelos_Entrada.Saida_NFe)
        If _Identificacao_Documento = S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe Then Tipo_Entrada_Saida = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipos_Modelos_Entrada.Saida_NFCe)

        ' Calls Acha1 with the movement row's Ordem and the document kind, then checks
        ' Controlador.Linha; a null or empty authorization protocol stops the e-mail before any
        ' screen opens.
        Controlador.Acha1(Controlador.Controlador_Movimento.Linha.Ordem, _Identificacao_Documento)
        If String.IsNullOrEmpty(Controlador.Linha.Protocolo_Autorizacao) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não é possível enviar e-mail de uma nota não autorizada.",,,,,,, B_Email)
            Exit Sub
        End If
        ' The e-mail screen receives the same controller with Item_Selecionado set to the row that
        ' passed the protocol check.
        Controlador.Item_Selecionado = Controlador.Linha
        Tela_Enviar_Por_Email = New UC_Movimento_Enviar_Email_NFe(_Container_Raiz, Tela_Em_Si, Controlador, _Identificacao_Documento)

        Modulo_Animacoes.Exibir_Tela(Tela_Enviar_Por_Email, Tela_Raiz, Tela_Em_Si, True)
    End Sub

    Private Sub B_XML_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_XML.Click
        Dim Tela_Ver_CML As Tela_Ver_XML

        Tela_Ver_CML = New Tela_Ver_XML(B_XML)
        Modulo_Animacoes.Exibir_Tela(Tela_Ver_CML, Tela_Raiz, Tela_Em_Si, True)
    End Sub

    Private Sub B_Voltar_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Voltar.Click
        ' Hides over 300 and raises Fechou_Tela in the completion callback.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

#End Region

#Region "Eventos de PropertyChanged"

    Private Sub _Controlador_Consulta_WebService_Concluida() Handles _Controlador.Consulta_WebService_Concluida
        Dim Retconssitnfe As String

        If _Espera Is Nothing Then Exit Sub
        ' Accepted status codes are held as one comma-separated string and tested with Contains.
        ' For example, cStat 100 is found and Danfe stays enabled, while cStat 217 is not found
        ' and Danfe is disabled.
        Retconssitnfe = "100, 101, 102"

        ' BeginInvoke marshals the work to the UI thread, because the controller event may be
        ' raised on another thread and the overlay and button are UI elements.
        Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                  Modulo_Animacoes.Ocultar_Tela(_Espera, 300, 0, True, Sub()
                                                                                                           _Espera = Nothing
                                                                                                           ' When no reply object exists, the Danfe button
                                                                                                           ' keeps its current state and only receives focus.
                                                                                                           If Controlador.RetconsSitNFe IsNot Nothing Then
                                                                                                               If Retconssitnfe.Contains(CStr(Controlador.RetconsSitNFe.cStat)) = False Then
                                                                                                                   B_Danfe.IsEnabled = False
                                                                                                               End If
                                                                                                           End If
                                                                                                           B_Danfe.Focus()
                                                                                                       End Sub, False, Nothing)
                                              End Sub))
    End Sub

    ''' <summary>
    ''' An error hides the wait and shows the exception; Danfe is enabled or disabled from whatever
    ''' reply is present, as on completion.
    ''' </summary>
    Private Sub _Controlador_Erro(ByVal ex As Exception) Handles _Controlador.Erro
        Dim Retconssitnfe As String

        ' Does nothing if the overlay was never shown or a reply has already cleared it.
        If _Espera Is Nothing Then Exit Sub
        Retconssitnfe = "100, 101, 102"

        Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                  Modulo_Animacoes.Ocultar_Tela(_Espera, 300, 0, True, Sub()
                                                                                                           _Espera = Nothing
                                                                                                           If Controlador.RetconsSitNFe IsNot Nothing Then
                                                                                                               If Retconssitnfe.Contains(CStr(Controlador.RetconsSitNFe.cStat)) = False Then
                                                                                                                   B_Danfe.IsEnabled = False
                                                                                                               End If
                                                                                                           End If
                                                                                                           B_Danfe.Focus()
                                                                                                           ' Shown after the overlay is gone; the dialog is
                                                                                                           ' given B_Voltar.
                                                                                                           Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,,, B_Voltar)
                                                                                                       End Sub, False, Nothing)
                                              End Sub))
    End Sub

#End Region

#Region "Propriedades Pulicas"

    Public ReadOnly Property NFCe As Boolean
        Get
            Return _Identificacao_Documento = S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe
        End Get
    End Property

    ''' <summary>
    ''' Read by B_Email_Click to decide whether the licence check applies.
    ''' </summary>
    Public ReadOnly Property NFe As Boolean
        Get
            Return _Identificacao_Documento = S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe
        End Get
    End Property

    Public Property Controlador As Classe_Movimento_NFe
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Movimento_NFe)
            ' Because the backing field is WithEvents, this assignment detaches the handlers from
            ' the old controller and attaches them to the new one.
            _Controlador = value
        End Set
    End Property

#End Region

End Class
