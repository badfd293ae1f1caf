' Shows one sent email, looked up by its order number, in a read-only text control overlaid on the
' screen. The constructor loads the record into the controller and makes it the DataContext.
' Loaded then builds the overlay and ties its zoom to the Zoom slider. The HTML body is loaded
' only once that text control raises Loaded. Going back closes the overlay, hides the screen and
' returns focus to the caller's control.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class SentEmailView

    ''' <summary>
    ''' Control that gets focus again after the screen hides; when Nothing, focus is left where it
    ''' falls.
    ''' </summary>
    Private _Retorno_Foco As Control = Nothing

    Private _Controlador As New Classe_Emails_Enviados_Visualizar

    Private WithEvents _TXTextControl_Overlay As TextControlOverlay

    Public ReadOnly Property Controlador() As Classe_Emails_Enviados_Visualizar
        Get
            Return _Controlador
        End Get
    End Property

    Public Property TXTextControl_Overlay As TextControlOverlay
        Get
            Return _TXTextControl_Overlay
        End Get
        Private Set(value As TextControlOverlay)
            _TXTextControl_Overlay = value
        End Set
    End Property

    Public Sub New(Ordem_Email_Enviado As Integer, Optional Retorno_Foco As Control = Nothing)

        ' Esta chamada é necessária pelo designer.
        InitializeComponent()

        ' If the lookup fails, a warning dialog is shown, but construction still goes on and the
        ' DataContext is still set.
        If Controlador.Acha1(Ordem_Email_Enviado) = False Then
            Dialogo.Exibir(Tela_Raiz_Visualizar_Email, Tela_Em_Si_Visualizar_Email, "Atenção", "Email informado não existe", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Adaptar_Completamente_Texto, Nothing, Button_Voltar_Visualizar, Nothing, "", TextAlignment.Center, False, True, False)
        End If

        _Retorno_Foco = Retorno_Foco

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Controlador

    End Sub

    Private Sub Tela_Visualizar_Email_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The Nothing check builds the overlay only once per screen; because going back resets it
        ' to Nothing, a later Loaded builds a new one.
        If TXTextControl_Overlay Is Nothing Then
            ' define o controle que é descarregado da tela
            TXTextControl_Overlay = New TextControlOverlay(Documento_Placeholder, Localiza_Visual_Parent(Of Window)(Me, Nothing), False)
            'vincula uma barra de rolagem a um zoom
            Dim bindSliderZoom = New Binding()
            bindSliderZoom.Source = Zoom
            bindSliderZoom.Path = New PropertyPath("Value")
            ' TwoWay, so the slider sets the text control's zoom and a zoom change inside the
            ' control moves the slider.
            bindSliderZoom.Mode = BindingMode.TwoWay
            TXTextControl_Overlay.TextControl.SetBinding(TXTextControl.WPF.TextControl.ZoomFactorProperty, bindSliderZoom)
            TXTextControl_Overlay.TextControl.EditMode = TXTextControl.EditMode.ReadOnly
            ' The message body is loaded from this handler, after the text control itself has
            ' loaded.
            AddHandler _TXTextControl_Overlay.TextControl.Loaded, AddressOf Mensagem_HTML_Loaded
        End If
    End Sub

    Private Sub Tela_Visualizar_Email_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; Case Else clears it so other keys route normally, while Escape
        ' and F2 stay handled even when their buttons are disabled.
        e.Handled = True

        Select Case e.Key

            Case Key.Escape
                If Not Botoes_Control_Tela.IsEnabled Then Exit Sub

                Button_Voltar_Click()

            Case Key.F2
                If Not Button_Imprimir_Visualizar.IsEnabled Then Exit Sub

                Button_Imprimir_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar_Visualizar.Click
        If TXTextControl_Overlay IsNot Nothing Then
            ' Closed and cleared before hiding, so no closed overlay is reused.
            TXTextControl_Overlay.CloseForm()
            TXTextControl_Overlay = Nothing
        End If
        ' The focus is restored in the callback passed to Ocultar_Tela.
        Ocultar_Tela(Me, 300, 0, True, Sub()
                                           If _Retorno_Foco IsNot Nothing Then _Retorno_Foco.Focus()
                                       End Sub, False, Nothing)
    End Sub

    Private Sub Button_Imprimir_Click() Handles Button_Imprimir_Visualizar.Click
    End Sub

    Private Sub Mensagem_HTML_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Skips loading when the record's Ordem is 0, the message is empty, or the overlay has
        ' already been closed.
        If Controlador.Linha.Ordem <> 0 AndAlso String.IsNullOrEmpty(Controlador.Linha.Mensagem) = False AndAlso TXTextControl_Overlay IsNot Nothing Then
            TXTextControl_Overlay.TextControl.Load(Controlador.Linha.Mensagem, TXTextControl.StringStreamType.HTMLFormat)
        End If
    End Sub


End Class
