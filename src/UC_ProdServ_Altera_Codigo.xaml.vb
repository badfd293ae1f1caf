' A user control that takes a new code for the product or service loaded in the parent screen's
' controller, checks it and reports the result to the parent through events. Confirming, by button
' or F2, normalizes numeric input and then rejects an empty or "0" code, a code equal to the
' current one, a code used by another product and a code used in the grade. Only when all checks
' pass does it log, raise Confirmou_Alteracao and log again. Cancelling, by button or Escape, only
' raises Cancelou_Alteracao. The input handlers block spaces and any characters refused by the key
' check chosen in the configuration.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class ProdServCodeChange

    ''' <summary>
    ''' Parent screen that supplies the product controller (current row, duplicate lookups,
    ''' configuration) and logging. It must be set before any input or OK handler runs, because
    ''' those handlers read it without a check.
    ''' </summary>
    Property Tela_Pai As Tela_ProdServ

    Public Event Cancelou_Alteracao()
    ''' <summary>
    ''' Carries the validated new code. The control does not apply the change itself; a handler on
    ''' the parent must do that.
    ''' </summary>
    Public Event Confirmou_Alteracao(ByVal Valor As String)


    ''' <summary>
    ''' Only the overload that takes the parent sets Tela_Pai, so code outside this class must use
    ''' that overload.
    ''' </summary>
    Protected Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(Tela_Pai As Tela_ProdServ)
        Me.New()
        Me.Tela_Pai = Tela_Pai
        Tela_Pai.Grava_Log("Abriu a tela Alterar Código - " & Tela_Pai.Titulo_Log, Funcoes_Util_Dados.Tipo_Log.Acesso)

    End Sub

#Region "Cancela"
    ''' <summary>
    ''' Cancelling skips validation and logging.
    ''' </summary>
    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        RaiseEvent Cancelou_Alteracao()

    End Sub
#End Region

#Region "Confirma"
    Private Sub B_Ok_Click() Handles B_Ok.Click

        Dim Mensagem, Aviso As String
        Dim Cod_Alterar As String

        ' Only numeric text is normalized. Alphanumeric codes stay as typed. The text box is
        ' overwritten, so the later checks and the event all see the normalized value.
        If IsNumeric(Novo_Codigo.Text) Then
            Novo_Codigo.Text = Funcoes_Util_Dados.Limpa_Codigo_Produto(Novo_Codigo.Text, True)
        End If

        'Validação de Campos...
        If Novo_Codigo.Text = "" Or Novo_Codigo.Text = "0" Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, _
                                                "Atenção", "O campo 'Novo Código' deve ser preenchido.", _
                                                Nothing, Nothing, _
                                                False, "", Tamanhos_Dialogo_Modal.Medio, _
                                                Nothing, Novo_Codigo, Nothing, _
                                                "", TextAlignment.Center, False, True, False)

            Novo_Codigo.Mensagem_Erro = "O campo 'Novo Código' deve ser preenchido."

        ElseIf Novo_Codigo.Text = Tela_Pai.Controlador_Produtos.Linha.Codigo Then
            'Validação de Códigos...
            'Codigo igual ao atual
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, _
            "Atenção", "O código informado é igual ao atual. Favor corrigir.", _
             Nothing, Nothing, _
             False, "", Tamanhos_Dialogo_Modal.Medio, _
             Nothing, Novo_Codigo, Nothing, _
             "", TextAlignment.Center, False, True, False)


        Else


            ' A non-empty result identifies the product that already holds the code and is added
            ' to the message. An empty result means the code is free.
            Aviso = Tela_Pai.Controlador_Produtos.Busca_Codigo_Repetido(Novo_Codigo.Text)

            'codigo já cadastrado
            If Aviso <> "" Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, _
                                        "Atenção", "O código informado já está em uso pelo produto " & Aviso, _
                                        Nothing, Nothing, _
                                        False, "", Tamanhos_Dialogo_Modal.Medio, _
                                        Nothing, Novo_Codigo, Nothing, _
                                        "", TextAlignment.Center, False, True, False)


            ElseIf Tela_Pai.Controlador_Produtos.Pesquisar_Codigo_Prod_Repitido_Na_Grade(Novo_Codigo.Text) Then
                'código já existe na Grade
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, _
                                        "Atenção", "O código informado já está em uso por um produto do tipo Grade.", _
                                        Nothing, Nothing, _
                                        False, "", Tamanhos_Dialogo_Modal.Medio, _
                                        Nothing, Novo_Codigo, Nothing, _
                                        "", TextAlignment.Center, False, True, False)


            Else

                'possibilita troca de código
                Mensagem = "Vai alterar código do Produto/Serviço - " & Tela_Pai.Controlador_Produtos.Linha.Codigo & " para " & Novo_Codigo.Text

                ' The old code is saved before the event is raised, because a handler may change
                ' Linha.Codigo. The second log still names the original code.
                Cod_Alterar = Tela_Pai.Controlador_Produtos.Linha.Codigo

                S9_Classe_Dados.Util.Log.Log.Escrever( _
                    S9_Classe_Dados.Util.Log.Enum.Modulo.PRODUTO_SERVICO, _
                    S9_Classe_Dados.Util.Log.Enum.Telas.ALTERA_CODIGO_PRODSERV, _
                    S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.SALVAR, _
                    Mensagem)

                ' The second log is written as soon as handlers return; the code checks no result
                ' from them.
                RaiseEvent Confirmou_Alteracao(Novo_Codigo.Text)

                Mensagem = "Alterado código do Produto/Serviço- " & Cod_Alterar & " para " & Novo_Codigo.Text
                S9_Classe_Dados.Util.Log.Log.Escrever( _
                    S9_Classe_Dados.Util.Log.Enum.Modulo.PRODUTO_SERVICO, _
                    S9_Classe_Dados.Util.Log.Enum.Telas.ALTERA_CODIGO_PRODSERV, _
                    S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.SALVAR, _
                    Mensagem)
            End If
        End If


    End Sub
#End Region


#Region "KeyDown"
    ''' <summary>
    ''' Shortcuts run the button handlers only while the buttons are enabled. Handled stops the key
    ''' from routing further.
    ''' </summary>
    Private Sub UC_Cli_For_Altera_Codigo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 Then
            e.Handled = True
            If B_Ok.IsEnabled Then
                B_Ok_Click()
            End If
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            If B_Cancelar.IsEnabled Then
                B_Cancelar_Click()
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' A WPF TextBox does not send a space through PreviewTextInput, so spaces have to be blocked
    ''' here at key level.
    ''' </summary>
    Private Sub Codigo_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Novo_Codigo.PreviewKeyDown

        If e.Key = Key.Space Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

    Private Sub Codigo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Novo_Codigo.PreviewTextInput
        Dim res As String

        If Tela_Pai.Controlador_Produtos.Configuracao.CODIGO_NUMERICO Then
            ' The configuration picks the integer-only check or the general code check.
            res = Funcoes.Verifica_Tecla_Integer(e.Text, False)
        Else
            res = Funcoes.Verifica_Tecla_Codigo(e.Text, True)
        End If

        ' A result that is empty, a space or character code 0 means the key was refused, and
        ' Handled keeps it out of the text. The empty case is tested first, so Asc never receives
        ' an empty string.
        If res = "" Or res = " " Then
            e.Handled = True
            Exit Sub
        ElseIf Asc(res) = 0 Then
            e.Handled = True
            Exit Sub
        End If

    End Sub
    Private Sub UC_ProdServ_Altera_Codigo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Novo_Codigo.Focus()
    End Sub

    Private Sub B_Ajuda_Alterar_Codigo_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Alterar_Codigo.MouseUp
        ' Static keeps one help popup across clicks. A new one opens only if none exists or the
        ' last one was closed, so repeated clicks do not stack popups.
        Static ajudaAlterarCodigo As Ajuda_Alterar_Codigo_ProdServ
        If ajudaAlterarCodigo Is Nothing OrElse ajudaAlterarCodigo.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Closed Then
            ajudaAlterarCodigo = New Ajuda_Alterar_Codigo_ProdServ
            ajudaAlterarCodigo.Mostrar(Me, B_Ajuda_Alterar_Codigo, Nothing)
        End If
    End Sub
End Class
