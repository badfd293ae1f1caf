' Hosts an NFe download panel inside a parent NfeDestinadasScreen and binds to that parent's
' controller. The Download button or F2 calls Download_NFe. A menu opens the controller's sent or
' returned XML in a viewer. Back or Escape hides the panel with an animation, then refreshes the
' parent. Every handler reads the parent passed to the constructor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes

Partial Public Class UC_NFe_Destinadas_Manifestacoes_Download_NFe

    Private _Tela_Pai As NfeDestinadasScreen

#Region "Connstrutor"

    Public Sub New(Tela_Pai As NfeDestinadasScreen)

        ' Inicialização padrão
        InitializeComponent()

        _Tela_Pai = Tela_Pai

        ' Bindings resolve against the same controller object the menus read XML from.
        Me.DataContext = _Tela_Pai.Controlador

    End Sub

#End Region

#Region "Funções"

    Private Sub Exibir_Tela_Ver_XML(XML As String)

        ' Null or empty XML shows a medium modal warning and returns, so the viewer never opens
        ' with nothing in it.
        If String.IsNullOrEmpty(XML) Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                          Tela_Em_Si,
                          "Atenção",
                          "Não existe conteúdo para ser exebido.",
                          Nothing,
                          Nothing,
                          False,
                          "",
                          Tamanhos_Dialogo_Modal.Media,
                          Nothing,
                          B_Voltar,
                          Nothing,
                          "",
                          TextAlignment.Center,
                          False,
                          True,
                          False)
            Return
        End If

        Dim Tela As New Tela_Ver_XML(XML, B_Voltar)

        Modulo_Animacoes.Exibir_Tela(Tela, _Tela_Pai.Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub UC_NFe_Destinadas_Manifestacoes_Download_NFe_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Keys are marked handled up front, and Case Else clears the flag so every key except F2
        ' and Escape still bubbles normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F2 'f2
                ' Shortcuts act only when their button is enabled, so the keyboard cannot trigger
                ' a disabled action.
                If B_Download.IsEnabled Then
                    B_Download.Focus()

                    B_Download_Click()

                End If
            Case Key.Escape  'ESC
                If B_Voltar.IsEnabled Then
                    B_Voltar.Focus()

                    B_Voltar_Click()

                End If
            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub UC_NFe_Destinadas_Manifestacoes_Download_NFe_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method is kept per instance, so focus moves to the first
        ' control only on this instance's first Loaded event.
        Static _focusNavigated As Boolean = False

        If _focusNavigated Then
            Exit Sub
        Else
            _focusNavigated = True
        End If

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

#End Region

#Region "Controles"

#Region "Botões"

    Private Sub B_Download_Click() Handles B_Download.Click

        Download_NFe()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, AddressOf RefreshAfterHide, False, Nothing)

    End Sub

#End Region

#Region "Menus"

    Private Sub Menu_Opcoes_Download_Click(sender As Object, e As RoutedEventArgs)

        ' Any menu name other than the two below is ignored.
        Dim Menu = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        If Menu = "MENU_VER_XML_ENVIO" Then

            Exibir_Tela_Ver_XML(_Tela_Pai.Controlador.Download_XML_Envio)

        ElseIf Menu = "MENU_VER_XML_RETORNO" Then

            Exibir_Tela_Ver_XML(_Tela_Pai.Controlador.Download_XML_Retorno)

        End If

    End Sub

#End Region

#End Region

#Region "CallBacks"

    Private Sub RefreshAfterHide()

        ' Once the panel is hidden, the parent rechecks its actions for the controller's current
        ' row and then takes focus back.
        _Tela_Pai.Verificar_Disponibilidade_Acoes_NFe(_Tela_Pai.Controlador.Linha)

        _Tela_Pai.B_Download_NFe.Focus()

    End Sub

#End Region

End Class
