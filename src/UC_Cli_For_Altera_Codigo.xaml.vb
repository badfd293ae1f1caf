' A WPF user control that lets the user type a new numeric code for the client/supplier row held
' by the parent screen's controller, validate it and apply it. B_Ok_Click runs its checks in a
' fixed order: numeric, positive, different from the current code, not used by another record, and
' within the range enforced by Verifica_Faixa_Codigo. On success it writes the code onto the row,
' checks again, and raises Confirmou_Alteracao between two log entries. Cancel only raises
' Cancelou_Alteracao. F2 and Escape act as the two buttons, and typed characters are filtered
' before they reach the field.
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados, JaltaRioControls
Imports JaltaRio_Classe_Dados, S9_Excecao
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo

Public Class PartyCodeChangeControl

#Region "Inicializador"
    Private _Tela_Pai As Tela_Cli_For

    ''' <summary>
    ''' Returns 11 when the environment flag LanreTor_S is set, otherwise 10.
    ''' </summary>
    Public ReadOnly Property Tamanho_Limite_Campo_Codigo As Long
        Get
            If S9_Ambiente.Ambiente.Clientes.LanreTor_S Then
                Return 11
            End If

            Return 10
        End Get
    End Property

    Public Event Cancelou_Alteracao()
    Public Event Confirmou_Alteracao()
    ''' <summary>
    ''' Starts empty, so pressing OK without typing fails the IsNumeric check.
    ''' </summary>
    Public Property Codigo_Alterado As String = ""

    Public Sub New(Tela_Pai As Tela_Cli_For)
        InitializeComponent()
        _Tela_Pai = Tela_Pai
        ' Setting the control as its own DataContext lets XAML bindings resolve against properties
        ' such as Codigo_Alterado.
        DataContext = Me
    End Sub
#End Region

#Region "Botões de Ação"
    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        RaiseEvent Cancelou_Alteracao()
    End Sub

    Private Sub B_Ok_Click() Handles B_Ok.Click
        Dim Mensagem As String = ""

        ' Every failed check follows the same pattern: show a dialog, then put focus and the error
        ' text on Novo_Codigo before leaving.
        If Not IsNumeric(Codigo_Alterado) Then
            Mensagem = "O campo 'Novo Código' deve ser preenchido."
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, {"OK"}, , , "OK", , , , Sub()
                                                                                            Novo_Codigo.Focus()
                                                                                            Novo_Codigo.Mensagem_Erro = Mensagem
                                                                                        End Sub)
            Exit Sub
        End If

        Dim Codigo As Long = CLng(Codigo_Alterado)
        ' Zero or negative values are reported with the same "must be filled" message as empty
        ' input.
        If Codigo <= 0 Then
            Mensagem = "O campo 'Novo Código' deve ser preenchido."
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, {"OK"}, , , "OK", , , , Sub()
                                                                                            Novo_Codigo.Focus()
                                                                                            Novo_Codigo.Mensagem_Erro = Mensagem
                                                                                        End Sub)
            Exit Sub
        End If

        If Codigo = _Tela_Pai.Controlador_Cli_For.Linha.Codigo Then
            Mensagem = "O código informado é igual ao atual. Favor corrigir."
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, {"OK"}, , , "OK", , , , Sub()
                                                                                            Novo_Codigo.Focus()
                                                                                            Novo_Codigo.Mensagem_Erro = Mensagem
                                                                                        End Sub)
            Exit Sub
        End If

        ' An empty string means no other record uses the code; otherwise the returned text is
        ' shown to the user.
        Dim Registro_Repetido = _Tela_Pai.Controlador_Cli_For.Busca_Codigo_Repetido(Codigo)
        If Registro_Repetido <> "" Then
            Mensagem = "O código informado já está em uso pelo registro " & Registro_Repetido & "."
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, {"OK"}, , , "OK", , , , Sub()
                                                                                            Novo_Codigo.Focus()
                                                                                            Novo_Codigo.Mensagem_Erro = Mensagem
                                                                                        End Sub)
            Exit Sub
        End If

        Try
            ' Range failures arrive as a Campo_Incorreto exception, and its message is shown
            ' as-is.
            _Tela_Pai.Controlador_Cli_For.Verifica_Faixa_Codigo(Codigo)
        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, , , , , , , , Sub()
                                                                                    Novo_Codigo.Focus()
                                                                                    Novo_Codigo.Mensagem_Erro = Ex.Message
                                                                                End Sub)
            Exit Sub
        End Try

        ' Focus returns to OK after an error unless the error concerns the code field itself.
        Dim Botao_Focar As System.Windows.Controls.Control = B_Ok

        ' The old code is kept as text so it can be put back with CLng on failure and quoted in
        ' both log lines.
        Dim Codigo_Atual As String = _Tela_Pai.Controlador_Cli_For.Linha.Codigo
        Try
            _Tela_Pai.Controlador_Cli_For.Linha.Codigo = CLng(Codigo_Alterado)
            ' This runs the range check again, with 0, after the row already carries the new code.
            ' A Campo_Incorreto for field "Código" makes the catch below roll the row back.
            _Tela_Pai.Controlador_Cli_For.Verifica_Faixa_Codigo(0)

            Mensagem = "Vai alterar código do Cliente/Fornecedor - " & Codigo_Atual & " para " & Codigo_Alterado
            S9_Classe_Dados.Util.Log.Log.Escrever(Util.Log.Enum.Modulo.FORNECEDORES, Util.Log.Enum.Telas.CADASTRO_CLIENTES_FORNECEDORES, Util.Log.Enum.Acao_INTERMEDIARIO.ALTERACAO, Mensagem)

            ' Raising the event between the two log writes means that if a handler throws, the
            ' "Alterado" entry is not written and the exception goes to the catch blocks.
            RaiseEvent Confirmou_Alteracao()

            Mensagem = "Alterado código do Cliente/Fornecedor - " & Codigo_Atual & " para " & Codigo_Alterado
            S9_Classe_Dados.Util.Log.Log.Escrever(Util.Log.Enum.Modulo.FORNECEDORES, Util.Log.Enum.Telas.CADASTRO_CLIENTES_FORNECEDORES, Util.Log.Enum.Acao_INTERMEDIARIO.ALTERACAO, Mensagem)

        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' The row is restored only for errors on "Código". Errors on other fields leave the
            ' new code on the row.
            If Ex.Nome_Campo = "Código" Then
                _Tela_Pai.Controlador_Cli_For.Linha.Codigo = CLng(Codigo_Atual)
                Botao_Focar = Novo_Codigo
                Novo_Codigo.Mensagem_Erro = Ex.Message
            End If
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, , , , , , , Botao_Focar)

        Catch ex As Exception
            ' Any other exception is shown under "Erro" with focus on OK, and the row keeps the
            ' new code.
            Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , , , Botao_Focar)

        End Try
    End Sub

    Private Sub UC_Cli_For_Altera_Codigo_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled even when the button is disabled, so F2 and Escape never
        ' propagate past this control.
        If e.Key = Key.F2 Then
            e.Handled = True
            If B_Ok.IsEnabled Then
                B_Ok_Click()
            End If
        End If

        If e.Key = Key.Escape Then
            e.Handled = True
            If B_Cancelar.IsEnabled Then
                B_Cancelar_Click()
            End If
        End If
    End Sub
#End Region

#Region "Campos"
    Private Sub Novo_Codigo_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Novo_Codigo.PreviewTextInput
        ' An empty result from Verifica_Tecla_Integer means the character is rejected. Setting
        ' Handled keeps it out of the field.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub
#End Region

#Region "Ajuda"
    Private Ajuda_Popup As Ajuda_Alterar_Codigo_CliFor

    Private Sub B_Ajuda_Alterar_Codigo_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Alterar_Codigo.MouseUp
        ' A new popup is created only when none exists or the previous one is closing, which
        ' prevents stacked help popups.
        If Ajuda_Popup Is Nothing OrElse Ajuda_Popup.Situacao = JaltaRioPopup_Situacao.FECHANDO Then
            Ajuda_Popup = New Ajuda_Alterar_Codigo_CliFor
            Ajuda_Popup.Mostrar(Me, B_Ajuda_Alterar_Codigo, Nothing)
        End If

        ' After the click, focus moves to the next element instead of staying on the help icon.
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

End Class
