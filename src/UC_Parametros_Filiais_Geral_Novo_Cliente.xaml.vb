' A WPF control that creates a branch record for a client or supplier, using either a code the
' user types or one generated automatically. The constructor keeps the parent screen and queries
' the Classe_Cli_For configuration. Checking either option enables the save button. On save
' validation, the code and the chosen option go to Gravar_Filial_Cli_For, the new record's Ordem
' is copied into the parent controller and the parent line is saved; any failure is shown in a
' dialog.
Imports JaltaRioControls
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Excecao

Public Class BranchCodeEntryControl

    Private _Tela_Pai As Tela_Parametros_Filial
    Private _Controlador_Cli_For As New Classe_Cli_For
    ''' <summary>
    ''' The limit is 11 when Ambiente.Clientes.LanreTor_S is set and 10 otherwise.
    ''' </summary>
    Public ReadOnly Property Tamanho_Limite_Campo_Codigo As Long
        Get
            If Ambiente.Clientes.LanreTor_S Then
                Return 11
            Else
                Return 10
            End If
        End Get
    End Property

    Public Sub New(ByVal Tela_Pai As Tela_Parametros_Filial)

        InitializeComponent()
        _Tela_Pai = Tela_Pai
        ' Configuration is queried once here, on the same controller that later saves branches and
        ' looks up codes.
        _Controlador_Cli_For.Configuracao.Pesquisar()

    End Sub

#Region " Opção do Código "
    Private Sub Informar_Codigo_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Informar_Codigo.Checked

        Habilita_Botao_Gravar()

    End Sub

    Private Sub Gerar_Codigo_Automaticamente_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Gerar_Codigo_Automaticamente.Checked

        Habilita_Botao_Gravar()

    End Sub

    Private Sub Habilita_Botao_Gravar()
        ' Save stays disabled until one of the two code options has been checked.
        If Not B_Gravar.IsEnabled Then B_Gravar.IsEnabled = True

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As System.Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao


        With _Tela_Pai.Controlador.Linha

            ' Val reads only the leading number, so "" gives 0 and "12a" gives 12; the value is
            ' computed even when automatic generation is chosen.
            Dim Codigo As Long = CLng(Val(Codigo_Fornecedor.Text))
            Dim Msg_Erro As String = String.Empty
            Dim Controle_Validado As Control = B_Gravar
            Try
                ' A blank code is an error only in manual mode; in automatic mode a code of 0 is
                ' passed on.
                If Informar_Codigo.IsChecked = True AndAlso Codigo_Fornecedor.Text.Trim.Length = 0 Then
                    Throw New Excecoes.Validacao.Campo_Obrigatorio_Branco("Código")
                End If

                _Controlador_Cli_For.Gravar_Filial_Cli_For(_Tela_Pai.Controlador.Linha, Informar_Codigo.IsChecked, Codigo)
                ' The branch record is saved first so that its Ordem exists before the parent line
                ' is saved with it.
                _Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Salvar = _Controlador_Cli_For.Linha.Ordem

                _Tela_Pai.Controlador.Gravar_Linha(True)

                ' On success the screen is hidden once the button reports the save as done, and
                ' Exit Sub skips the error dialog below.
                AddHandler B_Gravar.Gravado_Oculto, Sub() Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, Nothing, False, Nothing)

                Exit Sub

            Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
                ' Field errors mark the code box and make it the dialog's target control; any
                ' other exception leaves the save button as the target.
                e.Ocorreu_Erro = True
                Controle_Validado = Codigo_Fornecedor
                Codigo_Fornecedor.Mensagem_Atencao = ex.Message
                Msg_Erro = ex.Message
            Catch ex As Excecoes.Validacao.Valor_Fora_Limites
                e.Ocorreu_Erro = True
                Controle_Validado = Codigo_Fornecedor
                Codigo_Fornecedor.Mensagem_Atencao = ex.Message
                Msg_Erro = ex.Message
            Catch ex As Exception
                e.Ocorreu_Erro = True
                Msg_Erro = ex.Message
            End Try
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si,
                           "Atenção", Msg_Erro, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle_Validado, Nothing,
                           "", System.Windows.TextAlignment.Center, False, True, False)

        End With


    End Sub

#End Region

#Region " Botão Voltar "

    Private Sub B_Voltar_Click() Handles B_Voltar.Click


    End Sub

#End Region

#Region " Outros Eventos "


    Private _Popup_Ajuda As Ajuda_Gerar_Cod_Automaticamente
    Private Sub B_Ajuda_Gerar_Codigo_Automaticamente_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Gerar_Codigo_Automaticamente.MouseUp


        ' A new popup is created only when none exists or the previous one is hidden, so at most
        ' one is open.
        If _Popup_Ajuda Is Nothing OrElse _Popup_Ajuda.Situacao = JaltaRioPopup_Situacao.Oculto Then
            _Popup_Ajuda = New Ajuda_Gerar_Cod_Automaticamente

            _Popup_Ajuda.Mostrar(Me, B_Ajuda_Gerar_Codigo_Automaticamente, Nothing)
        End If

    End Sub


    Private Sub Codigo_Fornecedor_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Codigo_Fornecedor.LostFocus

        If Codigo_Fornecedor.Text.Trim.Length = 0 Then
            Codigo_Fornecedor.Mensagem_Atencao = String.Empty
        Else
            Dim Codigo As Long = CLng(Val(Codigo_Fornecedor.Text))

            ' A code that is found only sets a warning here; it does not stop the save.
            If _Controlador_Cli_For.Acha1(Codigo, True, False) Then
                Codigo_Fornecedor.Mensagem_Atencao = "Código informado já está em uso."
            Else
                Codigo_Fornecedor.Mensagem_Atencao = String.Empty
            End If
        End If


    End Sub

#End Region

#Region " Teclas de Atalho "

    Private Sub UC_Funcionarios_Empresa_Novo_Fornecedor_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Keys are marked handled up front, and Case Else clears the flag so that other keys keep
        ' their normal behaviour.
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                ' F2 saves only while the button is enabled, that is, after an option has been
                ' chosen.
                If B_Gravar.IsEnabled Then B_Gravar.Gravar(False)

            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub


#End Region

    Private Sub Codigo_Fornecedor_PreviewTextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles Codigo_Fornecedor.PreviewTextInput

        ' CChar takes the first character of the input; characters the helper maps to "" are
        ' blocked.
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
            e.Handled = True
        End If

    End Sub

End Class
