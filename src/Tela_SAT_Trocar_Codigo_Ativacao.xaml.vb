' Provides a screen for changing a SAT device's activation or emergency code, using a controller
' that is also the data context. Each password box copies its text into the controller, and the
' change button runs the controller's change method on a background task, logging before and
' after. A blank required field opens an error dialog aimed at the matching password box. Any
' other failure is logged and shown through Exibir_Dialogo. On first load the screen checks for
' SAT support and disables its content if it is absent.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports JaltaRioControls
Public Class Tela_SAT_Trocar_Codigo_Ativacao
    Inherits JaltaRioTela_Acoplavel

    Protected WithEvents _Controlador As Classe_SAT_Trocar_Codigo_Ativacao
    Public ReadOnly Property Controlador As Classe_SAT_Trocar_Codigo_Ativacao
        Get
            Return _Controlador
        End Get
    End Property

    Sub New()

        InitializeComponent()

        ' One controller instance serves both the code-behind handlers and the XAML bindings, so
        ' both read and write the same state.
        _Controlador = New Classe_SAT_Trocar_Codigo_Ativacao()
        DataContext = _Controlador
    End Sub

    Public Overloads Sub Configurar(ByVal Menu_Pai As JaltaRioMenu_Principal, ByVal Item_Anterior As JaltaRioMenu_Principal_Item, ByVal Titulo As String, Optional ByVal Nao_Exibir_Voltar As Boolean = False)
        MyBase.Configurar(Menu_Pai, Item_Anterior, Titulo, Nao_Exibir_Voltar)

    End Sub

    Private Sub B_Trocar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Trocar.Click
        Trocar_Dados()
    End Sub

    ''' <summary>
    ''' Async Sub lets the click return at once. The work runs on a thread-pool task, so any UI work
    ''' inside it goes through Dispatcher.BeginInvoke. Every exception is caught inside the task, so
    ''' none reach the await.
    ''' </summary>
    Private Async Sub Trocar_Dados()
        Dim _statusMessage As String
        Dim _fieldControl As Object
        Await Task.Run(Sub()
                           Try
                               Dim _mensagem As String = ""
                               ' Tipo_Codigo_Ativacao picks the wording: True names the activation
                               ' code and False the emergency code.
                               _mensagem = "Alterando " & IIf(Controlador.Tipo_Codigo_Ativacao, "Código de Ativacao", "Código de Emergência") & " do Equipamento SAT "
                               S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Gerencial, S9_Classe_Dados.Util.Log.Enum.Telas.Codigo_Ativacao_SAT, 0, _mensagem)
                               ' The completion message is logged only if this call returns
                               ' without throwing.
                               Controlador.Alterar_Codigo_Ativacao()
                               _mensagem = "Alteração do " & IIf(Controlador.Tipo_Codigo_Ativacao, "Código de Ativacao", "Código de Emergência") & " concluída"
                               S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Gerencial, S9_Classe_Dados.Util.Log.Enum.Telas.Codigo_Ativacao_SAT, 0, _mensagem)

                           Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
                               ' Maps the blank field named by the exception to its password box.
                               ' Any other name leaves _fieldControl as Nothing.
                               Select Case ex.Nome_Campo
                                   Case "Codigo"
                                       _fieldControl = Text_Codigo
                                       _statusMessage = ex.Message
                                   Case "Novo Codigo"
                                       _fieldControl = Text_Novo_Codigo
                                       _statusMessage = ex.Message
                                   Case "Confirma Codigo"
                                       _fieldControl = Text_Confirma_Codigo
                                       _statusMessage = ex.Message
                               End Select
                               ' _fieldControl goes in the argument slot where Exibir_Dialogo
                               ' passes its focus-return element, so the dialog can send focus
                               ' back to the empty box.
                               Dispatcher.BeginInvoke(Sub()
                                                          Dialogo.Exibir(_Tela_Raiz, _Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao,
                                                                         Nothing, _fieldControl, Nothing,
                                                                         "", TextAlignment.Center, False, True, False)
                                                      End Sub)
                           Catch ex As Exception
                               Dim _mensagem As String = ""
                               _mensagem = "Erro ao trocar " & IIf(Controlador.Tipo_Codigo_Ativacao, "Código de Ativacao", "Código de Emergência")
                               S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Gerencial, S9_Classe_Dados.Util.Log.Enum.Telas.Codigo_Ativacao_SAT, 0, _mensagem)
                               Dispatcher.BeginInvoke(Sub() Exibir_Dialogo("Atenção", ex.Message, Nothing, False))
                           End Try
                       End Sub)

    End Sub

    Public Sub Exibir_Dialogo(ByVal Titulo As String, ByVal Mensagem As String, Optional ByVal Retorno_Foco As UIElement = Nothing, Optional ByVal Dialogo_Erro As Boolean = False)

        ' When no return element is given, the supplied function moves focus to the next control
        ' in tab order.
        Dialogo.Exibir(_Tela_Raiz, _Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao,
                       Nothing, Retorno_Foco, Function() If(Retorno_Foco Is Nothing, MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), Nothing),
                       "", TextAlignment.Center, Dialogo_Erro, True, False)
    End Sub

    ''' <summary>
    ''' PasswordBox.Password cannot be data-bound, so each change is copied into the controller by
    ''' hand. The two handlers below do the same for their boxes.
    ''' </summary>
    Private Sub Text_Codigo_PasswordChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Codigo.PasswordChanged
        _Controlador.Codigo_Ativacao = Text_Codigo.Password

    End Sub

    Private Sub Text_Novo_Codigo_PasswordChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Novo_Codigo.PasswordChanged
        _Controlador.Novo_Codigo_Ativacao = Text_Novo_Codigo.Password

    End Sub

    Private Sub Text_Confirma_Codigo_PasswordChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Confirma_Codigo.PasswordChanged
        _Controlador.Confirma_Codigo_Ativacao = Text_Confirma_Codigo.Password

    End Sub

    Private Sub Tela_SAT_Trocar_Codigo_Ativacao_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            ' Escape closes the screen through its header and is marked handled so parent elements
            ' do not also act on it.
            Case Key.Escape : Cabecalho.Fechar() : e.Handled = True
        End Select
    End Sub

    Private Sub Tela_SAT_Trocar_Codigo_Ativacao_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control is reattached. This Static flag keeps its value
        ' across calls on the same instance, so the check runs only once.
        Static _loadedOnce As Boolean = False
        If _loadedOnce Then Exit Sub
        _loadedOnce = True

        ' Ambiente
        If Not S9_Ambiente.Ambiente.SAT.Tem_SAT Then
            ' Without SAT support the message is shown, and the dialog's callback then disables
            ' the content border, leaving the form visible but unusable.
            Dialogo.Exibir(_Tela_Raiz, _Tela_Em_Si, "Atenção",
                       "As funções de CF-e-SAT são vendidas separadamente." & vbNewLine &
                       "Consulte o site www.jaltario.example para obter maiores informações.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao,
                       Nothing, Nothing, Sub() Borda_Conteudo.IsEnabled = False,
                       "", TextAlignment.Center, False, True, False)
        End If
    End Sub

End Class
