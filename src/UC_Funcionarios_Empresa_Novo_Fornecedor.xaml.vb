' A WPF user control that registers the employee held by the parent screen as a supplier, with
' either a typed supplier code or a generated one. The constructor loads the supplier controller's
' configuration. The field's focus-loss check and the save handler then share the code field's
' warning message: the check sets it when a code is already taken, and the save refuses to run
' while it is set. After a successful save, the new supplier's values go into the parent's detail
' control, the parent's employee row is saved, and the control hides once the button reports the
' save as finished.
#Region " Imports "

Imports S9_Classes
Imports JaltaRioControls.JaltaRioButton_Gravar
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

#End Region

Public Class NewSupplierEmployeeControl

#Region " Campos "

    ''' <summary>
    ''' Parent screen, used for the employee row being edited, the root window for dialogs, the
    ''' detail control that receives the new supplier, and the button that gets focus back after
    ''' hiding.
    ''' </summary>
    Private _Tela_Pai As Tela_Funcionarios

    ''' <summary>
    ''' Own supplier controller, separate from the parent's. Its Linha holds the supplier after
    ''' Gravar_Funcionario_Cli_For, and Acha1 looks codes up through it.
    ''' </summary>
    Private _Controlador_Cli_For As New Classe_Cli_For(True)

#End Region

#Region " Construtores "

    Sub New(ByVal Tela_Pai As Tela_Funcionarios)

        ' O Visual Studio exige essa chamada 
        InitializeComponent()

        ' Adicione as inicializações após a chamada InitializeComponent().
        Me._Tela_Pai = Tela_Pai

        ' **********************************************************************

        If _Controlador_Cli_For.Configuracao Is Nothing Then
            ' Creates the configuration on demand, so that Pesquisar on the next line never runs
            ' on Nothing.
            _Controlador_Cli_For.Instanciar_Configuracoes_Cli_For()
        End If

        _Controlador_Cli_For.Configuracao.Pesquisar()

        ' ***********************************************************************

    End Sub

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' The code field allows 11 characters when LanreTor_S is set, otherwise 10.
    ''' </summary>
    Public ReadOnly Property Tamanho_Limite_Campo_Codigo() As Long
        Get

            If S9_Ambiente.Ambiente.Clientes.LanreTor_S Then
                Return 11
            Else
                Return 10
            End If

        End Get
    End Property

#End Region

#Region " Metodos "

#Region " Controles "

#Region " Acoes "

    ''' <summary>
    ''' Clears both messages when the user stops typing a code, so a stale "code in use" warning
    ''' cannot keep blocking the save.
    ''' </summary>
    Private Sub Informar_Codigo_Unchecked(sender As Object, e As RoutedEventArgs) Handles Informar_Codigo.Unchecked
        Codigo_Fornecedor.Mensagem_Atencao = String.Empty
        Codigo_Fornecedor.Mensagem_Erro = String.Empty
    End Sub

#End Region

#Region " Botões Direita "

    ''' <summary>
    ''' Evento do Botão Gravar.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Instancia Varíaveis.

        Dim Linha_Funcionario As S9_Classe_Dados.Funcionarios = _Tela_Pai.Controlador.Linha
        ' Val reads the leading digits, so an empty field gives 0, and "123" gives 123.
        Dim Codigo As Long = Val(Codigo_Fornecedor.Text)
        Dim MensagemObrigatorio As String = String.Empty

        ' Default focus target for the closing dialog. Only failures tied to the code field move
        ' it to Codigo_Fornecedor.
        Dim Controle_Foco As Control = B_Gravar

        ' Valida Informações.
        If Not String.IsNullOrEmpty(Codigo_Fornecedor.Mensagem_Atencao) Then

            ' A pending warning, such as a code already in use, stops the save before anything is
            ' written. The error is flagged on the event arguments, and focus returns to the code
            ' field.
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", Codigo_Fornecedor.Mensagem_Atencao, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, Codigo_Fornecedor, Nothing, "", TextAlignment.Center, False, True, False)
            e.Ocorreu_Erro = True

            Exit Sub

        End If

        Try

            ' Valida campos obrigatórios e salva as informações do registro.
            _Controlador_Cli_For.Gravar_Funcionario_Cli_For(Linha_Funcionario, Informar_Codigo.IsChecked, Codigo)

            ' Desabilita Buscas.
            _Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True

            ' Atribui o Cabeçalho do Controle Detalhe de _Controlador_Cli_For.Linha.Nome (Controlador) para _Controlador_Cli_For.Nome.
            _Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Salvar = _Controlador_Cli_For.Linha.Ordem
            _Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Chave = _Controlador_Cli_For.Linha.Codigo
            _Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Detalhe = _Controlador_Cli_For.Linha.Nome

            ' Habilita Buscas.
            _Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

            ' Runs only after the supplier has been recorded and its Ordem, Codigo and Nome copied
            ' into the detail control, so the employee row is saved with the new supplier.
            _Tela_Pai.Controlador.Gravar_Linha()

            ' Hiding waits for Gravado_Oculto instead of happening here. When hidden, focus
            ' returns to the parent's new-supplier button, just as with Voltar.
            AddHandler B_Gravar.Gravado_Oculto, Sub()
                                                    Dim Ocultar As New UiCallback(Sub() S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, Sub() Me._Tela_Pai.UC_Empresa.B_Novo_Fornecedor.Focus(), False, Nothing))
                                                    Ocultar.Invoke()
                                                End Sub

            ' Leaves before the closing dialog, which is reached only after one of the Catch
            ' blocks.
            Exit Sub

            ' Caso tenha dado algum erro vai para o catch a mensagem do catch é mostrada ao usuário.

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True

            ' Only a missing code moves focus to the code field and shows the error under it. A
            ' missing value in any other field leaves focus on B_Gravar.
            If ex.Nome_Campo = "Código" Then
                Controle_Foco = Codigo_Fornecedor
                Codigo_Fornecedor.Mensagem_Erro = ex.Message
            End If

            MensagemObrigatorio = ex.Message

        Catch ex As S9_Excecao.Excecoes.Validacao.Valor_Fora_Limites

            e.Ocorreu_Erro = True

            Controle_Foco = Codigo_Fornecedor
            ' Stored as a warning, so further save attempts stop at the early check until the
            ' field is checked again on focus loss or the checkbox is cleared.
            Codigo_Fornecedor.Mensagem_Atencao = ex.Message

            MensagemObrigatorio = ex.Message

        Catch ex As Exception

            e.Ocorreu_Erro = True
            MensagemObrigatorio = ex.Message

        End Try

        ' One dialog serves all three failure paths. It shows the caught message and then focuses
        ' the chosen control.
        S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", MensagemObrigatorio, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    ''' <summary>
    ''' Evento do botão Voltar.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Efeito de ocultar a tela gradativamente.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, Sub() Me._Tela_Pai.UC_Empresa.B_Novo_Fornecedor.Focus(), False, Nothing)

    End Sub

    Private Sub B_Ajuda_Gerar_Codigo_Automaticamente_MouseUp(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Gerar_Codigo_Automaticamente.MouseUp

        ' Static keeps the popup across clicks. A new one is created only when none exists or the
        ' last one was hidden, so repeated clicks do not stack popups.
        Static _Ajuda_Gerar_Codigo As Ajuda_Gerar_Cod_Automaticamente

        If _Ajuda_Gerar_Codigo Is Nothing OrElse
            _Ajuda_Gerar_Codigo.Situacao = JaltaRioPopup_Situacao.Ocultada Then

            _Ajuda_Gerar_Codigo = New Ajuda_Gerar_Cod_Automaticamente

            _Ajuda_Gerar_Codigo.Mostrar(Me, B_Ajuda_Gerar_Codigo_Automaticamente, Nothing)

        End If

    End Sub

#End Region

#Region " Objetos Outros "

    ''' <summary>
    ''' Valida o campo código quando este perde o foco.
    ''' </summary>
    Private Sub Codigo_Fornecedor_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo_Fornecedor.LostFocus

        Dim Codigo As Long

        ' Blank or whitespace-only text clears the warning without a lookup.
        If Codigo_Fornecedor.Text.Trim.Length = 0 Then

            Codigo_Fornecedor.Mensagem_Atencao = String.Empty

            Exit Sub

        End If

        Codigo = Val(Codigo_Fornecedor.Text)

        ' A code found by Acha1 is already taken. The warning set here blocks the save until the
        ' check passes.
        If _Controlador_Cli_For.Acha1(Codigo, False, False) Then

            Codigo_Fornecedor.Mensagem_Atencao = "Código informado já está em uso."

        Else

            Codigo_Fornecedor.Mensagem_Atencao = String.Empty

        End If

    End Sub


    Private Sub UC_Funcionarios_Empresa_Novo_Fornecedor_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        ' Caso o evento de Botão não ocorra.
        e.Handled = True

        ' Handled starts as True and is reset in Case Else, so only F2 and Escape are consumed and
        ' other keys keep propagating.
        Select Case e.Key

            Case Input.Key.F2
                ' Grava.

                If B_Gravar.IsEnabled Then

                    ' Taking focus first means that, if the code field had focus, its LostFocus
                    ' check runs before the save starts.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)

                End If

            Case Input.Key.Escape
                ' Volta.

                If B_Voltar.IsEnabled Then

                    B_Voltar_Click()

                End If

            Case Else

                e.Handled = False

        End Select


    End Sub

#End Region

#End Region

#Region " Métodos Auxiliares "

    ''' <summary>
    ''' Drops any typed character that Verifica_Tecla_Integer rejects, with CChar checking the first
    ''' character of the input, so only integer digits reach the field.
    ''' </summary>
    Private Sub Codigo_Fornecedor_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Codigo_Fornecedor.PreviewTextInput

        ' Obtém o código da tecla pressionada.
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then

            ' Caso o usuário digitar um valor não inteiro.
            e.Handled = True

        End If

    End Sub

#End Region

#End Region

    Private Sub UC_Funcionarios_Empresa_Novo_Fornecedor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again whenever the control re-enters the visual tree. The static flag
        ' limits the initial focus move to the first time.
        Static Executada As Boolean = False

        If Executada Then Exit Sub

        Executada = True

        Me.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))

    End Sub

End Class
